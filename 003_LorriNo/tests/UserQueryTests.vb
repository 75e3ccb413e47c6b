Imports LorriNo

Public Class UserQueryTests
    <Fact>
    Public Sub CheckFormatedSearchCreatesOrUpdatesCategoryQueryAndSearch()
        Using c As New TestCompany()
            ' SBOapp is cleared so that the calls run with no UI application, as the configuration
            ' program does.
            SBOTools.SBOapp = Nothing
            UserMetadataTests.AddTableAndField(c)
            ' As the configuration program installs its dashboards: a query alone.
            Assert.Equal(0, SBOTools.CheckFormatedSearch("ESSAIS", "Tableau", "SELECT 1", Nothing, Nothing, "-1", Nothing, False))
            ' Without OverwriteQuery, a second call keeps the first query text, so "SELECT 1" is
            ' still stored.
            Assert.Equal(0, SBOTools.CheckFormatedSearch("ESSAIS", "Tableau", "SELECT 2"))
            Assert.Equal("SELECT 1", c.Scalar("SELECT ""QString"" FROM OUQR JOIN OQCN ON ""CategoryId""=""QCategory"" WHERE ""CatName""='ESSAIS' AND ""QName""='Tableau'"))
            ' With OverwriteQuery:=True the text is replaced, and the count of 1 shows the query
            ' was updated rather than added again.
            Assert.Equal(0, SBOTools.UI.UserQueries.CheckFormatedSearch("ESSAIS", "Tableau", "SELECT 3", OverwriteQuery:=True))
            Assert.Equal("SELECT 3", c.Scalar("SELECT ""QString"" FROM OUQR WHERE ""QName""='Tableau'"))
            Assert.Equal(1L, c.Scalar("SELECT COUNT(*) FROM OUQR"))

            ' The form, item, column and field given here are stored as they are in CSHS, together
            ' with ByField "N" and Refresh "Y".
            Assert.Equal(0, SBOTools.CheckFormatedSearch("ESSAIS", "Prix", "SELECT 4", "139", "38", "1", "14"))
            Assert.Equal("139|38|1|N|Y|14", c.Scalar("SELECT ""FormID""||'|'||""ItemID""||'|'||""ColID""||'|'||""ByField""||'|'||""Refresh""||'|'||""FieldID"" FROM CSHS JOIN OUQR ON ""IntrnalKey""=""QueryId"" WHERE ""QName""='Prix'"))
            ' Given a user table name and one of its fields, the search is assigned to form 11001,
            ' item 3, with the field as its column.
            Assert.Equal(0, SBOTools.CheckFormatedSearch("ESSAIS", "Ref", "SELECT 'A'", "@IXVINOR_TST", "U_Ref"))
            Assert.Equal("11001|3|U_Ref", c.Scalar("SELECT ""FormID""||'|'||""ItemID""||'|'||""ColID"" FROM CSHS JOIN OUQR ON ""IntrnalKey""=""QueryId"" WHERE ""QName""='Ref'"))
            Assert.Equal("Ref", SBOTools.UI.UserQueries.GetAssignedFormatedSearchName("11001", "3", "U_Ref"))
            ' With no column given, the assignment is found again from only the form and item.
            Assert.Equal(0, SBOTools.UI.UserQueries.AssignFormatedSearch("Tableau", "139", "40"))
            Assert.Equal("Tableau", SBOTools.UI.UserQueries.GetAssignedFormatedSearchName("139", "40"))
            ' A user table that does not exist makes the call throw a plain Exception.
            Assert.Throws(Of Exception)(Function() SBOTools.CheckFormatedSearch("ESSAIS", "Ref", "SELECT 'A'", "@IXVINOR_NONE", "U_Ref"))
        End Using
    End Sub
End Class

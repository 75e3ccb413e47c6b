Imports LorriNo

Public Class UserTableTests
    <Theory>
    <InlineData(SAPbobsCOM.BoDataServerTypes.dst_MSSQL2016)>
    <InlineData(SAPbobsCOM.BoDataServerTypes.dst_HANADB)>
    Public Sub InsertManagerInsertsItsRowsAfterTheHighestCode(pServerType As SAPbobsCOM.BoDataServerTypes)
        Using c As New TestCompany(pServerType:=pServerType)
            UserMetadataTests.AddTableAndField(c)
            ' The seed row has Code "7", Name "7" and U_Ref "A", so 7 is the highest code.
            c.Exec("INSERT INTO ""@IXVINOR_TST"" VALUES ('7', '7', 'A');")
            ' The table name is given in brackets here and bare further on; both forms reach the
            ' same table.
            Dim m As New SBOTools.DI.UserTables.InsertManager("[@IXVINOR_TST]")
            ' Pushed rows are held until Flush, so ReplaceInValues can still turn the first row's
            ' "'#'" into "'A'"; the two rows then take the codes after 7, giving 8 and 9.
            m.Push("""U_Ref""", "'#'")
            m.Push("""U_Ref""", "'B'")
            m.ReplaceInValues("#", "A")
            m.Flush()
            Assert.Equal("7A|8A|9B", c.Scalar("SELECT group_concat(""Code""||""U_Ref"", '|') FROM (SELECT * FROM ""@IXVINOR_TST"" ORDER BY ""Code"")"))
            ' A second Flush with nothing queued adds no row, so the count stays at 3.
            m.Flush()
            Assert.Equal(3L, c.Scalar("SELECT COUNT(*) FROM ""@IXVINOR_TST"""))
            ' A fixed code size pads the codes that follow with zeros.
            m = New SBOTools.DI.UserTables.InsertManager("@IXVINOR_TST", 4)
            m.Push("""U_Ref""", "'C'")
            m.Flush()
            ' After 9 comes 10, padded to four characters as "0010", and the Name column takes the
            ' same value as the code.
            Assert.Equal("0010", c.Scalar("SELECT ""Name"" FROM ""@IXVINOR_TST"" WHERE ""U_Ref"" = 'C'"))
        End Using
    End Sub

    <Fact>
    Public Sub UserFieldValidValuesAreListedAddedAndTheFieldRemoved()
        Using c As New TestCompany()
            UserMetadataTests.AddTableAndField(c)
            ' The hashtable maps each valid value to its description.
            Dim vv As Hashtable = SBOTools.DI.UserFields.GetValidValues("@IXVINOR_TST", "Ref")
            Assert.Equal("Bas", vv("B"))
            Assert.Equal(2, vv.Count)
            ' Adding a value tells the user in a message box.
            Assert.True(MetadataInstallerTests.Answering(Function() SBOTools.DI.UserFields.AddValidValue("@IXVINOR_TST", "Ref", "C", "Côté"), New List(Of String)))
            Assert.False(SBOTools.DI.UserFields.AddValidValue("@IXVINOR_TST", "Ref", "C", "Côté"))
            Assert.Equal("Côté", SBOTools.DI.UserFields.GetValidValues("@IXVINOR_TST", "Ref")("C"))
            Assert.True(SBOTools.ValidValueExists("IXVINOR_TST", "Ref", "A"))
            ' Remove takes the table with "@", while UDFExists takes it without.
            SBOTools.DI.UserFields.Remove("@IXVINOR_TST", "Ref")
            Assert.False(SBOTools.UDFExists("IXVINOR_TST", "Ref"))
        End Using
    End Sub
End Class

Public Class SmokeTests
    <Fact>
    Public Sub GetSelectReadsTheCompany()
        Using c As New TestCompany(pSql:="INSERT INTO OPLN (ListNum, ListName) VALUES (1, 'Base');")
            Assert.Equal("Base", LorriNo.SBOTools.GetSelect("SELECT TOP 1 ""ListName"" FROM OPLN"))
        End Using
    End Sub
End Class

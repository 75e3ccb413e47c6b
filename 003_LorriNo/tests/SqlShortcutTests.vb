Imports LorriNo

Public Class SqlShortcutTests
    <Fact>
    Public Sub GetSelectAndSQLExecReadAndWriteTheCompany()
        ' pSql is run after company.sql, so the price list row exists before SBOTools reads it.
        Using c As New TestCompany(pSql:="INSERT INTO OPLN (ListNum, ListName) VALUES (1, 'Base');")
            Assert.Equal("Base", SBOTools.GetSelect("SELECT TOP 1 ""ListName"" FROM OPLN"))
            SBOTools.SQLExec("UPDATE OPLN SET ""ListName""='Vente' WHERE ""ListNum""=1")
            Assert.Equal("Vente", SBOTools.GetSelectFromWhere("""ListName""", "OPLN", """ListNum""", "1"))
            ' A query that finds no row gives "" rather than Nothing, while a query on a missing
            ' table throws.
            Assert.Equal("", SBOTools.GetSelect("SELECT ""ListName"" FROM OPLN WHERE ""ListNum""=2"))
            Assert.ThrowsAny(Of Exception)(Function() SBOTools.GetSelect("SELECT 1 FROM TableAbsente"))
        End Using
    End Sub

    <Fact>
    Public Sub NumbersDatesAndSearchPatternsAreConverted()
        ' With "," as the decimal separator and "." as the thousands separator, "1.234,5" reads as
        ' 1234.5, and SBOStr writes it back as "1234,5" with no thousands separator.
        Using c As New TestCompany(pSql:="INSERT INTO OADM (""DecSep"", ""ThousSep"") VALUES (',', '.');")
            Assert.Equal(1234.5, SBOTools.SBOVal("1.234,5"))
            Assert.Equal("1234,5", SBOTools.SBOStr(1234.5))
            Assert.Equal(New Date(2024, 2, 29), SBOTools.DStr2Date("20240229"))
            Assert.Equal("20240229", SBOTools.Date2Str(New Date(2024, 2, 29)))
            ' 930 is read as hours and minutes, giving "9:30" with no leading zero on the hour.
            Assert.Equal("9:30", SBOTools.Int2StrTime(930))
            ' In both results "*" becomes "%", "_" and "%" are wrapped in brackets, a quote is
            ' doubled and a "%" closes the pattern.
            Assert.Equal("pri%x[_]1%", SBOTools.Recherche2SQL("pri*x_1", False, True))
            Assert.Equal("%l''a[%]%", SBOTools.Recherche2SQL("*l'a%", True, False))
        End Using
    End Sub
End Class

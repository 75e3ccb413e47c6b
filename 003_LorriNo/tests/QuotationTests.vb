Imports LorriNo

''' <summary>
''' Tests of copying, updating and duplicating quotations through SBOTools.
''' </summary>
Public Class QuotationTests
    <Fact>
    Public Sub QuotationIsCopiedForAnotherCustomerAndClosedOneIsDuplicated()
        ' Quotation 1 is closed, in series 3, with ship-to LIV, sales employee 5, U_Ref "old" and
        ' two lines.
        Using c As New TestCompany(pSql:="ALTER TABLE OQUT ADD COLUMN U_Ref NVARCHAR(20); ALTER TABLE OQUT ADD COLUMN SlpCode INTEGER;" &
                                         "INSERT INTO OQUT (DocEntry, DocNum, CardCode, Series, ShipToCode, DocStatus, U_Ref, SlpCode) VALUES (1, 10, 'C1', 3, 'LIV', 'C', 'old', 5);" &
                                         "INSERT INTO QUT1 (DocEntry, LineNum, ItemCode, Quantity, Price) VALUES (1, 0, 'A', 2, 5), (1, 1, 'B', 1, 7);")
            ' The copy for C2 gets DocNum "11", keeps series 3 and sets U_Ref to "new". Nothing
            ' follows "new" in the expected text, so its ship-to is null and its sales employee is
            ' null or 0.
            Assert.Equal("11", SBOTools.QuotationSuperUpdate_ByDocNum(10, "C2", False, False, pUDFname:="U_Ref", pUDFvalue:="new"))
            Assert.Equal("C2 3 new", c.Scalar("SELECT CardCode || ' ' || Series || ' ' || U_Ref || IFNULL(ShipToCode, '') || IFNULL(NULLIF(SlpCode, 0), '') FROM OQUT WHERE DocNum = 11"))
            ' Both lines are copied to the new document (DocEntry 2) with their quantities.
            Assert.Equal("A 2,B 1", c.Scalar("SELECT GROUP_CONCAT(ItemCode || ' ' || Quantity) FROM QUT1 WHERE DocEntry = 2"))

            ' The closed quotation is duplicated into series 4 as an open document for the same
            ' customer and ship-to, with its two lines.
            Dim dup As String = SBOTools.DuplicateClosedQuotations_ByDocEntry("1", 4)
            Assert.Equal("C1 4 O LIV", c.Scalar("SELECT CardCode || ' ' || Series || ' ' || DocStatus || ' ' || ShipToCode FROM OQUT WHERE DocEntry = " & dup))
            Assert.Equal(2L, c.Scalar("SELECT COUNT(*) FROM QUT1 WHERE DocEntry = " & dup))
        End Using
    End Sub

    <Fact>
    Public Sub QuotationOfTheSameCustomerIsUpdatedInPlace()
        Using c As New TestCompany(pSql:="ALTER TABLE OQUT ADD COLUMN U_Ref NVARCHAR(20); ALTER TABLE OQUT ADD COLUMN U_Ref2 NVARCHAR(20);" &
                                         "INSERT INTO OQUT (DocEntry, DocNum, CardCode, DocDate) VALUES (1, 10, 'C1', '2020-01-01');")
            ' For the same customer the quotation is updated in place and keeps DocEntry "1". Its
            ' date becomes today and both user fields are set, with no new row added.
            Assert.Equal("1", SBOTools.QuotationSuperUpdate_ByDocEntry("1", "C1", True, True, pUDFname:="U_Ref", pUDFvalue:="a", pInitDate:=True, pUDF2name:="U_Ref2", pUDF2value:="b"))
            Assert.Equal(Today.ToString("yyyy-MM-dd") & " a b", c.Scalar("SELECT substr(DocDate, 1, 10) || ' ' || U_Ref || ' ' || U_Ref2 FROM OQUT"))
            Assert.Equal(1L, c.Scalar("SELECT COUNT(*) FROM OQUT"))
        End Using
    End Sub
End Class

Imports LorriNo
Imports SAPbobsCOM

Public Class XmlHelperTests
    <Fact>
    Public Sub QuotationLoadedAsXmlIsChangedAndUpdatedAndANewOneIsAdded()
        Using c As New TestCompany(pSql:="ALTER TABLE OQUT ADD COLUMN U_Ref NVARCHAR(20); ALTER TABLE QUT1 ADD COLUMN U_IXVINOR_BDT_TYPE NVARCHAR(10); ALTER TABLE QUT1 ADD COLUMN U_Note NVARCHAR(20);" &
                                         "INSERT INTO OQUT (DocEntry, DocNum, CardCode, DocDate) VALUES (1, 1, 'C1', '2024-01-01');" &
                                         "INSERT INTO QUT1 (DocEntry, LineNum, ItemCode, Quantity, PriceBefDi) VALUES (1, 0, 'A', 1, 10);")
            ' The quotation is loaded by key, and its header, line, line sub-rows, special lines,
            ' expenses and extensions are changed; Update then writes each group to the tables
            ' checked below.
            Using d As New XMLHelper2_TEST.clsDocument(BoObjectTypes.oQuotations)
                Assert.True(d.GetByKey(1))
                d.DocDate = New Date(2024, 2, 3)
                d.UserFields.Fields("U_Ref").Value = "R1"
                d.Lines.SetCurrentLine(0)
                d.Lines.Quantity = 4
                d.Lines.UserFields.Fields("U_Note").Value = "n"
                d.Lines.BatchNumbers.BatchNumber = "L1"
                d.Lines.BatchNumbers.Quantity = "4"
                d.Lines.SerialNumbers.InternalSerialNumber = "S1"
                d.Lines.Expenses.SetCurrentLine(0)
                d.Lines.Expenses.ExpenseCode = 2
                d.SpecialLines.SetCurrentLine(0)
                d.SpecialLines.LineText = "Texte"
                d.Expenses.SetCurrentLine(0)
                d.Expenses.ExpenseCode = 1
                d.Expenses.LineTotal = 12
                d.TaxExtension.SetProp("CityS", "Lyon")
                d.AddressExtension.SetProp("BillToStreet", "1 rue B")
                ' Update gives 0 on success; otherwise the assertion message shows the company's
                ' last error.
                Assert.True(d.Update() = 0, c.Company.GetLastErrorDescription())
            End Using
            Assert.Equal("2024-02-03 R1", c.Scalar("SELECT DocDate || ' ' || U_Ref FROM OQUT"))
            Assert.Equal("4 n", c.Scalar("SELECT Quantity || ' ' || U_Note FROM QUT1"))
            ' The batch row is tied to the quotation by DocEntry as BaseEntry and to its line by
            ' LineNum 0 as BaseLinNum.
            Assert.Equal("L1 4 0", c.Scalar("SELECT BatchNum || ' ' || Quantity || ' ' || BaseLinNum FROM IBT1 WHERE BaseEntry = 1"))
            Assert.Equal("S1", c.Scalar("SELECT IntrSerial FROM SRI1 WHERE BaseEntry = 1"))
            ' Line expenses go to QUT2, special lines to QUT10 and header expenses to QUT3, each
            ' in its own table.
            Assert.Equal("2 Texte 1 12", c.Scalar("SELECT (SELECT ExpnsCode FROM QUT2) || ' ' || (SELECT LineText FROM QUT10) || ' ' || ExpnsCode || ' ' || LineTotal FROM QUT3"))
            ' The tax extension's CityS and the address extension's BillToStreet both land in one
            ' QUT12 row.
            Assert.Equal("Lyon 1 rue B", c.Scalar("SELECT CityS || ' ' || StreetB FROM QUT12"))

            ' A new document with a card code and one line is added, and it takes DocEntry 2 after
            ' the seeded quotation.
            Using n As New XMLHelper2_TEST.clsDocument(BoObjectTypes.oQuotations)
                n.CardCode = "C2"
                n.Lines.SetCurrentLine(0)
                n.Lines.ItemCode = "B"
                n.Lines.Quantity = 2
                Assert.Equal(0, n.Add())
            End Using
            Assert.Equal("C2 B 2", c.Scalar("SELECT CardCode || ' ' || ItemCode || ' ' || Quantity FROM OQUT JOIN QUT1 USING (DocEntry) WHERE DocEntry = 2"))
        End Using
    End Sub

    ''' <summary>
    ''' Rows walks every row through SetCurrentLine and joins one field's values with spaces; it
    ''' leaves the last row current, so callers reset the line before editing.
    ''' </summary>
    Private Shared Function Rows(pRows As XMLHelper2_TEST.clsObjectWithRows, pField As String) As String
        Dim s As String = ""
        For i As Integer = 0 To pRows.Count - 1
            pRows.SetCurrentLine(i)
            s &= pRows.GetProp(pField) & " "
        Next
        Return s.Trim
    End Function

    <Fact>
    Public Sub LinesMovedOrDeletedKeepTheCurrentRow()
        Using c As New TestCompany()
            Using d As New XMLHelper2_TEST.clsDocument(BoObjectTypes.oQuotations)
                d.Lines.SetCurrentLine(0)
                d.Lines.ItemCode = "A"
                For Each i As String In {"B", "C", "D"}
                    d.Lines.Add()
                    d.Lines.ItemCode = i
                Next
                d.Lines.SetCurrentLine(0)
                ' Moving row 0 of A B C D to index 2 takes out A, leaving B C D, and puts it back
                ' at index 2, giving B C A D.
                d.Lines.MoveCurrentLineToIndex(2)
                Assert.Equal("B C A D", Rows(d.Lines, "ItemCode"))
                d.Lines.SetCurrentLine(1)
                ' Deleting row 1 (C) leaves B A D with a row still current, so the Quantity set
                ' next lands on a line; Rows trims its result, so "5" shows that one line holds a
                ' quantity but not which.
                d.Lines.Delete()
                d.Lines.Quantity = 5
                Assert.Equal("B A D", Rows(d.Lines, "ItemCode"))
                Assert.Equal("5", Rows(d.Lines, "Quantity"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LinesRenumberedFromZeroKeepTheirSpecialLines()
        Using c As New TestCompany()
            Using d As New XMLHelper2_TEST.clsDocument(BoObjectTypes.oQuotations)
                d.Lines.SetCurrentLine(0)
                d.Lines.LineNum = 1
                d.Lines.Add()
                d.Lines.LineNum = 0
                d.Lines.Add()
                d.Lines.LineNum = 2
                d.SpecialLines.SetCurrentLine(0)
                d.SpecialLines.AfterLineNumber = 0
                d.SpecialLines.Add()
                d.SpecialLines.AfterLineNumber = -1
                d.RenumLignes()
                Assert.Equal("0 1 2", Rows(d.Lines, "LineNum"))
                Assert.Equal("1 -1", Rows(d.SpecialLines, "AfterLineNumber"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SharedBatchAndSerialRowsAreReachedFromTheLinesAndExtensionsLoseTheirLineNumbers()
        Using c As New TestCompany()
            Using d As New XMLHelper2_TEST.clsDocument(BoObjectTypes.oQuotations)
                d.Lines.SetCurrentLine(0)
                d.Lines.SerialNumbers.InternalSerialNumber = "S1"
                d.Lines.BatchNumbers.BatchNumber = "L1"
                ' GlobalBatchNumbers and GlobalSerialNumbers reach the same batch and serial rows
                ' that were set through the line.
                Assert.Equal("L1 S1", d.Lines.GlobalBatchNumbers.GetProp("BatchNumber") & " " & d.Lines.GlobalSerialNumbers.GetProp("InternalSerialNumber"))
                d.Lines.SerialNumbers.SetProp("U_A", "a", False, False)
                d.Lines.Add()
                d.Lines.SerialNumbers.InternalSerialNumber = "S2"
                d.Lines.SerialNumbers.SetProp("U_A", "a", False, False)
                ' One call on the serial numbers removes the "U_A" values set on the serial rows
                ' of both lines, as the document's text no longer holds any "U_".
                d.Lines.SerialNumbers.RemoveUserFields()
                Assert.DoesNotContain("U_", d.ToString())
                d.TaxExtension.SetProp("CityS", "Lyon")
                ' After RemoveAllLineNum, the value set as the tax extension's CityS reads back
                ' from the address extension as ShipToCity.
                d.TaxExtension.RemoveAllLineNum()
                Assert.Equal("Lyon", d.AddressExtension.GetProp("ShipToCity"))
            End Using
        End Using
    End Sub
End Class

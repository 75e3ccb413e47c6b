Imports LorriNo
Imports SAPbobsCOM

Public Class DocumentTests
    ''' <summary>
    ''' Builds an unsaved order for C1 from (item, quantity) pairs, each line priced 10; Lines.Add
    ''' is called only before the second and later pairs, since the first line already exists.
    ''' </summary>
    Private Shared Function Order(ParamArray pLines As Object()) As Documents
        Dim d As Documents = SBOTools.SBOcomp.GetBusinessObject(BoObjectTypes.oOrders)
        d.CardCode = "C1"
        For i As Integer = 0 To pLines.Length - 1 Step 2
            If i > 0 Then d.Lines.Add()
            d.Lines.ItemCode = pLines(i)
            d.Lines.Quantity = pLines(i + 1)
            d.Lines.UnitPrice = 10
        Next
        Return d
    End Function

    <Fact>
    Public Sub DocumentIsAddedThenUpdatedInItsOwnTransaction()
        Using c As New TestCompany()
            Dim d As Documents = Order("A", 2, "B", 3)
            ' SBOTools.DI.Documents.Add returns 0 and leaves no transaction open on the company.
            Assert.Equal(0, SBOTools.DI.Documents.Add(d))
            Assert.False(c.Company.InTransaction)
            Assert.Equal("A 2 10,B 3 10", c.Scalar("SELECT GROUP_CONCAT(ItemCode || ' ' || Quantity || ' ' || PriceBefDi) FROM RDR1 WHERE DocEntry = 1"))
            Assert.True(d.GetByKey(1))
            ' Index 1 selects B, the second line, so that only B's quantity changes.
            d.Lines.SetCurrentLine(1)
            d.Lines.Quantity = 4
            Assert.Equal(0, SBOTools.DI.Documents.Update(d))
            Assert.Equal(4L, c.Scalar("SELECT Quantity FROM RDR1 WHERE DocEntry = 1 AND ItemCode = 'B'"))
        End Using
    End Sub

    <Fact>
    Public Sub CorrectionDropsSavedLinesTheEnteredDocumentLacksAndTakesItsValues()
        Using c As New TestCompany()
            Dim saved As Documents = Order("A", 1, "X", 1, "B", 1)
            Assert.Equal(0, saved.Add())
            ' The entered order A 2, B 3 corrects the saved A 1, X 1, B 1. X is dropped and A and
            ' B take the entered quantities; the saved object changes only in memory until Update.
            Assert.True(SBOTools.DI.Documents.CorrigeDocFromSource(Order("A", 2, "B", 3), saved))
            Assert.Equal(0, saved.Update())
            Assert.Equal("A 2,B 3", c.Scalar("SELECT GROUP_CONCAT(ItemCode || ' ' || Quantity) FROM RDR1"))
        End Using
    End Sub

    <Fact>
    Public Sub CorrectionSkipsAnEnteredLineTheSavedDocumentLacksAndSpecialLinesBeyondItsOwn()
        Using c As New TestCompany()
            Dim saved As Documents = Order("A", 1, "X", 1, "B", 1)
            Assert.Equal(0, saved.Add())
            ' Z is missing from the saved order and is not added. The special line goes beyond
            ' those of the saved order, which has none, and is skipped.
            Dim entered As Documents = Order("A", 2, "Z", 1, "B", 3)
            entered.SpecialLines.Add()
            Assert.True(SBOTools.DI.Documents.CorrigeDocFromSource(entered, saved))
            Assert.Equal(0, saved.Update())
            Assert.Equal("A 2,B 3", c.Scalar("SELECT GROUP_CONCAT(ItemCode || ' ' || Quantity) FROM RDR1"))
        End Using
    End Sub

    <Fact>
    Public Sub FailedSaveLeavesNoTransactionOpenSoTheNextSaveIsKept()
        Using c As New TestCompany()
            ' Updating an order that was never added fails, and it must still leave no transaction
            ' open.
            Assert.NotEqual(0, SBOTools.DI.Documents.Update(Order("A", 1)))
            Assert.False(c.Company.InTransaction)
            Assert.Equal(0, SBOTools.DI.Documents.Add(Order("B", 1)))
            ' Disconnecting before reading means an open transaction would lose the B line;
            ' finding B shows the second save was committed.
            c.Company.Disconnect()
            Assert.Equal("B", c.Scalar("SELECT ItemCode FROM RDR1"))
        End Using
    End Sub
End Class

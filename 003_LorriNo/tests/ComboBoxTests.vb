Imports System.Reflection
Imports LorriNo
Imports SAPbouiCOM

Public Class ComboBoxTests
    <Fact>
    Public Sub ComboBoxIsFilledFromSqlInOneBatchOrValueByValue()
        Using c As New TestCompany(pSql:="INSERT INTO OPLN VALUES (1, 'Base'), (2, 'Promo & Co');" &
                                         "INSERT INTO CUFD (""TableID"", ""FieldID"", ""AliasID"") VALUES ('OITM', 0, 'Eco'), ('OITM', 1, 'Free');" &
                                         "INSERT INTO UFD1 VALUES ('OITM', 0, 0, 'Y', 'Oui'), ('OITM', 0, 1, 'N', 'Non');"), ui As New TestClient(c)
            c.Company.UseTrusted = True
            ' The batch loader keeps its ADO connection for the process: the one of an earlier test's company is dropped.
            GetType(SBOTools.UI.ComboBox).GetField("ADOcn", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
            ui.App.LoadBatchActions(FormItemTests.FormXml)
            Dim cb As ComboBox = ui.App.Forms.Item("F1").Items.Item("cb").Specific

            SBOTools.UI.ComboBox.LoadValidValuesByXML("F1", "cb", "SELECT ""ListNum"", ""ListName"" FROM OPLN")
            Assert.Equal({"1=Base", "2=Promo & Co"}, Values(cb))
            SBOTools.UI.ComboBox.LoadUDFValidValuesByInLine(cb, "OITM", "Eco", pAppend:=True)
            Assert.Equal({"1=Base", "2=Promo & Co", "Y=Oui", "N=Non"}, Values(cb))
            SBOTools.UI.ComboBox.LoadUDFValidValuesByXML("F1", "cb", "OITM", "Eco")
            Assert.Equal({"Y=Oui", "N=Non"}, Values(cb))
            ' A field without defined values: the join's one row holds no value; it loads as an empty value, as the value-by-value loader reads it.
            SBOTools.UI.ComboBox.LoadUDFValidValuesByXML("F1", "cb", "OITM", "Free")
            Assert.Equal({"="}, Values(cb))
            ' One column: the value is its own description.
            SBOTools.UI.ComboBox.LoadValidValuesByInLine(cb, "SELECT ""ListName"" FROM OPLN")
            Assert.Equal({"Base=Base", "Promo & Co=Promo & Co"}, Values(cb))
        End Using
    End Sub

    Private Shared Function Values(pCB As ComboBox) As String()
        Return Enumerable.Range(0, pCB.ValidValues.Count).Select(Function(i) pCB.ValidValues.Item(i).Value & "=" & pCB.ValidValues.Item(i).Description).ToArray()
    End Function
End Class

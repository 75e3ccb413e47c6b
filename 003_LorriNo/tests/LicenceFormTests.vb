Imports LorriNo
Imports SAPbouiCOM

Public Class LicenceFormTests
    <Fact>
    Public Sub TheLicenceFormsItemEventsGoToTheLicenceLibraryWhichRefusesTheKey()
        Using c As New TestCompany(), ui As New TestClient(c)
            ui.App.Forms.Add("IXVINOR_Licence")
            ui.App.Forms.Add("IXVINOR_Autre")
            Dim Press = Function(uid As String) ui.App.RaiseItemEvent(uid, New ItemEvent With {.ItemUID = "1", .EventType = BoEventTypes.et_ITEM_PRESSED, .BeforeAction = True})
            ' Validating the key on the licence form is refused before it acts; another form's button goes on.
            Assert.False(Press("IXVINOR_Licence"))
            Assert.True(Press("IXVINOR_Autre"))
        End Using
    End Sub
End Class

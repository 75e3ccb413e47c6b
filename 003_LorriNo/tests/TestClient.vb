''' <summary>
''' The in-memory client of the UI stand-in, started on a test company and joined by SBOTools.Connect as
''' the client joins an add-on. Dispose leaves it, so that no other test finds SBOTools on a client.
''' </summary>
Public Class TestClient
    Implements IDisposable

    Public ReadOnly App As SAPbouiCOM.Application

    Public Sub New(ByVal pCompany As TestCompany)
        App = SAPbouiCOM.Application.Start(pCompany.Company)
        If Not LorriNo.SBOTools.Connect() Then Throw New Exception(LorriNo.SBOTools.LastErrorString)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LorriNo.SBOTools.UI.Forms.htForms.Clear()
        LorriNo.SBOTools.SBOapp = Nothing
        LorriNo.SBOTools.SBOforms = Nothing
    End Sub
End Class

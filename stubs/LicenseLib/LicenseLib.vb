' Stand-in for the licence check library. The licence keys are not here, so this stand-in always refuses:
' CheckLicense returns a non-zero code and grants no option, Options stays "" unless a test's own call sets it,
' the licence window only states the refusal and takes no key, and the licence form's item event refuses the key given there.

Public Class LicenseLib
    Public Enum en_StorageType
        RegistryLocalMachine
    End Enum

    ''' <summary>Name of the product whose licence is asked for.</summary>
    Public Shared AppName As String = ""
    ''' <summary>Option codes granted by the licence: none here.</summary>
    Public Shared Options As String = ""

    ''' <summary>0 would mean a valid licence; the stand-in has none and returns 1.</summary>
    Public Shared Function CheckLicense(pStorage As en_StorageType) As Integer
        Return 1
    End Function

    ''' <summary>Shows a small window that states the refusal. It takes no key.</summary>
    Public Shared Sub ShowWindowsFrmLicense()
        Using f As New System.Windows.Forms.Form, l As New System.Windows.Forms.Label, b As New System.Windows.Forms.Button
            f.Text = "Licence " & AppName
            f.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            f.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            f.ClientSize = New System.Drawing.Size(360, 110)
            l.SetBounds(12, 12, 336, 50)
            l.Text = "Aucune licence n'est disponible pour " & AppName & " : la licence est refusée."
            b.SetBounds(273, 72, 75, 25)
            b.Text = "OK"
            b.DialogResult = System.Windows.Forms.DialogResult.OK
            f.Controls.Add(l)
            f.Controls.Add(b)
            f.AcceptButton = b
            f.ShowDialog()
        End Using
    End Sub

    ''' <summary>Item events of the client's licence form: its "1" button, which would validate the key entered, is
    ''' refused before it acts (BubbleEvent False), so the form stays open; nothing is granted.</summary>
    Public Shared Sub FrmLicense_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.BeforeAction AndAlso pVal.ItemUID = "1" AndAlso pVal.EventType = SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED Then BubbleEvent = False
    End Sub
End Class

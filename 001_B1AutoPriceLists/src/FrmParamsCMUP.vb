' Collects parameters in a dialog whose outcome the caller reads from DialogResult: Load resets it
' to None, only bOK sets OK, and any other close turns None into Cancel. Two checkboxes show or
' hide the inputs that depend on them. bOK asks for confirmation before it accepts a charge-rate
' setting without a forced rebuild.
Partial Public Class FrmParamsCMUP
    Inherits System.Windows.Forms.Form

    Private Sub chAllMag_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chAllMag.CheckedChanged
        lMag.Visible = Not chAllMag.Checked
        tMagasin.Visible = Not chAllMag.Checked
    End Sub

    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        ' The prompt appears only when the charge-rate option is visible and checked, a ZU field
        ' is entered and rebuild is not forced; answering No leaves the dialog open.
        If (Not chForceRebuild.Checked) AndAlso chInclTauxCharge.Visible AndAlso chInclTauxCharge.Checked AndAlso tZUDocCharge.Text <> "" Then
            If MsgBox("Attention. Vous devez regénérer les vue pour tenir compte de la ZU taux de charge définis. Continuer malgré tout ?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FrmParamsCMUP_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A close that set no result, such as the window's close button, is reported to the caller
        ' as Cancel.
        If Me.DialogResult = Windows.Forms.DialogResult.None Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub FrmParamsCMUP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub

    Private Sub chInclTauxCharge_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chInclTauxCharge.CheckedChanged
        labZUTauxCharge.Visible = chInclTauxCharge.Checked
        tZUDocCharge.Visible = chInclTauxCharge.Checked
    End Sub

    Private Sub bAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAbort.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class

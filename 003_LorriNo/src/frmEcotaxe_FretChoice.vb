''' <summary>
''' Choix du frais SAP (OEXD) associé aux règles standard DEEE ou SORECOP. ExpnsCode vaut 0 si l'utilisateur abandonne.
''' </summary>
Public Class frmEcotaxe_FretChoice
    Inherits System.Windows.Forms.Form

    Friend WithEvents cbFret As System.Windows.Forms.ComboBox
    Friend WithEvents bOK As System.Windows.Forms.Button
    Friend WithEvents bAnnuler As System.Windows.Forms.Button

    ''' <summary>
    ''' Stays 0 unless OK is clicked while an item is selected, so the caller can read 0 as abandon
    ''' after either button closes the dialog.
    ''' </summary>
    Public ExpnsCode As Integer = 0

    Public Sub New(ByVal pType As String)
        InitializeComponent()
        Me.Text = "Frais SAP pour la " & pType
        ' The pairs are copied into a list for binding, which makes Key, the SAP expense code, the
        ' selected value and Value the shown label.
        Me.cbFret.DataSource = New List(Of KeyValuePair(Of Integer, String))(clsEcotaxe.GetFretsSAPList(SBOTools.ADO.ADOcnSBO))
        Me.cbFret.DisplayMember = "Value"
        Me.cbFret.ValueMember = "Key"
    End Sub

    Private Sub InitializeComponent()
        Me.cbFret = New System.Windows.Forms.ComboBox
        Me.bOK = New System.Windows.Forms.Button
        Me.bAnnuler = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cbFret
        '
        Me.cbFret.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFret.Location = New System.Drawing.Point(12, 12)
        Me.cbFret.Size = New System.Drawing.Size(260, 21)
        '
        'bOK
        '
        Me.bOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bOK.Location = New System.Drawing.Point(116, 45)
        Me.bOK.Size = New System.Drawing.Size(75, 23)
        Me.bOK.Text = "OK"
        '
        'bAnnuler
        '
        Me.bAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bAnnuler.Location = New System.Drawing.Point(197, 45)
        Me.bAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.bAnnuler.Text = "Annuler"
        '
        'frmEcotaxe_FretChoice
        '
        Me.AcceptButton = Me.bOK
        Me.CancelButton = Me.bAnnuler
        Me.ClientSize = New System.Drawing.Size(284, 80)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cbFret, Me.bOK, Me.bAnnuler})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
    End Sub

    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        ' A DropDownList cannot take typed text, so SelectedValue is either a listed Key or
        ' Nothing when the list is empty.
        If Me.cbFret.SelectedValue IsNot Nothing Then ExpnsCode = CInt(Me.cbFret.SelectedValue)
    End Sub
End Class

''' <summary>
''' Zone de message non bloquante : s'affiche dès sa création et se ferme par OK.
''' </summary>
Public Class MessageBox
    Inherits System.Windows.Forms.Form

    Friend WithEvents lMessage As System.Windows.Forms.Label
    Friend WithEvents bOK As System.Windows.Forms.Button

    Public Sub New(ByVal pMessage As String, ByVal pTitre As String)
        InitializeComponent()
        Me.lMessage.Text = pMessage
        Me.Text = pTitre
        ' Show, not ShowDialog, returns at once, so SetMessageBox can discard the instance without
        ' waiting for OK.
        Me.Show()
    End Sub

    Private Sub InitializeComponent()
        Me.lMessage = New System.Windows.Forms.Label
        Me.bOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lMessage
        '
        Me.lMessage.Location = New System.Drawing.Point(12, 12)
        Me.lMessage.Size = New System.Drawing.Size(360, 100)
        '
        'bOK
        '
        Me.bOK.Location = New System.Drawing.Point(297, 120)
        Me.bOK.Size = New System.Drawing.Size(75, 23)
        Me.bOK.Text = "OK"
        '
        'MessageBox
        '
        Me.AcceptButton = Me.bOK
        Me.CancelButton = Me.bOK
        Me.ClientSize = New System.Drawing.Size(384, 155)
        Me.Controls.Add(Me.lMessage)
        Me.Controls.Add(Me.bOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        ' Close is needed here because bOK sets no DialogResult.
        Me.Close()
    End Sub
End Class

''' <summary>
''' Paramètres de la connexion de lecture (serveur, port, login, mot de passe). DialogResult.OK quand l'utilisateur valide.
''' </summary>
Public Class frmReadingParams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The form only lays these controls out and closes with its buttons' DialogResult; nothing
    ''' here fills or reads them, so their values pass through these Friend fields.
    ''' </summary>
    Friend WithEvents cReadingActive As System.Windows.Forms.CheckBox
    Friend WithEvents tSQLServer2 As System.Windows.Forms.TextBox
    Friend WithEvents tPort As System.Windows.Forms.TextBox
    Friend WithEvents tSQLLogin2 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Input is masked on screen only.
    ''' </summary>
    Friend WithEvents tSQLPassword2 As System.Windows.Forms.TextBox
    Friend WithEvents bOK As System.Windows.Forms.Button
    Friend WithEvents bAnnuler As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.cReadingActive = New System.Windows.Forms.CheckBox
        Me.tSQLServer2 = New System.Windows.Forms.TextBox
        Me.tPort = New System.Windows.Forms.TextBox
        Me.tSQLLogin2 = New System.Windows.Forms.TextBox
        Me.tSQLPassword2 = New System.Windows.Forms.TextBox
        Me.bOK = New System.Windows.Forms.Button
        Me.bAnnuler = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cReadingActive
        '
        Me.cReadingActive.Location = New System.Drawing.Point(12, 12)
        Me.cReadingActive.Size = New System.Drawing.Size(260, 17)
        Me.cReadingActive.Text = "Connexion de lecture active"
        '
        'tSQLServer2
        '
        Me.tSQLServer2.Location = New System.Drawing.Point(12, 38)
        Me.tSQLServer2.Size = New System.Drawing.Size(190, 20)
        '
        'tPort
        '
        Me.tPort.Location = New System.Drawing.Point(208, 38)
        Me.tPort.Size = New System.Drawing.Size(64, 20)
        '
        'tSQLLogin2
        '
        Me.tSQLLogin2.Location = New System.Drawing.Point(12, 64)
        Me.tSQLLogin2.Size = New System.Drawing.Size(260, 20)
        '
        'tSQLPassword2
        '
        Me.tSQLPassword2.Location = New System.Drawing.Point(12, 90)
        Me.tSQLPassword2.Size = New System.Drawing.Size(260, 20)
        Me.tSQLPassword2.UseSystemPasswordChar = True
        '
        'bOK
        '
        Me.bOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bOK.Location = New System.Drawing.Point(116, 122)
        Me.bOK.Size = New System.Drawing.Size(75, 23)
        Me.bOK.Text = "OK"
        '
        'bAnnuler
        '
        Me.bAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bAnnuler.Location = New System.Drawing.Point(197, 122)
        Me.bAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.bAnnuler.Text = "Annuler"
        '
        'frmReadingParams
        '
        Me.AcceptButton = Me.bOK
        Me.CancelButton = Me.bAnnuler
        Me.ClientSize = New System.Drawing.Size(284, 157)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cReadingActive, Me.tSQLServer2, Me.tPort, Me.tSQLLogin2, Me.tSQLPassword2, Me.bOK, Me.bAnnuler})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Connexion de lecture (serveur, port, login, mot de passe)"
        Me.ResumeLayout(False)
    End Sub
End Class

''' <summary>
''' Demande un login et un mot de passe (SQL par défaut). DialogResult.OK quand l'utilisateur valide.
''' </summary>
Public Class AskSqlCon
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Friend access lets ConnectSboAlt relabel these labels and read tSQLLogin and tSqlPass
    ''' directly, bypassing Login and Pass.
    ''' </summary>
    Friend WithEvents LabLog As System.Windows.Forms.Label
    Friend WithEvents LabPass As System.Windows.Forms.Label
    Friend WithEvents tSQLLogin As System.Windows.Forms.TextBox
    Friend WithEvents tSqlPass As System.Windows.Forms.TextBox
    Friend WithEvents bOK As System.Windows.Forms.Button
    Friend WithEvents bAnnuler As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Reads and writes the text box itself, so a value set before ShowDialog shows prefilled.
    ''' </summary>
    Public Property Login() As String
        Get
            Return tSQLLogin.Text
        End Get
        Set(ByVal value As String)
            tSQLLogin.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The password box masks its text, but Pass returns it in clear.
    ''' </summary>
    Public Property Pass() As String
        Get
            Return tSqlPass.Text
        End Get
        Set(ByVal value As String)
            tSqlPass.Text = value
        End Set
    End Property

    Private Sub InitializeComponent()
        Me.LabLog = New System.Windows.Forms.Label
        Me.LabPass = New System.Windows.Forms.Label
        Me.tSQLLogin = New System.Windows.Forms.TextBox
        Me.tSqlPass = New System.Windows.Forms.TextBox
        Me.bOK = New System.Windows.Forms.Button
        Me.bAnnuler = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LabLog
        '
        Me.LabLog.Location = New System.Drawing.Point(12, 15)
        Me.LabLog.Size = New System.Drawing.Size(110, 13)
        Me.LabLog.Text = "Login SQL"
        '
        'LabPass
        '
        Me.LabPass.Location = New System.Drawing.Point(12, 41)
        Me.LabPass.Size = New System.Drawing.Size(110, 13)
        Me.LabPass.Text = "Mot de passe SQL"
        '
        'tSQLLogin
        '
        Me.tSQLLogin.Location = New System.Drawing.Point(128, 12)
        Me.tSQLLogin.Size = New System.Drawing.Size(160, 20)
        '
        'tSqlPass
        '
        Me.tSqlPass.Location = New System.Drawing.Point(128, 38)
        Me.tSqlPass.Size = New System.Drawing.Size(160, 20)
        Me.tSqlPass.UseSystemPasswordChar = True
        '
        'bOK
        '
        Me.bOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bOK.Location = New System.Drawing.Point(132, 70)
        Me.bOK.Size = New System.Drawing.Size(75, 23)
        Me.bOK.Text = "OK"
        '
        'bAnnuler
        '
        Me.bAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bAnnuler.Location = New System.Drawing.Point(213, 70)
        Me.bAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.bAnnuler.Text = "Annuler"
        '
        'AskSqlCon
        '
        Me.AcceptButton = Me.bOK
        Me.CancelButton = Me.bAnnuler
        Me.ClientSize = New System.Drawing.Size(300, 105)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LabLog, Me.LabPass, Me.tSQLLogin, Me.tSqlPass, Me.bOK, Me.bAnnuler})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Connexion SQL"
        Me.ResumeLayout(False)
    End Sub
End Class

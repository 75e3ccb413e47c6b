''' <summary>
''' Liste les tables, champs et index à créer et demande confirmation. Result vaut Ok si l'utilisateur valide.
''' </summary>
Public Class frmConfirmeMetaData
    Inherits System.Windows.Forms.Form

    Friend WithEvents lvElts As System.Windows.Forms.ListView
    Friend WithEvents bOK As System.Windows.Forms.Button
    Friend WithEvents bAnnuler As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property Result() As MsgBoxResult
        Get
            ' Any close other than through bOK, such as Escape via CancelButton or the close box,
            ' leaves DialogResult not OK and so maps to Cancel.
            Return If(Me.DialogResult = System.Windows.Forms.DialogResult.OK, MsgBoxResult.Ok, MsgBoxResult.Cancel)
        End Get
    End Property

    Private Sub InitializeComponent()
        Me.lvElts = New System.Windows.Forms.ListView
        Me.bOK = New System.Windows.Forms.Button
        Me.bAnnuler = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lvElts
        '
        Me.lvElts.Columns.Add("Type", 80)
        Me.lvElts.Columns.Add("Elément", 300)
        Me.lvElts.Location = New System.Drawing.Point(12, 12)
        Me.lvElts.Size = New System.Drawing.Size(400, 250)
        Me.lvElts.View = System.Windows.Forms.View.Details
        '
        'bOK
        '
        Me.bOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bOK.Location = New System.Drawing.Point(256, 272)
        Me.bOK.Size = New System.Drawing.Size(75, 23)
        Me.bOK.Text = "Créer"
        '
        'bAnnuler
        '
        Me.bAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bAnnuler.Location = New System.Drawing.Point(337, 272)
        Me.bAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.bAnnuler.Text = "Annuler"
        '
        'frmConfirmeMetaData
        '
        Me.AcceptButton = Me.bOK
        Me.CancelButton = Me.bAnnuler
        Me.ClientSize = New System.Drawing.Size(424, 307)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lvElts, Me.bOK, Me.bAnnuler})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Modification de la structure de la base de données"
        Me.ResumeLayout(False)
    End Sub
End Class

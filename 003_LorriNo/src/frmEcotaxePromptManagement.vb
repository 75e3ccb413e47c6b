''' <summary>
''' Demande le mode de gestion de l'écotaxe à installer sur une base. ReturnValue vaut None si la fenêtre est fermée.
''' </summary>
Public Class frmEcotaxePromptManagement
    Inherits System.Windows.Forms.Form

    Friend WithEvents bUDO As System.Windows.Forms.Button
    Friend WithEvents bUDT As System.Windows.Forms.Button
    Friend WithEvents bAucune As System.Windows.Forms.Button

    ''' <summary>
    ''' The caller reads this after the form closes, and only bChoix_Click changes it.
    ''' </summary>
    Public ReturnValue As clsEcotaxe.en_EcotaxeManagement = clsEcotaxe.en_EcotaxeManagement.None

    Public Sub New(ByVal pDBName As String)
        InitializeComponent()
        Me.Text = "Gestion de l'écotaxe pour la base " & pDBName
    End Sub

    Private Sub InitializeComponent()
        Me.bUDO = New System.Windows.Forms.Button
        Me.bUDT = New System.Windows.Forms.Button
        Me.bAucune = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'bUDO
        '
        Me.bUDO.Location = New System.Drawing.Point(12, 12)
        Me.bUDO.Size = New System.Drawing.Size(300, 23)
        Me.bUDO.Tag = clsEcotaxe.en_EcotaxeManagement.Ecotaxe_UDO
        Me.bUDO.Text = "Ecotaxe (règles multiples)"
        '
        'bUDT
        '
        Me.bUDT.Location = New System.Drawing.Point(12, 41)
        Me.bUDT.Size = New System.Drawing.Size(300, 23)
        Me.bUDT.Tag = clsEcotaxe.en_EcotaxeManagement.DEEE_SORECOP_UDT
        Me.bUDT.Text = "DEEE / SORECOP (paramétrage standard)"
        '
        'bAucune
        '
        Me.bAucune.Location = New System.Drawing.Point(12, 70)
        Me.bAucune.Size = New System.Drawing.Size(300, 23)
        Me.bAucune.Tag = clsEcotaxe.en_EcotaxeManagement.None
        Me.bAucune.Text = "Aucune gestion de l'écotaxe"
        '
        'frmEcotaxePromptManagement
        '
        Me.ClientSize = New System.Drawing.Size(324, 105)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.bUDO, Me.bUDT, Me.bAucune})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
    End Sub

    Private Sub bChoix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bUDO.Click, bUDT.Click, bAucune.Click
        ' All three buttons share this handler, and each button's Tag holds its
        ' en_EcotaxeManagement value, which is stored before closing.
        ReturnValue = CType(sender, System.Windows.Forms.Button).Tag
        Me.Close()
    End Sub
End Class

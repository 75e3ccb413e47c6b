<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmParamsCMUP
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LOrder = New System.Windows.Forms.Label()
        Me.rbOrderBySysDate = New System.Windows.Forms.RadioButton()
        Me.rbOrderByDocOrder = New System.Windows.Forms.RadioButton()
        Me.rbOrderByDocDate = New System.Windows.Forms.RadioButton()
        Me.chInclFrets = New System.Windows.Forms.CheckBox()
        Me.chInclCtsAdd = New System.Windows.Forms.CheckBox()
        Me.lMag = New System.Windows.Forms.Label()
        Me.chAllMag = New System.Windows.Forms.CheckBox()
        Me.tMagasin = New System.Windows.Forms.TextBox()
        Me.bOK = New System.Windows.Forms.Button()
        Me.chInclTauxCharge = New System.Windows.Forms.CheckBox()
        Me.chInclExchDiff = New System.Windows.Forms.CheckBox()
        Me.labZUTauxCharge = New System.Windows.Forms.Label()
        Me.tZUDocCharge = New System.Windows.Forms.TextBox()
        Me.chForceRebuild = New System.Windows.Forms.CheckBox()
        Me.bAbort = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LOrder
        '
        Me.LOrder.AutoSize = True
        Me.LOrder.Location = New System.Drawing.Point(21, 58)
        Me.LOrder.Name = "LOrder"
        Me.LOrder.Size = New System.Drawing.Size(39, 13)
        Me.LOrder.TabIndex = 82
        Me.LOrder.Text = "Trier par"
        '
        'rbOrderBySysDate
        '
        Me.rbOrderBySysDate.AutoSize = True
        Me.rbOrderBySysDate.Location = New System.Drawing.Point(70, 35)
        Me.rbOrderBySysDate.Name = "rbOrderBySysDate"
        Me.rbOrderBySysDate.Size = New System.Drawing.Size(106, 17)
        Me.rbOrderBySysDate.TabIndex = 81
        Me.rbOrderBySysDate.Text = "Date système (Y = BySysDate)"
        Me.rbOrderBySysDate.UseVisualStyleBackColor = True
        '
        'rbOrderByDocOrder
        '
        Me.rbOrderByDocOrder.AutoSize = True
        Me.rbOrderByDocOrder.Location = New System.Drawing.Point(70, 58)
        Me.rbOrderByDocOrder.Name = "rbOrderByDocOrder"
        Me.rbOrderByDocOrder.Size = New System.Drawing.Size(143, 17)
        Me.rbOrderByDocOrder.TabIndex = 80
        Me.rbOrderByDocOrder.TabStop = True
        Me.rbOrderByDocOrder.Text = "Ordre des documents (D = ByDocOrder)"
        Me.rbOrderByDocOrder.UseVisualStyleBackColor = True
        '
        'rbOrderByDocDate
        '
        Me.rbOrderByDocDate.AutoSize = True
        Me.rbOrderByDocDate.Checked = True
        Me.rbOrderByDocDate.Location = New System.Drawing.Point(70, 81)
        Me.rbOrderByDocDate.Name = "rbOrderByDocDate"
        Me.rbOrderByDocDate.Size = New System.Drawing.Size(140, 17)
        Me.rbOrderByDocDate.TabIndex = 80
        Me.rbOrderByDocDate.TabStop = True
        Me.rbOrderByDocDate.Text = "Date comptable (N = ByDocDate)"
        Me.rbOrderByDocDate.UseVisualStyleBackColor = True
        '
        'chInclFrets
        '
        Me.chInclFrets.AutoSize = True
        Me.chInclFrets.Location = New System.Drawing.Point(21, 114)
        Me.chInclFrets.Name = "chInclFrets"
        Me.chInclFrets.Size = New System.Drawing.Size(97, 17)
        Me.chInclFrets.TabIndex = 1
        Me.chInclFrets.Text = "Inclure les frets"
        Me.chInclFrets.UseVisualStyleBackColor = True
        '
        'chInclCtsAdd
        '
        Me.chInclCtsAdd.AutoSize = True
        Me.chInclCtsAdd.Location = New System.Drawing.Point(21, 137)
        Me.chInclCtsAdd.Name = "chInclCtsAdd"
        Me.chInclCtsAdd.Size = New System.Drawing.Size(162, 17)
        Me.chInclCtsAdd.TabIndex = 2
        Me.chInclCtsAdd.Text = "Inclure les couts additionnels"
        Me.chInclCtsAdd.UseVisualStyleBackColor = True
        '
        'lMag
        '
        Me.lMag.AutoSize = True
        Me.lMag.Location = New System.Drawing.Point(150, 13)
        Me.lMag.Name = "lMag"
        Me.lMag.Size = New System.Drawing.Size(56, 13)
        Me.lMag.TabIndex = 3
        Me.lMag.Text = "Magasin : "
        Me.lMag.Visible = False
        '
        'chAllMag
        '
        Me.chAllMag.AutoSize = True
        Me.chAllMag.Checked = True
        Me.chAllMag.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chAllMag.Location = New System.Drawing.Point(21, 12)
        Me.chAllMag.Name = "chAllMag"
        Me.chAllMag.Size = New System.Drawing.Size(97, 17)
        Me.chAllMag.TabIndex = 4
        Me.chAllMag.Text = "Tous magasins"
        Me.chAllMag.UseVisualStyleBackColor = True
        '
        'tMagasin
        '
        Me.tMagasin.Location = New System.Drawing.Point(212, 10)
        Me.tMagasin.Name = "tMagasin"
        Me.tMagasin.Size = New System.Drawing.Size(100, 20)
        Me.tMagasin.TabIndex = 5
        Me.tMagasin.Visible = False
        '
        'bOK
        '
        Me.bOK.Location = New System.Drawing.Point(166, 267)
        Me.bOK.Name = "bOK"
        Me.bOK.Size = New System.Drawing.Size(90, 26)
        Me.bOK.TabIndex = 6
        Me.bOK.Text = "&OK"
        Me.bOK.UseVisualStyleBackColor = True
        '
        'chInclTauxCharge
        '
        Me.chInclTauxCharge.AutoSize = True
        Me.chInclTauxCharge.Location = New System.Drawing.Point(21, 160)
        Me.chInclTauxCharge.Name = "chInclTauxCharge"
        Me.chInclTauxCharge.Size = New System.Drawing.Size(153, 17)
        Me.chInclTauxCharge.TabIndex = 7
        Me.chInclTauxCharge.Text = "Inclure les taux de charges"
        Me.chInclTauxCharge.UseVisualStyleBackColor = True
        Me.chInclTauxCharge.Visible = False
        '
        'chInclExchDiff
        '
        Me.chInclExchDiff.AutoSize = True
        Me.chInclExchDiff.Location = New System.Drawing.Point(21, 209)
        Me.chInclExchDiff.Name = "chInclExchDiff"
        Me.chInclExchDiff.Size = New System.Drawing.Size(165, 17)
        Me.chInclExchDiff.TabIndex = 8
        Me.chInclExchDiff.Text = "Inclure les écarts de changes"
        Me.chInclExchDiff.UseVisualStyleBackColor = True
        Me.chInclExchDiff.Visible = False
        '
        'labZUTauxCharge
        '
        Me.labZUTauxCharge.AutoSize = True
        Me.labZUTauxCharge.Location = New System.Drawing.Point(43, 186)
        Me.labZUTauxCharge.Name = "labZUTauxCharge"
        Me.labZUTauxCharge.Size = New System.Drawing.Size(78, 13)
        Me.labZUTauxCharge.TabIndex = 9
        Me.labZUTauxCharge.Text = "ZU document :"
        Me.labZUTauxCharge.Visible = False
        '
        'tZUDocCharge
        '
        Me.tZUDocCharge.Location = New System.Drawing.Point(127, 183)
        Me.tZUDocCharge.Name = "tZUDocCharge"
        Me.tZUDocCharge.Size = New System.Drawing.Size(129, 20)
        Me.tZUDocCharge.TabIndex = 10
        Me.tZUDocCharge.Visible = False
        '
        'chForceRebuild
        '
        Me.chForceRebuild.AutoSize = True
        Me.chForceRebuild.Location = New System.Drawing.Point(21, 244)
        Me.chForceRebuild.Name = "chForceRebuild"
        Me.chForceRebuild.Size = New System.Drawing.Size(229, 17)
        Me.chForceRebuild.TabIndex = 11
        Me.chForceRebuild.Text = "Forcer la regéneration des procédures SQL"
        Me.chForceRebuild.UseVisualStyleBackColor = True
        '
        'bAbort
        '
        Me.bAbort.Location = New System.Drawing.Point(259, 267)
        Me.bAbort.Name = "bAbort"
        Me.bAbort.Size = New System.Drawing.Size(90, 26)
        Me.bAbort.TabIndex = 12
        Me.bAbort.Text = "&Annuler"
        Me.bAbort.UseVisualStyleBackColor = True
        '
        'FrmParamsCMUP
        '
        Me.AcceptButton = Me.bOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(361, 305)
        Me.Controls.Add(Me.bAbort)
        Me.Controls.Add(Me.chForceRebuild)
        Me.Controls.Add(Me.tZUDocCharge)
        Me.Controls.Add(Me.labZUTauxCharge)
        Me.Controls.Add(Me.chInclExchDiff)
        Me.Controls.Add(Me.chInclTauxCharge)
        Me.Controls.Add(Me.bOK)
        Me.Controls.Add(Me.tMagasin)
        Me.Controls.Add(Me.chAllMag)
        Me.Controls.Add(Me.lMag)
        Me.Controls.Add(Me.chInclCtsAdd)
        Me.Controls.Add(Me.chInclFrets)
        Me.Controls.Add(Me.rbOrderBySysDate)
        Me.Controls.Add(Me.rbOrderByDocOrder)
        Me.Controls.Add(Me.rbOrderByDocDate)
        Me.Controls.Add(Me.LOrder)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmParamsCMUP"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Paramétrage du calcul du CMUP "
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LOrder As System.Windows.Forms.Label
    Friend WithEvents rbOrderBySysDate As System.Windows.Forms.RadioButton
    Friend WithEvents rbOrderByDocOrder As System.Windows.Forms.RadioButton
    Friend WithEvents rbOrderByDocDate As System.Windows.Forms.RadioButton
    Friend WithEvents chInclFrets As System.Windows.Forms.CheckBox
    Friend WithEvents chInclCtsAdd As System.Windows.Forms.CheckBox
    Friend WithEvents lMag As System.Windows.Forms.Label
    Friend WithEvents chAllMag As System.Windows.Forms.CheckBox
    Friend WithEvents tMagasin As System.Windows.Forms.TextBox
    Friend WithEvents bOK As System.Windows.Forms.Button
    Friend WithEvents chInclTauxCharge As System.Windows.Forms.CheckBox
    Friend WithEvents chInclExchDiff As System.Windows.Forms.CheckBox
    Friend WithEvents labZUTauxCharge As System.Windows.Forms.Label
    Friend WithEvents tZUDocCharge As System.Windows.Forms.TextBox
    Friend WithEvents chForceRebuild As System.Windows.Forms.CheckBox
    Friend WithEvents bAbort As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMaster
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMaster))
        DataGridViewCellStyle1 = New System.Windows.Forms.DataGridViewCellStyle()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.tStatusText = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatutService = New System.Windows.Forms.PictureBox()
        Me.bArreter = New System.Windows.Forms.Button()
        Me.bDemarrer = New System.Windows.Forms.Button()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.tPriceSQLComplement = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.tPriceSQLSpecificZU = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.crPriceSQLSpecific = New System.Windows.Forms.RadioButton()
        Me.crPriceSQLStandard = New System.Windows.Forms.RadioButton()
        Me.cPackageList = New System.Windows.Forms.ComboBox()
        Me.bImportPackageSQL = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tPrecalcSQL = New System.Windows.Forms.TextBox()
        Me.chPrecalcSQL = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lPriceSQL = New System.Windows.Forms.DataGridView()
        Me.cSQLPriceList = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.tSQLExpression = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chUpdateSQL = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.tPrecalcZU = New System.Windows.Forms.TextBox()
        Me.chPrecalcZU = New System.Windows.Forms.CheckBox()
        Me.lPriceZU = New System.Windows.Forms.DataGridView()
        Me.cZUPriceList = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cZu = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cZuCurrency = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.chUpdateZU = New System.Windows.Forms.CheckBox()
        Me.bExecListe = New System.Windows.Forms.Button()
        Me.bPlanifPriceList = New System.Windows.Forms.Button()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.cPackageList_Lot = New System.Windows.Forms.ComboBox()
        Me.bImportPackageLots = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.bExecZULots = New System.Windows.Forms.Button()
        Me.bPlanifZuLots = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.tPrecalcLots = New System.Windows.Forms.TextBox()
        Me.chPrecalcLots = New System.Windows.Forms.CheckBox()
        Me.lPriceLots = New System.Windows.Forms.DataGridView()
        Me.cLotsZU = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.tLotsExpression = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chUpdateLots = New System.Windows.Forms.CheckBox()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.pQuery = New System.Windows.Forms.Panel()
        Me.tPrecalcul = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.tQuery = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.crRequete = New System.Windows.Forms.RadioButton()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.pListe = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.cBasePriceLotsFromZU = New System.Windows.Forms.ComboBox()
        Me.cBasePriceListDoc = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.chUpdateBasePriceDocsFromLots = New System.Windows.Forms.CheckBox()
        Me.crListe = New System.Windows.Forms.RadioButton()
        Me.bExecDocs = New System.Windows.Forms.Button()
        Me.bPlanifDocs = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chAvoir = New System.Windows.Forms.CheckBox()
        Me.chBL = New System.Windows.Forms.CheckBox()
        Me.chCommandes = New System.Windows.Forms.CheckBox()
        Me.chFactures = New System.Windows.Forms.CheckBox()
        Me.chRetours = New System.Windows.Forms.CheckBox()
        Me.chDevis = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.tFiltreDoc = New System.Windows.Forms.TextBox()
        Me.chUpdateBasePriceDocs = New System.Windows.Forms.CheckBox()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.gbBoM_SalesPrices = New System.Windows.Forms.GroupBox()
        Me.chUpdateBasePriceNomVte = New System.Windows.Forms.CheckBox()
        Me.cBasePriceListNomVte = New System.Windows.Forms.ComboBox()
        Me.chBasePriceNomVteConvertDPA = New System.Windows.Forms.CheckBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.cPriceListNomVte = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.gbBoM_ProductionPrices = New System.Windows.Forms.GroupBox()
        Me.chUpdateBasePriceNom = New System.Windows.Forms.CheckBox()
        Me.cBasePriceListNom = New System.Windows.Forms.ComboBox()
        Me.chBasePriceNomConvertDPA = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cPriceListNom = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.gbBoM_IngredientsPrices = New System.Windows.Forms.GroupBox()
        Me.chUpdateCompProd = New System.Windows.Forms.CheckBox()
        Me.gbBoM_IngredientsPrices_Disassembly = New System.Windows.Forms.GroupBox()
        Me.cBasePriceListNomDisassembly = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.cTypeVentilationNomDisassembly = New System.Windows.Forms.ComboBox()
        Me.chUpdateCompPrice = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.chUpdateCompModel = New System.Windows.Forms.CheckBox()
        Me.chUpdateCompAss = New System.Windows.Forms.CheckBox()
        Me.chUpdateCompVentes = New System.Windows.Forms.CheckBox()
        Me.gbBoM_IngredientsPrices_Production = New System.Windows.Forms.GroupBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.cUpdateCompProd_CalculationMethod = New System.Windows.Forms.ComboBox()
        Me.bExecNom = New System.Windows.Forms.Button()
        Me.bPlanifNom = New System.Windows.Forms.Button()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.pSalesDocUnitPriceRequete = New System.Windows.Forms.Panel()
        Me.tSalesDocUnitPriceRequete = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.pSalesDocUnitPriceList = New System.Windows.Forms.Panel()
        Me.cUnitPriceListSalesDoc = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.crSalesDocUnitPriceRequete = New System.Windows.Forms.RadioButton()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.crSalesDocUnitPriceList = New System.Windows.Forms.RadioButton()
        Me.chCommandeUnitPrice = New System.Windows.Forms.CheckBox()
        Me.chDevisUnitPrice = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tFiltreSalesDocUnitPrice = New System.Windows.Forms.TextBox()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.pPurDocUnitPriceRequete = New System.Windows.Forms.Panel()
        Me.tPurDocUnitPriceRequete = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.pPurDocUnitPriceList = New System.Windows.Forms.Panel()
        Me.cUnitPriceListPurDoc = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.crPurDocUnitPriceRequete = New System.Windows.Forms.RadioButton()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.crPurDocUnitPriceList = New System.Windows.Forms.RadioButton()
        Me.chCommandeFUnitPrice = New System.Windows.Forms.CheckBox()
        Me.chAOUnitPrice = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tFiltrePurDocUnitPrice = New System.Windows.Forms.TextBox()
        Me.bExecUnitPrice = New System.Windows.Forms.Button()
        Me.bPlanifUnitPrice = New System.Windows.Forms.Button()
        Me.chUpdateUnitPriceDocs = New System.Windows.Forms.CheckBox()
        Me.bDelete = New System.Windows.Forms.Button()
        Me.bSaveSoc = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cSociete = New System.Windows.Forms.ComboBox()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.toolsTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.bNewInstance = New System.Windows.Forms.Button()
        Me.bDefineStandard = New System.Windows.Forms.Button()
        Me.cInstance = New System.Windows.Forms.ComboBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FichierToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ParamètresGénérauxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LicenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuitterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AProposToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.lInfoLecture = New System.Windows.Forms.Label()
        Me.chUseBasePriceListDoc2 = New System.Windows.Forms.CheckBox()
        Me.cBasePriceListDoc2 = New System.Windows.Forms.ComboBox()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.StatutService, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.lPriceSQL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.lPriceZU, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage7.SuspendLayout()
        CType(Me.lPriceLots, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.pQuery.SuspendLayout()
        Me.pListe.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.gbBoM_SalesPrices.SuspendLayout()
        Me.gbBoM_ProductionPrices.SuspendLayout()
        Me.gbBoM_IngredientsPrices.SuspendLayout()
        Me.gbBoM_IngredientsPrices_Disassembly.SuspendLayout()
        Me.gbBoM_IngredientsPrices_Production.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabControl3.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.pSalesDocUnitPriceRequete.SuspendLayout()
        Me.pSalesDocUnitPriceList.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.pPurDocUnitPriceRequete.SuspendLayout()
        Me.pPurDocUnitPriceList.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProgressBar, Me.tStatusText})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 607)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1025, 22)
        Me.StatusStrip1.TabIndex = 47
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ProgressBar
        '
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(100, 16)
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar.Visible = False
        '
        'tStatusText
        '
        Me.tStatusText.Name = "tStatusText"
        Me.tStatusText.Size = New System.Drawing.Size(0, 17)
        '
        'StatutService
        '
        Me.StatutService.Image = CType(resources.GetObject("StatutService.Image"), System.Drawing.Image)
        Me.StatutService.Location = New System.Drawing.Point(60, 32)
        Me.StatutService.Name = "StatutService"
        Me.StatutService.Size = New System.Drawing.Size(32, 32)
        Me.StatutService.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.StatutService.TabIndex = 45
        Me.StatutService.TabStop = False
        '
        'bArreter
        '
        Me.bArreter.Location = New System.Drawing.Point(19, 111)
        Me.bArreter.Name = "bArreter"
        Me.bArreter.Size = New System.Drawing.Size(114, 22)
        Me.bArreter.TabIndex = 44
        Me.bArreter.Text = "&Arrêter"
        Me.bArreter.UseVisualStyleBackColor = True
        '
        'bDemarrer
        '
        Me.bDemarrer.Location = New System.Drawing.Point(19, 87)
        Me.bDemarrer.Name = "bDemarrer"
        Me.bDemarrer.Size = New System.Drawing.Size(114, 22)
        Me.bDemarrer.TabIndex = 43
        Me.bDemarrer.Text = "&Démarrer"
        Me.bDemarrer.UseVisualStyleBackColor = True
        '
        'TabControl2
        '
        Me.TabControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl2.Controls.Add(Me.TabPage4)
        Me.TabControl2.Controls.Add(Me.TabPage7)
        Me.TabControl2.Controls.Add(Me.TabPage5)
        Me.TabControl2.Controls.Add(Me.TabPage6)
        Me.TabControl2.Controls.Add(Me.TabPage1)
        Me.TabControl2.Location = New System.Drawing.Point(19, 56)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(740, 446)
        Me.TabControl2.TabIndex = 51
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.TabControl1)
        Me.TabPage4.Controls.Add(Me.bExecListe)
        Me.TabPage4.Controls.Add(Me.bPlanifPriceList)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(732, 420)
        Me.TabPage4.TabIndex = 0
        Me.TabPage4.Text = "Listes de prix"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(9, 6)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(741, 377)
        Me.TabControl1.TabIndex = 58
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.tPriceSQLComplement)
        Me.TabPage2.Controls.Add(Me.Label35)
        Me.TabPage2.Controls.Add(Me.tPriceSQLSpecificZU)
        Me.TabPage2.Controls.Add(Me.Label34)
        Me.TabPage2.Controls.Add(Me.crPriceSQLSpecific)
        Me.TabPage2.Controls.Add(Me.crPriceSQLStandard)
        Me.TabPage2.Controls.Add(Me.cPackageList)
        Me.TabPage2.Controls.Add(Me.bImportPackageSQL)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.tPrecalcSQL)
        Me.TabPage2.Controls.Add(Me.chPrecalcSQL)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.lPriceSQL)
        Me.TabPage2.Controls.Add(Me.chUpdateSQL)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(733, 351)
        Me.TabPage2.TabIndex = 0
        Me.TabPage2.Text = "Depuis une requête SQL"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'tPriceSQLComplement
        '
        Me.tPriceSQLComplement.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tPriceSQLComplement.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.tPriceSQLComplement.Location = New System.Drawing.Point(202, 82)
        Me.tPriceSQLComplement.Name = "tPriceSQLComplement"
        Me.tPriceSQLComplement.Size = New System.Drawing.Size(515, 20)
        Me.tPriceSQLComplement.TabIndex = 72
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(62, 85)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(134, 13)
        Me.Label35.TabIndex = 71
        Me.Label35.Text = "Complément de sélection : "
        '
        'tPriceSQLSpecificZU
        '
        Me.tPriceSQLSpecificZU.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tPriceSQLSpecificZU.Enabled = False
        Me.tPriceSQLSpecificZU.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.tPriceSQLSpecificZU.Location = New System.Drawing.Point(468, 59)
        Me.tPriceSQLSpecificZU.Name = "tPriceSQLSpecificZU"
        Me.tPriceSQLSpecificZU.Size = New System.Drawing.Size(249, 20)
        Me.tPriceSQLSpecificZU.TabIndex = 70
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(17, 43)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(186, 13)
        Me.Label34.TabIndex = 69
        Me.Label34.Text = "Sélection des articles à mettre à jour : "
        '
        'crPriceSQLSpecific
        '
        Me.crPriceSQLSpecific.AutoSize = True
        Me.crPriceSQLSpecific.Location = New System.Drawing.Point(360, 60)
        Me.crPriceSQLSpecific.Name = "crPriceSQLSpecific"
        Me.crPriceSQLSpecific.Size = New System.Drawing.Size(103, 17)
        Me.crPriceSQLSpecific.TabIndex = 68
        Me.crPriceSQLSpecific.Text = "Zone Spécifique"
        Me.crPriceSQLSpecific.UseVisualStyleBackColor = True
        '
        'crPriceSQLStandard
        '
        Me.crPriceSQLStandard.AutoSize = True
        Me.crPriceSQLStandard.Checked = True
        Me.crPriceSQLStandard.Location = New System.Drawing.Point(47, 60)
        Me.crPriceSQLStandard.Name = "crPriceSQLStandard"
        Me.crPriceSQLStandard.Size = New System.Drawing.Size(275, 17)
        Me.crPriceSQLStandard.TabIndex = 67
        Me.crPriceSQLStandard.TabStop = True
        Me.crPriceSQLStandard.Text = "Standard (ZU OITM.U_IXVINOR_B1APL_TOUPD = 'Y')"
        Me.crPriceSQLStandard.UseVisualStyleBackColor = True
        '
        'cPackageList
        '
        Me.cPackageList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cPackageList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cPackageList.Enabled = False
        Me.cPackageList.FormattingEnabled = True
        Me.cPackageList.Location = New System.Drawing.Point(386, 32)
        Me.cPackageList.Name = "cPackageList"
        Me.cPackageList.Size = New System.Drawing.Size(290, 21)
        Me.cPackageList.TabIndex = 66
        '
        'bImportPackageSQL
        '
        Me.bImportPackageSQL.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bImportPackageSQL.Enabled = False
        Me.bImportPackageSQL.Location = New System.Drawing.Point(682, 30)
        Me.bImportPackageSQL.Name = "bImportPackageSQL"
        Me.bImportPackageSQL.Size = New System.Drawing.Size(35, 23)
        Me.bImportPackageSQL.TabIndex = 65
        Me.bImportPackageSQL.Text = "Ok"
        Me.bImportPackageSQL.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(326, 35)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(54, 13)
        Me.Label9.TabIndex = 64
        Me.Label9.Text = "Importer : "
        '
        'tPrecalcSQL
        '
        Me.tPrecalcSQL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tPrecalcSQL.Enabled = False
        Me.tPrecalcSQL.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.tPrecalcSQL.Location = New System.Drawing.Point(253, 115)
        Me.tPrecalcSQL.Name = "tPrecalcSQL"
        Me.tPrecalcSQL.Size = New System.Drawing.Size(464, 20)
        Me.tPrecalcSQL.TabIndex = 63
        '
        'chPrecalcSQL
        '
        Me.chPrecalcSQL.AutoSize = True
        Me.chPrecalcSQL.Enabled = False
        Me.chPrecalcSQL.Location = New System.Drawing.Point(20, 117)
        Me.chPrecalcSQL.Name = "chPrecalcSQL"
        Me.chPrecalcSQL.Size = New System.Drawing.Size(227, 17)
        Me.chPrecalcSQL.TabIndex = 62
        Me.chPrecalcSQL.Text = "Exécuter une requête avant le traitement : "
        Me.chPrecalcSQL.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(20, 316)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(697, 26)
        Me.Label4.TabIndex = 61
        Me.Label4.Text = "La requete SQL doit renvoyer les champs 'prix' et 'devise'. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Utiliser l'alias $[ItemC" & _
    "ode] dans la requete SQL pour filtrer sur le code article. "
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lPriceSQL
        '
        Me.lPriceSQL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lPriceSQL.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.lPriceSQL.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cSQLPriceList, Me.tSQLExpression})
        Me.lPriceSQL.Enabled = False
        Me.lPriceSQL.Location = New System.Drawing.Point(20, 141)
        Me.lPriceSQL.Name = "lPriceSQL"
        Me.lPriceSQL.Size = New System.Drawing.Size(697, 172)
        Me.lPriceSQL.TabIndex = 60
        '
        'cSQLPriceList
        '
        Me.cSQLPriceList.HeaderText = "Liste de prix"
        Me.cSQLPriceList.Name = "cSQLPriceList"
        Me.cSQLPriceList.Width = 150
        '
        'tSQLExpression
        '
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.tSQLExpression.DefaultCellStyle = DataGridViewCellStyle1
        Me.tSQLExpression.HeaderText = "Requête SQL"
        Me.tSQLExpression.Name = "tSQLExpression"
        Me.tSQLExpression.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.tSQLExpression.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.tSQLExpression.Width = 400
        '
        'chUpdateSQL
        '
        Me.chUpdateSQL.AccessibleDescription = ""
        Me.chUpdateSQL.AccessibleName = ""
        Me.chUpdateSQL.AutoSize = True
        Me.chUpdateSQL.Location = New System.Drawing.Point(9, 6)
        Me.chUpdateSQL.Name = "chUpdateSQL"
        Me.chUpdateSQL.Size = New System.Drawing.Size(47, 17)
        Me.chUpdateSQL.TabIndex = 51
        Me.chUpdateSQL.Text = "Actif"
        Me.toolsTip.SetToolTip(Me.chUpdateSQL, "La mise à jour par requête SQL met à jour les articles identifiés par la ZU 'Prix " & _
        "à mettre à jour' (Oui/Non)")
        Me.chUpdateSQL.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.tPrecalcZU)
        Me.TabPage3.Controls.Add(Me.chPrecalcZU)
        Me.TabPage3.Controls.Add(Me.lPriceZU)
        Me.TabPage3.Controls.Add(Me.chUpdateZU)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(733, 351)
        Me.TabPage3.TabIndex = 1
        Me.TabPage3.Text = "Depuis une zone utilisateur"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'tPrecalcZU
        '
        Me.tPrecalcZU.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tPrecalcZU.Enabled = False
        Me.tPrecalcZU.Location = New System.Drawing.Point(253, 27)
        Me.tPrecalcZU.Name = "tPrecalcZU"
        Me.tPrecalcZU.Size = New System.Drawing.Size(453, 20)
        Me.tPrecalcZU.TabIndex = 54
        '
        'chPrecalcZU
        '
        Me.chPrecalcZU.AutoSize = True
        Me.chPrecalcZU.Enabled = False
        Me.chPrecalcZU.Location = New System.Drawing.Point(20, 29)
        Me.chPrecalcZU.Name = "chPrecalcZU"
        Me.chPrecalcZU.Size = New System.Drawing.Size(227, 17)
        Me.chPrecalcZU.TabIndex = 53
        Me.chPrecalcZU.Text = "Exécuter une requête avant le traitement : "
        Me.chPrecalcZU.UseVisualStyleBackColor = True
        '
        'lPriceZU
        '
        Me.lPriceZU.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lPriceZU.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.lPriceZU.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cZUPriceList, Me.cZu, Me.cZuCurrency})
        Me.lPriceZU.Enabled = False
        Me.lPriceZU.Location = New System.Drawing.Point(20, 53)
        Me.lPriceZU.Name = "lPriceZU"
        Me.lPriceZU.Size = New System.Drawing.Size(686, 260)
        Me.lPriceZU.TabIndex = 50
        '
        'cZUPriceList
        '
        Me.cZUPriceList.HeaderText = "Liste de prix"
        Me.cZUPriceList.Name = "cZUPriceList"
        Me.cZUPriceList.Width = 150
        '
        'cZu
        '
        Me.cZu.HeaderText = "ZU Article"
        Me.cZu.Name = "cZu"
        Me.cZu.Width = 150
        '
        'cZuCurrency
        '
        Me.cZuCurrency.HeaderText = "Devise du Prix"
        Me.cZuCurrency.Name = "cZuCurrency"
        '
        'chUpdateZU
        '
        Me.chUpdateZU.AutoSize = True
        Me.chUpdateZU.Location = New System.Drawing.Point(9, 6)
        Me.chUpdateZU.Name = "chUpdateZU"
        Me.chUpdateZU.Size = New System.Drawing.Size(47, 17)
        Me.chUpdateZU.TabIndex = 52
        Me.chUpdateZU.Text = "Actif"
        Me.toolsTip.SetToolTip(Me.chUpdateZU, "La mise à jour depuis une ZU met à jour les articles dont le contenu de la ZU def" & _
        "inie est différent de la liste de prix associée")
        Me.chUpdateZU.UseVisualStyleBackColor = True
        '
        'bExecListe
        '
        Me.bExecListe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bExecListe.Location = New System.Drawing.Point(559, 389)
        Me.bExecListe.Name = "bExecListe"
        Me.bExecListe.Size = New System.Drawing.Size(175, 25)
        Me.bExecListe.TabIndex = 49
        Me.bExecListe.Text = "Forcer l'exécution"
        Me.bExecListe.UseVisualStyleBackColor = True
        '
        'bPlanifPriceList
        '
        Me.bPlanifPriceList.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bPlanifPriceList.Location = New System.Drawing.Point(20, 389)
        Me.bPlanifPriceList.Name = "bPlanifPriceList"
        Me.bPlanifPriceList.Size = New System.Drawing.Size(166, 25)
        Me.bPlanifPriceList.TabIndex = 57
        Me.bPlanifPriceList.Text = "Planification ..."
        Me.bPlanifPriceList.UseVisualStyleBackColor = True
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.cPackageList_Lot)
        Me.TabPage7.Controls.Add(Me.bImportPackageLots)
        Me.TabPage7.Controls.Add(Me.Label12)
        Me.TabPage7.Controls.Add(Me.bExecZULots)
        Me.TabPage7.Controls.Add(Me.bPlanifZuLots)
        Me.TabPage7.Controls.Add(Me.Label10)
        Me.TabPage7.Controls.Add(Me.tPrecalcLots)
        Me.TabPage7.Controls.Add(Me.chPrecalcLots)
        Me.TabPage7.Controls.Add(Me.lPriceLots)
        Me.TabPage7.Controls.Add(Me.chUpdateLots)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(732, 420)
        Me.TabPage7.TabIndex = 4
        Me.TabPage7.Text = "N° Lots/Serie"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'cPackageList_Lot
        '
        Me.cPackageList_Lot.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cPackageList_Lot.Enabled = False
        Me.cPackageList_Lot.FormattingEnabled = True
        Me.cPackageList_Lot.Location = New System.Drawing.Point(117, 32)
        Me.cPackageList_Lot.Name = "cPackageList_Lot"
        Me.cPackageList_Lot.Size = New System.Drawing.Size(544, 21)
        Me.cPackageList_Lot.TabIndex = 69
        '
        'bImportPackageLots
        '
        Me.bImportPackageLots.Enabled = False
        Me.bImportPackageLots.Location = New System.Drawing.Point(691, 30)
        Me.bImportPackageLots.Name = "bImportPackageLots"
        Me.bImportPackageLots.Size = New System.Drawing.Size(35, 23)
        Me.bImportPackageLots.TabIndex = 68
        Me.bImportPackageLots.Text = "Ok"
        Me.bImportPackageLots.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(57, 35)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(54, 13)
        Me.Label12.TabIndex = 67
        Me.Label12.Text = "Importer : "
        '
        'bExecZULots
        '
        Me.bExecZULots.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bExecZULots.Location = New System.Drawing.Point(546, 389)
        Me.bExecZULots.Name = "bExecZULots"
        Me.bExecZULots.Size = New System.Drawing.Size(175, 25)
        Me.bExecZULots.TabIndex = 63
        Me.bExecZULots.Text = "Forcer l'exécution"
        Me.bExecZULots.UseVisualStyleBackColor = True
        '
        'bPlanifZuLots
        '
        Me.bPlanifZuLots.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bPlanifZuLots.Location = New System.Drawing.Point(18, 389)
        Me.bPlanifZuLots.Name = "bPlanifZuLots"
        Me.bPlanifZuLots.Size = New System.Drawing.Size(166, 25)
        Me.bPlanifZuLots.TabIndex = 64
        Me.bPlanifZuLots.Text = "Planification ..."
        Me.bPlanifZuLots.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(114, 346)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(493, 39)
        Me.Label10.TabIndex = 62
        Me.Label10.Text = "La requete SQL doit renvoyer le champs 'prix'." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Utiliser l'alias $[ItemCode" & _
    "] et $[SysNumber],$[DistNumber],$[MnfSerial] ou $[LotNumber] " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "dans" & _
    " la requete SQL pour filtrer sur le numéro de lot/série. "
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tPrecalcLots
        '
        Me.tPrecalcLots.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tPrecalcLots.Enabled = False
        Me.tPrecalcLots.Location = New System.Drawing.Point(270, 59)
        Me.tPrecalcLots.Name = "tPrecalcLots"
        Me.tPrecalcLots.Size = New System.Drawing.Size(442, 20)
        Me.tPrecalcLots.TabIndex = 57
        '
        'chPrecalcLots
        '
        Me.chPrecalcLots.AutoSize = True
        Me.chPrecalcLots.Enabled = False
        Me.chPrecalcLots.Location = New System.Drawing.Point(37, 61)
        Me.chPrecalcLots.Name = "chPrecalcLots"
        Me.chPrecalcLots.Size = New System.Drawing.Size(227, 17)
        Me.chPrecalcLots.TabIndex = 56
        Me.chPrecalcLots.Text = "Exécuter une requête avant le traitement : "
        Me.chPrecalcLots.UseVisualStyleBackColor = True
        '
        'lPriceLots
        '
        Me.lPriceLots.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lPriceLots.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.lPriceLots.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cLotsZU, Me.tLotsExpression})
        Me.lPriceLots.Enabled = False
        Me.lPriceLots.Location = New System.Drawing.Point(37, 84)
        Me.lPriceLots.Name = "lPriceLots"
        Me.lPriceLots.Size = New System.Drawing.Size(675, 259)
        Me.lPriceLots.TabIndex = 55
        '
        'cLotsZU
        '
        Me.cLotsZU.HeaderText = "ZU Lots / Série"
        Me.cLotsZU.Name = "cLotsZU"
        Me.cLotsZU.Width = 150
        '
        'tLotsExpression
        '
        Me.tLotsExpression.HeaderText = "Requête"
        Me.tLotsExpression.Name = "tLotsExpression"
        Me.tLotsExpression.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.tLotsExpression.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.tLotsExpression.Width = 300
        '
        'chUpdateLots
        '
        Me.chUpdateLots.AccessibleDescription = ""
        Me.chUpdateLots.AccessibleName = ""
        Me.chUpdateLots.AutoSize = True
        Me.chUpdateLots.Location = New System.Drawing.Point(18, 9)
        Me.chUpdateLots.Name = "chUpdateLots"
        Me.chUpdateLots.Size = New System.Drawing.Size(47, 17)
        Me.chUpdateLots.TabIndex = 52
        Me.chUpdateLots.Text = "Actif"
        Me.toolsTip.SetToolTip(Me.chUpdateLots, "La mise à jour par requête SQL met à jour les articles identifiés par la ZU 'Prix " & _
        "à mettre à jour' (Oui/Non)")
        Me.chUpdateLots.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.pListe)
        Me.TabPage5.Controls.Add(Me.pQuery)
        Me.TabPage5.Controls.Add(Me.crRequete)
        Me.TabPage5.Controls.Add(Me.Label15)
        Me.TabPage5.Controls.Add(Me.crListe)
        Me.TabPage5.Controls.Add(Me.bExecDocs)
        Me.TabPage5.Controls.Add(Me.bPlanifDocs)
        Me.TabPage5.Controls.Add(Me.GroupBox3)
        Me.TabPage5.Controls.Add(Me.chUpdateBasePriceDocs)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(732, 420)
        Me.TabPage5.TabIndex = 1
        Me.TabPage5.Text = "Prix de base marge dans les documents"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'pQuery
        '
        Me.pQuery.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pQuery.Controls.Add(Me.tPrecalcul)
        Me.pQuery.Controls.Add(Me.Label21)
        Me.pQuery.Controls.Add(Me.Label17)
        Me.pQuery.Controls.Add(Me.tQuery)
        Me.pQuery.Controls.Add(Me.Label16)
        Me.pQuery.Location = New System.Drawing.Point(27, 189)
        Me.pQuery.Name = "pQuery"
        Me.pQuery.Size = New System.Drawing.Size(696, 194)
        Me.pQuery.TabIndex = 67
        Me.pQuery.Visible = False
        '
        'tPrecalcul
        '
        Me.tPrecalcul.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tPrecalcul.Location = New System.Drawing.Point(124, 5)
        Me.tPrecalcul.Name = "tPrecalcul"
        Me.tPrecalcul.Size = New System.Drawing.Size(555, 20)
        Me.tPrecalcul.TabIndex = 71
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(3, 8)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(121, 13)
        Me.Label21.TabIndex = 70
        Me.Label21.Text = "Pré-Calcul (Optionnel)  : "
        '
        'Label17
        '
        Me.Label17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label17.Location = New System.Drawing.Point(66, 161)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(613, 27)
        Me.Label17.TabIndex = 64
        Me.Label17.Text = resources.GetString("Label17.Text")
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tQuery
        '
        Me.tQuery.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tQuery.Location = New System.Drawing.Point(66, 33)
        Me.tQuery.Multiline = True
        Me.tQuery.Name = "tQuery"
        Me.tQuery.Size = New System.Drawing.Size(612, 125)
        Me.tQuery.TabIndex = 69
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(3, 33)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(57, 13)
        Me.Label16.TabIndex = 68
        Me.Label16.Text = "Requete : "
        '
        'crRequete
        '
        Me.crRequete.AutoSize = True
        Me.crRequete.Location = New System.Drawing.Point(289, 168)
        Me.crRequete.Name = "crRequete"
        Me.crRequete.Size = New System.Drawing.Size(66, 17)
        Me.crRequete.TabIndex = 66
        Me.crRequete.TabStop = True
        Me.crRequete.Text = "Requête"
        Me.crRequete.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(23, 170)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(131, 13)
        Me.Label15.TabIndex = 64
        Me.Label15.Text = "Source du prix de revient :"
        '
        'pListe
        '
        Me.pListe.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pListe.Controls.Add(Me.cBasePriceListDoc2)
        Me.pListe.Controls.Add(Me.chUseBasePriceListDoc2)
        Me.pListe.Controls.Add(Me.Label20)
        Me.pListe.Controls.Add(Me.cBasePriceLotsFromZU)
        Me.pListe.Controls.Add(Me.cBasePriceListDoc)
        Me.pListe.Controls.Add(Me.Label11)
        Me.pListe.Controls.Add(Me.chUpdateBasePriceDocsFromLots)
        Me.pListe.Location = New System.Drawing.Point(26, 191)
        Me.pListe.Name = "pListe"
        Me.pListe.Size = New System.Drawing.Size(696, 195)
        Me.pListe.TabIndex = 64
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(14, 15)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(104, 13)
        Me.Label20.TabIndex = 56
        Me.Label20.Text = "Liste de prix à utiliser"
        '
        'cBasePriceLotsFromZU
        '
        Me.cBasePriceLotsFromZU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cBasePriceLotsFromZU.FormattingEnabled = True
        Me.cBasePriceLotsFromZU.Location = New System.Drawing.Point(411, 103)
        Me.cBasePriceLotsFromZU.Name = "cBasePriceLotsFromZU"
        Me.cBasePriceLotsFromZU.Size = New System.Drawing.Size(166, 21)
        Me.cBasePriceLotsFromZU.TabIndex = 63
        '
        'cBasePriceListDoc
        '
        Me.cBasePriceListDoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cBasePriceListDoc.FormattingEnabled = True
        Me.cBasePriceListDoc.Location = New System.Drawing.Point(181, 12)
        Me.cBasePriceListDoc.Name = "cBasePriceListDoc"
        Me.cBasePriceListDoc.Size = New System.Drawing.Size(166, 21)
        Me.cBasePriceListDoc.TabIndex = 52
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(42, 85)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(330, 13)
        Me.Label11.TabIndex = 62
        Me.Label11.Text = "Pour les document disposant d'affectation de numéro de lots / série :"
        '
        'chUpdateBasePriceDocsFromLots
        '
        Me.chUpdateBasePriceDocsFromLots.AutoSize = True
        Me.chUpdateBasePriceDocsFromLots.Location = New System.Drawing.Point(69, 105)
        Me.chUpdateBasePriceDocsFromLots.Name = "chUpdateBasePriceDocsFromLots"
        Me.chUpdateBasePriceDocsFromLots.Size = New System.Drawing.Size(336, 17)
        Me.chUpdateBasePriceDocsFromLots.TabIndex = 61
        Me.chUpdateBasePriceDocsFromLots.Text = "Utiliser le prix de revient des numéros de lots / série depuis la ZU :"
        Me.chUpdateBasePriceDocsFromLots.UseVisualStyleBackColor = True
        '
        'crListe
        '
        Me.crListe.AutoSize = True
        Me.crListe.Checked = True
        Me.crListe.Location = New System.Drawing.Point(181, 168)
        Me.crListe.Name = "crListe"
        Me.crListe.Size = New System.Drawing.Size(84, 17)
        Me.crListe.TabIndex = 65
        Me.crListe.TabStop = True
        Me.crListe.Text = "Liste de prix "
        Me.crListe.UseVisualStyleBackColor = True
        '
        'bExecDocs
        '
        Me.bExecDocs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bExecDocs.Location = New System.Drawing.Point(506, 392)
        Me.bExecDocs.Name = "bExecDocs"
        Me.bExecDocs.Size = New System.Drawing.Size(175, 25)
        Me.bExecDocs.TabIndex = 60
        Me.bExecDocs.Text = "Forcer l'exécution"
        Me.bExecDocs.UseVisualStyleBackColor = True
        '
        'bPlanifDocs
        '
        Me.bPlanifDocs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bPlanifDocs.Location = New System.Drawing.Point(26, 392)
        Me.bPlanifDocs.Name = "bPlanifDocs"
        Me.bPlanifDocs.Size = New System.Drawing.Size(166, 25)
        Me.bPlanifDocs.TabIndex = 59
        Me.bPlanifDocs.Text = "Planification ..."
        Me.bPlanifDocs.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.chAvoir)
        Me.GroupBox3.Controls.Add(Me.chBL)
        Me.GroupBox3.Controls.Add(Me.chCommandes)
        Me.GroupBox3.Controls.Add(Me.chFactures)
        Me.GroupBox3.Controls.Add(Me.chRetours)
        Me.GroupBox3.Controls.Add(Me.chDevis)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.tFiltreDoc)
        Me.GroupBox3.Location = New System.Drawing.Point(26, 33)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(696, 128)
        Me.GroupBox3.TabIndex = 53
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Documents à mettre à jour"
        '
        'chAvoir
        '
        Me.chAvoir.AutoSize = True
        Me.chAvoir.Location = New System.Drawing.Point(318, 40)
        Me.chAvoir.Name = "chAvoir"
        Me.chAvoir.Size = New System.Drawing.Size(55, 17)
        Me.chAvoir.TabIndex = 49
        Me.chAvoir.Text = "Avoirs"
        Me.chAvoir.UseVisualStyleBackColor = True
        '
        'chBL
        '
        Me.chBL.AutoSize = True
        Me.chBL.Location = New System.Drawing.Point(164, 17)
        Me.chBL.Name = "chBL"
        Me.chBL.Size = New System.Drawing.Size(101, 17)
        Me.chBL.TabIndex = 48
        Me.chBL.Text = "Bon de livraison"
        Me.chBL.UseVisualStyleBackColor = True
        '
        'chCommandes
        '
        Me.chCommandes.AutoSize = True
        Me.chCommandes.Location = New System.Drawing.Point(28, 40)
        Me.chCommandes.Name = "chCommandes"
        Me.chCommandes.Size = New System.Drawing.Size(117, 17)
        Me.chCommandes.TabIndex = 47
        Me.chCommandes.Text = "Commandes clients"
        Me.chCommandes.UseVisualStyleBackColor = True
        '
        'chFactures
        '
        Me.chFactures.AutoSize = True
        Me.chFactures.Location = New System.Drawing.Point(318, 17)
        Me.chFactures.Name = "chFactures"
        Me.chFactures.Size = New System.Drawing.Size(67, 17)
        Me.chFactures.TabIndex = 46
        Me.chFactures.Text = "Factures"
        Me.chFactures.UseVisualStyleBackColor = True
        '
        'chRetours
        '
        Me.chRetours.AutoSize = True
        Me.chRetours.Location = New System.Drawing.Point(164, 40)
        Me.chRetours.Name = "chRetours"
        Me.chRetours.Size = New System.Drawing.Size(63, 17)
        Me.chRetours.TabIndex = 45
        Me.chRetours.Text = "Retours"
        Me.chRetours.UseVisualStyleBackColor = True
        '
        'chDevis
        '
        Me.chDevis.AutoSize = True
        Me.chDevis.Location = New System.Drawing.Point(28, 17)
        Me.chDevis.Name = "chDevis"
        Me.chDevis.Size = New System.Drawing.Size(81, 17)
        Me.chDevis.TabIndex = 38
        Me.chDevis.Text = "Devis client"
        Me.chDevis.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(25, 74)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(189, 39)
        Me.Label19.TabIndex = 58
        Me.Label19.Text = "Compléter la clause WHERE " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "de la requête " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "SELECT ... FROM" & _
    " O*** T1 WHERE ..."
        '
        'tFiltreDoc
        '
        Me.tFiltreDoc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tFiltreDoc.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tFiltreDoc.Location = New System.Drawing.Point(220, 76)
        Me.tFiltreDoc.Multiline = True
        Me.tFiltreDoc.Name = "tFiltreDoc"
        Me.tFiltreDoc.Size = New System.Drawing.Size(455, 37)
        Me.tFiltreDoc.TabIndex = 54
        Me.tFiltreDoc.Text = "docType='I' and Docdate>='20130327'"
        '
        'chUpdateBasePriceDocs
        '
        Me.chUpdateBasePriceDocs.AutoSize = True
        Me.chUpdateBasePriceDocs.Location = New System.Drawing.Point(9, 7)
        Me.chUpdateBasePriceDocs.Name = "chUpdateBasePriceDocs"
        Me.chUpdateBasePriceDocs.Size = New System.Drawing.Size(300, 17)
        Me.chUpdateBasePriceDocs.TabIndex = 52
        Me.chUpdateBasePriceDocs.Text = "Activer la mise à jour des prix de base dans les documents"
        Me.chUpdateBasePriceDocs.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.gbBoM_SalesPrices)
        Me.TabPage6.Controls.Add(Me.gbBoM_ProductionPrices)
        Me.TabPage6.Controls.Add(Me.gbBoM_IngredientsPrices)
        Me.TabPage6.Controls.Add(Me.bExecNom)
        Me.TabPage6.Controls.Add(Me.bPlanifNom)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(732, 420)
        Me.TabPage6.TabIndex = 2
        Me.TabPage6.Text = "Nomenclatures"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'gbBoM_SalesPrices
        '
        Me.gbBoM_SalesPrices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbBoM_SalesPrices.Controls.Add(Me.chUpdateBasePriceNomVte)
        Me.gbBoM_SalesPrices.Controls.Add(Me.cBasePriceListNomVte)
        Me.gbBoM_SalesPrices.Controls.Add(Me.chBasePriceNomVteConvertDPA)
        Me.gbBoM_SalesPrices.Controls.Add(Me.Label23)
        Me.gbBoM_SalesPrices.Controls.Add(Me.cPriceListNomVte)
        Me.gbBoM_SalesPrices.Controls.Add(Me.Label24)
        Me.gbBoM_SalesPrices.Location = New System.Drawing.Point(6, 126)
        Me.gbBoM_SalesPrices.Name = "gbBoM_SalesPrices"
        Me.gbBoM_SalesPrices.Size = New System.Drawing.Size(733, 114)
        Me.gbBoM_SalesPrices.TabIndex = 70
        Me.gbBoM_SalesPrices.TabStop = False
        Me.gbBoM_SalesPrices.Text = "Mise à jour des prix de revient pour les nomenclatures de ventes"
        '
        'chUpdateBasePriceNomVte
        '
        Me.chUpdateBasePriceNomVte.AutoSize = True
        Me.chUpdateBasePriceNomVte.Location = New System.Drawing.Point(6, 19)
        Me.chUpdateBasePriceNomVte.Name = "chUpdateBasePriceNomVte"
        Me.chUpdateBasePriceNomVte.Size = New System.Drawing.Size(59, 17)
        Me.chUpdateBasePriceNomVte.TabIndex = 53
        Me.chUpdateBasePriceNomVte.Text = "Activer"
        Me.chUpdateBasePriceNomVte.UseVisualStyleBackColor = True
        '
        'cBasePriceListNomVte
        '
        Me.cBasePriceListNomVte.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cBasePriceListNomVte.Enabled = False
        Me.cBasePriceListNomVte.FormattingEnabled = True
        Me.cBasePriceListNomVte.Location = New System.Drawing.Point(373, 36)
        Me.cBasePriceListNomVte.Name = "cBasePriceListNomVte"
        Me.cBasePriceListNomVte.Size = New System.Drawing.Size(166, 21)
        Me.cBasePriceListNomVte.TabIndex = 52
        '
        'chBasePriceNomVteConvertDPA
        '
        Me.chBasePriceNomVteConvertDPA.AutoSize = True
        Me.chBasePriceNomVteConvertDPA.Enabled = False
        Me.chBasePriceNomVteConvertDPA.Location = New System.Drawing.Point(58, 90)
        Me.chBasePriceNomVteConvertDPA.Name = "chBasePriceNomVteConvertDPA"
        Me.chBasePriceNomVteConvertDPA.Size = New System.Drawing.Size(515, 17)
        Me.chBasePriceNomVteConvertDPA.TabIndex = 60
        Me.chBasePriceNomVteConvertDPA.Text = "Convertir les derniers prix d'achat en devise systeme en utilisant le cours à la d" & _
    "ate du dernier prix d'achat"
        Me.chBasePriceNomVteConvertDPA.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(33, 39)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(334, 13)
        Me.Label23.TabIndex = 52
        Me.Label23.Text = "Liste de prix à utiliser pour le calcul du prix de revient des composants"
        '
        'cPriceListNomVte
        '
        Me.cPriceListNomVte.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cPriceListNomVte.Enabled = False
        Me.cPriceListNomVte.FormattingEnabled = True
        Me.cPriceListNomVte.Location = New System.Drawing.Point(373, 63)
        Me.cPriceListNomVte.Name = "cPriceListNomVte"
        Me.cPriceListNomVte.Size = New System.Drawing.Size(166, 21)
        Me.cPriceListNomVte.TabIndex = 54
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(33, 66)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(247, 13)
        Me.Label24.TabIndex = 55
        Me.Label24.Text = "Liste de prix à mettre à jour pour les articles vendus"
        '
        'gbBoM_ProductionPrices
        '
        Me.gbBoM_ProductionPrices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbBoM_ProductionPrices.Controls.Add(Me.chUpdateBasePriceNom)
        Me.gbBoM_ProductionPrices.Controls.Add(Me.cBasePriceListNom)
        Me.gbBoM_ProductionPrices.Controls.Add(Me.chBasePriceNomConvertDPA)
        Me.gbBoM_ProductionPrices.Controls.Add(Me.Label18)
        Me.gbBoM_ProductionPrices.Controls.Add(Me.cPriceListNom)
        Me.gbBoM_ProductionPrices.Controls.Add(Me.Label22)
        Me.gbBoM_ProductionPrices.Location = New System.Drawing.Point(6, 6)
        Me.gbBoM_ProductionPrices.Name = "gbBoM_ProductionPrices"
        Me.gbBoM_ProductionPrices.Size = New System.Drawing.Size(733, 114)
        Me.gbBoM_ProductionPrices.TabIndex = 69
        Me.gbBoM_ProductionPrices.TabStop = False
        Me.gbBoM_ProductionPrices.Text = "Mise à jour des prix de revient pour les nomenclatures de production "
        '
        'chUpdateBasePriceNom
        '
        Me.chUpdateBasePriceNom.AutoSize = True
        Me.chUpdateBasePriceNom.Location = New System.Drawing.Point(6, 19)
        Me.chUpdateBasePriceNom.Name = "chUpdateBasePriceNom"
        Me.chUpdateBasePriceNom.Size = New System.Drawing.Size(59, 17)
        Me.chUpdateBasePriceNom.TabIndex = 53
        Me.chUpdateBasePriceNom.Text = "Activer"
        Me.chUpdateBasePriceNom.UseVisualStyleBackColor = True
        '
        'cBasePriceListNom
        '
        Me.cBasePriceListNom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cBasePriceListNom.Enabled = False
        Me.cBasePriceListNom.FormattingEnabled = True
        Me.cBasePriceListNom.Location = New System.Drawing.Point(373, 36)
        Me.cBasePriceListNom.Name = "cBasePriceListNom"
        Me.cBasePriceListNom.Size = New System.Drawing.Size(166, 21)
        Me.cBasePriceListNom.TabIndex = 52
        '
        'chBasePriceNomConvertDPA
        '
        Me.chBasePriceNomConvertDPA.AutoSize = True
        Me.chBasePriceNomConvertDPA.Enabled = False
        Me.chBasePriceNomConvertDPA.Location = New System.Drawing.Point(58, 90)
        Me.chBasePriceNomConvertDPA.Name = "chBasePriceNomConvertDPA"
        Me.chBasePriceNomConvertDPA.Size = New System.Drawing.Size(515, 17)
        Me.chBasePriceNomConvertDPA.TabIndex = 60
        Me.chBasePriceNomConvertDPA.Text = "Convertir les derniers prix d'achat en devise systeme en utilisant le cours à la d" & _
    "ate du dernier prix d'achat"
        Me.chBasePriceNomConvertDPA.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(33, 39)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(334, 13)
        Me.Label18.TabIndex = 52
        Me.Label18.Text = "Liste de prix à utiliser pour le calcul du prix de revient des composants"
        '
        'cPriceListNom
        '
        Me.cPriceListNom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cPriceListNom.Enabled = False
        Me.cPriceListNom.FormattingEnabled = True
        Me.cPriceListNom.Location = New System.Drawing.Point(373, 63)
        Me.cPriceListNom.Name = "cPriceListNom"
        Me.cPriceListNom.Size = New System.Drawing.Size(166, 21)
        Me.cPriceListNom.TabIndex = 54
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(33, 66)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(255, 13)
        Me.Label22.TabIndex = 55
        Me.Label22.Text = "Liste de prix à mettre à jour pour les articles fabriqués"
        '
        'gbBoM_IngredientsPrices
        '
        Me.gbBoM_IngredientsPrices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbBoM_IngredientsPrices.Controls.Add(Me.chUpdateCompProd)
        Me.gbBoM_IngredientsPrices.Controls.Add(Me.gbBoM_IngredientsPrices_Disassembly)
        Me.gbBoM_IngredientsPrices.Controls.Add(Me.chUpdateCompPrice)
        Me.gbBoM_IngredientsPrices.Controls.Add(Me.Label14)
        Me.gbBoM_IngredientsPrices.Controls.Add(Me.Label13)
        Me.gbBoM_IngredientsPrices.Controls.Add(Me.chUpdateCompModel)
        Me.gbBoM_IngredientsPrices.Controls.Add(Me.chUpdateCompAss)
        Me.gbBoM_IngredientsPrices.Controls.Add(Me.chUpdateCompVentes)
        Me.gbBoM_IngredientsPrices.Controls.Add(Me.gbBoM_IngredientsPrices_Production)
        Me.gbBoM_IngredientsPrices.Location = New System.Drawing.Point(6, 246)
        Me.gbBoM_IngredientsPrices.Name = "gbBoM_IngredientsPrices"
        Me.gbBoM_IngredientsPrices.Size = New System.Drawing.Size(733, 137)
        Me.gbBoM_IngredientsPrices.TabIndex = 68
        Me.gbBoM_IngredientsPrices.TabStop = False
        Me.gbBoM_IngredientsPrices.Text = "Mise à jour des prix dans les composants de nomenclatures"
        '
        'chUpdateCompProd
        '
        Me.chUpdateCompProd.AutoSize = True
        Me.chUpdateCompProd.Enabled = False
        Me.chUpdateCompProd.Location = New System.Drawing.Point(168, 68)
        Me.chUpdateCompProd.Name = "chUpdateCompProd"
        Me.chUpdateCompProd.Size = New System.Drawing.Size(80, 17)
        Me.chUpdateCompProd.TabIndex = 62
        Me.chUpdateCompProd.Text = "Production "
        Me.chUpdateCompProd.UseVisualStyleBackColor = True
        '
        'gbBoM_IngredientsPrices_Disassembly
        '
        Me.gbBoM_IngredientsPrices_Disassembly.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbBoM_IngredientsPrices_Disassembly.Controls.Add(Me.cBasePriceListNomDisassembly)
        Me.gbBoM_IngredientsPrices_Disassembly.Controls.Add(Me.Label25)
        Me.gbBoM_IngredientsPrices_Disassembly.Controls.Add(Me.Label26)
        Me.gbBoM_IngredientsPrices_Disassembly.Controls.Add(Me.cTypeVentilationNomDisassembly)
        Me.gbBoM_IngredientsPrices_Disassembly.Location = New System.Drawing.Point(327, 67)
        Me.gbBoM_IngredientsPrices_Disassembly.Name = "gbBoM_IngredientsPrices_Disassembly"
        Me.gbBoM_IngredientsPrices_Disassembly.Size = New System.Drawing.Size(400, 64)
        Me.gbBoM_IngredientsPrices_Disassembly.TabIndex = 69
        Me.gbBoM_IngredientsPrices_Disassembly.TabStop = False
        Me.gbBoM_IngredientsPrices_Disassembly.Text = "Paramétrage pour le désasemblage"
        Me.gbBoM_IngredientsPrices_Disassembly.Visible = False
        '
        'cBasePriceListNomDisassembly
        '
        Me.cBasePriceListNomDisassembly.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cBasePriceListNomDisassembly.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cBasePriceListNomDisassembly.FormattingEnabled = True
        Me.cBasePriceListNomDisassembly.Location = New System.Drawing.Point(230, 14)
        Me.cBasePriceListNomDisassembly.Name = "cBasePriceListNomDisassembly"
        Me.cBasePriceListNomDisassembly.Size = New System.Drawing.Size(164, 21)
        Me.cBasePriceListNomDisassembly.TabIndex = 62
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(6, 17)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(218, 13)
        Me.Label25.TabIndex = 61
        Me.Label25.Text = "Liste de prix du prix de revient des composés"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(6, 42)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(97, 13)
        Me.Label26.TabIndex = 64
        Me.Label26.Text = "Type de ventilation"
        '
        'cTypeVentilationNomDisassembly
        '
        Me.cTypeVentilationNomDisassembly.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cTypeVentilationNomDisassembly.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cTypeVentilationNomDisassembly.FormattingEnabled = True
        Me.cTypeVentilationNomDisassembly.Location = New System.Drawing.Point(230, 39)
        Me.cTypeVentilationNomDisassembly.Name = "cTypeVentilationNomDisassembly"
        Me.cTypeVentilationNomDisassembly.Size = New System.Drawing.Size(164, 21)
        Me.cTypeVentilationNomDisassembly.TabIndex = 63
        '
        'chUpdateCompPrice
        '
        Me.chUpdateCompPrice.AutoSize = True
        Me.chUpdateCompPrice.Location = New System.Drawing.Point(6, 32)
        Me.chUpdateCompPrice.Name = "chUpdateCompPrice"
        Me.chUpdateCompPrice.Size = New System.Drawing.Size(59, 17)
        Me.chUpdateCompPrice.TabIndex = 61
        Me.chUpdateCompPrice.Text = "Activer"
        Me.chUpdateCompPrice.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(33, 52)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(276, 13)
        Me.Label14.TabIndex = 67
        Me.Label14.Text = "Sélectionner les types de nomenclatures à mettre à jour : "
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(6, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(461, 13)
        Me.Label13.TabIndex = 66
        Me.Label13.Text = "Permet de mettre à jour les prix des composants de nomenclatures a partir de leur " & _
    "liste de prix liés"
        '
        'chUpdateCompModel
        '
        Me.chUpdateCompModel.AutoSize = True
        Me.chUpdateCompModel.Enabled = False
        Me.chUpdateCompModel.Location = New System.Drawing.Point(58, 91)
        Me.chUpdateCompModel.Name = "chUpdateCompModel"
        Me.chUpdateCompModel.Size = New System.Drawing.Size(61, 17)
        Me.chUpdateCompModel.TabIndex = 63
        Me.chUpdateCompModel.Text = "Modèle"
        Me.chUpdateCompModel.UseVisualStyleBackColor = True
        '
        'chUpdateCompAss
        '
        Me.chUpdateCompAss.AutoSize = True
        Me.chUpdateCompAss.Enabled = False
        Me.chUpdateCompAss.Location = New System.Drawing.Point(58, 114)
        Me.chUpdateCompAss.Name = "chUpdateCompAss"
        Me.chUpdateCompAss.Size = New System.Drawing.Size(83, 17)
        Me.chUpdateCompAss.TabIndex = 65
        Me.chUpdateCompAss.Text = "Assemblage"
        Me.chUpdateCompAss.UseVisualStyleBackColor = True
        '
        'chUpdateCompVentes
        '
        Me.chUpdateCompVentes.AutoSize = True
        Me.chUpdateCompVentes.Enabled = False
        Me.chUpdateCompVentes.Location = New System.Drawing.Point(58, 68)
        Me.chUpdateCompVentes.Name = "chUpdateCompVentes"
        Me.chUpdateCompVentes.Size = New System.Drawing.Size(59, 17)
        Me.chUpdateCompVentes.TabIndex = 64
        Me.chUpdateCompVentes.Text = "Ventes"
        Me.chUpdateCompVentes.UseVisualStyleBackColor = True
        '
        'gbBoM_IngredientsPrices_Production
        '
        Me.gbBoM_IngredientsPrices_Production.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbBoM_IngredientsPrices_Production.Controls.Add(Me.Label27)
        Me.gbBoM_IngredientsPrices_Production.Controls.Add(Me.cUpdateCompProd_CalculationMethod)
        Me.gbBoM_IngredientsPrices_Production.Enabled = False
        Me.gbBoM_IngredientsPrices_Production.Location = New System.Drawing.Point(158, 67)
        Me.gbBoM_IngredientsPrices_Production.Name = "gbBoM_IngredientsPrices_Production"
        Me.gbBoM_IngredientsPrices_Production.Size = New System.Drawing.Size(135, 64)
        Me.gbBoM_IngredientsPrices_Production.TabIndex = 70
        Me.gbBoM_IngredientsPrices_Production.TabStop = False
        Me.gbBoM_IngredientsPrices_Production.Text = "Production"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(6, 21)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(95, 13)
        Me.Label27.TabIndex = 66
        Me.Label27.Text = "Méthode de calcul"
        '
        'cUpdateCompProd_CalculationMethod
        '
        Me.cUpdateCompProd_CalculationMethod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cUpdateCompProd_CalculationMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cUpdateCompProd_CalculationMethod.FormattingEnabled = True
        Me.cUpdateCompProd_CalculationMethod.Location = New System.Drawing.Point(6, 37)
        Me.cUpdateCompProd_CalculationMethod.Name = "cUpdateCompProd_CalculationMethod"
        Me.cUpdateCompProd_CalculationMethod.Size = New System.Drawing.Size(123, 21)
        Me.cUpdateCompProd_CalculationMethod.TabIndex = 66
        '
        'bExecNom
        '
        Me.bExecNom.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bExecNom.Location = New System.Drawing.Point(564, 389)
        Me.bExecNom.Name = "bExecNom"
        Me.bExecNom.Size = New System.Drawing.Size(175, 25)
        Me.bExecNom.TabIndex = 59
        Me.bExecNom.Text = "Forcer l'exécution"
        Me.bExecNom.UseVisualStyleBackColor = True
        '
        'bPlanifNom
        '
        Me.bPlanifNom.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bPlanifNom.Location = New System.Drawing.Point(3, 389)
        Me.bPlanifNom.Name = "bPlanifNom"
        Me.bPlanifNom.Size = New System.Drawing.Size(166, 25)
        Me.bPlanifNom.TabIndex = 58
        Me.bPlanifNom.Text = "Planification ..."
        Me.bPlanifNom.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TabControl3)
        Me.TabPage1.Controls.Add(Me.bExecUnitPrice)
        Me.TabPage1.Controls.Add(Me.bPlanifUnitPrice)
        Me.TabPage1.Controls.Add(Me.chUpdateUnitPriceDocs)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(732, 420)
        Me.TabPage1.TabIndex = 3
        Me.TabPage1.Text = "Prix d'achat/ventes dans les documents"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabControl3
        '
        Me.TabControl3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl3.Controls.Add(Me.TabPage8)
        Me.TabControl3.Controls.Add(Me.TabPage9)
        Me.TabControl3.Location = New System.Drawing.Point(14, 33)
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        Me.TabControl3.Size = New System.Drawing.Size(708, 350)
        Me.TabControl3.TabIndex = 70
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.GroupBox4)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(700, 324)
        Me.TabPage8.TabIndex = 0
        Me.TabPage8.Text = "Documents de ventes"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.pSalesDocUnitPriceRequete)
        Me.GroupBox4.Controls.Add(Me.pSalesDocUnitPriceList)
        Me.GroupBox4.Controls.Add(Me.crSalesDocUnitPriceRequete)
        Me.GroupBox4.Controls.Add(Me.Label28)
        Me.GroupBox4.Controls.Add(Me.crSalesDocUnitPriceList)
        Me.GroupBox4.Controls.Add(Me.chCommandeUnitPrice)
        Me.GroupBox4.Controls.Add(Me.chDevisUnitPrice)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Controls.Add(Me.tFiltreSalesDocUnitPrice)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(694, 318)
        Me.GroupBox4.TabIndex = 63
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Documents de vente à mettre à jour"
        '
        'pSalesDocUnitPriceRequete
        '
        Me.pSalesDocUnitPriceRequete.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pSalesDocUnitPriceRequete.Controls.Add(Me.tSalesDocUnitPriceRequete)
        Me.pSalesDocUnitPriceRequete.Controls.Add(Me.Label30)
        Me.pSalesDocUnitPriceRequete.Controls.Add(Me.Label29)
        Me.pSalesDocUnitPriceRequete.Location = New System.Drawing.Point(28, 168)
        Me.pSalesDocUnitPriceRequete.Name = "pSalesDocUnitPriceRequete"
        Me.pSalesDocUnitPriceRequete.Size = New System.Drawing.Size(650, 143)
        Me.pSalesDocUnitPriceRequete.TabIndex = 79
        Me.pSalesDocUnitPriceRequete.Visible = False
        '
        'tSalesDocUnitPriceRequete
        '
        Me.tSalesDocUnitPriceRequete.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tSalesDocUnitPriceRequete.Location = New System.Drawing.Point(56, 3)
        Me.tSalesDocUnitPriceRequete.Multiline = True
        Me.tSalesDocUnitPriceRequete.Name = "tSalesDocUnitPriceRequete"
        Me.tSalesDocUnitPriceRequete.Size = New System.Drawing.Size(591, 98)
        Me.tSalesDocUnitPriceRequete.TabIndex = 73
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(-1, 10)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(57, 13)
        Me.Label30.TabIndex = 72
        Me.Label30.Text = "Requete : "
        '
        'Label29
        '
        Me.Label29.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label29.Location = New System.Drawing.Point(56, 103)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(592, 28)
        Me.Label29.TabIndex = 71
        Me.Label29.Text = resources.GetString("Label29.Text")
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pSalesDocUnitPriceList
        '
        Me.pSalesDocUnitPriceList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pSalesDocUnitPriceList.Controls.Add(Me.cUnitPriceListSalesDoc)
        Me.pSalesDocUnitPriceList.Controls.Add(Me.Label2)
        Me.pSalesDocUnitPriceList.Location = New System.Drawing.Point(338, 141)
        Me.pSalesDocUnitPriceList.Name = "pSalesDocUnitPriceList"
        Me.pSalesDocUnitPriceList.Size = New System.Drawing.Size(340, 22)
        Me.pSalesDocUnitPriceList.TabIndex = 78
        '
        'cUnitPriceListSalesDoc
        '
        Me.cUnitPriceListSalesDoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cUnitPriceListSalesDoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cUnitPriceListSalesDoc.FormattingEnabled = True
        Me.cUnitPriceListSalesDoc.Location = New System.Drawing.Point(173, 0)
        Me.cUnitPriceListSalesDoc.Name = "cUnitPriceListSalesDoc"
        Me.cUnitPriceListSalesDoc.Size = New System.Drawing.Size(166, 21)
        Me.cUnitPriceListSalesDoc.TabIndex = 61
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(39, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 13)
        Me.Label2.TabIndex = 66
        Me.Label2.Text = "Liste de prix à utiliser"
        '
        'crSalesDocUnitPriceRequete
        '
        Me.crSalesDocUnitPriceRequete.AutoSize = True
        Me.crSalesDocUnitPriceRequete.Location = New System.Drawing.Point(296, 145)
        Me.crSalesDocUnitPriceRequete.Name = "crSalesDocUnitPriceRequete"
        Me.crSalesDocUnitPriceRequete.Size = New System.Drawing.Size(66, 17)
        Me.crSalesDocUnitPriceRequete.TabIndex = 70
        Me.crSalesDocUnitPriceRequete.TabStop = True
        Me.crSalesDocUnitPriceRequete.Text = "Requête"
        Me.crSalesDocUnitPriceRequete.UseVisualStyleBackColor = True
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(25, 147)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(126, 13)
        Me.Label28.TabIndex = 68
        Me.Label28.Text = "Source du prix de vente :"
        '
        'crSalesDocUnitPriceList
        '
        Me.crSalesDocUnitPriceList.AutoSize = True
        Me.crSalesDocUnitPriceList.Checked = True
        Me.crSalesDocUnitPriceList.Location = New System.Drawing.Point(188, 145)
        Me.crSalesDocUnitPriceList.Name = "crSalesDocUnitPriceList"
        Me.crSalesDocUnitPriceList.Size = New System.Drawing.Size(84, 17)
        Me.crSalesDocUnitPriceList.TabIndex = 69
        Me.crSalesDocUnitPriceList.TabStop = True
        Me.crSalesDocUnitPriceList.Text = "Liste de prix "
        Me.crSalesDocUnitPriceList.UseVisualStyleBackColor = True
        '
        'chCommandeUnitPrice
        '
        Me.chCommandeUnitPrice.AutoSize = True
        Me.chCommandeUnitPrice.Location = New System.Drawing.Point(28, 40)
        Me.chCommandeUnitPrice.Name = "chCommandeUnitPrice"
        Me.chCommandeUnitPrice.Size = New System.Drawing.Size(117, 17)
        Me.chCommandeUnitPrice.TabIndex = 47
        Me.chCommandeUnitPrice.Text = "Commandes clients"
        Me.chCommandeUnitPrice.UseVisualStyleBackColor = True
        '
        'chDevisUnitPrice
        '
        Me.chDevisUnitPrice.AutoSize = True
        Me.chDevisUnitPrice.Location = New System.Drawing.Point(28, 17)
        Me.chDevisUnitPrice.Name = "chDevisUnitPrice"
        Me.chDevisUnitPrice.Size = New System.Drawing.Size(81, 17)
        Me.chDevisUnitPrice.TabIndex = 38
        Me.chDevisUnitPrice.Text = "Devis client"
        Me.chDevisUnitPrice.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(157, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(126, 13)
        Me.Label5.TabIndex = 65
        Me.Label5.Text = "Sélection des documents"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(321, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(393, 13)
        Me.Label1.TabIndex = 67
        Me.Label1.Text = "Compléter la clause WHERE de la requête SELECT ... FROM O*** T1 WHERE ..."
        '
        'tFiltreSalesDocUnitPrice
        '
        Me.tFiltreSalesDocUnitPrice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tFiltreSalesDocUnitPrice.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tFiltreSalesDocUnitPrice.Location = New System.Drawing.Point(324, 38)
        Me.tFiltreSalesDocUnitPrice.Multiline = True
        Me.tFiltreSalesDocUnitPrice.Name = "tFiltreSalesDocUnitPrice"
        Me.tFiltreSalesDocUnitPrice.Size = New System.Drawing.Size(354, 94)
        Me.tFiltreSalesDocUnitPrice.TabIndex = 64
        Me.tFiltreSalesDocUnitPrice.Text = "docType='I' and Docdate>='20130327'"
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.GroupBox5)
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage9.Size = New System.Drawing.Size(700, 324)
        Me.TabPage9.TabIndex = 1
        Me.TabPage9.Text = "Documents d'achats"
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.pPurDocUnitPriceRequete)
        Me.GroupBox5.Controls.Add(Me.pPurDocUnitPriceList)
        Me.GroupBox5.Controls.Add(Me.crPurDocUnitPriceRequete)
        Me.GroupBox5.Controls.Add(Me.Label31)
        Me.GroupBox5.Controls.Add(Me.crPurDocUnitPriceList)
        Me.GroupBox5.Controls.Add(Me.chCommandeFUnitPrice)
        Me.GroupBox5.Controls.Add(Me.chAOUnitPrice)
        Me.GroupBox5.Controls.Add(Me.Label6)
        Me.GroupBox5.Controls.Add(Me.Label7)
        Me.GroupBox5.Controls.Add(Me.tFiltrePurDocUnitPrice)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox5.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(694, 318)
        Me.GroupBox5.TabIndex = 68
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Documents d'achat à mettre à jour"
        '
        'pPurDocUnitPriceRequete
        '
        Me.pPurDocUnitPriceRequete.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pPurDocUnitPriceRequete.Controls.Add(Me.tPurDocUnitPriceRequete)
        Me.pPurDocUnitPriceRequete.Controls.Add(Me.Label33)
        Me.pPurDocUnitPriceRequete.Controls.Add(Me.Label32)
        Me.pPurDocUnitPriceRequete.Location = New System.Drawing.Point(28, 168)
        Me.pPurDocUnitPriceRequete.Name = "pPurDocUnitPriceRequete"
        Me.pPurDocUnitPriceRequete.Size = New System.Drawing.Size(650, 143)
        Me.pPurDocUnitPriceRequete.TabIndex = 78
        Me.pPurDocUnitPriceRequete.Visible = False
        '
        'tPurDocUnitPriceRequete
        '
        Me.tPurDocUnitPriceRequete.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tPurDocUnitPriceRequete.Location = New System.Drawing.Point(56, 3)
        Me.tPurDocUnitPriceRequete.Multiline = True
        Me.tPurDocUnitPriceRequete.Name = "tPurDocUnitPriceRequete"
        Me.tPurDocUnitPriceRequete.Size = New System.Drawing.Size(591, 98)
        Me.tPurDocUnitPriceRequete.TabIndex = 76
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(-1, 10)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(57, 13)
        Me.Label33.TabIndex = 75
        Me.Label33.Text = "Requete : "
        '
        'Label32
        '
        Me.Label32.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label32.Location = New System.Drawing.Point(56, 103)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(592, 28)
        Me.Label32.TabIndex = 74
        Me.Label32.Text = resources.GetString("Label32.Text")
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pPurDocUnitPriceList
        '
        Me.pPurDocUnitPriceList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pPurDocUnitPriceList.Controls.Add(Me.cUnitPriceListPurDoc)
        Me.pPurDocUnitPriceList.Controls.Add(Me.Label8)
        Me.pPurDocUnitPriceList.Location = New System.Drawing.Point(338, 138)
        Me.pPurDocUnitPriceList.Name = "pPurDocUnitPriceList"
        Me.pPurDocUnitPriceList.Size = New System.Drawing.Size(340, 27)
        Me.pPurDocUnitPriceList.TabIndex = 77
        '
        'cUnitPriceListPurDoc
        '
        Me.cUnitPriceListPurDoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cUnitPriceListPurDoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cUnitPriceListPurDoc.FormattingEnabled = True
        Me.cUnitPriceListPurDoc.Location = New System.Drawing.Point(174, 3)
        Me.cUnitPriceListPurDoc.Name = "cUnitPriceListPurDoc"
        Me.cUnitPriceListPurDoc.Size = New System.Drawing.Size(166, 21)
        Me.cUnitPriceListPurDoc.TabIndex = 61
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(40, 6)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(104, 13)
        Me.Label8.TabIndex = 66
        Me.Label8.Text = "Liste de prix à utiliser"
        '
        'crPurDocUnitPriceRequete
        '
        Me.crPurDocUnitPriceRequete.AutoSize = True
        Me.crPurDocUnitPriceRequete.Location = New System.Drawing.Point(296, 145)
        Me.crPurDocUnitPriceRequete.Name = "crPurDocUnitPriceRequete"
        Me.crPurDocUnitPriceRequete.Size = New System.Drawing.Size(66, 17)
        Me.crPurDocUnitPriceRequete.TabIndex = 73
        Me.crPurDocUnitPriceRequete.TabStop = True
        Me.crPurDocUnitPriceRequete.Text = "Requête"
        Me.crPurDocUnitPriceRequete.UseVisualStyleBackColor = True
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(25, 147)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(119, 13)
        Me.Label31.TabIndex = 71
        Me.Label31.Text = "Source du prix d'achat :"
        '
        'crPurDocUnitPriceList
        '
        Me.crPurDocUnitPriceList.AutoSize = True
        Me.crPurDocUnitPriceList.Checked = True
        Me.crPurDocUnitPriceList.Location = New System.Drawing.Point(188, 145)
        Me.crPurDocUnitPriceList.Name = "crPurDocUnitPriceList"
        Me.crPurDocUnitPriceList.Size = New System.Drawing.Size(84, 17)
        Me.crPurDocUnitPriceList.TabIndex = 72
        Me.crPurDocUnitPriceList.TabStop = True
        Me.crPurDocUnitPriceList.Text = "Liste de prix "
        Me.crPurDocUnitPriceList.UseVisualStyleBackColor = True
        '
        'chCommandeFUnitPrice
        '
        Me.chCommandeFUnitPrice.AutoSize = True
        Me.chCommandeFUnitPrice.Location = New System.Drawing.Point(28, 40)
        Me.chCommandeFUnitPrice.Name = "chCommandeFUnitPrice"
        Me.chCommandeFUnitPrice.Size = New System.Drawing.Size(143, 17)
        Me.chCommandeFUnitPrice.TabIndex = 47
        Me.chCommandeFUnitPrice.Text = "Commandes fournisseurs"
        Me.chCommandeFUnitPrice.UseVisualStyleBackColor = True
        '
        'chAOUnitPrice
        '
        Me.chAOUnitPrice.AutoSize = True
        Me.chAOUnitPrice.Location = New System.Drawing.Point(28, 17)
        Me.chAOUnitPrice.Name = "chAOUnitPrice"
        Me.chAOUnitPrice.Size = New System.Drawing.Size(90, 17)
        Me.chAOUnitPrice.TabIndex = 38
        Me.chAOUnitPrice.Text = "Appel d'offres"
        Me.chAOUnitPrice.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(157, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(126, 13)
        Me.Label6.TabIndex = 65
        Me.Label6.Text = "Sélection des documents"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(321, 21)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(393, 13)
        Me.Label7.TabIndex = 67
        Me.Label7.Text = "Compléter la clause WHERE de la requête SELECT ... FROM O*** T1 WHERE ..."
        '
        'tFiltrePurDocUnitPrice
        '
        Me.tFiltrePurDocUnitPrice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tFiltrePurDocUnitPrice.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tFiltrePurDocUnitPrice.Location = New System.Drawing.Point(324, 38)
        Me.tFiltrePurDocUnitPrice.Multiline = True
        Me.tFiltrePurDocUnitPrice.Name = "tFiltrePurDocUnitPrice"
        Me.tFiltrePurDocUnitPrice.Size = New System.Drawing.Size(354, 94)
        Me.tFiltrePurDocUnitPrice.TabIndex = 64
        Me.tFiltrePurDocUnitPrice.Text = "docType='I' and Docdate>='20130327'"
        '
        'bExecUnitPrice
        '
        Me.bExecUnitPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bExecUnitPrice.Location = New System.Drawing.Point(547, 389)
        Me.bExecUnitPrice.Name = "bExecUnitPrice"
        Me.bExecUnitPrice.Size = New System.Drawing.Size(175, 25)
        Me.bExecUnitPrice.TabIndex = 69
        Me.bExecUnitPrice.Text = "Forcer l'exécution"
        Me.bExecUnitPrice.UseVisualStyleBackColor = True
        '
        'bPlanifUnitPrice
        '
        Me.bPlanifUnitPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bPlanifUnitPrice.Location = New System.Drawing.Point(26, 389)
        Me.bPlanifUnitPrice.Name = "bPlanifUnitPrice"
        Me.bPlanifUnitPrice.Size = New System.Drawing.Size(166, 25)
        Me.bPlanifUnitPrice.TabIndex = 68
        Me.bPlanifUnitPrice.Text = "Planification ..."
        Me.bPlanifUnitPrice.UseVisualStyleBackColor = True
        '
        'chUpdateUnitPriceDocs
        '
        Me.chUpdateUnitPriceDocs.AutoSize = True
        Me.chUpdateUnitPriceDocs.Location = New System.Drawing.Point(9, 9)
        Me.chUpdateUnitPriceDocs.Name = "chUpdateUnitPriceDocs"
        Me.chUpdateUnitPriceDocs.Size = New System.Drawing.Size(296, 17)
        Me.chUpdateUnitPriceDocs.TabIndex = 62
        Me.chUpdateUnitPriceDocs.Text = "Activer la mise à jour des prix unitaire dans les documents"
        Me.chUpdateUnitPriceDocs.UseVisualStyleBackColor = True
        '
        'bDelete
        '
        Me.bDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bDelete.Location = New System.Drawing.Point(248, 519)
        Me.bDelete.Name = "bDelete"
        Me.bDelete.Size = New System.Drawing.Size(223, 23)
        Me.bDelete.TabIndex = 47
        Me.bDelete.Text = "Supprimer la configuration "
        Me.bDelete.UseVisualStyleBackColor = True
        '
        'bSaveSoc
        '
        Me.bSaveSoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bSaveSoc.Location = New System.Drawing.Point(19, 519)
        Me.bSaveSoc.Name = "bSaveSoc"
        Me.bSaveSoc.Size = New System.Drawing.Size(223, 23)
        Me.bSaveSoc.TabIndex = 46
        Me.bSaveSoc.Text = "Sauvegarder les paramètres "
        Me.bSaveSoc.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(29, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 36
        Me.Label3.Text = "Société"
        '
        'cSociete
        '
        Me.cSociete.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cSociete.FormattingEnabled = True
        Me.cSociete.Location = New System.Drawing.Point(101, 29)
        Me.cSociete.Name = "cSociete"
        Me.cSociete.Size = New System.Drawing.Size(166, 21)
        Me.cSociete.TabIndex = 35
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Boule_verte_32_fg.gif")
        Me.ImageList1.Images.SetKeyName(1, "Boule_rouge_32_fg.gif")
        Me.ImageList1.Images.SetKeyName(2, "Boule_jaune_32_fg.gif")
        Me.ImageList1.Images.SetKeyName(3, "Boule_eteinte_16_fg.gif")
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.bDemarrer)
        Me.GroupBox1.Controls.Add(Me.bArreter)
        Me.GroupBox1.Controls.Add(Me.StatutService)
        Me.GroupBox1.Location = New System.Drawing.Point(808, 42)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(184, 187)
        Me.GroupBox1.TabIndex = 51
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Service"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.bNewInstance)
        Me.GroupBox2.Controls.Add(Me.bDefineStandard)
        Me.GroupBox2.Controls.Add(Me.cInstance)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.TabControl2)
        Me.GroupBox2.Controls.Add(Me.cSociete)
        Me.GroupBox2.Controls.Add(Me.bDelete)
        Me.GroupBox2.Controls.Add(Me.bSaveSoc)
        Me.GroupBox2.Location = New System.Drawing.Point(23, 42)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(776, 562)
        Me.GroupBox2.TabIndex = 52
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Paramètres société"
        '
        'bNewInstance
        '
        Me.bNewInstance.Location = New System.Drawing.Point(396, 27)
        Me.bNewInstance.Name = "bNewInstance"
        Me.bNewInstance.Size = New System.Drawing.Size(161, 23)
        Me.bNewInstance.TabIndex = 55
        Me.bNewInstance.Text = "Nouvelle Instance"
        Me.bNewInstance.UseVisualStyleBackColor = True
        '
        'bDefineStandard
        '
        Me.bDefineStandard.Location = New System.Drawing.Point(594, 27)
        Me.bDefineStandard.Name = "bDefineStandard"
        Me.bDefineStandard.Size = New System.Drawing.Size(161, 23)
        Me.bDefineStandard.TabIndex = 54
        Me.bDefineStandard.Text = "Définir comme standard"
        Me.bDefineStandard.UseVisualStyleBackColor = True
        '
        'cInstance
        '
        Me.cInstance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cInstance.FormattingEnabled = True
        Me.cInstance.Location = New System.Drawing.Point(273, 29)
        Me.cInstance.Name = "cInstance"
        Me.cInstance.Size = New System.Drawing.Size(117, 21)
        Me.cInstance.TabIndex = 53
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FichierToolStripMenuItem, Me.ToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1025, 24)
        Me.MenuStrip1.TabIndex = 62
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FichierToolStripMenuItem
        '
        Me.FichierToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ParamètresGénérauxToolStripMenuItem, Me.LicenceToolStripMenuItem, Me.QuitterToolStripMenuItem})
        Me.FichierToolStripMenuItem.Name = "FichierToolStripMenuItem"
        Me.FichierToolStripMenuItem.Size = New System.Drawing.Size(50, 20)
        Me.FichierToolStripMenuItem.Text = "Fichier"
        '
        'ParamètresGénérauxToolStripMenuItem
        '
        Me.ParamètresGénérauxToolStripMenuItem.Name = "ParamètresGénérauxToolStripMenuItem"
        Me.ParamètresGénérauxToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.ParamètresGénérauxToolStripMenuItem.Text = "Paramètres généraux"
        '
        'LicenceToolStripMenuItem
        '
        Me.LicenceToolStripMenuItem.Name = "LicenceToolStripMenuItem"
        Me.LicenceToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.LicenceToolStripMenuItem.Text = "Licence"
        '
        'QuitterToolStripMenuItem
        '
        Me.QuitterToolStripMenuItem.Name = "QuitterToolStripMenuItem"
        Me.QuitterToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.QuitterToolStripMenuItem.Text = "Quitter"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AProposToolStripMenuItem1})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(24, 20)
        Me.ToolStripMenuItem1.Text = "?"
        '
        'AProposToolStripMenuItem1
        '
        Me.AProposToolStripMenuItem1.Name = "AProposToolStripMenuItem1"
        Me.AProposToolStripMenuItem1.Size = New System.Drawing.Size(120, 22)
        Me.AProposToolStripMenuItem1.Text = "A propos "
        '
        'lInfoLecture
        '
        Me.lInfoLecture.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInfoLecture.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lInfoLecture.Location = New System.Drawing.Point(805, 235)
        Me.lInfoLecture.Name = "lInfoLecture"
        Me.lInfoLecture.Size = New System.Drawing.Size(187, 369)
        Me.lInfoLecture.TabIndex = 73
        Me.lInfoLecture.Text = resources.GetString("lInfoLecture.Text")
        '
        'chUseBasePriceListDoc2
        '
        Me.chUseBasePriceListDoc2.AutoSize = True
        Me.chUseBasePriceListDoc2.Location = New System.Drawing.Point(48, 42)
        Me.chUseBasePriceListDoc2.Name = "chUseBasePriceListDoc2"
        Me.chUseBasePriceListDoc2.Size = New System.Drawing.Size(193, 17)
        Me.chUseBasePriceListDoc2.TabIndex = 64
        Me.chUseBasePriceListDoc2.Text = "si prix à 0, utiliser cette liste de prix :"
        Me.chUseBasePriceListDoc2.UseVisualStyleBackColor = True
        '
        'cBasePriceListDoc2
        '
        Me.cBasePriceListDoc2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cBasePriceListDoc2.Enabled = False
        Me.cBasePriceListDoc2.FormattingEnabled = True
        Me.cBasePriceListDoc2.Location = New System.Drawing.Point(239, 39)
        Me.cBasePriceListDoc2.Name = "cBasePriceListDoc2"
        Me.cBasePriceListDoc2.Size = New System.Drawing.Size(166, 21)
        Me.cBasePriceListDoc2.TabIndex = 65
        '
        'FrmMaster
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1025, 629)
        Me.Controls.Add(Me.lInfoLecture)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FrmMaster"
        Me.Text = "B1-AutoPriceLists : Paramètres"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.StatutService, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.lPriceSQL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.lPriceZU, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        CType(Me.lPriceLots, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.pQuery.ResumeLayout(False)
        Me.pQuery.PerformLayout()
        Me.pListe.ResumeLayout(False)
        Me.pListe.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.gbBoM_SalesPrices.ResumeLayout(False)
        Me.gbBoM_SalesPrices.PerformLayout()
        Me.gbBoM_ProductionPrices.ResumeLayout(False)
        Me.gbBoM_ProductionPrices.PerformLayout()
        Me.gbBoM_IngredientsPrices.ResumeLayout(False)
        Me.gbBoM_IngredientsPrices.PerformLayout()
        Me.gbBoM_IngredientsPrices_Disassembly.ResumeLayout(False)
        Me.gbBoM_IngredientsPrices_Disassembly.PerformLayout()
        Me.gbBoM_IngredientsPrices_Production.ResumeLayout(False)
        Me.gbBoM_IngredientsPrices_Production.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabControl3.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.pSalesDocUnitPriceRequete.ResumeLayout(False)
        Me.pSalesDocUnitPriceRequete.PerformLayout()
        Me.pSalesDocUnitPriceList.ResumeLayout(False)
        Me.pSalesDocUnitPriceList.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.pPurDocUnitPriceRequete.ResumeLayout(False)
        Me.pPurDocUnitPriceRequete.PerformLayout()
        Me.pPurDocUnitPriceList.ResumeLayout(False)
        Me.pPurDocUnitPriceList.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cPackageList As System.Windows.Forms.ComboBox
    Friend WithEvents bImportPackageSQL As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chPrecalcSQL As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lPriceSQL As System.Windows.Forms.DataGridView
    Friend WithEvents cSQLPriceList As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents tSQLExpression As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents tPrecalcZU As System.Windows.Forms.TextBox
    Friend WithEvents chPrecalcZU As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents cPackageList_Lot As System.Windows.Forms.ComboBox
    Friend WithEvents bImportPackageLots As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents bExecZULots As System.Windows.Forms.Button
    Friend WithEvents bPlanifZuLots As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents tPrecalcLots As System.Windows.Forms.TextBox
    Friend WithEvents chPrecalcLots As System.Windows.Forms.CheckBox
    Friend WithEvents lPriceLots As System.Windows.Forms.DataGridView
    Friend WithEvents cLotsZU As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents tLotsExpression As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chUpdateLots As System.Windows.Forms.CheckBox
    Friend WithEvents pQuery As System.Windows.Forms.Panel
    Friend WithEvents tPrecalcul As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents tQuery As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents crRequete As System.Windows.Forms.RadioButton
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents pListe As System.Windows.Forms.Panel
    Friend WithEvents cBasePriceLotsFromZU As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chUpdateBasePriceDocsFromLots As System.Windows.Forms.CheckBox
    Friend WithEvents crListe As System.Windows.Forms.RadioButton
    Friend WithEvents gbBoM_SalesPrices As System.Windows.Forms.GroupBox
    Friend WithEvents chUpdateBasePriceNomVte As System.Windows.Forms.CheckBox
    Friend WithEvents cBasePriceListNomVte As System.Windows.Forms.ComboBox
    Friend WithEvents chBasePriceNomVteConvertDPA As System.Windows.Forms.CheckBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents cPriceListNomVte As System.Windows.Forms.ComboBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents gbBoM_ProductionPrices As System.Windows.Forms.GroupBox
    Friend WithEvents chBasePriceNomConvertDPA As System.Windows.Forms.CheckBox
    Friend WithEvents gbBoM_IngredientsPrices As System.Windows.Forms.GroupBox
    Friend WithEvents chUpdateCompProd As System.Windows.Forms.CheckBox
    Friend WithEvents gbBoM_IngredientsPrices_Disassembly As System.Windows.Forms.GroupBox
    Friend WithEvents cBasePriceListNomDisassembly As System.Windows.Forms.ComboBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents cTypeVentilationNomDisassembly As System.Windows.Forms.ComboBox
    Friend WithEvents chUpdateCompPrice As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chUpdateCompModel As System.Windows.Forms.CheckBox
    Friend WithEvents chUpdateCompAss As System.Windows.Forms.CheckBox
    Friend WithEvents chUpdateCompVentes As System.Windows.Forms.CheckBox
    Friend WithEvents gbBoM_IngredientsPrices_Production As System.Windows.Forms.GroupBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents cUpdateCompProd_CalculationMethod As System.Windows.Forms.ComboBox
    Friend WithEvents TabControl3 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents pSalesDocUnitPriceRequete As System.Windows.Forms.Panel
    Friend WithEvents tSalesDocUnitPriceRequete As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents pSalesDocUnitPriceList As System.Windows.Forms.Panel
    Friend WithEvents crSalesDocUnitPriceRequete As System.Windows.Forms.RadioButton
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents crSalesDocUnitPriceList As System.Windows.Forms.RadioButton
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents pPurDocUnitPriceRequete As System.Windows.Forms.Panel
    Friend WithEvents tPurDocUnitPriceRequete As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents crPurDocUnitPriceRequete As System.Windows.Forms.RadioButton
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents crPurDocUnitPriceList As System.Windows.Forms.RadioButton

End Class

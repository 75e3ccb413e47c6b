' Main settings window for the automatic price-list service. A timer shows the Windows service
' state, and the company and price-list pickers are filled from the configured company databases.
' The features on offer follow the license options, and registry settings are migrated to user
' tables when the form loads. On Load the key is set, the timer starts, static lists are filled,
' the license is applied and the migration runs. On Shown a background thread lists the companies
' that have a saved configuration. Saving a company runs that scan again, and the company dropdown
' and the scan both read the same database list from Settings(False).
Imports SAPbobsCOM
Imports System.ServiceProcess
Imports System.Threading
Imports System.Windows.Forms
Imports B1_AutoPriceLists_Tools.B1PriceLists
Imports B1_AutoPriceLists_Tools
Imports IXVINOR_ClassLib
Imports B1_AutoPriceLists_Tools.B1AutoPriceLists_Tools
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports SAPBoDI
Imports B1AutoPrixAchat.Base

Partial Public Class FrmMaster
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Control fields are declared WithEvents so that Handles clauses in the partial class can bind
    ''' to their events.
    ''' </summary>
    Friend WithEvents pPurDocUnitPriceList As System.Windows.Forms.Panel
    Friend WithEvents bDefineStandard As System.Windows.Forms.Button
    Friend WithEvents cInstance As System.Windows.Forms.ComboBox
    Friend WithEvents bNewInstance As System.Windows.Forms.Button
    Friend WithEvents tPriceSQLSpecificZU As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents crPriceSQLSpecific As System.Windows.Forms.RadioButton
    Friend WithEvents crPriceSQLStandard As System.Windows.Forms.RadioButton
    Friend WithEvents tPriceSQLComplement As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents lInfoLecture As System.Windows.Forms.Label
    Friend WithEvents cBasePriceListDoc2 As System.Windows.Forms.ComboBox
    Friend WithEvents chUseBasePriceListDoc2 As System.Windows.Forms.CheckBox

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' Disabling the timer during the refresh and enabling it again afterwards restarts the
        ' interval from the end of each status read.
        Timer1.Enabled = False
        MajEtatService()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Maps the service status to a status image and to the start and stop buttons. Running gives
    ''' image 0 and only stop enabled. Stopped gives image 1 and only start enabled. Any other
    ''' state, such as a pending one, gives image 2 and both buttons disabled. If reading the status
    ''' throws, for example when no service has that name, image 3 is shown and the buttons keep
    ''' their previous state.
    ''' </summary>
    Public Sub MajEtatService()
        Using srvcCntrl As New ServiceProcess.ServiceController()
        Try
            srvcCntrl.ServiceName = "B1AutoPriceLists"
            Select Case srvcCntrl.Status
                Case ServiceControllerStatus.Running
                    StatutService.Image = Me.ImageList1.Images.Item(0)
                    Me.bDemarrer.Enabled = False
                    Me.bArreter.Enabled = True
                Case ServiceControllerStatus.Stopped
                    StatutService.Image = Me.ImageList1.Images.Item(1)
                    Me.bDemarrer.Enabled = True
                    Me.bArreter.Enabled = False
                Case Else
                    StatutService.Image = Me.ImageList1.Images.Item(2)
                    Me.bDemarrer.Enabled = False
                    Me.bArreter.Enabled = False
            End Select
        Catch ex As Exception
            StatutService.Image = Me.ImageList1.Images.Item(3)
        End Try
        End Using
    End Sub

    Private Sub cSociete_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cSociete.DropDown
        Try
            ' Clearing before refilling rebuilds the list on every opening, so companies added
            ' since the last opening appear and earlier entries are not duplicated.
            cSociete.Items.Clear()

            For xI As Integer = 0 To B1AutoPriceLists_Tools.Settings(False).DBCount - 1
                cSociete.Items.Add(B1AutoPriceLists_Tools.Settings(False).DBItem(xI).name)
            Next


        Catch ex As Exception
            MsgBox("Erreur #" & Err.Number.ToString & " : " & Err.Description, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Connects to the selected company with GetConnection and fills every price-list picker from
    ''' one recordset. When no company is selected, all pickers keep their current contents. Any
    ''' error is shown in a message box, and the pickers may then be left partly filled.
    ''' </summary>
    Private Sub LoadDBValues(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oSociete As SAPbobsCOM.Company = New SAPbobsCOM.Company
        Try
            If cSociete.Text <> "" Then
                oSociete = GetConnection(cSociete.Text, Nothing)
                Dim RSCode As SAPbobsCOM.Recordset
                RSCode = oSociete.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

                RSCode.DoQuery("Select ""ListName"" from OPLN ")

                cZUPriceList.Items.Clear()
                cSQLPriceList.Items.Clear()
                cPriceListNom.Items.Clear()
                cPriceListNomVte.Items.Clear()
                cBasePriceListDoc.Items.Clear()
                cBasePriceListDoc2.Items.Clear()
                cBasePriceListNom.Items.Clear()
                cBasePriceListNomVte.Items.Clear()
                cBasePriceListNomDisassembly.Items.Clear()
                cUnitPriceListSalesDoc.Items.Clear()
                cUnitPriceListPurDoc.Items.Clear()

                ' Only the five bill-of-materials pickers get this entry, and they get it first.
                ' In those pickers index 0 is the entry and the real price lists start at index 1,
                ' while in the other pickers they start at index 0.
                cBasePriceListNom.Items.Add("(Liste définie dans la nomenclature)")
                cPriceListNom.Items.Add("(Liste définie dans la nomenclature)")
                cBasePriceListNomVte.Items.Add("(Liste définie dans la nomenclature)")
                cPriceListNomVte.Items.Add("(Liste définie dans la nomenclature)")
                cBasePriceListNomDisassembly.Items.Add("(Liste définie dans la nomenclature)")

                ' Each price-list name is appended to all eleven pickers in the order the query
                ' returns them, so a given list has the same relative position in each picker.
                Do Until RSCode.EoF
                    cZUPriceList.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cSQLPriceList.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cBasePriceListDoc.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cBasePriceListDoc2.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cBasePriceListNom.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cBasePriceListNomVte.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cPriceListNomVte.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cPriceListNom.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cBasePriceListNomDisassembly.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cUnitPriceListSalesDoc.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)
                    cUnitPriceListPurDoc.Items.Add(RSCode.Fields.Item("ListName").Value.ToString)

                    RSCode.MoveNext()
                Loop

                ' The two pseudo entries go after the real lists and only into the seven base and
                ' unit pickers. For example, with three price lists cBasePriceListNom ends with
                ' six items: the nomenclature entry, the three lists, then these two entries.
                cBasePriceListDoc.Items.Add("(Dernier Prix d'achat)")
                cBasePriceListDoc2.Items.Add("(Dernier Prix d'achat)")
                cBasePriceListNom.Items.Add("(Dernier Prix d'achat)")
                cBasePriceListNomVte.Items.Add("(Dernier Prix d'achat)")
                cBasePriceListNomDisassembly.Items.Add("(Dernier Prix d'achat)")
                cUnitPriceListSalesDoc.Items.Add("(Dernier Prix d'achat)")
                cUnitPriceListPurDoc.Items.Add("(Dernier Prix d'achat)")

                cBasePriceListDoc.Items.Add("(Dernier Prix déterminé)")
                cBasePriceListDoc2.Items.Add("(Dernier Prix déterminé)")
                cBasePriceListNom.Items.Add("(Dernier Prix déterminé)")
                cBasePriceListNomVte.Items.Add("(Dernier Prix déterminé)")
                cBasePriceListNomDisassembly.Items.Add("(Dernier Prix déterminé)")
                cUnitPriceListSalesDoc.Items.Add("(Dernier Prix déterminé)")
                cUnitPriceListPurDoc.Items.Add("(Dernier Prix déterminé)")


                ' The same recordset is reused for each query, and each DoQuery replaces the
                ' previous result.
                RSCode.DoQuery("Select ""CurrCode"" from OCRN")
                cZuCurrency.Items.Clear()
                Do Until RSCode.EoF
                    cZuCurrency.Items.Add(RSCode.Fields.Item("CurrCode").Value.ToString)
                    RSCode.MoveNext()
                Loop

                ' Lists the item-master user fields whose TypeID is 'B'. The "U_" prefix is added
                ' because user-defined columns carry that prefix in the database.
                RSCode.DoQuery("select ""AliasID"" from CUFD where ""TableID""='OITM' and ""TypeID""='B'")
                cZu.Items.Clear()
                Do Until RSCode.EoF
                    cZu.Items.Add("U_" & RSCode.Fields.Item("AliasID").Value.ToString)
                    RSCode.MoveNext()
                Loop

                ' The same batch-table field list fills both lot pickers, so they always offer
                ' identical choices.
                RSCode.DoQuery("select ""AliasID"" from CUFD where ""TableID""='OBTN' and ""TypeID""='B'")
                cLotsZU.Items.Clear()
                cBasePriceLotsFromZU.Items.Clear()
                Do Until RSCode.EoF
                    cLotsZU.Items.Add("U_" & RSCode.Fields.Item("AliasID").Value.ToString)
                    cBasePriceLotsFromZU.Items.Add("U_" & RSCode.Fields.Item("AliasID").Value.ToString)
                    RSCode.MoveNext()
                Loop

            End If

        Catch ex As Exception
            MsgBox("Erreur #" & Err.Number.ToString & " : " & Err.Description, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMaster_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Chargement de la Clé
        IXVINOR_GeneralServiceSettings.clsGeneralSetting.Key = B1AutoPrixAchatKey
        ' The key assignment comes before everything else in the handler, and the timer starts
        ' before any of the steps that may fail, so the service status keeps refreshing even if
        ' those steps report an error.
        Me.Timer1.Start()

        Try
            LoadStaticData()
        Catch ex As Exception
            MsgBox("Erreur lors du chargement des données statiques avec le message suivant : " & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, MsgBoxStyle.Critical, "Erreur LoadStaticData")
        End Try

        ' The license check runs after the static lists are filled. An error in LoadStaticData is
        ' only reported and does not stop it.
        UpdateFromLicence()

        Try
            ' Migration runs last, and its errors are reported without stopping the form from
            ' opening.
            MigrateParamsRegistryToUDT()
        Catch ex As Exception
            MsgBox("Erreur lors de la migration du paramétrage entre la base de registre et la base de données avec le message suivant : " & ControlChars.NewLine & ex.Message, MsgBoxStyle.Critical, "Erreur Migration")
        End Try

    End Sub

    Private Sub frmMaster_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The company scan connects to each configured company and can be slow. It runs on its own
        ' thread, started once the form is shown, so the form opens without waiting for it.
        Dim oSocieteThread As New Threading.Thread(AddressOf MajetatSociete)
        oSocieteThread.Start()
    End Sub

    ''' <summary>
    ''' For each company section in the registry that passes CheckInstall_UMD, loads the settings
    ''' from the registry, saves them to the user table, and only then deletes the registry copy. If
    ''' SaveToUDT throws, the registry entry survives and is migrated again at the next start.
    ''' Sections that fail the check stay in the registry and are tried on every load.
    ''' </summary>
    Private Sub MigrateParamsRegistryToUDT()
        Dim lstSections() As String

        lstSections = IXVINOR_ClassLib.Objets.GlobalGetSettingsList("B1AutoPriceLists", "ConfigSociété", Nothing)
        If lstSections IsNot Nothing Then
            Dim Section As String
            For Each Section In lstSections
                Try
                    If B1AutoPriceLists_Tools.CheckInstall_UMD(Section) = True Then

                        Dim oPricelists = B1PriceLists.LoadFromRegistry(Section)

                        oPricelists.SaveToUDT()
                        oPricelists.DeleteFromRegistry(False)
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message & ControlChars.NewLine & ex.StackTrace, MsgBoxStyle.Critical, "Erreur sur migration du paramétrage de la société " & Section)
                    ' Only errors whose message starts with the connection-failure text offer to
                    ' drop the section. Any other failure keeps the registry entry untouched.
                    If ex.Message.StartsWith("Erreur lors de la récupération de la connexion DI API") Then
                        If MsgBox("Une erreur de connexion a été détectée dans votre paramétrage pour la société """ & Section & """." & ControlChars.NewLine _
                                      & "La paramétrage de cette connexion n'étant pas activable, voulez-vous supprimer le paramétrage de la base de registre ?", MsgBoxStyle.YesNo, "Erreur sur migration du paramétrage de la société " & Section) = MsgBoxResult.Yes Then
                            IXVINOR_ClassLib.Objets.GlobalDropSetting("B1AutoPriceLists", "ConfigSociété", Section, False, Nothing)
                        End If
                    End If
                End Try
            Next
        End If
    End Sub

    Private Sub LoadStaticData()
        cTypeVentilationNomDisassembly.Items.Clear()
        ' This picker shows the display text from en_DisassemblyBoM_VentilationType_ToString, not
        ' the enum names.
        For Each xVenti As B1PriceLists.en_DisassemblyBoM_VentilationType In [Enum].GetValues(GetType(B1PriceLists.en_DisassemblyBoM_VentilationType))
            cTypeVentilationNomDisassembly.Items.Add(B1PriceLists.en_DisassemblyBoM_VentilationType_ToString(xVenti))
        Next

        cUpdateCompProd_CalculationMethod.Items.Clear()
        ' This picker holds the raw enum names, so its Text can be turned back into the enum with
        ' Enum.Parse. It defaults to Standard.
        For Each str As String In [Enum].GetNames(GetType(B1PriceLists.en_UpdateNomenclatureProdComp_CalculationMethod))
            cUpdateCompProd_CalculationMethod.Items.Add(str)
        Next
        cUpdateCompProd_CalculationMethod.Text = [Enum].GetName(GetType(B1PriceLists.en_UpdateNomenclatureProdComp_CalculationMethod), B1PriceLists.en_UpdateNomenclatureProdComp_CalculationMethod.Standard)

    End Sub

    Private Sub UpdateFromLicence()
        Try
            LorriNo.LicenseLib.AppName = "B1AutoPriceLists"
            ' The warning appears when CheckLicense returns non-zero, or when none of the six
            ' feature options is present. Options are matched by substring on the upper-cased
            ' string, so matching ignores case, and an option name also matches inside any longer
            ' option that contains it.
            If LorriNo.LicenseLib.CheckLicense(LorriNo.LicenseLib.en_StorageType.RegistryLocalMachine) <> 0 OrElse (Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATELIST") And Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATEDOCS") And Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATENOM") And Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATEUNITPRICE") And Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATESNLOTS") And Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATEDISASSEMBLYNOM")) Then
                MsgBox("Veuillez vérifier votre licence B1AutoPriceLists", vbExclamation, "Licence B1AutoPriceLists")
            End If

            'Gestion contextuelle
            If Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATELIST") Then
                ' A missing option unchecks the related checkboxes as well as disabling them, so
                ' the feature ends up switched off rather than frozen in its previous state. When
                ' the option is present, the boxes are enabled but left unchecked.
                bExecListe.Enabled = False
                chUpdateSQL.Checked = False
                chUpdateZU.Checked = False
                chUpdateSQL.Enabled = False
                chUpdateZU.Enabled = False
            Else
                bExecListe.Enabled = True
                chUpdateSQL.Enabled = True
                chUpdateZU.Enabled = True
            End If

            If Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATEDOCS") Then
                bExecDocs.Enabled = False
                chUpdateBasePriceDocs.Checked = False
                chUpdateBasePriceDocs.Enabled = False
            Else
                bExecDocs.Enabled = True
                chUpdateBasePriceDocs.Enabled = True
            End If

            If Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATENOM") Then
                bExecNom.Enabled = False
                chUpdateBasePriceNom.Checked = False
                chUpdateBasePriceNom.Enabled = False
                chUpdateCompPrice.Checked = False
                chUpdateCompPrice.Enabled = False
            Else
                bExecNom.Enabled = True
                chUpdateBasePriceNom.Enabled = True
                chUpdateCompPrice.Enabled = True
            End If

            If Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATEUNITPRICE") Then
                bExecUnitPrice.Enabled = False
                chUpdateUnitPriceDocs.Checked = False
                chUpdateUnitPriceDocs.Enabled = False
            Else
                bExecUnitPrice.Enabled = True
                chUpdateUnitPriceDocs.Enabled = True
            End If

            If Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATESNLOTS") Then
                bExecZULots.Enabled = False
                chUpdateLots.Checked = False
                chUpdateLots.Enabled = False
                chUpdateBasePriceDocsFromLots.Checked = False
                chUpdateBasePriceDocsFromLots.Enabled = False
            Else
                bExecZULots.Enabled = True
                chUpdateLots.Enabled = True
                chUpdateBasePriceDocsFromLots.Enabled = True
            End If

            If Not LorriNo.LicenseLib.Options.ToUpper.Contains("UPDATEDISASSEMBLYNOM") Then
                gbBoM_IngredientsPrices_Production.Visible = False
            Else
                gbBoM_IngredientsPrices_Production.Visible = True
            End If

            ' The READING_CONN option only controls whether the information label is visible.
            lInfoLecture.Visible = LorriNo.LicenseLib.Options.ToUpper.Contains("READING_CONN")
        Catch ex As Exception
            MsgBox("Erreur #" & Err.Number.ToString & " : " & Err.Description, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs either on the background thread started from Shown or on the UI thread after a save, so
    ''' every status-bar write goes through Invoke. A company counts as configured when LoadFromUDT
    ''' returns an object for it.
    ''' </summary>
    Private Sub MajetatSociete()
        Try
            Me.Invoke(Sub() tStatusText.Text = "Chargement des sociétés paramétrées en cours...")
            Dim oListeSoc = "Sociétés paramétrées : "

            For index As Integer = 0 To Settings(False).DBCount - 1
                Try
                    ' A failure while loading one company is swallowed, so that company is left
                    ' out and the scan carries on with the others.
                    If LoadFromUDT(Settings(False).DBItem(index).name, 0, Nothing) IsNot Nothing Then oListeSoc &= """" & Settings(False).DBItem(index).name & """ ,"
                Catch ex As Exception
                End Try
            Next

            ' If the text still equals the bare prefix, no company matched. Otherwise the trailing
            ' two characters " ," are cut off. For example, companies A and B give the prefix
            ' followed by "A" ,"B" , which becomes the prefix followed by "A" ,"B".
            If oListeSoc = "Sociétés paramétrées : " Then
                oListeSoc = "Aucunes sociétés paramétrées"
            Else
                oListeSoc = oListeSoc.Substring(0, oListeSoc.Length - 2)
            End If

            Me.Invoke(Sub() tStatusText.Text = oListeSoc)
        Catch ex As Exception
            ' A window closed before the scan ends has no status bar left to write to.
            If IsHandleCreated Then Me.Invoke(Sub() tStatusText.Text = "Aucunes sociétés paramétrées")
        End Try
    End Sub

    Private Sub bSaveSoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bSaveSoc.Click
        Dim oParamsSoc As B1PriceLists

        ' CreateSociete builds the settings from the form. An empty DBName is treated as an
        ' invalid definition, and nothing is saved.
        oParamsSoc = CreateSociete()
        If oParamsSoc.DBName = "" Then
            MsgBox("Définition du processus de mise à jour incorrect", MsgBoxStyle.Exclamation)
        Else
            oParamsSoc.SaveToUDT()
            ' The scan runs again on the UI thread so that the status bar includes the company
            ' just saved. The form waits until every company has been checked.
            MajetatSociete()
        End If
    End Sub

End Class

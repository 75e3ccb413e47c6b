' Connects the company and instance pickers to a B1PriceLists configuration object, moving
' settings between that object and the form's controls in both directions. LoadSociete copies an
' object into the checkboxes, texts, radio pairs and the three grids, and CreateSociete builds a
' new object back from them. Picking a company checks its installation, binds that company's
' instances to cInstance and then calls the instance handler by hand. The instance handler reads
' the stored configuration from LoadFromUDT and passes it to LoadSociete. Instance code 0 is
' handled as the standard instance: its setting keys carry no suffix, and promoting another
' instance swaps the schedule settings stored under the two keys.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports B1_AutoPriceLists_Tools.B1AutoPriceLists_Tools
Imports B1_AutoPriceLists_Tools.B1PriceLists
Imports SAPbobsCOM
Imports IXVINOR_GeneralServiceSettings.IXVINOR.Constantes
Imports LorriNo.MG2SBOApplicationClass
Imports IXVINOR_ClassLib.IXVINORLogService
Imports IXVINOR_ClassLib


Partial Public Class FrmMaster
  Inherits System.Windows.Forms.Form


#Region "Fonctions Gestion société"
  ''' <summary>
  ''' Pushes a configuration object into the form; passing Nothing takes the Else branch, which
  ''' unticks the options and empties the grids and list texts instead.
  ''' </summary>
  Private Sub LoadSociete(ByVal pSociete As B1_AutoPriceLists_Tools.B1PriceLists)

    ' Runs before the branch, so LoadDBValues is called with both arguments Nothing on both the
    ' loading path and the reset path.
    Me.LoadDBValues(Nothing, Nothing)
    If pSociete IsNot Nothing Then


      Me.cSociete.Text = pSociete.DBName
      ' The three grids are emptied before being refilled, so rows from the previously shown
      ' instance never mix with the new ones.
      lPriceZU.Rows.Clear()
      lPriceSQL.Rows.Clear()
      lPriceLots.Rows.Clear()

      ' The two SQL mode radios get opposite values from one flag, so exactly one of them ends up
      ' checked; CreateSociete reads only the Specific one back.
      crPriceSQLSpecific.Checked = pSociete.SQL_LoadItemSpecificZUMode
      crPriceSQLStandard.Checked = Not pSociete.SQL_LoadItemSpecificZUMode
      tPriceSQLSpecificZU.Text = pSociete.SQL_LoadItemSpecificZU
      tPriceSQLComplement.Text = pSociete.SQL_LoadItemComplement

      Me.chUpdateZU.Checked = pSociete.UpdatePricesFromZU
      chPrecalcZU.Checked = pSociete.ZU_Do_Precalcul
      tPrecalcZU.Text = pSociete.ZU_Precalcul
      ' Each row is added empty and then filled. If reading an index throws, the half-built row is
      ' removed, so the grid keeps only complete rows. For example, with ZU_ListCount = 3 and a
      ' failure at index 1, rows for indexes 0 and 2 remain.
      For index As Integer = 0 To pSociete.ZU_ListCount - 1
        Dim newRow As Integer = lPriceZU.Rows.Add
        Try
          lPriceZU.Rows(newRow).Cells("cZUPriceList").Value = pSociete.ZU_ListName(index)
          lPriceZU.Rows(newRow).Cells("cZU").Value = pSociete.ZU_Src(index)
          lPriceZU.Rows(newRow).Cells("cZUCurrency").Value = pSociete.ZU_Devise(index)
        Catch ex As Exception
          lPriceZU.Rows.RemoveAt(newRow)
        End Try

      Next
      Me.chUpdateSQL.Checked = pSociete.UpdatePricesFromSQL
      chPrecalcSQL.Checked = pSociete.SQL_Do_Precalcul
      tPrecalcSQL.Text = pSociete.SQL_Precalcul

      ' Same add-then-fill pattern as the ZU grid; a row that fails while being filled is dropped.
      For index As Integer = 0 To pSociete.SQL_ListCount - 1
        Dim newRow As Integer = lPriceSQL.Rows.Add
        Try
          lPriceSQL.Rows(newRow).Cells("cSQLPriceList").Value = pSociete.SQL_ListName(index)
          lPriceSQL.Rows(newRow).Cells("tSQLExpression").Value = pSociete.SQL_Src(index)
        Catch ex As Exception
          lPriceSQL.Rows.RemoveAt(newRow)
        End Try
      Next

      Me.chUpdateBasePriceDocs.Checked = pSociete.UpdateBasePriceOnDoc
      Me.chDevis.Checked = pSociete.UpdateQuotation
      Me.chCommandes.Checked = pSociete.UpdateOrders
      Me.chBL.Checked = pSociete.UpdateDeliveries
      Me.chRetours.Checked = pSociete.UpdateReturns
      Me.chFactures.Checked = pSociete.UpdateInvoices
      Me.chAvoir.Checked = pSociete.UpdateCreditNotes
      Me.tFiltreDoc.Text = pSociete.DocumentToUpdate

      Me.cBasePriceListDoc.Text = pSociete.BasePriceListDoc

      Me.chUseBasePriceListDoc2.Checked = pSociete.UseBasePriceListDoc2
      Me.cBasePriceListDoc2.Text = pSociete.BasePriceListDoc2

      Me.chUpdateBasePriceDocsFromLots.Checked = pSociete.UpdateBasePriceDocsFromLots
      Me.cBasePriceLotsFromZU.Text = pSociete.BasePriceZULots

      crRequete.Checked = pSociete.BasePriceFromQuery
      crListe.Checked = Not pSociete.BasePriceFromQuery
      tQuery.Text = pSociete.BasePriceQuery
      tPrecalcul.Text = pSociete.BasePricePrecalcul

      Me.chUpdateBasePriceNom.Checked = pSociete.UpdateNomenclatureCostPrice
      Me.cBasePriceListNom.Text = pSociete.BasePriceNomenclautreComponents
      Me.cPriceListNom.Text = pSociete.TargetPriceListNomenclatures
      Me.chBasePriceNomConvertDPA.Checked = pSociete.UpdateNomenclatureConvertDPA

      Me.chUpdateBasePriceNomVte.Checked = pSociete.UpdateNomenclatureVteCostPrice
      Me.cBasePriceListNomVte.Text = pSociete.BasePriceNomenclautreVteComponents
      Me.cPriceListNomVte.Text = pSociete.TargetPriceListNomenclaturesVte
      Me.chBasePriceNomVteConvertDPA.Checked = pSociete.UpdateNomenclatureVteConvertDPA


      Me.chUpdateCompPrice.Checked = pSociete.UpdateNomenclatureCompPrice
      Me.chUpdateCompAss.Checked = pSociete.UpdateNomenclatureAssComp
      Me.chUpdateCompModel.Checked = pSociete.UpdateNomenclatureModelComp
      Me.chUpdateCompVentes.Checked = pSociete.UpdateNomenclatureVentesComp
      Me.chUpdateCompProd.Checked = pSociete.UpdateNomenclatureProdComp
      ' Enum.GetName turns the stored method value into its name. CreateSociete parses this same
      ' text back with Enum.Parse, so the combo's items must be exactly the enum member names.
      Me.cUpdateCompProd_CalculationMethod.Text = [Enum].GetName(GetType(en_UpdateNomenclatureProdComp_CalculationMethod), pSociete.UpdateNomenclatureProdComp_CalculationMethod)

      Me.cBasePriceListNomDisassembly.Text = pSociete.DisassemblyBoM_BasePrice
      ' Written with en_DisassemblyBoM_VentilationType_ToString and read back in CreateSociete
      ' with en_DisassemblyBoM_VentilationType_ToEnum, so the two converters must agree on the
      ' text.
      Me.cTypeVentilationNomDisassembly.Text = en_DisassemblyBoM_VentilationType_ToString(pSociete.DisassemblyBoM_VentilationType)

      Me.chUpdateUnitPriceDocs.Checked = pSociete.UpdateUnitPriceOnDoc
      Me.chCommandeFUnitPrice.Checked = pSociete.UpdateUnitPriceOnPurchaseOrders
      Me.chAOUnitPrice.Checked = pSociete.UpdateUnitPriceOnPurchaseQuotations

      Me.chCommandeUnitPrice.Checked = pSociete.UpdateUnitPriceOnSalesOrders
      Me.chDevisUnitPrice.Checked = pSociete.UpdateUnitPriceOnSalesQuotations
      Me.cUnitPriceListSalesDoc.Text = pSociete.UnitPriceListSalesDoc
      Me.cUnitPriceListPurDoc.Text = pSociete.UnitPriceListPurDoc
      Me.tFiltrePurDocUnitPrice.Text = pSociete.UnitPricePurchaseDocumentToUpdate
      Me.tFiltreSalesDocUnitPrice.Text = pSociete.UnitPriceSalesDocumentToUpdate

      ' Query mode checks the Requete radio, and list mode checks the List radio; the purchase
      ' pair below follows the same rule.
      Me.crSalesDocUnitPriceList.Checked = Not pSociete.UnitPriceListSalesDocQueryMode
      Me.crSalesDocUnitPriceRequete.Checked = pSociete.UnitPriceListSalesDocQueryMode
      Me.tSalesDocUnitPriceRequete.Text = pSociete.UnitPriceListSalesDocQuery

      Me.crPurDocUnitPriceList.Checked = Not pSociete.UnitPriceListPurDocQueryMode
      Me.crPurDocUnitPriceRequete.Checked = pSociete.UnitPriceListPurDocQueryMode
      Me.tPurDocUnitPriceRequete.Text = pSociete.UnitPriceListPurDocQuery

      chUpdateLots.Checked = pSociete.UpdateZULots
      chPrecalcLots.Checked = pSociete.Lots_Do_Precalcul
      tPrecalcLots.Text = pSociete.Lots_Precalcul
      ' Lots expressions load with the same add-then-fill pattern, dropping any row whose values
      ' throw.
      For index As Integer = 0 To pSociete.Lots_ZUCount - 1
        Dim newRow As Integer = lPriceLots.Rows.Add
        Try
          lPriceLots.Rows(newRow).Cells("cLotsZU").Value = pSociete.Lots_ZUName(index)
          lPriceLots.Rows(newRow).Cells("tLotsExpression").Value = pSociete.Lots_Src(index)
        Catch ex As Exception
          lPriceLots.Rows.RemoveAt(newRow)
        End Try

      Next

    Else
      ' Reset path. The unit-price radio pairs fall back to list mode, with the List radio checked
      ' and the Requete radio cleared.
      lPriceZU.Rows.Clear()
      lPriceSQL.Rows.Clear()
      Me.chUpdateZU.Checked = False
      Me.chUpdateSQL.Checked = False


      Me.chUpdateBasePriceDocs.Checked = False
      Me.chDevis.Checked = False
      Me.chCommandes.Checked = False
      Me.chBL.Checked = False
      Me.chRetours.Checked = False
      Me.chFactures.Checked = False
      Me.chAvoir.Checked = False
      Me.tFiltreDoc.Text = ""


      Me.cBasePriceListDoc.Text = ""


      Me.chUseBasePriceListDoc2.Checked = False
      Me.cBasePriceListDoc2.Text = ""


      Me.chUpdateBasePriceDocsFromLots.Checked = False
      Me.cBasePriceLotsFromZU.Text = ""


      Me.chUpdateBasePriceNom.Checked = False
      Me.cBasePriceListNom.Text = ""
      Me.cPriceListNom.Text = ""
      chBasePriceNomConvertDPA.Checked = False

      Me.chUpdateBasePriceNomVte.Checked = False
      Me.cBasePriceListNomVte.Text = ""
      Me.cPriceListNomVte.Text = ""
      Me.chBasePriceNomVteConvertDPA.Checked = False

      Me.chUpdateCompPrice.Checked = False
      Me.chUpdateCompAss.Checked = False
      Me.chUpdateCompModel.Checked = False
      Me.chUpdateCompVentes.Checked = False
      Me.chUpdateCompProd.Checked = False


      Me.chUpdateUnitPriceDocs.Checked = False
      Me.chCommandeFUnitPrice.Checked = False
      Me.chAOUnitPrice.Checked = False

      Me.chCommandeUnitPrice.Checked = False
      Me.chDevisUnitPrice.Checked = False
      Me.cUnitPriceListSalesDoc.Text = ""
      Me.cUnitPriceListPurDoc.Text = ""
      Me.tFiltrePurDocUnitPrice.Text = ""
      Me.tFiltreSalesDocUnitPrice.Text = ""

      Me.crSalesDocUnitPriceList.Checked = True
      Me.crSalesDocUnitPriceRequete.Checked = False
      Me.tSalesDocUnitPriceRequete.Text = ""

      Me.crPurDocUnitPriceList.Checked = True
      Me.crPurDocUnitPriceRequete.Checked = False
      Me.tPurDocUnitPriceRequete.Text = ""

      lPriceLots.Rows.Clear()
      chUpdateLots.Checked = False

    End If
  End Sub

  ''' <summary>
  ''' Builds a fresh object from the controls without changing them. Each section is copied only
  ''' when its master checkbox is ticked; otherwise its properties keep whatever the B1PriceLists
  ''' constructor gives them.
  ''' </summary>
  Private Function CreateSociete() As B1_AutoPriceLists_Tools.B1PriceLists
    Dim newSociete As New B1_AutoPriceLists_Tools.B1PriceLists
    newSociete.DBName = Me.cSociete.Text
    ' Instance is taken from the selected code of cInstance, as bound in
    ' cSociete_SelectedIndexChanged.
    newSociete.Instance = Me.cInstance.SelectedValue
    If Me.chUpdateZU.Checked Then
      'Récupération liste des tarifs à charger depuis ZU
      Dim countZU As Integer = 0
      newSociete.ZU_Do_Precalcul = chPrecalcZU.Checked
      newSociete.ZU_Precalcul = tPrecalcZU.Text
      ' Stops one row before the end, which skips the grid's last row (the new-row line of an
      ' editable grid). For example, 4 visible rows gives indexes 0 to 2.
      For index As Integer = 0 To lPriceZU.Rows.Count - 2
        ' A row with any empty cell is skipped silently. If AddPriceList_FromZU throws, the
        ' exception is swallowed and the row is not counted.
        If lPriceZU.Rows(index).Cells("cZUPriceList").Value IsNot Nothing AndAlso lPriceZU.Rows(index).Cells("cZu").Value IsNot Nothing AndAlso lPriceZU.Rows(index).Cells("cZuCurrency").Value IsNot Nothing Then
          Try
            newSociete.AddPriceList_FromZU(CStr(lPriceZU.Rows(index).Cells("cZUPriceList").Value), CStr(lPriceZU.Rows(index).Cells("cZu").Value), CStr(lPriceZU.Rows(index).Cells("cZuCurrency").Value))
            countZU += 1
          Catch ex As Exception

          End Try
        End If
      Next
      ' The flag comes from the number of accepted rows, not from the checkbox. A ticked box with
      ' no valid rows still saves UpdatePricesFromZU = False.
      newSociete.UpdatePricesFromZU = (countZU <> 0)

    End If

    If Me.chUpdateSQL.Checked Then
      'Récupération liste des tarifs à charger depuis SQL

      newSociete.SQL_Do_Precalcul = chPrecalcSQL.Checked
      newSociete.SQL_Precalcul = tPrecalcSQL.Text


      ' Only the Specific radio is stored; Standard is taken as its complement, matching how
      ' LoadSociete sets the pair.
      newSociete.SQL_LoadItemSpecificZUMode = crPriceSQLSpecific.Checked

      newSociete.SQL_LoadItemSpecificZU = tPriceSQLSpecificZU.Text
      newSociete.SQL_LoadItemComplement = tPriceSQLComplement.Text

      Dim countSQL As Integer = 0
      ' Same trailing-row skip and silent rejection as the ZU loop above.
      For index As Integer = 0 To lPriceSQL.Rows.Count - 2
        If lPriceSQL.Rows(index).Cells("cSQLPriceList").Value IsNot Nothing AndAlso lPriceSQL.Rows(index).Cells("tSQLExpression").Value IsNot Nothing Then
          Try
            newSociete.AddPriceList_FromSQL(CStr(lPriceSQL.Rows(index).Cells("cSQLPriceList").Value), CStr(lPriceSQL.Rows(index).Cells("tSQLExpression").Value))
            countSQL += 1
          Catch ex As Exception

          End Try
        End If
      Next
      ' As with ZU, the SQL update is enabled only if at least one row was added successfully.
      newSociete.UpdatePricesFromSQL = (countSQL <> 0)

    End If

    If Me.chUpdateLots.Checked Then
      newSociete.Lots_Do_Precalcul = chPrecalcLots.Checked
      newSociete.Lots_Precalcul = tPrecalcLots.Text

      Dim countLots As Integer = 0
      ' Same trailing-row skip and silent rejection as the other grids.
      For index As Integer = 0 To lPriceLots.Rows.Count - 2
        If lPriceLots.Rows(index).Cells("cLotsZU").Value IsNot Nothing AndAlso lPriceLots.Rows(index).Cells("tLotsExpression").Value IsNot Nothing Then
          Try
            newSociete.AddZULots(CStr(lPriceLots.Rows(index).Cells("cLotsZU").Value), CStr(lPriceLots.Rows(index).Cells("tLotsExpression").Value))
            countLots += 1
          Catch ex As Exception

          End Try
        End If
      Next
      ' Lots updating stays off unless at least one row was accepted by AddZULots.
      newSociete.UpdateZULots = (countLots <> 0)
    End If


    If Me.chUpdateBasePriceDocs.Checked Then
      'Récupération liste des documents à mettre à jour avec les prix de base
      newSociete.UpdateBasePriceOnDoc = True
      newSociete.UpdateQuotation = chDevis.Checked
      newSociete.UpdateOrders = chCommandes.Checked
      newSociete.UpdateDeliveries = chBL.Checked
      newSociete.UpdateReturns = chRetours.Checked
      newSociete.UpdateInvoices = chFactures.Checked
      newSociete.UpdateCreditNotes = chAvoir.Checked
      newSociete.DocumentToUpdate = tFiltreDoc.Text
      newSociete.BasePriceListDoc = cBasePriceListDoc.Text
      newSociete.UseBasePriceListDoc2 = chUseBasePriceListDoc2.Checked
      newSociete.BasePriceListDoc2 = cBasePriceListDoc2.Text
      newSociete.BasePriceZULots = cBasePriceLotsFromZU.Text
      ' Lots-based base prices are enabled only when the box is ticked and a lots source is filled
      ' in. A ticked box with an empty combo gives False.
      newSociete.UpdateBasePriceDocsFromLots = (chUpdateBasePriceDocsFromLots.Checked AndAlso newSociete.BasePriceZULots IsNot Nothing AndAlso newSociete.BasePriceZULots <> "")
      ' Only the Requete radio is stored; crListe is its complement when loading.
      newSociete.BasePriceFromQuery = crRequete.Checked
      newSociete.BasePricePrecalcul = tPrecalcul.Text
      newSociete.BasePriceQuery = tQuery.Text
    End If


    If Me.chUpdateBasePriceNom.Checked Then
      'Récupération liste des documents à mettre à jour avec les prix de base
      newSociete.UpdateNomenclatureCostPrice = True
      newSociete.BasePriceNomenclautreComponents = cBasePriceListNom.Text
      newSociete.TargetPriceListNomenclatures = cPriceListNom.Text
      newSociete.UpdateNomenclatureConvertDPA = chBasePriceNomConvertDPA.Checked
    End If

    If Me.chUpdateBasePriceNomVte.Checked Then
      'Récupération liste des documents à mettre à jour avec les prix de base
      newSociete.UpdateNomenclatureVteCostPrice = True
      newSociete.BasePriceNomenclautreVteComponents = cBasePriceListNomVte.Text
      newSociete.TargetPriceListNomenclaturesVte = cPriceListNomVte.Text
      newSociete.UpdateNomenclatureVteConvertDPA = chBasePriceNomVteConvertDPA.Checked
    End If


    If Me.chUpdateCompPrice.Checked Then
      'Récupération liste des documents à mettre à jour avec les prix de base
      newSociete.UpdateNomenclatureCompPrice = True

      newSociete.UpdateNomenclatureAssComp = chUpdateCompAss.Checked
      newSociete.UpdateNomenclatureVentesComp = chUpdateCompVentes.Checked
      newSociete.UpdateNomenclatureModelComp = chUpdateCompModel.Checked
      newSociete.UpdateNomenclatureProdComp = chUpdateCompProd.Checked
      ' The combo text must be an enum member name. An empty or unknown text makes Enum.Parse
      ' throw, and nothing in CreateSociete catches it.
      newSociete.UpdateNomenclatureProdComp_CalculationMethod = [Enum].Parse(GetType(en_UpdateNomenclatureProdComp_CalculationMethod), cUpdateCompProd_CalculationMethod.Text)
      ' The disassembly base price and distribution type are stored only when the chosen method is
      ' Disassembly; otherwise they stay at their defaults.
      If newSociete.UpdateNomenclatureProdComp_CalculationMethod = en_UpdateNomenclatureProdComp_CalculationMethod.Disassembly Then
        newSociete.DisassemblyBoM_BasePrice = cBasePriceListNomDisassembly.Text
        newSociete.DisassemblyBoM_VentilationType = en_DisassemblyBoM_VentilationType_ToEnum(cTypeVentilationNomDisassembly.Text)
      End If

    End If

    If Me.chUpdateUnitPriceDocs.Checked Then
      'Récupération liste des documents à mettre à jour avec les prix unitaires

      newSociete.UpdateUnitPriceOnDoc = chUpdateUnitPriceDocs.Checked
      newSociete.UpdateUnitPriceOnPurchaseOrders = chCommandeFUnitPrice.Checked
      newSociete.UpdateUnitPriceOnPurchaseQuotations = chAOUnitPrice.Checked

      newSociete.UpdateUnitPriceOnSalesOrders = chCommandeUnitPrice.Checked
      newSociete.UpdateUnitPriceOnSalesQuotations = chDevisUnitPrice.Checked
      newSociete.UnitPriceListSalesDoc = cUnitPriceListSalesDoc.Text
      newSociete.UnitPriceListPurDoc = cUnitPriceListPurDoc.Text
      newSociete.UnitPricePurchaseDocumentToUpdate = tFiltrePurDocUnitPrice.Text
      newSociete.UnitPriceSalesDocumentToUpdate = tFiltreSalesDocUnitPrice.Text

      ' Query mode is true when the Requete radio is checked; the List radio is its complement, as
      ' set in LoadSociete.
      newSociete.UnitPriceListSalesDocQueryMode = crSalesDocUnitPriceRequete.Checked
      newSociete.UnitPriceListSalesDocQuery = tSalesDocUnitPriceRequete.Text

      newSociete.UnitPriceListPurDocQueryMode = crPurDocUnitPriceRequete.Checked
      newSociete.UnitPriceListPurDocQuery = tPurDocUnitPriceRequete.Text
    End If


    Return newSociete
  End Function
#End Region




  ''' <summary>
  ''' When a company is chosen and its installation check passes, binds its instances and loads the
  ''' standard one. If the check fails, the selection is cleared instead.
  ''' </summary>
  Private Sub cSociete_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cSociete.SelectedIndexChanged
    ' An empty company text does nothing, so a cleared selection loads no configuration.
    If Me.cSociete.Text <> "" Then
      'Vérification installation
      If Not CheckInstall_UMD(Me.cSociete.Text) Then
        cSociete.SelectedItem = Nothing
      Else


        ' The instance table is bound with Code as value and Name as display text, and these
        ' members are set before DataSource. This same binding sequence is repeated in
        ' bNewInstance_Click.
        Dim instances As DataTable = B1_AutoPriceLists_Tools.B1PriceLists.LoadInstances(Me.cSociete.Text)
        Me.cInstance.ValueMember = "Code"
        Me.cInstance.DisplayMember = "Name"
        Me.cInstance.DataSource = instances
        ' Selects code 0, the standard instance.
        Me.cInstance.SelectedValue = 0

        ' Called explicitly so the selected instance's configuration is loaded even when setting
        ' SelectedValue raises no change event.
        Me.cInstance_SelectedIndexChanged(Nothing, Nothing)
      End If
    End If
  End Sub

  Private Sub bNewInstance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bNewInstance.Click
    If Me.cSociete.Text <> "" Then
      ' Per the message shown, a result of -1 means no standard instance exists yet. Any other
      ' value is the new instance's code, which is selected once the list is rebound.
      Dim instanceID As Integer = B1_AutoPriceLists_Tools.B1PriceLists.CreateInstance(Me.cSociete.Text)
      If instanceID = -1 Then
        MsgBox("Veuillez d'abord définir une instance standard", MsgBoxStyle.Exclamation, Me.Text)
      Else
        Dim instances As DataTable = B1_AutoPriceLists_Tools.B1PriceLists.LoadInstances(Me.cSociete.Text)
        Me.cInstance.ValueMember = "Code"
        Me.cInstance.DisplayMember = "Name"
        Me.cInstance.DataSource = instances
        Me.cInstance.SelectedValue = instanceID

        Me.cInstance_SelectedIndexChanged(Nothing, Nothing)

      End If
    End If
  End Sub

  ''' <summary>
  ''' Checks the installation again, then loads the stored configuration for the chosen company and
  ''' instance. A Nothing result from LoadFromUDT makes LoadSociete reset the form.
  ''' </summary>
  Private Sub cInstance_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cInstance.SelectedIndexChanged
    If Me.cSociete.Text <> "" Then
      'Vérification installation
      If Not CheckInstall_UMD(Me.cSociete.Text) Then
        cSociete.SelectedItem = Nothing
      Else

        LoadSociete(B1_AutoPriceLists_Tools.B1PriceLists.LoadFromUDT(Me.cSociete.Text, Me.cInstance.SelectedValue, Nothing))
        ' Promoting to standard is offered only for non-zero instances, since code 0 is already
        ' the standard one.
        bDefineStandard.Enabled = (Me.cInstance.SelectedValue <> 0)
      End If
    End If

  End Sub


  ''' <summary>
  ''' After SetStandardInstance succeeds, swaps the five schedule settings between the instance key
  ''' and the plain company key. For company "X" with instance 3, the values read from key "X" are
  ''' written under "X-3", and those read from "X-3" are written under "X". The form then reselects
  ''' and reloads instance 0.
  ''' </summary>
  Private Sub bDefineStandard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDefineStandard.Click
    If Me.cSociete.Text <> "" Then
      If B1_AutoPriceLists_Tools.B1PriceLists.SetStandardInstance(Me.cSociete.Text, Me.cInstance.SelectedValue) Then
        'Sauvegarde des informations
        Dim PlanifList As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifList", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), "", Nothing)
        Dim PlanifDoc As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifDoc", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), "", Nothing)
        Dim PlanifNom As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifNom", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), "", Nothing)
        Dim PlanifUnitPrice As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifUnitPrice", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), "", Nothing)
        Dim PlanifLots As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifLots", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), "", Nothing)

        ' All ten values are read before any write, so each side keeps its original value for the
        ' swap. Writing before reading would copy one side's value onto both keys.
        Dim PlanifList2 As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifList", Me.cSociete.Text, "", Nothing)
        Dim PlanifDoc2 As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifDoc", Me.cSociete.Text, "", Nothing)
        Dim PlanifNom2 As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifNom", Me.cSociete.Text, "", Nothing)
        Dim PlanifUnitPrice2 As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifUnitPrice", Me.cSociete.Text, "", Nothing)
        Dim PlanifLots2 As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigPlanifLots", Me.cSociete.Text, "", Nothing)

        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifList", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), PlanifList2, Nothing)
        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifDoc", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), PlanifDoc2, Nothing)
        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifNom", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), PlanifNom2, Nothing)
        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifUnitPrice", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), PlanifUnitPrice2, Nothing)
        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifLots", Me.cSociete.Text + IIf(Me.cInstance.SelectedValue <> 0, "-" + Me.cInstance.SelectedValue.ToString, ""), PlanifLots2, Nothing)

        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifList", Me.cSociete.Text, PlanifList, Nothing)
        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifDoc", Me.cSociete.Text, PlanifDoc, Nothing)
        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifNom", Me.cSociete.Text, PlanifNom, Nothing)
        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifUnitPrice", Me.cSociete.Text, PlanifUnitPrice, Nothing)
        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigPlanifLots", Me.cSociete.Text, PlanifLots, Nothing)
        ' Returns the picker to the standard instance and reloads it explicitly, as the other
        ' handlers do.
        Me.cInstance.SelectedValue = 0
        Me.cInstance_SelectedIndexChanged(Nothing, Nothing)
      End If
    End If
  End Sub


End Class

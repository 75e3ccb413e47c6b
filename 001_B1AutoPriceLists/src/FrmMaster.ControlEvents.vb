Imports B1_AutoPriceLists_Tools
Imports System.Windows.Forms
Imports System.Data

Partial Public Class FrmMaster
    Inherits System.Windows.Forms.Form

    Private Sub bDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDelete.Click
        Dim _B1Param As B1PriceLists = B1PriceLists.LoadFromUDT(cSociete.Text, CInt(cInstance.SelectedValue), Nothing)
        If cInstance.SelectedValue = 0 AndAlso CType(cInstance.DataSource, DataTable).Rows.Count > 1 Then
            MsgBox("Impossible de supprimer l'instance standard si des instances supplémentaires existes", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If _B1Param IsNot Nothing Then
            _B1Param.DeleteFromUDT()
        End If
        cSociete_SelectedIndexChanged(Nothing, Nothing)
        MajetatSociete()
    End Sub

    Private Sub bDemarrer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDemarrer.Click
        Using ctlService As New ServiceProcess.ServiceController
        Try
            ctlService.ServiceName = "B1AutoPriceLists"
            ctlService.Start()
            Call MajEtatService()
        Catch ex As Exception
            MsgBox("ERREUR :" & ex.Message, MsgBoxStyle.Critical)
        End Try
        End Using
    End Sub

    Private Sub bArreter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bArreter.Click
        Using ctlService As New ServiceProcess.ServiceController
        Try
            ctlService.ServiceName = "B1AutoPriceLists"
            ctlService.Stop()
            Call MajEtatService()
        Catch ex As Exception
            MsgBox("ERREUR :" & ex.Message, MsgBoxStyle.Critical)
        End Try
        End Using
    End Sub

    Private Sub bExecNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bExecListe.Click
        'Execute l'actualisation des tarifs
        Try
            If Not String.IsNullOrEmpty(cSociete.Text) AndAlso Not String.IsNullOrEmpty(cInstance.SelectedValue) Then
                Dim _B1Param As B1PriceLists = B1PriceLists.LoadFromUDT(cSociete.Text, CInt(cInstance.SelectedValue), Nothing)
                _Logger = Nothing

                If _B1Param IsNot Nothing Then
                    ProgressBar.Visible = True
                    Application.DoEvents()
                    If Not _B1Param.DoPriceUpdate(tStatusText, ProgressBar, My.Application) Then
                        MsgBox("Erreur(s) détectée(s) pendant l'exécution. Veuillez consulter les logs", MsgBoxStyle.Exclamation)
                    End If
                Else
                    tStatusText.Text = "Erreur : La société " & cSociete.Text & " n'est pas paramétrée"
                    MsgBox("La société " & cSociete.Text & " n'est pas paramétrée", MsgBoxStyle.Exclamation)
                    MajetatSociete()
                End If

                ProgressBar.Visible = False
            End If

        Catch ex As Exception
            tStatusText.Text = "Erreur : " & ex.Message
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ProgressBar.Visible = False
            MajetatSociete()
        End Try
    End Sub

    Private Sub lPriceList_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles lPriceZU.DataError
        'Rien a faire, juste empecher le pop up d'erreur système!
    End Sub

    Private Sub bPlanifPriceList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPlanifPriceList.Click
        If cSociete.Text <> "" Then
            Dim oPlanif As New IXVINOR_ClassLib.clsPlanifTools("B1AutoPriceLists", "ConfigPlanifList", cSociete.Text & IIf(cInstance.SelectedValue <> 0, "-" & cInstance.SelectedValue.ToString, ""), False, False)
            oPlanif.ShowParamsWindows()
        End If
    End Sub

    Private Sub bPlanifDocs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPlanifDocs.Click
        If cSociete.Text <> "" Then
            Dim oPlanif As New IXVINOR_ClassLib.clsPlanifTools("B1AutoPriceLists", "ConfigPlanifDoc", cSociete.Text & IIf(cInstance.SelectedValue <> 0, "-" & cInstance.SelectedValue.ToString, ""), False, False)
            oPlanif.ShowParamsWindows()
        End If
    End Sub

    Private Sub bPlanifNom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPlanifNom.Click
        If cSociete.Text <> "" Then
            Dim oPlanif As New IXVINOR_ClassLib.clsPlanifTools("B1AutoPriceLists", "ConfigPlanifNom", cSociete.Text & IIf(cInstance.SelectedValue <> 0, "-" & cInstance.SelectedValue.ToString, ""), False, False)
            oPlanif.ShowParamsWindows()
        End If
    End Sub

    Private Sub chUpdateBasePriceNom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chUpdateBasePriceNom.CheckedChanged, chUpdateBasePriceNomVte.CheckedChanged
        If CType(sender, CheckBox).Name = chUpdateBasePriceNom.Name Then
            cBasePriceListNom.Enabled = chUpdateBasePriceNom.Checked
            cPriceListNom.Enabled = chUpdateBasePriceNom.Checked
            chBasePriceNomConvertDPA.Enabled = chUpdateBasePriceNom.Checked
        Else
            cBasePriceListNomVte.Enabled = chUpdateBasePriceNomVte.Checked
            cPriceListNomVte.Enabled = chUpdateBasePriceNomVte.Checked
            chBasePriceNomVteConvertDPA.Enabled = chUpdateBasePriceNomVte.Checked
        End If
    End Sub

    Private Sub chUpdateBasePriceDocs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chUpdateBasePriceDocs.CheckedChanged
        chDevis.Enabled = chUpdateBasePriceDocs.Checked
        chCommandes.Enabled = chUpdateBasePriceDocs.Checked
        chBL.Enabled = chUpdateBasePriceDocs.Checked
        chRetours.Enabled = chUpdateBasePriceDocs.Checked
        chFactures.Enabled = chUpdateBasePriceDocs.Checked
        chAvoir.Enabled = chUpdateBasePriceDocs.Checked
        tFiltreDoc.Enabled = chUpdateBasePriceDocs.Checked
        cBasePriceListDoc.Enabled = chUpdateBasePriceDocs.Checked
        chUseBasePriceListDoc2.Enabled = chUpdateBasePriceDocs.Checked
    End Sub

    Private Sub chUpdateZU_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chUpdateZU.CheckedChanged
        lPriceZU.Enabled = chUpdateZU.Checked
        chPrecalcZU.Enabled = chUpdateZU.Checked
        chPrecalcZU_CheckedChanged(Nothing, Nothing)
    End Sub

    Private Sub chPrecalcZU_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrecalcZU.CheckedChanged
        tPrecalcZU.Enabled = chPrecalcZU.Enabled And chPrecalcZU.Checked
    End Sub
    Private Sub chUpdateSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chUpdateSQL.CheckedChanged
        lPriceSQL.Enabled = chUpdateSQL.Checked
        chPrecalcSQL.Enabled = chUpdateSQL.Checked
        cPackageList.Enabled = chUpdateSQL.Checked
        bImportPackageSQL.Enabled = chUpdateSQL.Checked
        chPrecalcSQL_CheckedChanged(Nothing, Nothing)
    End Sub

    Private Sub chPrecalcSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrecalcSQL.CheckedChanged
        tPrecalcSQL.Enabled = chPrecalcSQL.Enabled And chPrecalcSQL.Checked
    End Sub

    Private Sub bExecDocs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bExecDocs.Click
        'Execute l'actualisation des tarifs
        Try
            Dim _B1Param As B1PriceLists = B1PriceLists.LoadFromUDT(cSociete.Text, CInt(cInstance.SelectedValue), Nothing)
            _Logger = Nothing

            If _B1Param IsNot Nothing Then
                ProgressBar.Visible = True
                Application.DoEvents()
                If Not _B1Param.DoBasePriceDocumentUpdate(tStatusText, ProgressBar, My.Application) Then
                    MsgBox("Erreur(s) détectée(s) pendant l'exécution. Veuillez consulter les logs", MsgBoxStyle.Exclamation)
                End If
            Else
                tStatusText.Text = "Erreur : La société " & cSociete.Text & " n'est pas paramétrée"
                MsgBox("La société " & cSociete.Text & " n'est pas paramétrée", MsgBoxStyle.Exclamation)
                MajetatSociete()
            End If

            ProgressBar.Visible = False

        Catch ex As Exception
            tStatusText.Text = "Erreur : " & ex.Message
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ProgressBar.Visible = False
            MajetatSociete()
        End Try

    End Sub

    Private Sub bExecNom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bExecNom.Click
        'Execute l'actualisation des tarifs
        Try
            Dim _B1Param As B1PriceLists = B1PriceLists.LoadFromUDT(cSociete.Text, CInt(cInstance.SelectedValue), Nothing)
            _Logger = Nothing

            If _B1Param IsNot Nothing Then
                ProgressBar.Visible = True
                Application.DoEvents()
                If Not _B1Param.DoNomenclaturesUpdatePrice(tStatusText, ProgressBar, My.Application) Then
                    MsgBox("Erreur(s) détectée(s) pendant l'exécution. Veuillez consulter les logs", MsgBoxStyle.Exclamation)
                End If
            Else
                tStatusText.Text = "Erreur : La société " & cSociete.Text & " n'est pas paramétrée"
                MsgBox("La société " & cSociete.Text & " n'est pas paramétrée", MsgBoxStyle.Exclamation)
                MajetatSociete()
            End If

            ProgressBar.Visible = False

        Catch ex As Exception
            tStatusText.Text = "Erreur : " & ex.Message
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ProgressBar.Visible = False
            MajetatSociete()
        End Try
    End Sub

    Private Sub ParamètresGénérauxToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParamètresGénérauxToolStripMenuItem.Click
        Dim sGeneralSetting As String = IXVINOR_ClassLib.Objets.GlobalGetSetting("B1AutoPriceLists", "ConfigConnexions", "ConnectionSettings", New IXVINOR_GeneralServiceSettings.clsGeneralSetting().ToXML(), Nothing)
        Dim oGeneralSetting As IXVINOR_GeneralServiceSettings.clsGeneralSetting = IXVINOR_GeneralServiceSettings.clsGeneralSetting.FromXML(sGeneralSetting)
        If oGeneralSetting Is Nothing Then oGeneralSetting = New IXVINOR_GeneralServiceSettings.clsGeneralSetting
        oGeneralSetting = oGeneralSetting.ShowParamsWindows(False, True, True)
        IXVINOR_ClassLib.Objets.GlobalSaveSetting("B1AutoPriceLists", "ConfigConnexions", "ConnectionSettings", oGeneralSetting.ToXML, Nothing)
        oGeneralSetting = Settings(True)
    End Sub

    Private Sub AProposToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AProposToolStripMenuItem1.Click
        frmAPropos.ShowDialog()
    End Sub

    Private Sub QuitterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuitterToolStripMenuItem.Click
        End
    End Sub

    Private Sub LicenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LicenceToolStripMenuItem.Click
        LorriNo.LicenseLib.AppName = "B1AutoPriceLists"
        LorriNo.LicenseLib.ShowWindowsFrmLicense()
        UpdateFromLicence()
    End Sub

    Private Sub chUpdateUnitPriceDocs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chUpdateUnitPriceDocs.CheckedChanged
        chCommandeFUnitPrice.Enabled = chUpdateUnitPriceDocs.Checked
        chAOUnitPrice.Enabled = chUpdateUnitPriceDocs.Checked
        chCommandeUnitPrice.Enabled = chUpdateUnitPriceDocs.Checked
        chDevisUnitPrice.Enabled = chUpdateUnitPriceDocs.Checked
        cUnitPriceListSalesDoc.Enabled = chUpdateUnitPriceDocs.Checked
        cUnitPriceListPurDoc.Enabled = chUpdateUnitPriceDocs.Checked
        tFiltrePurDocUnitPrice.Enabled = chUpdateUnitPriceDocs.Checked
        tFiltreSalesDocUnitPrice.Enabled = chUpdateUnitPriceDocs.Checked
    End Sub

    Private Sub bPlanifUnitPrice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPlanifUnitPrice.Click
        If cSociete.Text <> "" Then
            Dim oPlanif As New IXVINOR_ClassLib.clsPlanifTools("B1AutoPriceLists", "ConfigPlanifUnitPrice", cSociete.Text & IIf(cInstance.SelectedValue <> 0, "-" & cInstance.SelectedValue.ToString, ""), False, False)
            oPlanif.ShowParamsWindows()
        End If
    End Sub

    Private Sub bExecUnitPrice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bExecUnitPrice.Click
        'Execute l'actualisation des tarifs
        Try
            Dim _B1Param As B1PriceLists = B1PriceLists.LoadFromUDT(cSociete.Text, CInt(cInstance.SelectedValue), Nothing)
            _Logger = Nothing

            If _B1Param IsNot Nothing Then
                ProgressBar.Visible = True
                Application.DoEvents()
                If Not _B1Param.DoUnitPriceDocumentUpdate(tStatusText, ProgressBar, My.Application) Then
                    MsgBox("Erreur(s) détectée(s) pendant l'exécution. Veuillez consulter les logs", MsgBoxStyle.Exclamation)
                End If
            Else
                tStatusText.Text = "Erreur : La société " & cSociete.Text & " n'est pas paramétrée"
                MsgBox("La société " & cSociete.Text & " n'est pas paramétrée", MsgBoxStyle.Exclamation)
                MajetatSociete()
            End If

            ProgressBar.Visible = False

        Catch ex As Exception
            tStatusText.Text = "Erreur : " & ex.Message
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ProgressBar.Visible = False
            MajetatSociete()
        End Try
    End Sub

    Private Sub cPackageList_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cPackageList.DropDown
        cPackageList.Items.Clear()
        For Each val As String In [Enum].GetNames(GetType(clsInstallPackage.PackageSQL))
            cPackageList.Items.Add(val)
        Next
    End Sub

    Private Sub bImportPackageSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bImportPackageSQL.Click
        Try
            If cPackageList.SelectedIndex <> -1 Then
                Dim oParamsSoc As B1PriceLists = CreateSociete()
                If oParamsSoc.DBName = "" Then
                    MsgBox("Vous devez sélectionner une societé", MsgBoxStyle.Critical)
                    Exit Sub
                End If
                clsInstallPackage.InstallSQLPackageOnSociete(oParamsSoc, CType([Enum].Parse(GetType(clsInstallPackage.PackageSQL), cPackageList.SelectedItem.ToString), clsInstallPackage.PackageSQL))
                LoadSociete(oParamsSoc)
            End If
        Catch ex As Exception
            MsgBox("Exception lors de l'import du paramétrage : " & ex.Message)
        End Try
    End Sub

    Private Sub lPriceSQL_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles lPriceSQL.DataError
        'Rien a faire, juste empecher le pop up d'erreur système!
    End Sub

    Private Sub chUpdateLots_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chUpdateLots.CheckedChanged
        lPriceLots.Enabled = chUpdateLots.Checked
        chPrecalcLots.Enabled = chUpdateLots.Checked
        bImportPackageLots.Enabled = chUpdateLots.Checked
        cPackageList_Lot.Enabled = chUpdateLots.Checked
        chPrecalcLots_CheckedChanged(Nothing, Nothing)
    End Sub

    Private Sub chPrecalcLots_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrecalcLots.CheckedChanged
        tPrecalcLots.Enabled = chPrecalcLots.Enabled And chPrecalcLots.Checked
    End Sub

    Private Sub bPlanifZuLots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPlanifZuLots.Click
        If cSociete.Text <> "" Then
            Dim oPlanif As New IXVINOR_ClassLib.clsPlanifTools("B1AutoPriceLists", "ConfigPlanifLots", cSociete.Text & IIf(cInstance.SelectedValue <> 0, "-" & cInstance.SelectedValue.ToString, ""), False, False)
            oPlanif.ShowParamsWindows()
        End If
    End Sub

    Private Sub bExecZULots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bExecZULots.Click
        'Execute l'actualisation des tarifs
        Try
            Dim _B1Param As B1PriceLists = B1PriceLists.LoadFromUDT(cSociete.Text, CInt(cInstance.SelectedValue), Nothing)
            _Logger = Nothing

            If _B1Param IsNot Nothing Then
                ProgressBar.Visible = True
                Application.DoEvents()
                If Not _B1Param.DoZULotsUpdate(tStatusText, ProgressBar, My.Application) Then
                    MsgBox("Erreur(s) détectée(s) pendant l'exécution. Veuillez consulter les logs", MsgBoxStyle.Exclamation)
                End If
            Else
                tStatusText.Text = "Erreur : La société " & cSociete.Text & " n'est pas paramétrée"
                MsgBox("La société " & cSociete.Text & " n'est pas paramétrée", MsgBoxStyle.Exclamation)
                MajetatSociete()
            End If

            ProgressBar.Visible = False

        Catch ex As Exception
            tStatusText.Text = "Erreur : " & ex.Message
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ProgressBar.Visible = False
            MajetatSociete()
        End Try
    End Sub

    Private Sub cPackageList_Lot_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cPackageList_Lot.DropDown
        cPackageList_Lot.Items.Clear()
        For Each val As String In [Enum].GetNames(GetType(clsInstallPackage.PackageLots))
            cPackageList_Lot.Items.Add(val)
        Next
    End Sub

    Private Sub bImportPackageLots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bImportPackageLots.Click
        Try
            If cPackageList_Lot.SelectedIndex <> -1 Then
                Dim oParamsSoc As B1PriceLists = CreateSociete()
                If oParamsSoc.DBName = "" Then
                    MsgBox("Vous devez sélectionner une societé", MsgBoxStyle.Critical)
                    Exit Sub
                End If
                clsInstallPackage.InstallLotsPackageOnSociete(oParamsSoc, CType([Enum].Parse(GetType(clsInstallPackage.PackageLots), cPackageList_Lot.SelectedItem.ToString), clsInstallPackage.PackageLots))
                LoadSociete(oParamsSoc)
            End If
        Catch ex As Exception
            MsgBox("Exception lors de l'import du paramétrage : " & ex.Message)
        End Try
    End Sub
    Private Sub chUpdateCompPrice_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chUpdateCompPrice.CheckedChanged
        chUpdateCompAss.Enabled = chUpdateCompPrice.Checked
        chUpdateCompProd.Enabled = chUpdateCompPrice.Checked
        chUpdateCompVentes.Enabled = chUpdateCompPrice.Checked
        chUpdateCompModel.Enabled = chUpdateCompPrice.Checked
    End Sub

    Private Sub crListe_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles crListe.CheckedChanged, crRequete.CheckedChanged
        pQuery.Visible = crRequete.Checked
        pListe.Visible = crListe.Checked
    End Sub

    Private Sub chUpdateCompDisassembly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chUpdateCompProd.CheckedChanged
        gbBoM_IngredientsPrices_Production.Enabled = chUpdateCompProd.Checked
    End Sub

    Private Sub cUpdateCompProd_CalculationMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cUpdateCompProd_CalculationMethod.SelectedIndexChanged
        gbBoM_IngredientsPrices_Disassembly.Visible = (cUpdateCompProd_CalculationMethod.Text = [Enum].GetName(GetType(B1PriceLists.en_UpdateNomenclatureProdComp_CalculationMethod), B1PriceLists.en_UpdateNomenclatureProdComp_CalculationMethod.Disassembly))
    End Sub

    Private Sub crPurDocUnitPriceList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles crPurDocUnitPriceList.CheckedChanged, crPurDocUnitPriceRequete.CheckedChanged
        pPurDocUnitPriceList.Visible = crPurDocUnitPriceList.Checked
        pPurDocUnitPriceRequete.Visible = crPurDocUnitPriceRequete.Checked
    End Sub
    Private Sub crSalesDocUnitPriceList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles crSalesDocUnitPriceList.CheckedChanged, crSalesDocUnitPriceRequete.CheckedChanged
        pSalesDocUnitPriceList.Visible = crSalesDocUnitPriceList.Checked
        pSalesDocUnitPriceRequete.Visible = crSalesDocUnitPriceRequete.Checked
    End Sub
    Private Sub crPriceSQLStandard_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles crPriceSQLSpecific.CheckedChanged, crPriceSQLStandard.CheckedChanged
        'Activer /Desactiver le filtre
        tPriceSQLSpecificZU.Enabled = crPriceSQLSpecific.Checked
    End Sub

    Private Sub chUseBasePriceListDoc2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chUseBasePriceListDoc2.CheckedChanged
        cBasePriceListDoc2.Enabled = chUseBasePriceListDoc2.Checked
    End Sub
End Class

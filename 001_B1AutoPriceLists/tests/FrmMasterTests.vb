Imports B1_AutoPriceLists
Imports B1_AutoPriceLists_Tools
Imports IXVINOR_ClassLib

Public Class FrmMasterTests
    Public Sub New()
        IXVINOR_GeneralServiceSettings.clsGeneralSetting.Key = B1AutoPrixAchat.Base.B1AutoPrixAchatKey
    End Sub

    <Fact>
    Public Sub StartUpRefusesTheLicenceMovesFormerSettingsAndListsTheConfiguredCompanies()
        Using c As New TestCompany(), boxes As New ModalAnswers()
            Objets.GlobalSaveSetting(B1AutoPriceLists_Tools.AppName, "ConfigSociété\" & c.Name, "UpdatePricesFromSQL", "True")
            Using f As New FrmMaster
                f.Show()
                ModalAnswers.WaitFor(Function() f.tStatusText.Text.StartsWith("Sociétés"))

                Assert.Contains("Veuillez vérifier votre licence B1AutoPriceLists", boxes.Texts)
                Assert.False(f.bExecListe.Enabled OrElse f.chUpdateSQL.Enabled OrElse f.bExecDocs.Enabled OrElse f.bExecNom.Enabled OrElse f.bExecUnitPrice.Enabled OrElse f.bExecZULots.Enabled)
                Assert.True(B1PriceLists.LoadFromUDT(c.Name, 0, Nothing).UpdatePricesFromSQL)
                Assert.Null(Objets.GlobalGetSettingsList(B1AutoPriceLists_Tools.AppName, "ConfigSociété", Nothing)?.FirstOrDefault(Function(s) s = c.Name))
                Assert.Equal("Sociétés paramétrées : """ & c.Name & """", f.tStatusText.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ACompanyIsChosenAndItsInstancesSavedCreatedAndMadeStandard()
        Using c As New TestCompany("INSERT INTO OPLN VALUES (1, 'Base'), (2, 'Gros'); INSERT INTO OCRN VALUES ('EUR', 'Euro');"), boxes As New ModalAnswers()
            LorriNo.LicenseLib.Options = "UPDATELIST"
            Objets.GlobalSaveSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name, "standard")
            Objets.GlobalSaveSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name & "-1", "instance 1")
            Using f As New FrmMaster
                f.Show()
                f.bSaveSoc.PerformClick()
                Assert.Contains("Définition du processus de mise à jour incorrect", boxes.Texts)

                OpenList(f.cSociete)
                f.cSociete.SelectedItem = c.Name
                Assert.Equal(1L, c.Scalar("SELECT COUNT(*) FROM CUFD WHERE ""TableID"" = 'OITM' AND ""AliasID"" = 'IXVINOR_B1APL_TOUPD'"))
                Assert.Equal({"Base", "Gros"}, f.cSQLPriceList.Items.Cast(Of String))
                Assert.Equal({"EUR"}, f.cZuCurrency.Items.Cast(Of String))

                f.chUpdateSQL.Checked = True
                f.lPriceSQL.Rows.Add("Gros", "SELECT 3 AS prix, 'EUR' AS devise")
                f.bSaveSoc.PerformClick()
                f.bNewInstance.PerformClick()
                Assert.Equal(1, f.cInstance.SelectedValue)
                Assert.Equal("Gros", f.lPriceSQL.Rows(0).Cells("cSQLPriceList").Value)

                f.chUpdateSQL.Checked = False
                f.bSaveSoc.PerformClick()
                f.bDefineStandard.PerformClick()
                Assert.Equal(0, f.cInstance.SelectedValue)
                Assert.False(f.chUpdateSQL.Checked)
                Assert.True(B1PriceLists.LoadFromUDT(c.Name, 1, Nothing).UpdatePricesFromSQL)
                Assert.Equal({"instance 1", "standard"}, {Objets.GlobalGetSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name), Objets.GlobalGetSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name & "-1")})
            End Using
            Objets.GlobalDropSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name)
            Objets.GlobalDropSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name & "-1")
        End Using
    End Sub

    ''' <summary>Opens the drop-down list of a combo, as a click on its arrow does.</summary>
    Private Shared Sub OpenList(pCombo As ComboBox)
        GetType(ComboBox).GetMethod("OnDropDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pCombo, {EventArgs.Empty})
    End Sub
End Class

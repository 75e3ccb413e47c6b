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
End Class

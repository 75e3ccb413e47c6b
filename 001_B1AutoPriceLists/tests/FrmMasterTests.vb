Imports B1_AutoPriceLists
Imports B1_AutoPriceLists_Tools
Imports IXVINOR_ClassLib

''' <summary>
''' Tests of the main window, driven through its controls, with modal boxes answered by ModalAnswers
''' and settings kept in the registry.
''' </summary>
Public Class FrmMasterTests
    ''' <summary>
    ''' Runs before each test, so the settings key is set before any window is created.
    ''' </summary>
    Public Sub New()
        IXVINOR_GeneralServiceSettings.clsGeneralSetting.Key = B1AutoPrixAchat.Base.B1AutoPrixAchatKey
    End Sub

    <Fact>
    Public Sub StartUpRefusesTheLicenceMovesFormerSettingsAndListsTheConfiguredCompanies()
        Using c As New TestCompany(), boxes As New ModalAnswers()
            ' A company setting in the older registry section, which the window moves on opening.
            Objets.GlobalSaveSetting(B1AutoPriceLists_Tools.AppName, "ConfigSociété\" & c.Name, "UpdatePricesFromSQL", "True")
            Using f As New FrmMaster
                Open(f)
                Assert.Contains("Veuillez vérifier votre licence B1AutoPriceLists", boxes.Texts)
                ' With the licence refused, all the run buttons and the SQL update box stay
                ' disabled.
                Assert.False(f.bExecListe.Enabled OrElse f.chUpdateSQL.Enabled OrElse f.bExecDocs.Enabled OrElse f.bExecNom.Enabled OrElse f.bExecUnitPrice.Enabled OrElse f.bExecZULots.Enabled)
                ' After opening, the moved setting is read back from the user table of instance 0.
                Assert.True(B1PriceLists.LoadFromUDT(c.Name, 0, Nothing).UpdatePricesFromSQL)
                ' The ?. returns Nothing when the section has no list, so the assertion holds
                ' whether the section is gone or only this company's key was removed.
                Assert.Null(Objets.GlobalGetSettingsList(B1AutoPriceLists_Tools.AppName, "ConfigSociété", Nothing)?.FirstOrDefault(Function(s) s = c.Name))
                Assert.Equal("Sociétés paramétrées : """ & c.Name & """", f.tStatusText.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ACompanyIsChosenAndItsInstancesSavedCreatedAndMadeStandard()
        ' Two price lists and one currency, to fill the list and currency combos.
        Using c As New TestCompany("INSERT INTO OPLN VALUES (1, 'Base'), (2, 'Gros'); INSERT INTO OCRN VALUES ('EUR', 'Euro');"), boxes As New ModalAnswers()
            ' Grants only the price-list option of the licence for this test.
            LorriNo.LicenseLib.Options = "UPDATELIST"
            ' The schedule of the standard instance is kept under the company name, and that of
            ' instance 1 under name & "-1".
            Objets.GlobalSaveSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name, "standard")
            Objets.GlobalSaveSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name & "-1", "instance 1")
            Using f As New FrmMaster
                Open(f)
                ' Saving before any company is chosen is refused with a message.
                f.bSaveSoc.PerformClick()
                Assert.Contains("Définition du processus de mise à jour incorrect", boxes.Texts)
                f.chUpdateLots.Checked = True
                f.chUpdateBasePriceNomVte.Checked = True

                OpenList(f.cSociete)
                f.cSociete.SelectedItem = c.Name
                ' Choosing the company reloads its settings, which clears the two boxes checked
                ' just before.
                Assert.False(f.chUpdateLots.Checked OrElse f.chUpdateBasePriceNomVte.Checked)
                ' Choosing the company also creates the OITM user field, exactly once.
                Assert.Equal(1L, c.Scalar("SELECT COUNT(*) FROM CUFD WHERE ""TableID"" = 'OITM' AND ""AliasID"" = 'IXVINOR_B1APL_TOUPD'"))
                Assert.Equal({"Base", "Gros"}, f.cSQLPriceList.Items.Cast(Of String))
                Assert.Equal({"EUR"}, f.cZuCurrency.Items.Cast(Of String))

                f.chUpdateSQL.Checked = True
                f.lPriceSQL.Rows.Add("Gros", "SELECT 3 AS prix, 'EUR' AS devise")
                f.bSaveSoc.PerformClick()
                ' A new instance takes code 1 and keeps the grid row that was just saved.
                f.bNewInstance.PerformClick()
                Assert.Equal(1, f.cInstance.SelectedValue)
                Assert.Equal("Gros", f.lPriceSQL.Rows(0).Cells("cSQLPriceList").Value)

                f.chUpdateSQL.Checked = False
                f.bSaveSoc.PerformClick()
                ' Making instance 1 standard swaps it with 0. Code 0 now shows SQL off, instance 1
                ' holds SQL on, and the two schedule entries are exchanged.
                f.bDefineStandard.PerformClick()
                Assert.Equal(0, f.cInstance.SelectedValue)
                Assert.False(f.chUpdateSQL.Checked)
                Assert.True(B1PriceLists.LoadFromUDT(c.Name, 1, Nothing).UpdatePricesFromSQL)
                Assert.Equal({"instance 1", "standard"}, {Objets.GlobalGetSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name), Objets.GlobalGetSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name & "-1")})

                f.bDelete.PerformClick()
                ' The standard instance cannot be deleted while instance 1 exists.
                Assert.Contains("Impossible de supprimer l'instance standard si des instances supplémentaires existes", boxes.Texts)
                f.cInstance.SelectedValue = 1
                f.bDelete.PerformClick()
                ' Deleting instance 1 leaves only code 0 in the instance list.
                Assert.Equal({0}, f.cInstance.Items.Cast(Of DataRowView).Select(Function(r) r("Code")))
            End Using
            ' Removes the schedule entries so that later tests do not read them.
            Objets.GlobalDropSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name)
            Objets.GlobalDropSetting(B1AutoPriceLists_Tools.AppName, "ConfigPlanifDoc", c.Name & "-1")
        End Using
    End Sub

    ''' <summary>Shows the window and waits for the scan of the companies that its loading starts on another
    ''' thread, so that the scan neither runs beside the test nor outlives it.</summary>
    Friend Shared Sub Open(f As FrmMaster)
        f.Show()
        ' Polls until the status starts with "Sociétés" or "Aucunes", the two beginnings the test
        ' accepts as the end of the scan.
        ModalAnswers.WaitFor(Function() f.tStatusText.Text.StartsWith("Sociétés") OrElse f.tStatusText.Text.StartsWith("Aucunes"))
    End Sub

    ''' <summary>Clicks a button, showing first the tabs that hold it.</summary>
    Friend Shared Sub Click(pButton As Button)
        Dim c As Control = pButton
        While c IsNot Nothing
            ' Each enclosing TabPage is selected in its own TabControl, so nested tabs are all
            ' shown. PerformClick does nothing on a button that cannot be selected, such as one on
            ' a hidden tab.
            If TypeOf c Is TabPage Then CType(c.Parent, TabControl).SelectedTab = CType(c, TabPage)
            c = c.Parent
        End While
        pButton.PerformClick()
    End Sub

    ''' <summary>Opens the drop-down list of a combo, as a click on its arrow does.</summary>
    Friend Shared Sub OpenList(pCombo As ComboBox)
        ' OnDropDown is protected, so it is called by reflection. This raises the DropDown event
        ' without the list being drawn.
        GetType(ComboBox).GetMethod("OnDropDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pCombo, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub TheServiceIsNotInstalledSoStartingItReportsTheError()
        Using boxes As New ModalAnswers()
            Using f As New FrmMaster
                Open(f)
                f.bDemarrer.PerformClick()
                Assert.StartsWith("ERREUR :", boxes.Texts.Last)
                ' After the failure the start button is enabled again.
                Assert.True(f.bDemarrer.Enabled)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GeneralSettingsAreEditedSavedAndListedAsCompanies()
        Using c As New TestCompany(), boxes As New ModalAnswers()
            ' Adds a row, with the test company's folder, to the grid of the general settings
            ' dialog before it is confirmed.
            boxes.Fill = Sub(dialog) CType(dialog.Controls.OfType(Of DataGridView).First.DataSource, DataTable).Rows.Add("AUTRE", c.Folder, "AUTRE")
            Using f As New FrmMaster
                Open(f)
                f.ParamètresGénérauxToolStripMenuItem.PerformClick()
                OpenList(f.cSociete)
                Assert.Equal({c.Name, "AUTRE"}, f.cSociete.Items.Cast(Of String))
                ' The added row is saved as the second database item of the connection XML.
                Assert.Equal("AUTRE", IXVINOR_GeneralServiceSettings.clsGeneralSetting.FromXML(Objets.GlobalGetSetting(B1AutoPriceLists_Tools.AppName, "ConfigConnexions", "ConnectionSettings")).DBItem(1).CompanyDB)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EachRunButtonRunsTheSavedSettingsOrReportsACompanyWithNone()
        ' Item A starts with price 1 in list 1.
        Using c As New TestCompany("INSERT INTO OPLN VALUES (1, 'Base'); INSERT INTO OITM (""ItemCode"") VALUES ('A'); INSERT INTO ITM1 VALUES ('A', 1, 1, 'EUR');"), boxes As New ModalAnswers()
            LorriNo.LicenseLib.Options = "UPDATELIST UPDATEDOCS UPDATENOM UPDATEUNITPRICE UPDATESNLOTS"
            Using f As New FrmMaster
                Open(f)
                OpenList(f.cSociete)
                f.cSociete.SelectedItem = c.Name
                For Each b As Button In {f.bExecDocs, f.bExecNom, f.bExecUnitPrice, f.bExecZULots}
                    Click(b)
                Next
                ' Before any save, each of the four buttons reports the company as not configured,
                ' giving 4 messages.
                Assert.Equal(4, boxes.Texts.Where(Function(t) t = "La société " & c.Name & " n'est pas paramétrée").Count)

                ' Marks item A through the update field, so that the SQL price run includes it.
                c.Exec("UPDATE OITM SET ""U_IXVINOR_B1APL_TOUPD"" = 'Y'")
                f.chUpdateSQL.Checked = True
                f.lPriceSQL.Rows.Add("Base", "SELECT 4 AS prix, 'EUR' AS devise")
                f.bSaveSoc.PerformClick()
                ' Choosing the company again reloads the settings that were just saved.
                f.cSociete.SelectedItem = Nothing
                f.cSociete.SelectedItem = c.Name
                Click(f.bExecListe)
                ' The saved SQL returns 4, so the item's price goes from 1 to 4.
                Assert.Equal(4.0, c.Scalar("SELECT ""Price"" FROM ITM1"))
                Assert.DoesNotContain(boxes.Texts, Function(t) t.StartsWith("Erreur(s)"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EachScheduleButtonEditsTheScheduleOfItsSectionAndKey()
        Using c As New TestCompany(), boxes As New ModalAnswers()
            Using f As New FrmMaster
                Open(f)
                OpenList(f.cSociete)
                f.cSociete.SelectedItem = c.Name
                ' Saves the company, so that it has settings for the schedule buttons to use.
                f.bSaveSoc.PerformClick()
                f.cSociete.SelectedItem = Nothing
                f.cSociete.SelectedItem = c.Name
                For Each b As Button In {f.bPlanifPriceList, f.bPlanifDocs, f.bPlanifNom, f.bPlanifUnitPrice, f.bPlanifZuLots}
                    Click(b)
                Next
                For Each section As String In {"ConfigPlanifList", "ConfigPlanifDoc", "ConfigPlanifNom", "ConfigPlanifUnitPrice", "ConfigPlanifLots"}
                    Assert.Contains("Planification : " & c.Name & " (" & section & ")", boxes.Texts)
                    ' Each dialog, answered with default answers, stores a schedule that starts as
                    ' inactive.
                    Assert.StartsWith("Active=0;", Objets.GlobalGetSetting(B1AutoPriceLists_Tools.AppName, section, c.Name))
                    ' Removes each stored schedule, so that later tests do not read it.
                    Objets.GlobalDropSetting(B1AutoPriceLists_Tools.AppName, section, c.Name)
                Next
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TheLicenceWindowRefusesAndTheAboutBoxShowsTheAssembly()
        Using boxes As New ModalAnswers()
            Dim about As String = ""
            ' Fill captures the About box's title, version and company labels as one '|'-joined
            ' string.
            boxes.Fill = Sub(dialog) If TypeOf dialog Is frmAPropos Then about = String.Join("|", {dialog.Text, CType(dialog, frmAPropos).LabelVersion.Text, CType(dialog, frmAPropos).LabelCompanyName.Text})
            Using f As New FrmMaster
                Open(f)
                ' Clears the boxes raised while opening, so that only this menu's boxes are
                ' compared.
                boxes.Texts.Clear()
                f.LicenceToolStripMenuItem.PerformClick()
                ' The licence menu shows the licence window and then the refusal.
                Assert.Equal({"Licence B1AutoPriceLists", "Veuillez vérifier votre licence B1AutoPriceLists"}, boxes.Texts)
                f.AProposToolStripMenuItem1.PerformClick()
                Assert.Equal("À propos de B1-AutoPriceLists|Version 1.0.0.0|Zalteren", about)
            End Using
        End Using
    End Sub
End Class

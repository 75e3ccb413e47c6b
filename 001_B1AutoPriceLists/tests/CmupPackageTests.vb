Imports B1_AutoPriceLists
Imports B1_AutoPriceLists_Tools
Imports IXVINOR_ClassLib
Imports B1_AutoPriceLists.Tests.FrmMasterTests

' The windows, the connection settings and the registry are shared: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The CMUP SQL packages installed from the SQL tab and the lots tab of FrmMaster, through
''' clsInstallPackage and FrmParamsCMUP, into a test company of either server type.
''' </summary>
Public Class CmupPackageTests
    ''' <summary>
    ''' Seed rows shared by every test here: price list 1 named 'Base', which the SQL tests later
    ''' expect as the first row's target, and a CUFD row for field CMUP on OBTN. One test appends a
    ''' CREATE VIEW to this string.
    ''' </summary>
    Private Const Rows As String = "INSERT INTO OPLN VALUES (1, 'Base'); INSERT INTO CUFD (""TableID"", ""FieldID"", ""AliasID"", ""Descr"", ""TypeID"") VALUES ('OBTN', 0, 'CMUP', 'CMUP', 'B');"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this sets the settings key before every test
    ''' and before any window is created.
    ''' </summary>
    Public Sub New()
        IXVINOR_GeneralServiceSettings.clsGeneralSetting.Key = B1AutoPrixAchat.Base.B1AutoPrixAchatKey
    End Sub

    ''' <summary>Opens the company in the main window, chooses the package and clicks its "Ok".</summary>
    Private Shared Sub Install(f As FrmMaster, pCompany As String, pPackage As String)
        ' Waits for the window's company scan, so the company combo is filled before an item is
        ' chosen from it.
        Open(f)
        ' The list is opened before selecting, as a user would do, so whatever the form does on
        ' drop-down has already run.
        OpenList(f.cSociete)
        f.cSociete.SelectedItem = pCompany
        ' The package name picks the tab: "CMUP_LOTS_FOR_HANA" goes to the lots tab, while
        ' "CMUP_FOR_B1H" or "CMUP_FOR_MSSQL" go to the SQL tab.
        Dim lots As Boolean = pPackage.StartsWith("CMUP_LOTS")
        ' The matching update box is checked before the package is chosen, so the install fills
        ' the grid of the tab in use.
        If lots Then f.chUpdateLots.Checked = True Else f.chUpdateSQL.Checked = True
        Dim combo As ComboBox = If(lots, f.cPackageList_Lot, f.cPackageList)
        OpenList(combo)
        combo.SelectedItem = pPackage
        ' Click first selects the tab pages that hold the button.
        Click(If(lots, f.bImportPackageLots, f.bImportPackageSQL))
    End Sub

    ''' <summary>Makes the HANA company B1H the secondary server of the company last set up.</summary>
    Private Shared Sub UseSecondaryServer(hana As TestCompany)
        ' The connection settings are an XML string stored under ConfigConnexions.
        Dim xml As String = Objets.GlobalGetSetting(B1AutoPriceLists_Tools.AppName, "ConfigConnexions", "ConnectionSettings")
        ' The secondary-server attributes are inserted before the " />" that closes the last
        ' element, which belongs to the company set up last. If that text is absent, Replace
        ' changes nothing and no secondary server is set.
        Objets.GlobalSaveSetting(B1AutoPriceLists_Tools.AppName, "ConfigConnexions", "ConnectionSettings", xml.Replace(" /></GeneralSetting>", " S_SERVEUR_Activated=""true"" S_SERVEUR_Type=""HANA"" S_SERVEUR_Server=""" & hana.Folder & """ S_SERVEUR_DB=""B1H"" S_SERVEUR_User=""sa"" /></GeneralSetting>"))
        ' Reloads the settings so that the next install reads the edited XML.
        B1AutoPriceLists_Tools.Settings(True)
    End Sub

    ''' <summary>Views, tables and indexes of the packages, and the functions and procedures kept.</summary>
    Private Shared Function Objects(c As TestCompany) As Long
        ' Test companies are SQLite databases. Views, tables and indexes are counted from
        ' sqlite_master by name, and SQLite LIKE ignores ASCII case. Routines are counted as rows
        ' of a table that is literally named "INFORMATION_SCHEMA.ROUTINES". A count of 0 means the
        ' install created nothing.
        Return CLng(c.Scalar("SELECT COUNT(*) FROM sqlite_master WHERE name LIKE '%SYMETIX%' OR name LIKE '%CMUP%'")) + CLng(c.Scalar("SELECT COUNT(*) FROM ""INFORMATION_SCHEMA.ROUTINES"""))
    End Function

    ''' <summary>
    ''' Each row pairs a server type with a package built for another type, and gives the refusal
    ''' text expected as the last message.
    ''' </summary>
    <Theory>
    <InlineData("MSSQL", "CMUP_FOR_B1H", "Ce package est réservé à la version B1H de SAP. Impossible de l'installer.")>
    <InlineData("MSSQL", "CMUP_FOR_B1A", "Ce package est réservé à une installation de SAP MSSQL avec B1A. Impossible de l'installer.")>
    <InlineData("HANA", "CMUP_FOR_MSSQL", "Ce package est réservé à la version MSSQL de SAP. Impossible de l'installer.")>
    <InlineData("HANA", "CMUP_FOR_B1A", "Ce package est réservé à une installation de SAP MSSQL avec B1A. Impossible de l'installer.")>
    Public Sub APackageForTheOtherServerTypeIsRefused(pServerType As String, pPackage As String, pMessage As String)
        ' The refusal comes before the options dialog, so that dialog's title never appears and no
        ' objects are created.
        Using c As New TestCompany(Rows, pServerType:=pServerType), boxes As New ModalAnswers(), f As New FrmMaster
            Install(f, c.Name, pPackage)
            Assert.Equal(pMessage, boxes.Texts.Last)
            Assert.DoesNotContain("Paramétrage du calcul du CMUP ", boxes.Texts)
            Assert.Equal(0L, Objects(c))
        End Using
    End Sub

    <Fact>
    Public Sub CancellingTheOptionsInstallsNothing()
        ' The answers are given in order: OK to the first box and Cancel to the options dialog.
        ' Skip(1) drops the first box's text.
        Using c As New TestCompany(Rows), boxes As New ModalAnswers(DialogResult.OK, DialogResult.Cancel), f As New FrmMaster
            Install(f, c.Name, "CMUP_FOR_MSSQL")
            Assert.Equal({"Paramétrage du calcul du CMUP ", "Installation annulée."}, boxes.Texts.Skip(1))
            Assert.Equal(0L, Objects(c))
            ' The grid keeps its single row, so nothing was added by the cancelled install.
            Assert.Equal(1, f.lPriceSQL.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub TheSqlServerPackageCreatesItsObjectsAndFillsTheSqlListRow()
        Using c As New TestCompany(Rows), boxes As New ModalAnswers(), f As New FrmMaster
            ' Fill runs on each dialog before it is answered, and sets the options of
            ' FrmParamsCMUP.
            boxes.Fill = Sub(d)
                             Dim p As FrmParamsCMUP = CType(d, FrmParamsCMUP)
                             p.chAllMag.Checked = False
                             p.tMagasin.Text = "W'1"
                             p.chInclFrets.Checked = True
                             p.rbOrderByDocOrder.Checked = True
                         End Sub
            Install(f, c.Name, "CMUP_FOR_MSSQL")
            ' The installer puts this detection call on the clipboard, and the test compares it
            ' there.
            Dim hook As String = "EXEC SYMETIX_APL_spDetectedStockMvt @object_type , @transaction_type ,@num_of_cols_in_key ,@list_of_key_cols_tab_del ,@list_of_cols_val_tab_del"
            Assert.StartsWith("Installation effectuée." & vbCrLf, boxes.Texts.Last)
            Assert.Equal(hook, Clipboard.GetText)
            ' The warehouse W'1 reaches the generated call as 'W''1', with its quote doubled
            ' inside the SQL literal.
            Assert.Equal({"Base", "EXEC ""SYMETIX_spPrepareItemCMUPDate"" '$[ItemCode]' ,'W''1', 'Y', 'N', 'D', 'N'"}, {f.lPriceSQL.Rows(0).Cells(0).Value, f.lPriceSQL.Rows(0).Cells(1).Value})
            Assert.True(f.chUpdateSQL.Checked)
            ' The SQL Server package leaves precalculation off, while the HANA tests expect it to
            ' be on.
            Assert.False(f.chPrecalcSQL.Checked)
            Assert.Equal(10L, Objects(c))
        End Using
    End Sub

    <Theory>
    <InlineData(False, "SELECT 1 AS x")>
    <InlineData(True, "FROM OPDN T0")>
    Public Sub AnObjectThatExistsIsKeptUnlessTheRebuildIsForced(pForce As Boolean, pView As String)
        ' A stub view with the same name as a package view already exists before the install.
        Using c As New TestCompany(Rows & "CREATE VIEW SYMETIX_vwPDNOpenFreight AS SELECT 1 AS x;"), boxes As New ModalAnswers(), f As New FrmMaster
            boxes.Fill = Sub(d) CType(d, FrmParamsCMUP).chForceRebuild.Checked = pForce
            Install(f, c.Name, "CMUP_FOR_MSSQL")
            Assert.StartsWith("Installation effectuée.", boxes.Texts.Last)
            ' Without the forced rebuild the stub body "SELECT 1 AS x" survives. With it, the view
            ' is replaced by the package's own view, which reads OPDN.
            Assert.Contains(pView, CStr(c.Scalar("SELECT sql FROM sqlite_master WHERE name = 'SYMETIX_vwPDNOpenFreight'")))
        End Using
    End Sub

    ''' <summary>
    ''' Each row gives the package, the expected precalculation text, the grid target and call, and
    ''' the expected user query names joined by '|'.
    ''' </summary>
    <Theory>
    <InlineData("CMUP_FOR_B1H", "CALL ""SYMETIX_spPrepareItemCMUPDate_BySN"" ('' ,'', 'N', 'N', 'Y', 'N', 'Y', 'N', 'N',-1)", "Base", "CALL ""SYMETIX_spCalcAndGetItemCMUPDate_BySN""('$[ItemCode]' , now(), '', 'N', 'N', 'Y', 'N', 'Y', 'N',-1)", "Etat de valorisation du stock à date (Mag = Tous/Date système/taux charge)|Détail valorisation article (Mag = Tous/Date système/taux charge)")>
    <InlineData("CMUP_LOTS_FOR_HANA", "CALL ""SYMETIX_spPrepareItemCMUPDate_BySN"" ('' ,'', 'N', 'N', 'Y', 'N', 'Y', 'N', 'Y',-1)", "U_CMUP", "CALL ""SYMETIX_spCalcAndGetItemCMUPDate_BySN""('$[ItemCode]' , now(), '', 'N', 'N',  'Y', 'N','Y', 'Y',$[SysNumber])", "Valorisation lots (Mag = Tous/Date système/taux charge)")>
    Public Sub TheHanaPackageFillsThePrecalculationTheRowAndTheUserQueries(pPackage As String, pPrecalc As String, pTarget As String, pCall As String, pQueries As String)
        Using c As New TestCompany(Rows, pServerType:="HANA"), boxes As New ModalAnswers(), f As New FrmMaster
            boxes.Fill = Sub(d)
                             CType(d, FrmParamsCMUP).chInclTauxCharge.Checked = True
                             ' The field name typed here must reappear in the generated
                             ' SYMETIX_vwTauxCharge view.
                             CType(d, FrmParamsCMUP).tZUDocCharge.Text = "U_TC"
                             CType(d, FrmParamsCMUP).rbOrderBySysDate.Checked = True
                         End Sub
            Install(f, c.Name, pPackage)
            Assert.StartsWith("Installation effectuée.", boxes.Texts.Last)
            ' On HANA the detection hook is a CALL with bare parameter names.
            Assert.Equal("CALL ""SYMETIX_APL_spDetectedStockMvt"" (object_type,transaction_type,num_of_cols_in_key,list_of_key_cols_tab_del,list_of_cols_val_tab_del);", Clipboard.GetText)
            Dim lots As Boolean = pPackage.StartsWith("CMUP_LOTS")
            ' The lots package fills the lots grid and lots precalculation box, and the SQL
            ' packages fill the SQL ones.
            Dim row As DataGridViewRow = If(lots, f.lPriceLots, f.lPriceSQL).Rows(0)
            Assert.Equal({pPrecalc, pTarget, pCall}, {If(lots, f.tPrecalcLots, f.tPrecalcSQL).Text, row.Cells(0).Value, row.Cells(1).Value})
            Assert.True(If(lots, f.chPrecalcLots, f.chPrecalcSQL).Checked)
            Assert.Equal(29L, Objects(c))
            Assert.Contains("SELECT ""DocEntry"", ""U_TC"" AS ""TauxCharge""", CStr(c.Scalar("SELECT sql FROM sqlite_master WHERE name = 'SYMETIX_vwTauxCharge'")))
            ' group_concat joins the query names with '|' so that they match the expected list.
            Assert.Equal(pQueries, c.Scalar("SELECT group_concat(""QName"", '|') FROM OUQR"))
            ' The pattern omits the first letter so that it matches both "Valorisation" and
            ' "valorisation". The first query by key carries the chosen options as a tag string.
            Assert.Contains("'WHS:ALL//BySysDate//Not_InFret//Not_InCtsAdd//InTauxCharge//Not_InExchDiff", CStr(c.Scalar("SELECT ""QString"" FROM OUQR WHERE ""QName"" LIKE '%alorisation%' ORDER BY ""IntrnalKey"" LIMIT 1")))
        End Using
    End Sub

    <Fact>
    Public Sub TheHanaLotsPackageCreatesItsObjectsOnTheCompanyNotOnTheSecondaryServer()
        ' c is created after hana, so it is the company last set up, and UseSecondaryServer
        ' attaches hana to it.
        Using hana As New TestCompany("", "B1H"), c As New TestCompany(Rows, pServerType:="HANA"), boxes As New ModalAnswers(), f As New FrmMaster
            UseSecondaryServer(hana)
            Install(f, c.Name, "CMUP_LOTS_FOR_HANA")
            Assert.StartsWith("Installation effectuée.", boxes.Texts.Last)
            ' The lots package puts all 29 objects on the company and leaves the secondary server
            ' empty.
            Assert.Equal({29L, 0L}, {Objects(c), Objects(hana)})
        End Using
    End Sub

    <Fact>
    Public Sub TheB1aPackageCreatesItsObjectsOnTheHanaServerAndTheDetectionOnTheCompany()
        Using hana As New TestCompany("", "B1H"), c As New TestCompany(Rows), boxes As New ModalAnswers(), f As New FrmMaster
            UseSecondaryServer(hana)
            Install(f, c.Name, "CMUP_FOR_B1A")
            Assert.StartsWith("Installation effectuée.", boxes.Texts.Last)
            ' The same 29 objects are split: 1 on the company and 28 on the secondary server.
            Assert.Equal({1L, 28L}, {Objects(c), Objects(hana)})
            ' For this package both the precalculation and the grid call are expected with the
            ' "S:" prefix.
            Assert.Equal({"S:CALL ""SYMETIX_spPrepareItemCMUPDate_BySN"" ('' ,'', 'N', 'N', 'N', 'N', 'N', 'N', 'N',-1)", "S:CALL ""SYMETIX_spCalcAndGetItemCMUPDate_BySN""('$[ItemCode]' , now(), '', 'N', 'N', 'N', 'N', 'N', 'N',-1)"}, {f.tPrecalcSQL.Text, f.lPriceSQL.Rows(0).Cells(1).Value})
        End Using
    End Sub

    <Fact>
    Public Sub EachOrderingOfTheHanaPackageHasItsOwnUserQueries()
        Using c As New TestCompany(Rows, pServerType:="HANA"), boxes As New ModalAnswers(), f As New FrmMaster
            boxes.Fill = Sub(d) CType(d, FrmParamsCMUP).rbOrderBySysDate.Checked = True
            Install(f, c.Name, "CMUP_FOR_B1H")
            ' Clearing Fill leaves the options at their defaults, so the second install uses
            ' another ordering.
            boxes.Fill = Nothing
            Click(f.bImportPackageSQL)
            ' Each install of this package adds two queries, so a count of 4 shows that the second
            ' ordering did not replace the first one's queries.
            Assert.Equal(4L, CLng(c.Scalar("SELECT COUNT(*) FROM OUQR")))
        End Using
    End Sub
End Class

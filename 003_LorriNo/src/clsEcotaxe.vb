' Installs and runs an ecotax feature on an SAP Business One company through the DI API and an ADO
' connection. CheckInstall drives installation in a fixed order: user tables and fields, the
' SYMETIX_ECOTAXE UDO, migration of the older DEEE/SORECOP rule tables into that UDO, the three
' item rule fields, copying of old item settings, SQL functions and procedures, then formatted
' searches on document forms. The engine methods reuse the formatted-search query texts from the
' resources and replace their form placeholders with literal values, so code running outside a
' form gets the same expense code, price and VAT results as the forms. The remaining methods
' detect which ecotax setup a company uses and read expense, VAT and rule data. All members are
' Shared and work on the company and ADO connection held by SBOTools.
Imports System.IO
Imports System.Runtime.InteropServices
Imports IXVINOR_ClassLib
Imports IXVINOR_ClassLib.Objets

''' <summary>
''' Holds only Shared methods and the CategoryFMS constant; all other state lives in the SBOTools
''' company object, its ADO connection and the database.
''' </summary>
Public Class clsEcotaxe
    ''' <summary>
    ''' This prefix names the FMS category and also the item fields SYMETIX_Ecotaxe1 to 3. Changing
    ''' it changes those field names.
    ''' </summary>
    Private Const CategoryFMS As String = "SYMETIX_Ecotaxe"

#Region "Installation"
    ''' <summary>
    ''' Runs the whole installation and returns True when any table, field or UDO was added or
    ''' changed. pCheckInstallFMSIfMetaDataModified installs formatted searches only when that
    ''' happened, and pOverridesFMS installs them regardless. An exception from any step propagates,
    ''' so every later step is skipped.
    ''' </summary>
    Public Shared Function CheckInstall(Optional ByVal pCheckInstallFMSIfMetaDataModified As Boolean = True, Optional ByVal pOverridesFMS As Boolean = False) As Boolean
        Dim ResultAction As Boolean = False

        SBOTools.AddLog("Installation de la gestion de l'Ecotaxe", en_CategoryLog.InstallFeatures)
        ' The connection is checked first because the later steps pass SBOTools.ADO.ADOcnSBO
        ' straight to ADO queries.
        SBOTools.ADO.VerifCnx()

        'Installation des TUs et des ZUs
        SBOTools.AddLog("Installation des TUs / ZUs (1ère passe)", en_CategoryLog.TechnicalFeatures)
        ' Pass 1 installs the metadata file and the expense field adjustments; the item rule
        ' fields wait for pass 2.
        ResultAction = CheckInstallUMD(1)
        SBOTools.AddLog("Installation de l'UDO", en_CategoryLog.TechnicalFeatures)
        ' Or, not OrElse, so CheckInstallUDO always runs even when pass 1 already returned True;
        ' the flag records whether any step changed metadata.
        ResultAction = ResultAction Or CheckInstallUDO()
        SBOTools.AddLog("Récupération des règles d'ecotaxe (ancien système vers le nouveau)", en_CategoryLog.TechnicalFeatures)
        ' Copies old DEEE/SORECOP rules into the UDO; it has to follow CheckInstallUDO because it
        ' opens the SYMETIX_ECOTAXE general service.
        SwitchParams(SBOTools.ADO.ADOcnSBO, 1)
        SBOTools.AddLog("Installation des TUs / ZUs (2ème passe)", en_CategoryLog.TechnicalFeatures)
        ' Pass 2 creates OITM fields sized from the Code column of @SYMETIX_ECOTAXE, so it runs
        ' after the UDO step.
        ResultAction = ResultAction Or CheckInstallUMD(2)
        SBOTools.AddLog("Réplication du paramétrage DEEE/SORECOP dans les articles avec les règles d'Ecotaxe", en_CategoryLog.TechnicalFeatures)
        ' Pass 2 of SwitchParams writes into U_SYMETIX_Ecotaxe1 to 3, which exist only after the
        ' second UMD pass.
        SwitchParams(SBOTools.ADO.ADOcnSBO, 2)

        'Installation des Fonctions SQL
        SBOTools.AddLog("Installation des fonctions SQL", en_CategoryLog.TechnicalFeatures)
        ' SQL objects are checked on every run, whether or not any metadata changed.
        CheckInstallSQL(SBOTools.ADO.ADOcnSBO)

        'Installation des FMS
        SBOTools.AddLog("Installation des FMS", en_CategoryLog.TechnicalFeatures)
        ' A Boolean compared with Nothing is compared with False, so the first test holds only
        ' when ResultAction is True. Example: nothing new installed and pOverridesFMS False means
        ' no FMS step.
        If (pCheckInstallFMSIfMetaDataModified AndAlso ResultAction <> Nothing) OrElse pOverridesFMS Then CheckInstallFMS()

        Return ResultAction
    End Function

    ''' <summary>
    ''' Pass 1 installs the packaged metadata file and adjusts the OEXD field SYMETIX_EcoAddress;
    ''' any other pass number takes the Else branch and creates the three OITM rule fields. Returns
    ''' True when something was added or changed. The progress bar and label are only handed on in
    ''' pass 1. Any error is rethrown with the pass number and stack trace.
    ''' </summary>
    Public Shared Function CheckInstallUMD(ByVal pNumPasse As Integer, Optional ByRef pPBWinForm As System.Windows.Forms.ProgressBar = Nothing, Optional ByRef pLabelWinForm As System.Windows.Forms.Label = Nothing) As Boolean
        Dim ResultAction As Boolean
        Try
            ResultAction = False

            If pNumPasse = 1 Then
                'Installation des TUs
                ResultAction = SBOTools.CheckInstall(AppPath(True) & "Ecotaxe\Ecotaxes.o1umd", True, False, False, False, pPBWinForm, pLabelWinForm)

                ' The description is reset only when it differs; a nonzero RenameUDF result leaves
                ' ResultAction as the file install set it.
                If SBOTools.GetUDFDescription("OEXD", "SYMETIX_EcoAddress") <> "Ecotaxe : Appl. en vente" Then
                    If SBOTools.RenameUDF("OEXD", "SYMETIX_EcoAddress", "Ecotaxe : Appl. en vente") = 0 Then ResultAction = True
                End If

                ' The value N is added only when missing, so repeated runs do not duplicate it in
                ' the field's valid values.
                If Not SBOTools.ValidValueExists("OEXD", "SYMETIX_EcoAddress", "N") Then
                    Dim UDF As SAPbobsCOM.UserFieldsMD
                    UDF = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

                    ' The field is looked up by table and numeric field ID; if it is not found
                    ' nothing is added, but the COM object is still released below.
                    If UDF.GetByKey("OEXD", SBOTools.GetFieldID("OEXD", "SYMETIX_EcoAddress")) Then
                        UDF.ValidValues.Add()
                        UDF.ValidValues.Value = "N"
                        UDF.ValidValues.Description = "Ne pas appliquer"
                        ' A nonzero Update result becomes an exception carrying the DI API's last
                        ' error text, which the outer Catch wraps with the pass number.
                        If UDF.Update() <> 0 Then Throw New Exception(SBOTools.SBOcomp.GetLastErrorDescription)
                        ResultAction = True
                    End If

                    Call SBOTools.ReleaseComObject(UDF)
                End If
            Else
                'Installation des ZUs
                Dim UDF As SAPbobsCOM.UserFieldsMD

                ' Creates U_SYMETIX_Ecotaxe1, 2 and 3 on items; each existing one is skipped, so
                ' the loop can be rerun safely after a partial install.
                For i As Integer = 1 To 3
                    If Not SBOTools.UDFExists("OITM", CategoryFMS & i.ToString) Then
                        UDF = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                        UDF.TableName = "OITM"
                        UDF.Name = CategoryFMS & i.ToString
                        UDF.Description = "Règle Ecotaxe " & i.ToString
                        UDF.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
                        ' The field length follows the Code column of @SYMETIX_ECOTAXE so any rule
                        ' code fits; that table must already exist when this runs.
                        UDF.Size = ADOTools.ColumnSize(SBOTools.ADO.ADOcnSBO, SBOTools.SBOcomp.CompanyDB, "@SYMETIX_ECOTAXE", "Code", SBOTools.SBOcomp.DbServerType)
                        ' The field is linked to the UDO only above 920000. At or below that, the
                        ' user is told to make the link by hand.
                        If SBOTools.SBOcomp.Version > 920000 Then UDF.LinkedUDO = "SYMETIX_ECOTAXE"

                        ' A failed Add throws before ReleaseComObject and before ResultAction is
                        ' set, naming the field that could not be created.
                        If UDF.Add() <> 0 Then Throw New Exception("Impossible de créer le champ 'SYMETIX_Ecotaxe" & i.ToString & "' pour la table 'OITM' : " & SBOTools.SBOcomp.GetLastErrorDescription)

                        Call SBOTools.ReleaseComObject(UDF)
                        ResultAction = True
                    End If
                Next i

                ' The warning appears only when at least one field was created in this pass on a
                ' version where LinkedUDO was not set.
                If ResultAction AndAlso SBOTools.SBOcomp.Version <= 920000 Then
                    frmMessageBoxOO.ShowMsg("ATTENTION : Pour les ZUs OITM.U_SYMETIX_Ecotaxe1 (2 et 3), vous devez faire le lien avec l'UDO SYMETIX_ECOTAXE", 1, "OK", Nothing, Nothing, "Installation manuelle", frmMessageBoxOO.en_TypeMsg.Warning)
                End If
            End If

            Return ResultAction
        Catch ex As Exception
            ' IIf picks the French ordinal for the message: 1 gives 1ère, 2 gives 2ème.
            Throw New Exception("Erreur lors de l'installation des TUs / ZUs (" & pNumPasse.ToString & IIf(pNumPasse = 1, "ère", "ème") & " passe) : " & ex.Message & vbCrLf & ex.StackTrace, ex)
        End Try
    End Function

    ''' <summary>
    ''' Creates the SYMETIX_ECOTAXE UDO from packaged XML when it does not exist and returns True
    ''' only in that case. The two formatted searches on the UDO form are checked on every call,
    ''' whether the UDO was new or already there.
    ''' </summary>
    Public Shared Function CheckInstallUDO() As Boolean
        Dim ResultAction As Boolean
        Dim sName As String

        Try
            ResultAction = False

            Dim UDO As SAPbobsCOM.UserObjectsMD
            UDO = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)
            ' GetByKey returning False means the UDO is absent and the XML path runs; otherwise
            ' only the formatted searches follow.
            If Not UDO.GetByKey("SYMETIX_ECOTAXE") Then
                'Overrides the Default XML Export Type
                SBOTools.SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode

                'Overrides the Default XML String
                SBOTools.SBOcomp.XMLAsString = True

                'Create an XML document containing the UDO data
                Dim oXMLDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
                ' Versions above 910200 take the v9_1 XML, all others the v9_0 XML. Example:
                ' 910200 itself uses v9_0.
                If SBOTools.SBOcomp.Version > 910200 Then
                    oXMLDoc.InnerXml = My.Resources.resEcotaxes.XML_UDO_v9_1
                Else
                    oXMLDoc.InnerXml = My.Resources.resEcotaxes.XML_UDO_v9_0
                End If
                ' The XML goes in as a string, which relies on XMLAsString being True and the
                ' import/export mode set just above.
                UDO = SBOTools.SBOcomp.GetBusinessObjectFromXML(oXMLDoc.InnerXml, 0)

                If UDO.Add <> 0 Then Throw New Exception("Impossible de créer l'UDO SYMETIX_ECOTAXE : " & SBOTools.SBOcomp.GetLastErrorDescription)
                ResultAction = True
            End If

            ' Released before the formatted searches, whichever path set the variable.
            Call SBOTools.ReleaseComObject(UDO)
            UDO = Nothing

            sName = "UDO \ Fret SAP associé"
            ' Both searches are filed under the same category prefix as the item fields; any
            ' nonzero result aborts the method with the DI API's last error.
            If SBOTools.CheckFormatedSearch(CategoryFMS, sName, My.Resources.resEcotaxes.FMS_UDOExpnsCode, "UDO_FT_SYMETIX_ECOTAXE", "18_U_E", "-1", Nothing, True) <> 0 _
            Then Throw New Exception("Erreur sur " & sName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)

            sName = "UDO \ Fret SAP Name associé"
            If SBOTools.CheckFormatedSearch(CategoryFMS, sName, My.Resources.resEcotaxes.FMS_UDOExpnsName, "UDO_FT_SYMETIX_ECOTAXE", "19_U_E", "-1", Nothing, True) <> 0 _
            Then Throw New Exception("Erreur sur " & sName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)

            Return ResultAction
        Catch ex As Exception
            Throw New Exception("Erreur lors de l'installation de l'UDO : " & ex.Message & vbCrLf & ex.StackTrace, ex)
        End Try
    End Function

    Public Shared Sub SwitchParams(ByRef ADOcomp As ADODB.Connection, pNumPasse As Integer)
        If pNumPasse = 1 Then
            Try
                Dim dt As DataTable
                Dim oGS As SAPbobsCOM.GeneralService
                ' One general service serves both migrations and the file loaders, and is released
                ' at the end of pass 1.
                oGS = SBOTools.SBOcomp.GetCompanyService.GetGeneralService("SYMETIX_ECOTAXE")

                Dim sReq As String = "SELECT COUNT(""Code"") AS ""Nb"" FROM ""@SYMETIX_ECOTAXE"""
                dt = ADOTools.QueryToDataTable(sReq, ADOcomp, "")
                ' Any rule already in @SYMETIX_ECOTAXE skips the whole migration. Example: a count
                ' of 3 means nothing is copied, even if the old tables have rows.
                If dt.Rows(0)(0) = 0 Then
                    'Mode de gestion OPT1_DEEE & OPT1_SORECOP
                    Dim FretCodeDEEE As Integer = 0
                    Dim FretCodeSORECOP As Integer = 0
                    ' Receives exceptions from GetFretCode, which are ignored; the expense code
                    ' then stays 0 and is stored as 0 on every migrated rule.
                    Dim LocalErr As Exception

                    'DEEE // UDT
                    Try
                        Try
                            'S'il y a un frais param
                            FretCodeDEEE = SBOTools.ParamsStdO1.GetFretCode(SBOTools.ParamsStdO1.en_ParamStdO1Type.DEEE)
                        Catch LocalErr
                        End Try

                        'Ici, le chargement du param standard (5 lignes pour la DEEE)
                        sReq = "SELECT * FROM ""@OPT1_DEEE"""
                        ' Any query failure is replaced by the fixed message Pas de table DEEE,
                        ' which the Catch below recognises by its text; the two strings must stay
                        ' identical or the fallback never runs.
                        Try
                            dt = ADOTools.QueryToDataTable(sReq, ADOcomp, "DEEE")
                        Catch ex As Exception
                            Throw New Exception("Pas de table DEEE")
                        End Try

                        ' Each old row becomes one UDO record with exactly one child line holding
                        ' the price type and amount. An empty table adds nothing and does not open
                        ' the fallback form.
                        For Each dr As DataRow In dt.Rows
                            Dim oGD As SAPbobsCOM.GeneralData
                            oGD = oGS.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralData)

                            ' GeneralDataSetProperty skips DBNull columns, so nulls in the old
                            ' table leave the UDO field at its default.
                            GeneralDataSetProperty(oGD, "Code", dr("Code"))
                            GeneralDataSetProperty(oGD, "Name", dr("Name"))
                            GeneralDataSetProperty(oGD, "U_Description", dr("U_Description"))
                            GeneralDataSetProperty(oGD, "U_PallierBas", dr("U_PallierBas"))
                            GeneralDataSetProperty(oGD, "U_PallierHaut", dr("U_PallierHaut"))
                            GeneralDataSetProperty(oGD, "U_Categorie", dr("U_Categorie"))
                            GeneralDataSetProperty(oGD, "U_Flux", dr("U_Flux"))
                            GeneralDataSetProperty(oGD, "U_ExpnsCode", FretCodeDEEE)

                            Dim oGDC As SAPbobsCOM.GeneralDataCollection
                            ' Child lines live in the SYMETIX_ECOTAXEL collection of the record;
                            ' its Add returns the new line to be filled.
                            oGDC = oGD.Child("SYMETIX_ECOTAXEL")
                            Dim oGD1 As SAPbobsCOM.GeneralData
                            oGD1 = oGDC.Add

                            GeneralDataSetProperty(oGD1, "U_TypePrix", dr("U_TypePrix"))
                            GeneralDataSetProperty(oGD1, "U_MontantS", dr("U_MontantS"))

                            ' Records are added one by one; a failed Add stops the loop, and
                            ' records already added stay in the UDO.
                            oGS.Add(oGD)
                        Next
                    Catch obLocalErr As Exception
                        ' Only the missing-table case reaches the fallback; every other error,
                        ' including a failed Add, is rethrown with context.
                        If obLocalErr.Message <> "Pas de table DEEE" Then
                            Throw New Exception("Erreur sur la copie de la DEEE : " & obLocalErr.Message & vbCrLf & obLocalErr.StackTrace, obLocalErr)
                        Else
                            ' The form lets the user choose an expense code; standard rules are
                            ' loaded only when the chosen code is above 0, so 0 or less installs
                            ' nothing.
                            Dim frm As New frmEcotaxe_FretChoice("DEEE")

                            frm.ShowDialog()
                            FretCodeDEEE = frm.ExpnsCode

                            If FretCodeDEEE > 0 Then CheckInstallDEEE(oGS, FretCodeDEEE)
                        End If
                    End Try

                    'SORECOP // UDT
                    Try
                        ' Same steps as the DEEE block with SORECOP names; the message test in its
                        ' Catch depends on the exact text thrown in the read below.
                        Try
                            'S'il y a un frais param
                            FretCodeSORECOP = SBOTools.ParamsStdO1.GetFretCode(SBOTools.ParamsStdO1.en_ParamStdO1Type.SORECOP)
                        Catch LocalErr
                        End Try

                        'Ici, le chargement du param standard (7 lignes pour la SORECOP)
                        sReq = "SELECT * FROM ""@OPT1_SORECOP"""
                        Try
                            dt = ADOTools.QueryToDataTable(sReq, ADOcomp, "SORECOP")
                        Catch ex As Exception
                            Throw New Exception("Pas de table SORECOP")
                        End Try

                        For Each dr As DataRow In dt.Rows
                            Dim oGD As SAPbobsCOM.GeneralData
                            oGD = oGS.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralData)

                            GeneralDataSetProperty(oGD, "Code", dr("Code"))
                            GeneralDataSetProperty(oGD, "Name", dr("Name"))
                            GeneralDataSetProperty(oGD, "U_Description", dr("U_Description"))
                            GeneralDataSetProperty(oGD, "U_PallierBas", dr("U_PallierBas"))
                            GeneralDataSetProperty(oGD, "U_PallierHaut", dr("U_PallierHaut"))
                            ' Category and flow are not read from the old SORECOP table; both
                            ' fields get the constant SORECOP.
                            GeneralDataSetProperty(oGD, "U_Categorie", "SORECOP")
                            GeneralDataSetProperty(oGD, "U_Flux", "SORECOP")
                            GeneralDataSetProperty(oGD, "U_ExpnsCode", FretCodeSORECOP)

                            Dim oGDC As SAPbobsCOM.GeneralDataCollection
                            oGDC = oGD.Child("SYMETIX_ECOTAXEL")
                            Dim oGD1 As SAPbobsCOM.GeneralData
                            oGD1 = oGDC.Add

                            GeneralDataSetProperty(oGD1, "U_TypePrix", dr("U_TypePrix"))
                            GeneralDataSetProperty(oGD1, "U_MontantS", dr("U_MontantS"))

                            oGS.Add(oGD)
                        Next
                    Catch obLocalErr As Exception
                        If obLocalErr.Message <> "Pas de table SORECOP" Then
                            Throw New Exception("Erreur sur la copie de la SORECOP : " & obLocalErr.Message & vbCrLf & obLocalErr.StackTrace, obLocalErr)
                        Else
                            Dim frm As New frmEcotaxe_FretChoice("SORECOP")

                            frm.ShowDialog()
                            FretCodeSORECOP = frm.ExpnsCode

                            If FretCodeSORECOP > 0 Then CheckInstallSORECOP(oGS, FretCodeSORECOP)
                        End If
                    End Try
                End If

                Call SBOTools.ReleaseComObject(oGS)
            Catch ex As Exception
                Throw New Exception("Erreur lors de la récupération des règles d'ecotaxe (ancien système vers le nouveau) : " & ex.Message, ex)
            End Try
        Else
            Try
                ' Runs only when both old item fields exist; if either is missing nothing is
                ' copied.
                If SBOTools.UDFExists("OITM", "OPT1_DEEE") AndAlso SBOTools.UDFExists("OITM", "OPT1_SORECOP") Then
                    ' Only items whose three new rule fields are all null are updated, so a rerun
                    ' never overwrites rules set later. Example: an item with only
                    ' U_SYMETIX_Ecotaxe3 filled keeps its old values uncopied.
                    Dim sReq As String = "UPDATE ""OITM"" SET ""U_SYMETIX_Ecotaxe1"" = ""U_OPT1_DEEE"", ""U_SYMETIX_Ecotaxe2"" = ""U_OPT1_SORECOP"" WHERE ""U_SYMETIX_Ecotaxe1"" IS NULL AND ""U_SYMETIX_Ecotaxe2"" IS NULL AND ""U_SYMETIX_Ecotaxe3"" IS NULL"
                    ADOcomp.Execute(sReq)
                End If
            Catch ex As Exception
                Throw New Exception("Erreur lors de la réplication du paramétrage DEEE/SORECOP dans les articles avec les règles d'Ecotaxe : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Creates each ecotax SQL function and procedure that is missing, choosing the HANA or MSSQL
    ''' script from IsB1HVersion. fnGetExpnsCode, fnGetUnitPrice and spCheckDocument are also
    ''' rebuilt when their parameter count is below what the current scripts expect, after their old
    ''' definition is saved under a dated name. Objects are handled in a fixed sequence and the
    ''' first failure stops the rest.
    ''' </summary>
    Public Shared Sub CheckInstallSQL(ByRef pADOComp As ADODB.Connection)
        ' Set before each object so every Catch can name the one that failed.
        Dim CurrentSQLFunct As String = ""

        Try
            'Création de la fonction SYMETIX_Ecotaxe_fnGetUnitPrice_Weight
            Try
                CurrentSQLFunct = "SYMETIX_Ecotaxe_fnGetUnitPrice_Weight"
                SBOTools.AddLog("Création de la fonction " & CurrentSQLFunct, en_CategoryLog.InstallDBComponents)

                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType) Then
                    ' IIf evaluates both resource strings; only the selected one is executed.
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_Weight_HANA, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_Weight_MSSQL))
                End If
            Catch ex As Exception
                Throw New Exception(CurrentSQLFunct & " : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try

            Try
                CurrentSQLFunct = "SYMETIX_Ecotaxe_fnGetUnitPrice_CapStockage"

                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_CapStockage_HANA, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_CapStockage_MSSQL))
                End If
            Catch ex As Exception
                Throw New Exception(CurrentSQLFunct & " : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try

            'Création de la fonction SYMETIX_Ecotaxe_fnGetExpnsCode (Avec sauvegarde de l'existante si nécessaire)
            Dim RenamedFuncName As String = ""
            Dim PrevFuncName As String = ""

            Try
                CurrentSQLFunct = "SYMETIX_Ecotaxe_fnGetExpnsCode"
                PrevFuncName = CurrentSQLFunct

                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_HANA, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_MSSQL))
                Else
                    Dim Code As String = ADOTools.ObjectDefinition(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType)

                    'Si la fonction n'a pas la bonne signature, sauvegarde puis création de la nouvelle version
                    If ADOTools.GetParametersOfFunction(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType).Count < 5 Then
                        ' The backup name is the object name plus the current day as yyyyMMdd.
                        ' Replace renames every occurrence of the name inside the old definition
                        ' before that text is run as a new object.
                        RenamedFuncName = CurrentSQLFunct & "_" & Format(Now, "yyyyMMdd")
                        pADOComp.Execute(Code.Replace(CurrentSQLFunct, RenamedFuncName))
                        ' The old object is then dropped and the current script created in its
                        ' place. Example: a version with 4 parameters is saved, dropped and
                        ' recreated; one with 5 or more is left as is.
                        ADOTools.DropFunction(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, ADOTools.en_DataServerTypes.UsedForTempReplica)
                        pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_HANA, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_MSSQL))
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(CurrentSQLFunct & " : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try

            Try
                CurrentSQLFunct = "SYMETIX_Ecotaxe_fnGetExpnsCode_Val"

                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType) Then
                    ' The _Val variants are created only when missing and are never checked for
                    ' their signature.
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_Val_HANA, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_Val_MSSQL))
                End If
            Catch ex As Exception
                Throw New Exception(CurrentSQLFunct & " : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try

            'Création de la fonction SYMETIX_Ecotaxe_fnGetUnitPrice (Avec sauvegarde de l'existante si nécessaire)
            Try
                CurrentSQLFunct = "SYMETIX_Ecotaxe_fnGetUnitPrice"
                PrevFuncName = CurrentSQLFunct

                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_HANA, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_MSSQL))
                Else
                    Dim Code As String = ADOTools.ObjectDefinition(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType)
                    'Si la fonction n'a pas la bonne signature, sauvegarde puis création de la nouvelle version
                    If ADOTools.GetParametersOfFunction(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType).Count < 6 Then
                        ' Same backup-and-replace step as for fnGetExpnsCode, here triggered below
                        ' 6 parameters.
                        RenamedFuncName = CurrentSQLFunct & "_" & Format(Now, "yyyyMMdd")
                        pADOComp.Execute(Code.Replace(PrevFuncName, RenamedFuncName))
                        ADOTools.DropFunction(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, ADOTools.en_DataServerTypes.UsedForTempReplica)
                        pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_HANA, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_MSSQL))
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(CurrentSQLFunct & " : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try

            Try
                CurrentSQLFunct = "SYMETIX_Ecotaxe_fnGetUnitPrice_Val"

                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_Val_HANA, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_Val_MSSQL))
                End If
            Catch ex As Exception
                Throw New Exception(CurrentSQLFunct & " : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try

            'Création de la procédure SYMETIX_Ecotaxe_spCheckDocument, avec vérif pour TransactionNotification
            Try
                CurrentSQLFunct = "SYMETIX_Ecotaxe_spCheckDocument"
                PrevFuncName = CurrentSQLFunct

                ' Only on first creation is the user given the TransactionNotification snippet; an
                ' existing procedure skips the prompt.
                If Not ADOTools.ProcedureExists(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_spCheckDocument_HANA, My.Resources.resEcotaxes.SQL_spCheckDocument_MSSQL))

                    ' The snippet sends the listed object types to the procedure; it is only shown
                    ' or copied, never executed, so the user has to add it to the
                    ' TransactionNotification by hand.
                    Dim InfoTitle As String = "ATTENTION : L'appel de la procédure """ & CurrentSQLFunct & """ doit être ajouté la TransactionNotification avec le script suivant :" & vbCrLf
                    Dim InfoMsg As String = "-- SYMETIX_Ecotaxe : Blocage des documents non conformes (montant de fret en ligne avec exclusion)" & vbCrLf

                    ' The HANA snippet uses CALL with colon-prefixed variables and casts the key
                    ' to INTEGER; the MSSQL one uses EXEC with @ variables.
                    If SBOTools.IsB1HVersion Then
                        InfoMsg &= "IF LEFT(:object_type, 20) = '23' OR LEFT(:object_type, 20) = '17' OR LEFT(:object_type, 20) = '22' OR LEFT(:object_type, 20) = '540000006' THEN" & vbCrLf & vbTab & _
                            "CALL """ & CurrentSQLFunct & """ (CAST(:list_of_cols_val_tab_del AS INTEGER), LEFT(:object_type, 20), transaction_type, :error, :error_message);" & vbCrLf & _
                            "END IF;"
                    Else
                        InfoMsg &= "IF @object_type IN ('23', '17', '22', '540000006')" & vbCrLf & _
                            "BEGIN" & vbCrLf & _
                            vbTab & "EXEC """ & CurrentSQLFunct & """ @list_of_cols_val_tab_del, @object_type, @transaction_type, @error, @error_message" & vbCrLf & _
                            "END"
                    End If

                    Dim WinTitle As String = "Installation de la procédure " & CurrentSQLFunct
                    ' Answer 1 (Oui) copies the snippet to the clipboard; any other answer shows
                    ' it in full in a message box.
                    If frmMessageBoxOO.ShowMsg("Voulez-vous mettre la partie d'instruction SQL dans votre presse papier pour procéder à la modification de la TransactionNotification ?", 1, "Oui", "Non", Nothing, WinTitle, frmMessageBoxOO.en_TypeMsg.Question) = 1 Then
                        ' Clipboard access needs an STA thread, so SetText runs on a new thread
                        ' set to STA; the next message box then holds installation until the user
                        ' confirms the edit.
                        Dim ClipThread As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf My.Computer.Clipboard.SetText))
                        ClipThread.SetApartmentState(System.Threading.ApartmentState.STA)
                        ClipThread.Start(InfoMsg)
                        frmMessageBoxOO.ShowMsg("Une fois la TransactionNotification modifiée, veuillez cliquer sur le bouton ""OK"" pour continuer.", 1, "OK", Nothing, Nothing, WinTitle, frmMessageBoxOO.en_TypeMsg.Information)
                    Else
                        frmMessageBoxOO.ShowMsg(InfoTitle & InfoMsg, 1, "OK", Nothing, Nothing, WinTitle, frmMessageBoxOO.en_TypeMsg.Information)
                    End If
                Else
                    ' On MSSQL two are subtracted from the reported parameter count before the
                    ' test. Example: 4 reported on MSSQL gives 2 and triggers the rebuild; 4 on
                    ' HANA does not.
                    If ADOTools.GetParametersOfProcedure(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType).Count - IIf(SBOTools.IsB1HVersion, 0, 2) < 3 Then
                        Dim Code As String = ADOTools.ObjectDefinition(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType)
                        RenamedFuncName = CurrentSQLFunct & "_" & Format(Now, "yyyyMMdd")

                        pADOComp.Execute(Code.Replace(PrevFuncName, RenamedFuncName))
                        ADOTools.DropProcedure(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, ADOTools.en_DataServerTypes.UsedForTempReplica)
                        ' The TransactionNotification prompt is not shown on this rebuild path.
                        pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_spCheckDocument_HANA, My.Resources.resEcotaxes.SQL_spCheckDocument_MSSQL))
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(CurrentSQLFunct & " : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try

            Try
                'Création de la procédure SYMETIX_Ecotaxe_spCheckItem, avec vérif pour TransactionNotification
                CurrentSQLFunct = "SYMETIX_Ecotaxe_spCheckItem"

                ' Same first-install prompt as spCheckDocument, here for object type 4; an
                ' existing spCheckItem is never rebuilt.
                If Not ADOTools.ProcedureExists(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_spCheckItem_HANA, My.Resources.resEcotaxes.SQL_spCheckItem_MSSQL))

                    Dim InfoTitle As String = "ATTENTION : L'appel de la procédure """ & CurrentSQLFunct & """ doit être ajouté la TransactionNotification avec le script suivant :" & vbCrLf
                    Dim InfoMsg As String = "-- SYMETIX_Ecotaxe : Blocage des articles non conformes (Au moins 2 Ecotaxes sur frets non cumulables)" & vbCrLf

                    If SBOTools.IsB1HVersion Then
                        InfoMsg &= "IF LEFT(:object_type, 20) = '4' THEN" & vbCrLf & vbTab & _
                            "CALL """ & CurrentSQLFunct & """ (:list_of_cols_val_tab_del, LEFT(:object_type, 20), :error, :error_message);" & vbCrLf & _
                            "END IF;"
                    Else
                        InfoMsg &= "IF @object_type = '4'" & vbCrLf & _
                            "BEGIN" & vbCrLf & vbTab & _
                            "EXEC """ & CurrentSQLFunct & """ @list_of_cols_val_tab_del, @object_type, @error, @error_message" & vbCrLf & _
                            "END"
                    End If

                    Dim WinTitle As String = "Installation de la procédure " & CurrentSQLFunct
                    If frmMessageBoxOO.ShowMsg("Voulez-vous mettre la partie d'instruction SQL dans votre presse papier pour procéder à la modification de la TransactionNotification ?", 1, "Oui", "Non", Nothing, WinTitle, frmMessageBoxOO.en_TypeMsg.Question) = 1 Then
                        Dim ClipThread As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf My.Computer.Clipboard.SetText))
                        ClipThread.SetApartmentState(System.Threading.ApartmentState.STA)
                        ClipThread.Start(InfoMsg)
                        frmMessageBoxOO.ShowMsg("Une fois la TransactionNotification modifiée, veuillez cliquer sur le bouton ""OK"" pour continuer.", 1, "OK", Nothing, Nothing, WinTitle, frmMessageBoxOO.en_TypeMsg.Information)
                    Else
                        frmMessageBoxOO.ShowMsg(InfoTitle & InfoMsg, 1, "OK", Nothing, Nothing, WinTitle, frmMessageBoxOO.en_TypeMsg.Information)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(CurrentSQLFunct & " : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try

            Try
                'Création de la fonction SYMETIX_Ecotaxe_fnDeclaration
                CurrentSQLFunct = "SYMETIX_Ecotaxe_fnDeclaration"

                ' Created only when missing, with no signature check.
                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, CurrentSQLFunct, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnDeclaration_HANA, My.Resources.resEcotaxes.SQL_fnDeclaration_MSSQL))
                End If
            Catch ex As Exception
                Throw New Exception(CurrentSQLFunct & " : " & ex.Message & vbCrLf & ex.StackTrace, ex)
            End Try
        Catch ex As Exception
            ' The inner error already names the object; this adds a general heading.
            Throw New Exception("Erreur lors de l'installation des fonctions SQL : " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Installs formatted searches on the line matrix of each document form in dTable: for each of
    ''' the three fret slots an expense-code search, a price search and a VAT-code search, plus one
    ''' exclusion search on a header field. Two searches on the user-table form of SYMETIX_ECOTAXEP
    ''' follow. Any nonzero result aborts with the DI API's last error.
    ''' </summary>
    Public Shared Sub CheckInstallFMS()
        Try
            Dim dFretTVA As Collection
            Dim dFretPrice As Collection
            Dim dFretAmount As Collection
            Dim dTable As Collection

            dFretAmount = New Collection
            ' Maps fret slot 1 to 3, as a string key, to the matrix column ID the search fills;
            ' dFretPrice and dFretTVA do the same for their columns.
            dFretAmount.Add("111", "1")
            dFretAmount.Add("115", "2")
            dFretAmount.Add("119", "3")

            dFretPrice = New Collection
            dFretPrice.Add("112", "1")
            dFretPrice.Add("116", "2")
            dFretPrice.Add("120", "3")

            dFretTVA = New Collection
            dFretTVA.Add("127", "1")
            dFretTVA.Add("133", "2")
            dFretTVA.Add("145", "3")

            dTable = New Collection
            ' Each pair holds a form type and the header table whose fields the queries read; form
            ' 60090 reuses OINV, so invoice searches are installed on two forms.
            dTable.Add(New Duplet("149", "OQUT"))
            dTable.Add(New Duplet("139", "ORDR"))
            dTable.Add(New Duplet("142", "OPOR"))
            dTable.Add(New Duplet("540000988", "OPQT"))
            dTable.Add(New Duplet("140", "ODLN"))
            dTable.Add(New Duplet("180", "ORDN"))
            dTable.Add(New Duplet("133", "OINV"))
            dTable.Add(New Duplet("60090", "OINV"))
            dTable.Add(New Duplet("179", "ORIN"))

            Dim sName As String = ""
            For Each d As Duplet In dTable
                For i As Integer = 1 To 3
                    sName = d.Value & " / Fret " & i.ToString
                    ' @[Table12] becomes the table name without its first letter plus 12. Example:
                    ' OQUT gives QUT12, ORDR gives RDR12. @[FretNum] and @[Table] are filled
                    ' before the text is passed on.
                    If SBOTools.CheckFormatedSearch(CategoryFMS, sName, My.Resources.resEcotaxes.FMS_GetExpnsCode.Replace("@[FretNum]", i.ToString).Replace("@[Table]", d.Value).Replace("@[Table12]", Right(d.Value, d.Value.Length - 1) & "12"), d.Code, "38", dFretAmount.Item(i.ToString), "1") <> 0 _
                    Then Throw New Exception("Erreur sur " & sName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)

                    sName = d.Value & " / Fret " & i.ToString & " (DI)"
                    ' Same placeholders as the expense-code search, with the price query and the
                    ' price column of the slot.
                    If SBOTools.CheckFormatedSearch(CategoryFMS, sName, My.Resources.resEcotaxes.FMS_GetUnitPrice.Replace("@[FretNum]", i.ToString).Replace("@[Table]", d.Value).Replace("@[Table12]", Right(d.Value, d.Value.Length - 1) & "12"), d.Code, "38", dFretPrice.Item(i.ToString), "21") <> 0 _
                    Then Throw New Exception("Erreur sur " & sName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)

                    sName = d.Value & " / Fret" & i.ToString & " - code TVA"
                    ' Removing the slot digit gives the three VAT searches of one table the same
                    ' name, e.g. OQUT / Fret1 - code TVA becomes OQUT / Fret - code TVA, while
                    ' each still targets its own VAT column. Unlike the other two searches, this
                    ' one passes the slot's amount column in the argument where they pass
                    ' constants.
                    If SBOTools.CheckFormatedSearch( _
                        CategoryFMS, _
                        sName.Replace(i.ToString, ""), _
                        IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.FMS_GetVATCode_HANA, My.Resources.resEcotaxes.FMS_GetVATCode_MSSQL).Replace("@[Table]", d.Value), _
                        d.Code, _
                        "38", _
                        dFretTVA.Item(i.ToString), _
                        dFretAmount.Item(i.ToString), _
                        False _
                        ) <> 0 _
                    Then Throw New Exception("Erreur sur " & sName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)
                Next i
                ' This search is installed once per form on U_SYMETIX_EcoExclu, each time under
                ' the same name.
                sName = "Doc / Exclusion Ecotaxe"
                If SBOTools.CheckFormatedSearch(CategoryFMS, sName, My.Resources.resEcotaxes.FMS_CardIsExclusion, d.Code, "U_SYMETIX_EcoExclu", "-1", "12") <> 0 _
                Then Throw New Exception("Erreur sur " & sName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)
            Next d

            sName = "Pays d'application / FretSAP"
            ' GetUserTableFormID resolves the form of user table SYMETIX_ECOTAXEP at run time; the
            ' expense-code query of the UDO form is reused here for U_FretSAP.
            If SBOTools.CheckFormatedSearch(CategoryFMS, sName, My.Resources.resEcotaxes.FMS_UDOExpnsCode, SBOTools.GetUserTableFormID("SYMETIX_ECOTAXEP"), "3", "U_FretSAP") <> 0 _
            Then Throw New Exception("Erreur sur " & sName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)

            sName = "Pays d'application / Pays"
            ' Country list search for U_Pays on the same user-table form.
            If SBOTools.CheckFormatedSearch(CategoryFMS, sName, My.Resources.resEcotaxes.FMS_CountryList, SBOTools.GetUserTableFormID("SYMETIX_ECOTAXEP"), "3", "U_Pays") <> 0 _
            Then Throw New Exception("Erreur sur " & sName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)
        Catch ex As Exception
            Throw New Exception("Erreur lors de l'installation des FMS : " & ex.Message, ex)
        End Try
    End Sub

#Region "Private"
    ''' <summary>
    ''' Writes one value into a GeneralData field. Decimal values are converted to Double before
    ''' SetProperty, and DBNull is skipped so the field keeps its default. pNewValue must not be
    ''' Nothing, because GetType is called on it first.
    ''' </summary>
    Private Shared Sub GeneralDataSetProperty(ByRef pGD As SAPbobsCOM.GeneralData, ByVal pPropertyName As String, ByVal pNewValue As Object)
        If pNewValue.GetType Is GetType(Decimal) Then pNewValue = CDbl(pNewValue)

        If Not pNewValue Is System.DBNull.Value Then
            pGD.SetProperty(pPropertyName, pNewValue)
        End If
    End Sub
    ''' <summary>
    ''' Loads the standard DEEE rules from Ecotaxe\ParamsStdO1_DEEE.csv in the program folder, one
    ''' UDO record per line, each carrying pExpnsCode. Lines are split on tabs; the first line is
    ''' skipped and reading stops at an empty line or end of file. Column order: 0 Code, 1 Name, 2
    ''' Description, 3 PallierBas, 4 PallierHaut, 5 TypePrix, 6 MontantS, 7 Categorie, 8 Flux.
    ''' </summary>
    Private Shared Sub CheckInstallDEEE(ByRef pGS As SAPbobsCOM.GeneralService, pExpnsCode As Integer)
        Try
            Dim OldRuleCount As Integer = 0

            Try
                OldRuleCount = SBOTools.GetSelect("SELECT COUNT(""Code"") FROM ""@OPT1_DEEE""")
            Catch ex As Exception
            End Try

            ' The standard rules are installed only when the old DEEE table is empty or cannot be
            ' read, since OldRuleCount then stays 0.
            If OldRuleCount = 0 Then
                ' Chemin du fichier Param standard
                Dim sPath As String = My.Application.Info.DirectoryPath & "\Ecotaxe\ParamsStdO1_DEEE.csv"

                ' Lecture du fichier Param standard dans un string
                Dim sDocument As String = FileRead(sPath, False, True, Nothing, True)
                ' On crée une instance de StringReader qui permet de lire le sDocument ligne par ligne
                Dim oStringReader As StringReader = New StringReader(sDocument)

                ' On lit la première ligne
                Dim line As String
                ' This first line is overwritten by the next read, so it acts as a header and is
                ' never imported.
                line = oStringReader.ReadLine()
                ' Pas utilisée dans le cas de SAP DEEE, seulement utilisée pour le copier/coller d'Excel dans SAP B1
                ' Lors de l'import dans la table on écarte les colonnes inutiles (Ecart, etc...)
                line = oStringReader.ReadLine()
                ' Each line needs at least nine tab-separated fields, since indexes up to 8 are
                ' read.
                Dim words() As String = line.Split(New [Char]() {vbTab})

                ' An empty line ends the loop; end of file is caught by the Exit Do below before
                ' Split is reached.
                Do While line <> ""
                    ' Pour chaque ligne on crée un UDO SYMETIX_ECOTAXE
                    Dim oGD As SAPbobsCOM.GeneralData
                    oGD = pGS.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralData)

                    ' Ensuite on assigne les valeurs de la ligne à l'UDT
                    GeneralDataSetProperty(oGD, "Code", words(0))
                    GeneralDataSetProperty(oGD, "Name", words(1))
                    GeneralDataSetProperty(oGD, "U_Description", words(2))
                    GeneralDataSetProperty(oGD, "U_PallierBas", words(3))
                    GeneralDataSetProperty(oGD, "U_PallierHaut", words(4))
                    ' Columns 7 and 8 fill the header while 5 and 6 go to the child line, so file
                    ' order differs from field order.
                    GeneralDataSetProperty(oGD, "U_Categorie", words(7))
                    GeneralDataSetProperty(oGD, "U_Flux", words(8))
                    GeneralDataSetProperty(oGD, "U_ExpnsCode", pExpnsCode)

                    ' Puis il crée un UD1
                    Dim oGDC As SAPbobsCOM.GeneralDataCollection
                    oGDC = oGD.Child("SYMETIX_ECOTAXEL")
                    Dim oGD1 As SAPbobsCOM.GeneralData
                    oGD1 = oGDC.Add
                    GeneralDataSetProperty(oGD1, "U_TypePrix", words(5))
                    GeneralDataSetProperty(oGD1, "U_MontantS", words(6))
                    Try
                        ' A failed Add is rethrown with the offending file line so the bad row can
                        ' be found.
                        pGS.Add(oGD)
                    Catch ex As Exception
                        Throw New Exception("Erreur lors de l'ajout de la ligne suivante dans l'UDO 'SYMETIX_ECOTAXE' : '" & line & "'" & vbCrLf & _
                                            "Avec le message suivant : " & ex.Message, ex)
                    End Try

                    ' On lit la ligne suivante
                    line = oStringReader.ReadLine()
                    If line Is Nothing = True Then
                        Exit Do
                    End If
                    words = line.Split(New [Char]() {vbTab})

                    'libération de la mémoire
                    SBOTools.ReleaseComObject(oGD1)
                    SBOTools.ReleaseComObject(oGDC)
                    SBOTools.ReleaseComObject(oGD)
                Loop
            End If
        Catch ex As Exception
            Throw New Exception("Erreur lors de l'installation du paramétrage standard ZalteRen de la DEEE via le message suivant : " & ex.Message, ex)
        End Try
    End Sub
    Private Shared Sub CheckInstallSORECOP(ByRef pGS As SAPbobsCOM.GeneralService, pExpnsCode As Integer)
        Try
            Dim OldRuleCount As Integer = 0

            Try
                OldRuleCount = SBOTools.GetSelect("SELECT COUNT(""Code"") FROM ""@OPT1_SORECOP""")
            Catch ex As Exception
            End Try

            If OldRuleCount = 0 Then
                ' Chemin du fichier Param standard
                Dim sPath As String = My.Application.Info.DirectoryPath & "\Ecotaxe\ParamsStdO1_SORECOP.csv"

                ' Lecture du fichier Param standard dans un string
                Dim sDocument As String = FileRead(sPath, False, True, Nothing, True)
                ' On crée une instance de StringReader qui permet de lire le sDocument ligne par ligne
                Dim oStringReader As StringReader = New StringReader(sDocument)

                ' On lit la première ligne
                Dim line As String
                line = oStringReader.ReadLine()
                ' Pas utilisée dans le cas de SAP DEEE, seulement utilisée pour le copier/coller d'Excel dans SAP B1
                ' Lors de l'import dans la table on écarte les colonnes inutiles (Ecart, etc...)
                line = oStringReader.ReadLine()
                Dim words() As String = line.Split(New [Char]() {vbTab})

                Do While line <> ""
                    ' Pour chaque ligne on crée un UDO SYMETIX_ECOTAXE
                    Dim oGD As SAPbobsCOM.GeneralData
                    oGD = pGS.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralData)

                    ' Ensuite on assigne les valeurs de la ligne à l'UDT
                    GeneralDataSetProperty(oGD, "Code", words(0))
                    GeneralDataSetProperty(oGD, "Name", words(1))
                    GeneralDataSetProperty(oGD, "U_Description", words(2))
                    GeneralDataSetProperty(oGD, "U_PallierBas", words(3))
                    GeneralDataSetProperty(oGD, "U_PallierHaut", words(4))
                    GeneralDataSetProperty(oGD, "U_Categorie", "SORECOP")
                    GeneralDataSetProperty(oGD, "U_Flux", "SORECOP")
                    GeneralDataSetProperty(oGD, "U_ExpnsCode", pExpnsCode)

                    ' Puis il crée un UD1
                    Dim oGDC As SAPbobsCOM.GeneralDataCollection
                    oGDC = oGD.Child("SYMETIX_ECOTAXEL")
                    Dim oGD1 As SAPbobsCOM.GeneralData
                    oGD1 = oGDC.Add
                    GeneralDataSetProperty(oGD1, "U_TypePrix", words(5))
                    GeneralDataSetProperty(oGD1, "U_MontantS", words(6))
                    Try
                        pGS.Add(oGD)
                    Catch ex As Exception
                        Throw New Exception("Erreur lors de l'ajout de la ligne suivante dans l'UDO 'SYMETIX_ECOTAXE' : '" & line & "'" & vbCrLf & _
                                            "Avec le message suivant : " & ex.Message, ex)
                    End Try

                    ' On lit la ligne suivante
                    line = oStringReader.ReadLine()
                    If line Is Nothing = True Then
                        Exit Do
                    End If
                    words = line.Split(New [Char]() {vbTab})

                    'libération de la mémoire
                    SBOTools.ReleaseComObject(oGD1)
                    SBOTools.ReleaseComObject(oGDC)
                    SBOTools.ReleaseComObject(oGD)
                Loop
            End If
        Catch ex As Exception
            Throw New Exception("Erreur lors de l'installation du paramétrage standard ZalteRen de la SORECOP via le message suivant : " & ex.Message, ex)
        End Try
    End Sub
#End Region
#End Region

#Region "Moteur"
    ''' <summary>
    ''' Runs the expense-code formatted search outside a form: each form placeholder is replaced by
    ''' a quoted literal, the slot number or the object type, and the single result goes through
    ''' xVal. Each placeholder string has to match the resource text exactly, or it stays unreplaced
    ''' in the SQL. Example: pU_SYMETIX_EcoExclu True becomes 'Y', pObjType 17 becomes '17'.
    ''' </summary>
    Public Shared Function GetFretCode(pItemCode As String, pFretNum As Integer, pCountryS As String, pCountryB As String, pU_SYMETIX_EcoExclu As Boolean, pObjType As Integer) As Integer
        Dim sReq As String = My.Resources.resEcotaxes.FMS_GetExpnsCode

        sReq = sReq.Replace("$[$38.1.0]", "'" & StrClean(pItemCode) & "'")
        sReq = sReq.Replace("@[FretNum]", pFretNum.ToString)
        sReq = sReq.Replace("$[@[Table12].CountryS]", "'" & StrClean(pCountryS) & "'")
        sReq = sReq.Replace("$[@[Table12].CountryB]", "'" & StrClean(pCountryB) & "'")
        sReq = sReq.Replace("$[@[Table].U_SYMETIX_EcoExclu]", "'" & IIf(pU_SYMETIX_EcoExclu, "Y", "N") & "'")
        sReq = sReq.Replace("$[@[Table].ObjType]", "'" & pObjType.ToString & "'")

        GetFretCode = xVal(SBOTools.GetSelect(sReq))
    End Function
    ''' <summary>
    ''' Runs the price formatted search outside a form with the same substitutions as GetFretCode
    ''' plus the document date from Date2Str. Both matrix NUMBER placeholders are fixed to 1;
    ''' GetAmount then multiplies the result by the quantity. The filled query is logged before it
    ''' runs.
    ''' </summary>
    Public Shared Function GetUnitPrice(pItemCode As String, pFretNum As Integer, pDocDate As Date, pCountryS As String, pCountryB As String, pU_SYMETIX_EcoExclu As Boolean, pObjType As Integer) As Double
        Dim sReq As String = My.Resources.resEcotaxes.FMS_GetUnitPrice

        sReq = sReq.Replace("$[$38.11.NUMBER]", "1")
        sReq = sReq.Replace("$[$38.213.NUMBER]", "1")
        sReq = sReq.Replace("$[$38.1.0]", "'" & StrClean(pItemCode) & "'")
        sReq = sReq.Replace("@[FretNum]", pFretNum.ToString)
        sReq = sReq.Replace("$[$10.0.DATE]", "'" & SBOTools.Date2Str(pDocDate) & "'")
        sReq = sReq.Replace("$[@[Table12].CountryS]", "'" & StrClean(pCountryS) & "'")
        sReq = sReq.Replace("$[@[Table12].CountryB]", "'" & StrClean(pCountryB) & "'")
        sReq = sReq.Replace("$[@[Table].U_SYMETIX_EcoExclu]", "'" & IIf(pU_SYMETIX_EcoExclu, "Y", "N") & "'")
        sReq = sReq.Replace("$[@[Table].ObjType]", "'" & pObjType.ToString & "'")

        SBOTools.AddLog("clsEcotaxe.GetUnitPrice : Requête : " & sReq, en_CategoryLog.TechnicalFeatures_Low)
        GetUnitPrice = xVal(SBOTools.GetSelect(sReq))
    End Function
    Public Shared Function GetAmount(pItemCode As String, pFretNum As Integer, pDocDate As Date, pCountryS As String, pCountryB As String, pU_SYMETIX_EcoExclu As Boolean, pQuantity As Double, pObjType As Integer) As Double
        ' Multiplies by pQuantity and rounds to 2 decimals with Math.Round's default
        ' midpoint-to-even rule. Example: 0.333 × 3 = 0.999 gives 1.00; 0.0625 × 2 = 0.125 gives
        ' 0.12.
        GetAmount = Math.Round(GetUnitPrice(pItemCode, pFretNum, pDocDate, pCountryS, pCountryB, pU_SYMETIX_EcoExclu, pObjType) * pQuantity, 2)
    End Function
    ''' <summary>
    ''' With item, slot, both countries and object type all given, the VAT group follows the expense
    ''' code chosen by SYMETIX_Ecotaxe_fnGetExpnsCode: the card's ECVatGroup when its VatStatus is
    ''' not Y, otherwise the expense's VatGroupI. If any of them is empty or 0, only the card's
    ''' ECVatGroup is read. Example: pFretnum 0 always takes that fallback.
    ''' </summary>
    Public Shared Function GetVatCode(pCardCode As String, Optional pItemCode As String = "", Optional pFretnum As Integer = 0, _
                               Optional pCountryS As String = "", Optional pCountryB As String = "", Optional pObjType As Integer = 0) As String

        Dim sReq As String = ""

        If pItemCode <> "" AndAlso pFretnum <> 0 AndAlso pCountryS <> "" AndAlso pCountryB <> "" AndAlso pObjType <> 0 Then
            sReq = "SELECT CASE WHEN c.""VatStatus"" <>'Y' THEN c.""ECVatGroup"" ELSE f.""VatGroupI"" END AS ""VatGroupI"" "
            ' Five arguments, matching the five-parameter signature CheckInstallSQL requires for
            ' this function.
            sReq &= "FROM ""SYMETIX_Ecotaxe_fnGetExpnsCode""('" & StrClean(pItemCode) & "', " & pFretnum.ToString & ", '" & StrClean(pCountryS) & "', '" & StrClean(pCountryB) & "', " & pObjType.ToString & ") expns "
            sReq &= "INNER join OCRD c ON c.""CardCode""= '" & StrClean(pCardCode) & "' "
            sReq &= "INNER JOIN OEXD f ON f.""ExpnsCode"" = expns.""ExpnsCode"""
        Else
            sReq = "SELECT ""ECVatGroup"" FROM OCRD WHERE ""CardCode"" = '" & StrClean(pCardCode) & "'"
        End If

        Return SBOTools.GetSelect(sReq)
    End Function
    ''' <summary>
    ''' Fills the card code into the exclusion search query and returns True only when it yields
    ''' exactly Y; any other result, empty included, gives False.
    ''' </summary>
    Public Shared Function CardCodeIsExclude(pCardCode As String) As Boolean
        Dim sReq As String = My.Resources.resEcotaxes.FMS_CardIsExclusion

        sReq = sReq.Replace("$[$4.0.0]", "'" & StrClean(pCardCode) & "'")

        Return SBOTools.GetSelect(sReq) = "Y"
    End Function
#End Region

#Region "Versioning"
    ''' <summary>
    ''' Which ecotax setup a company has: none, the older DEEE/SORECOP user tables, or the
    ''' SYMETIX_ECOTAXE UDO.
    ''' </summary>
    Public Enum en_EcotaxeManagement
        None
        DEEE_SORECOP_UDT
        Ecotaxe_UDO
    End Enum

    ''' <summary>
    ''' Shows a modal prompt for the given database and returns the form's ReturnValue once it
    ''' closes.
    ''' </summary>
    Public Shared Function PromptEcotaxeManagement(pDBName As String) As en_EcotaxeManagement
        Dim f As New frmEcotaxePromptManagement(pDBName)
        f.ShowDialog()
        PromptEcotaxeManagement = f.ReturnValue
    End Function

    ''' <summary>
    ''' The UDO takes precedence: if it exists the result is Ecotaxe_UDO even when OPT1_DEEE is also
    ''' present. Otherwise OPT1_DEEE alone decides between DEEE_SORECOP_UDT and None; OPT1_SORECOP
    ''' is not checked. The checks run on SBOTools.SBOcomp.
    ''' </summary>
    Public Shared Function GetEcotaxeManagementInCompany(ByRef pComp As SAPbobsCOM.Company) As en_EcotaxeManagement
        Dim UDO As SAPbobsCOM.UserObjectsMD

        SBOTools.AddLog("Vérification du système d'Ecotaxe ZalteRen embarqué dans la base", en_CategoryLog.InfoLogs_Low)
        UDO = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)
        SBOTools.AddLog("Vérification par présence de l'UDO ""SYMETIX_ECOTAXE""", en_CategoryLog.InfoLogs_Low)
        If Not UDO.GetByKey("SYMETIX_ECOTAXE") Then
            SBOTools.AddLog("L'UDO ""SYMETIX_ECOTAXE"" n'existe pas => vérification par présence de l'UDT ""OPT1_DEEE""", en_CategoryLog.InfoLogs_Low)
            SBOTools.ReleaseComObject(UDO)

            If SBOTools.UDTExists("OPT1_DEEE") Then
                SBOTools.AddLog("L'UDT ""OPT1_DEEE"" existe => mode de gestion = " & en_EcotaxeManagement.DEEE_SORECOP_UDT.ToString, en_CategoryLog.InfoLogs_Low)
                GetEcotaxeManagementInCompany = en_EcotaxeManagement.DEEE_SORECOP_UDT
            Else
                SBOTools.AddLog("L'UDT ""OPT1_DEEE"" n'existe pas => nothing", en_CategoryLog.InfoLogs_Low)
                GetEcotaxeManagementInCompany = en_EcotaxeManagement.None
            End If
        Else
            SBOTools.AddLog("L'UDO ""SYMETIX_ECOTAXE"" existe => mode de gestion = " & en_EcotaxeManagement.Ecotaxe_UDO.ToString, en_CategoryLog.InfoLogs_Low)
            SBOTools.ReleaseComObject(UDO)
            GetEcotaxeManagementInCompany = en_EcotaxeManagement.Ecotaxe_UDO
        End If
    End Function

    ''' <summary>
    ''' Opens the application-country settings form modally on the given connection.
    ''' </summary>
    Public Shared Sub ShowApplicationCountryParams(ByRef pADOcn As ADODB.Connection)
        Dim oFret As New frmEcotaxeFretApplicationCountry(pADOcn)
        oFret.ShowDialog()
    End Sub

    ''' <summary>
    ''' Lists every expense code with its name, in name order, keyed by ExpnsCode.
    ''' </summary>
    Public Shared Function GetFretsSAPList(ByRef pADOcn As ADODB.Connection) As Dictionary(Of Integer, String)
        Dim dico As New Dictionary(Of Integer, String)
        Dim dt As DataTable = ADOTools.QueryToDataTable("SELECT ""ExpnsCode"", ""ExpnsName"" FROM OEXD /*WHERE ""U_SYMETIX_EcoTypeCalc"" <> '-'*/ ORDER BY ""ExpnsName""", pADOcn, "")

        For Each dr As DataRow In dt.Rows
            dico.Add(dr("ExpnsCode"), dr("ExpnsName"))
        Next

        Return dico
    End Function

    ''' <summary>
    ''' Returns which item rule slot, 1 to 3, points to a rule whose expense code equals pFretSAP,
    ''' or 0 if none does. Rows come in slot order and the first match wins. Example: slot 1 rule
    ''' with expense 4 and slot 2 rule with expense 7, pFretSAP 7 gives 2. Each step is appended to
    ''' WebconnectDebug.log in the temp folder.
    ''' </summary>
    Public Shared Function GetFretLineNum(pItemCode As String, pFretSAP As Integer) As Integer
        Dim sReq As String
        FileWrite(My.Computer.FileSystem.SpecialDirectories.Temp & "\WebconnectDebug.log", Format(Now(), "HH:mm:ss : ") & "GetFretLineNum début" & vbCrLf, True, False, Nothing)

        ' Each branch joins one slot field to the rule table, so an empty slot or a code with no
        ' rule yields no row.
        sReq = "SELECT CAST(1 AS INTEGER) AS ""FretNum"", ""U_ExpnsCode"" FROM OITM art " & _
               "INNER JOIN ""@SYMETIX_ECOTAXE"" eco ON eco.""Code"" = art.""U_SYMETIX_Ecotaxe1"" WHERE art.""ItemCode"" = '" & StrClean(pItemCode) & "' " & _
               "UNION ALL " & _
               "SELECT CAST(2 AS INTEGER) AS ""FretNum"", ""U_ExpnsCode"" FROM OITM art " & _
               "INNER JOIN ""@SYMETIX_ECOTAXE"" eco ON eco.""Code"" = art.""U_SYMETIX_Ecotaxe2"" WHERE art.""ItemCode"" = '" & StrClean(pItemCode) & "' " & _
               "UNION ALL " & _
               "SELECT CAST(3 AS INTEGER) AS ""FretNum"", ""U_ExpnsCode"" FROM OITM art " & _
               "INNER JOIN ""@SYMETIX_ECOTAXE"" eco ON eco.""Code"" = art.""U_SYMETIX_Ecotaxe3"" WHERE art.""ItemCode"" = '" & StrClean(pItemCode) & "'"
        FileWrite(My.Computer.FileSystem.SpecialDirectories.Temp & "\WebconnectDebug.log", Format(Now(), "HH:mm:ss : ") & "GetFretLineNum sReq= " & sReq & vbCrLf, True, False, Nothing)

        ' VerifCnx is called only when no connection object exists; the second check only logs,
        ' and the query runs either way.
        If SBOTools.ADO.ADOcnSBO Is Nothing Then
            FileWrite(My.Computer.FileSystem.SpecialDirectories.Temp & "\WebconnectDebug.log", Format(Now(), "HH:mm:ss : ") & "PAS DE CONNECTION 1" & vbCrLf, True, False, Nothing)
            SBOTools.ADO.VerifCnx()
        Else
            FileWrite(My.Computer.FileSystem.SpecialDirectories.Temp & "\WebconnectDebug.log", Format(Now(), "HH:mm:ss : ") & "CONNECTION 1 OK" & vbCrLf, True, False, Nothing)
        End If

        If SBOTools.ADO.ADOcnSBO Is Nothing Then
            FileWrite(My.Computer.FileSystem.SpecialDirectories.Temp & "\WebconnectDebug.log", Format(Now(), "HH:mm:ss : ") & "PAS DE CONNECTION 2" & vbCrLf, True, False, Nothing)
        End If
        Dim dt As DataTable = ADOTools.QueryToDataTable(sReq, SBOTools.ADO.ADOcnSBO, "")
        FileWrite(My.Computer.FileSystem.SpecialDirectories.Temp & "\WebconnectDebug.log", Format(Now(), "HH:mm:ss : ") & "fIN REQUETE" & vbCrLf, True, False, Nothing)
        FileWrite(My.Computer.FileSystem.SpecialDirectories.Temp & "\WebconnectDebug.log", Format(Now(), "HH:mm:ss : ") & "GetFretLineNum dt.Rows.Count= " & dt.Rows.Count.ToString & vbCrLf, True, False, Nothing)

        For Each dr As DataRow In dt.Rows
            FileWrite(My.Computer.FileSystem.SpecialDirectories.Temp & "\WebconnectDebug.log", Format(Now(), "HH:mm:ss : ") & "GetFretLineNum dr(""U_ExpnsCode"") , dr(""FretNum"") = " & dr("U_ExpnsCode").ToString & " , " & dr("FretNum").ToString & vbCrLf, True, False, Nothing)
            ' Compared as text, so the expense code column and pFretSAP must print the same to
            ' match.
            If dr("U_ExpnsCode").ToString = pFretSAP.ToString Then
                Return dr("FretNum")
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Val reads the leading number and CLng rounds it, so only an integer reaches the SQL.
    ''' Example: 12abc gives 12, abc gives 0. Returns the expense's VatGroupI.
    ''' </summary>
    Public Shared Function GetVatCodeFromOEXD(pExpenseCode As String) As String
        Dim sReq As String

        sReq = "SELECT ""VatGroupI"" FROM OEXD WHERE ""ExpnsCode"" = " & CLng(Val(pExpenseCode)).ToString
        Return SBOTools.GetSelect(sReq)
    End Function

    ''' <summary>
    ''' Same lookup as GetVatCodeFromOEXD, reading VatGroupO instead.
    ''' </summary>
    Public Shared Function GetVatCodeOFromOEXD(pExpenseCode As String) As String
        Dim sReq As String

        sReq = "SELECT ""VatGroupO"" FROM OEXD WHERE ""ExpnsCode"" = " & CLng(Val(pExpenseCode)).ToString
        GetVatCodeOFromOEXD = SBOTools.GetSelect(sReq)
    End Function
#End Region
End Class

' Syncs extension assemblies and loads each one into its own AppDomain, and manages the SQL
' credentials used to open direct database connections alongside the SAP Business One DI company.
' The shared SQLSaveMode decides where SQLLogin and SQLPassword are stored: local registry
' settings, global registry settings, or a one-row user table that InitLoginTable creates on
' demand. The GetConnectionString family shows AskSqlCon when a non-trusted company has no stored
' login, then builds a provider-specific string from the company's server and database. GetADOcnx
' and GetSQLDataConnexion try to open a connection under each storage mode in turn, prompt as a
' last resort, and put SQLSaveMode back afterwards. The menu helpers walk the client's menu tree
' recursively.
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports IXVINOR_ClassLib
Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient

Imports System.Runtime.InteropServices
Imports ADODB
Imports System.Reflection

Partial Public Class SBOTools

    ''' <summary>
    ''' The MD5 hash of this key encrypts and decrypts the password kept in the database table;
    ''' registry storage uses a key derived from the product name instead.
    ''' </summary>
    Private Const _K As String = "<CRYPT_KEY>"

    ''' <summary>
    ''' Builds a shared folder per extension and a local folder per application and extension under
    ''' the roaming ApplicationData folder, creating any that are missing. It gathers the dependency
    ''' list from the manifest plus every file in the default directory whose name starts with the
    ''' extension name, and refreshes the shared copy and then the local copy. It then creates type
    ''' "&lt;ext&gt;.&lt;instance&gt;" from the local "&lt;ext&gt;.dll" in a new AppDomain. For
    ''' example, "Foo" and "Main" load type "Foo.Main" from "...\Foo\Foo.dll".
    ''' </summary>
    Public Shared Function LoadExtension(ByVal pExtName As String, ByVal pInstanceName As String, Optional ByVal pAppName As String = Nothing, Optional ByVal pDefaultDirectory As String = Nothing) As clsExtensionBase
        Dim li_AllProgramData = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim li_appName As String = IIf(pAppName Is Nothing, My.Application.Info.ProductName, pAppName)


        Dim li_defaultDirectory As String = If(pDefaultDirectory, My.Application.Info.DirectoryPath)
        Dim li_BasePath As String = li_AllProgramData + "\ZalteRen"
        ' The "\x64" segment is always appended, whatever the bitness of the process.
        li_BasePath += "\x64"

        Dim li_BaseSharedPath As String = li_BasePath + "\Shared"
        ' CleanNomChamp is applied only to folder segments; file names below still use the raw
        ' pExtName.
        Dim li_ExtSharedPath As String = li_BaseSharedPath + "\" + IXVINOR_ClassLib.Objets.CleanNomChamp(pExtName)

        Dim li_ExtLocalPath As String = li_BasePath + "\" + IXVINOR_ClassLib.Objets.CleanNomChamp(li_appName) + "\" + IXVINOR_ClassLib.Objets.CleanNomChamp(pExtName)

        If Not Directory.Exists(li_BasePath) Then Directory.CreateDirectory(li_BasePath)
        If Not Directory.Exists(li_BaseSharedPath) Then Directory.CreateDirectory(li_BaseSharedPath)
        If Not Directory.Exists(li_ExtSharedPath) Then Directory.CreateDirectory(li_ExtSharedPath)
        If Not Directory.Exists(li_ExtLocalPath) Then Directory.CreateDirectory(li_ExtLocalPath)


        Dim li_Filenames As Collection = New Collection

        Dim li_xmlDoc As New XmlDocument()
        ' The manifest must contain Extension/Version and Extension/FilesDependencies. If either
        ' is absent, SelectSingleNode returns Nothing and the member access that follows throws.
        li_xmlDoc.Load(li_defaultDirectory + "\" + pExtName + ".ver.xml")
        Dim li_version As String = li_xmlDoc.SelectSingleNode("//Extension/Version").InnerText

        For Each li_ChildNode As XmlNode In li_xmlDoc.SelectSingleNode("//Extension/FilesDependencies").ChildNodes
            ' The Collection is keyed by the file text itself, and Add throws on a duplicate key,
            ' so the Contains check keeps repeated entries from failing. Entries are stored as
            ' written in the manifest.
            If Not li_Filenames.Contains(li_ChildNode.InnerText) Then li_Filenames.Add(li_ChildNode.InnerText, li_ChildNode.InnerText)
        Next
        Dim li_FullPath, li_FileName As String
        For Each li_FullPath In Directory.GetFiles(li_defaultDirectory, pExtName + "*.*")
            li_FileName = li_FullPath.Substring(li_FullPath.LastIndexOf("\") + 1)
            If Not li_FileName.EndsWith(".ver.xml") AndAlso Not li_Filenames.Contains(li_FullPath) Then li_Filenames.Add(li_FullPath, li_FullPath)
        Next


        ' The shared folder is updated before the local one, because the local folder is
        ' synchronised from the shared folder.
        VersionFilesLib.UpdateSharedDirectory(li_ExtSharedPath, li_Filenames, li_version, Nothing, pExtName + ".ver.xml", True)
        VersionFilesLib.UpdateLocalDirectory(li_ExtSharedPath, li_ExtLocalPath, Nothing)

        Dim newExtension As clsExtensionBase = Nothing
        Dim ls As AppDomainSetup = New AppDomainSetup()
        ' This will be where our shadow copied version of the assembly lives.
        ls.ApplicationBase = li_ExtLocalPath

        ' The new domain inherits the current evidence and resolves assemblies from the local
        ' folder, so the local copy is the one loaded, not the file in the default directory. The
        ' domain is not unloaded here.
        Dim _AppDomain As System.AppDomain = System.AppDomain.CreateDomain(pExtName, System.AppDomain.CurrentDomain.Evidence, ls)
        newExtension = CType(_AppDomain.CreateInstanceFromAndUnwrap(li_ExtLocalPath + "\" + pExtName + ".dll", pExtName + "." + pInstanceName), clsExtensionBase)
        newExtension.AppName = li_appName
        newExtension.DefaultDirectory = li_defaultDirectory
        ' AppName and DefaultDirectory are set before init, so init can already use them; init
        ' receives the shared application and company objects.
        newExtension.init(SBOapp, SBOcomp)


        Return newExtension

    End Function


    ''' <summary>
    ''' Returns True only when the OUSR row for the current user exists and its SUPERUSER flag is
    ''' "Y". Any exception, for example when no company is connected, yields False.
    ''' </summary>
    Public Shared Function IsSuperUser() As Boolean
        Try
            Dim oRs As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(BoObjectTypes.BoRecordset)
            ' The user name goes through StrClean before it is concatenated into the query.
            oRs.DoQuery("SELECT ""SUPERUSER""  from ""OUSR"" where ""USER_CODE""='" + StrClean(SBOcomp.UserName, False) + "'")
            ' Assigning to the function name sets the value returned at End Function.
            IsSuperUser = If(oRs.EoF OrElse oRs.Fields.Item(0).Value.ToString <> "Y", False, True)
            SBOTools.ReleaseComObject(oRs)
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "MenusDebug"
    ''' <summary>
    ''' Visits every top-level menu. An error on one entry is swallowed so that the loop carries on
    ''' with the rest.
    ''' </summary>
    Public Shared Sub ShowMenus()
        For li_i As Integer = 0 To SBOapp.Menus.Count - 1
            Try
                ShowMenuItem(SBOapp.Menus.Item(li_i).UID)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Indentation prefix that grows by two spaces per recursion level. It starts as Nothing, which
    ''' VB concatenation treats as an empty string.
    ''' </summary>
    Private Shared _SpacesMenuTree As String
    Public Shared Sub ShowMenuItem(ByVal pUID As String)
        _SpacesMenuTree += "  "

        Try
            If SBOapp.Menus.Item(pUID).SubMenus IsNot Nothing Then
                For li_i As Integer = 0 To SBOapp.Menus.Item(pUID).SubMenus.Count - 1
                    ShowMenuItem(SBOapp.Menus.Item(pUID).SubMenus.Item(li_i).UID)
                Next
            End If
        Catch ex As Exception
        End Try
        ' Removes the two spaces added on entry, which restores the parent's indentation.
        _SpacesMenuTree = _SpacesMenuTree.Substring(0, _SpacesMenuTree.Length - "  ".Length)
    End Sub

#End Region

    ''' <summary>
    ''' Opens a connection only to check that one can be made, and the result is discarded.
    ''' GetADOcnx may still prompt for credentials before this shows its warning.
    ''' </summary>
    Public Shared Sub CheckSQLInfo()
        Try

            Dim cn As ADODB.Connection = GetADOcnx()
        Catch ex As Exception
            MsgBox("Attention, informations de connexions SQL ne sont pas valides : " + ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End Try
    End Sub
    ''' <summary>
    ''' Crée la table IXVINOR_SBOTSQL (U_SQLLogin, U_SQLPass) si elle n'existe pas. False si la création échoue.
    ''' </summary>
    Public Shared Function InitIXVINOR_SBOTSQL() As Boolean
        Return InitLoginTable("IXVINOR_SBOTSQL", "Connexion SQL", "SQLLogin", "SQLPass")
    End Function

    ''' <summary>
    ''' Crée la table utilisateur pTable et ses champs alphanumériques de 250 caractères pFields si elle n'existe pas.
    ''' False si la création échoue.
    ''' </summary>
    Friend Shared Function InitLoginTable(ByVal pTable As String, ByVal pDescription As String, ByVal ParamArray pFields As String()) As Boolean
        ' An existing table is accepted as it is, and its fields are not checked.
        Dim lRet As Integer
        Dim UDTMD As SAPbobsCOM.UserTablesMD
        Dim UDFMD As SAPbobsCOM.UserFieldsMD

        If UDTExists(pTable) Then Return True
        UDTMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
        UDTMD.TableName = pTable
        UDTMD.TableDescription = pDescription
        UDTMD.TableType = SAPbobsCOM.BoUTBTableType.bott_NoObject
        lRet = UDTMD.Add
        ' The COM object is released before the result is checked, so it is also freed on the
        ' failure path.
        SBOTools.ReleaseComObject(UDTMD)
        If lRet <> 0 Then Return False

        For Each li_Field As String In pFields
            UDFMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            UDFMD.TableName = pTable
            UDFMD.Name = li_Field
            UDFMD.Description = li_Field
            UDFMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            UDFMD.EditSize = 250
            lRet = UDFMD.Add
            SBOTools.ReleaseComObject(UDFMD)
            ' Stops at the first field that fails. The table and any earlier fields remain, so the
            ' next call finds the table and returns True.
            If lRet <> 0 Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Shared by every caller. GetADOcnx and GetSQLDataConnexion switch it temporarily and then
    ''' restore it.
    ''' </summary>
    Public Shared SQLSaveMode As enSQLSaveMode
    Public Shared Property SQLLogin() As String
        Get

            Select Case SQLSaveMode
                Case enSQLSaveMode.Global_Registre
                    Return GlobalGetSetting(My.Application.Info.ProductName, "AuthSQL", "User", "", Nothing)
                Case enSQLSaveMode.Local_Registre
                    Return LocalGetSetting(My.Application.Info.ProductName, "AuthSQL", "User", "")
                Case enSQLSaveMode.Database
                    Return GetSelect("SELECT ""U_SQLLogin"" FROM ""@IXVINOR_SBOTSQL""")
                ' Auto reads the local registry, then the global registry. Only if both are empty
                ' and the company is connected does it read the table, creating the table first
                ' and throwing if that fails.
                Case Else 'Auto
                    Dim li_Res As String = LocalGetSetting(My.Application.Info.ProductName, "AuthSQL", "User", "")
                    If li_Res = "" Then li_Res = GlobalGetSetting(My.Application.Info.ProductName, "AuthSQL", "User", "", Nothing)
                    If li_Res = "" AndAlso SBOcomp IsNot Nothing AndAlso SBOcomp.Connected Then
                        If Not InitIXVINOR_SBOTSQL() Then
                            Dim li_message As String = "Echec de la création de la table IXVINOR_SBOTSQL : " + SBOcomp.GetLastErrorDescription
                            Throw New Exception(li_message)
                        End If
                        li_Res = GetSelect("SELECT ""U_SQLLogin"" FROM ""@IXVINOR_SBOTSQL""")
                    End If
                    Return li_Res
            End Select
        End Get
        Set(ByVal value As String)

            Select Case SQLSaveMode
                Case enSQLSaveMode.Global_Registre
                    GlobalSaveSetting(My.Application.Info.ProductName, "AuthSQL", "User", value, Nothing)
                Case enSQLSaveMode.Local_Registre
                    LocalSaveSetting(My.Application.Info.ProductName, "AuthSQL", "User", value)
                ' Database and Auto both write to the table when the company is connected;
                ' otherwise they fall back to the global registry.
                Case enSQLSaveMode.Database, enSQLSaveMode.Auto
                    If SBOcomp IsNot Nothing AndAlso SBOcomp.Connected Then
                        If Not InitIXVINOR_SBOTSQL() Then
                            Dim li_message As String = "Echec de la création de la table IXVINOR_SBOTSQL : " + SBOcomp.GetLastErrorDescription
                            ' A failed table creation only shows a message, and the write below is
                            ' still attempted.
                            MsgBox(li_message, MsgBoxStyle.Exclamation)
                        End If
                        ' The table is treated as a single row. When it is empty, a row with Code
                        ' and Name '1' is inserted holding only the login; otherwise every row is
                        ' updated. The password setter fills U_SQLPass in the same way.
                        If GetSelect("SELECT COUNT(*) FROM ""@IXVINOR_SBOTSQL""") < 1 Then
                            SQLExec("INSERT INTO ""@IXVINOR_SBOTSQL"" (""Code"", ""Name"", ""U_SQLLogin"") VALUES ('1','1','" + StrClean(value, False) + "')")
                        Else
                            SQLExec("UPDATE ""@IXVINOR_SBOTSQL"" SET ""U_SQLLogin""='" + StrClean(value, False) + "'")
                        End If
                    Else
                        GlobalSaveSetting(My.Application.Info.ProductName, "AuthSQL", "User", value, Nothing)
                    End If
            End Select

        End Set
    End Property

    Public Shared Property SQLPassword() As String
        Get
            Dim defPassCryptKey As Object = MD5(My.Application.Info.ProductName + "<CRYPT_SALT>", False)
            Dim li_Ret As String
            Select Case SQLSaveMode
                Case enSQLSaveMode.Global_Registre
                    li_Ret = GlobalGetSetting(My.Application.Info.ProductName, "AuthSQL", "Password", "", Nothing)
                Case enSQLSaveMode.Local_Registre
                    li_Ret = LocalGetSetting(My.Application.Info.ProductName, "AuthSQL", "Password", "")
                Case enSQLSaveMode.Database
                    li_Ret = GetSelect("SELECT ""U_SQLPass"" FROM ""@IXVINOR_SBOTSQL""")
                    defPassCryptKey = MD5(_K, False)
                Case Else 'Auto
                    li_Ret = LocalGetSetting(My.Application.Info.ProductName, "AuthSQL", "Password", "")
                    If li_Ret = "" Then li_Ret = GlobalGetSetting(My.Application.Info.ProductName, "AuthSQL", "Password", "", Nothing)
                    If li_Ret = "" AndAlso SBOcomp IsNot Nothing AndAlso SBOcomp.Connected Then
                        If Not InitIXVINOR_SBOTSQL() Then
                            MsgBox("Echec de la création de la table IXVINOR_SBOTSQL : " + SBOcomp.GetLastErrorDescription, MsgBoxStyle.Exclamation)
                        End If
                        li_Ret = GetSelect("SELECT ""U_SQLPass"" FROM ""@IXVINOR_SBOTSQL""")
                        ' In Auto the key is swapped only when the value actually came from the
                        ' table; values read from the registry keep the product-name key.
                        defPassCryptKey = MD5(_K, False)
                    End If

            End Select
            Try
                ' Any decryption error returns an empty string instead of throwing, so callers
                ' treat it like a missing password.
                Return StrDecrypt(li_Ret, CStr(defPassCryptKey), False)
            Catch ex As Exception
                Return ""
            End Try

        End Get
        Set(ByVal value As String)
            Dim defPassCryptKey As Object = MD5(My.Application.Info.ProductName + "<CRYPT_SALT>", False)

            Select Case SQLSaveMode
                Case enSQLSaveMode.Global_Registre
                    ' The registry modes encrypt with the product-name key, which is the key the
                    ' getter uses for those modes.
                    GlobalSaveSetting(My.Application.Info.ProductName, "AuthSQL", "Password", StrCrypt(value, CStr(defPassCryptKey)), Nothing)
                Case enSQLSaveMode.Local_Registre
                    LocalSaveSetting(My.Application.Info.ProductName, "AuthSQL", "Password", StrCrypt(value, CStr(defPassCryptKey)))
                Case enSQLSaveMode.Database, enSQLSaveMode.Auto
                    If SBOcomp IsNot Nothing AndAlso SBOcomp.Connected Then
                        If Not InitIXVINOR_SBOTSQL() Then
                            MsgBox("Echec de la création de la table IXVINOR_SBOTSQL : " + SBOcomp.GetLastErrorDescription, MsgBoxStyle.Exclamation)
                        End If
                        If GetSelect("SELECT COUNT(*) FROM ""@IXVINOR_SBOTSQL""") < 1 Then
                            ' Same single-row insert-or-update logic as the login, encrypted with
                            ' the _K key.
                            SQLExec("INSERT INTO ""@IXVINOR_SBOTSQL"" (""Code"", ""Name"", ""U_SQLPass"") VALUES ('1','1','" + StrClean(StrCrypt(value, MD5(_K, False)), False) + "')")
                        Else
                            SQLExec("UPDATE ""@IXVINOR_SBOTSQL"" SET ""U_SQLPass""='" + StrClean(StrCrypt(value, MD5(_K, False)), False) + "'")
                        End If
                    Else
                        ' This fallback stores the password under the product-name key, matching
                        ' what the Auto getter expects when it reads the global registry.
                        GlobalSaveSetting(My.Application.Info.ProductName, "AuthSQL", "Password", StrCrypt(value, CStr(defPassCryptKey)), Nothing)
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' For a non-trusted company with no stored login, or when pForceAsk is set, prompts with
    ''' AskSqlCon prefilled with the company's database user. On OK the values are saved through the
    ''' mode-dependent setters; on cancel the stored values are used as they are. pWithProviderInfo
    ''' True builds an ADO string through ADOTools, and False builds a SqlClient string through
    ''' ADONETTools. Trusted connections pass an empty login and password.
    ''' </summary>
    Public Shared Function GetConnectionString(Optional ByVal pForceAsk As Boolean = False, Optional ByVal pWithProviderInfo As Boolean = True) As String
        If SBOcomp.UseTrusted = False Then
            ' In Auto mode, reading SQLLogin can create the credentials table as a side effect.
            If SQLLogin = "" OrElse pForceAsk Then
                Dim li_AskSqlCon As New AskSqlCon
                li_AskSqlCon.Login = SBOcomp.DbUserName
                If li_AskSqlCon.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    SQLLogin = li_AskSqlCon.Login
                    SQLPassword = li_AskSqlCon.Pass
                End If
            End If
        End If
        If pWithProviderInfo Then
            If SBOcomp.UseTrusted = False Then
                Return ADOTools.GetConnectionStringFromParameters(SBOcomp.Server, SBOcomp.DbServerType, SQLLogin, SQLPassword, SBOcomp.UseTrusted, SBOcomp.CompanyDB)
            Else
                Return ADOTools.GetConnectionStringFromParameters(SBOcomp.Server, SBOcomp.DbServerType, "", "", True, SBOcomp.CompanyDB)
            End If
        Else
            If SBOcomp.UseTrusted = False Then
                Return ADONETTools.GetConnectionStringFromParameters(GetType(System.Data.SqlClient.SqlConnection), SBOcomp.Server, SQLLogin, SQLPassword, SBOcomp.UseTrusted, SBOcomp.CompanyDB, SBOcomp.DbServerType)
            Else
                Return ADONETTools.GetConnectionStringFromParameters(GetType(System.Data.SqlClient.SqlConnection), SBOcomp.Server, "", "", SBOcomp.UseTrusted, SBOcomp.CompanyDB, SBOcomp.DbServerType)
            End If
        End If
    End Function

    ''' <summary>
    ''' Same prompt logic as GetConnectionString, but the OLE DB string always uses the MSSQL2012
    ''' server type, whatever the company's actual type.
    ''' </summary>
    Public Shared Function GetConnectionStringOLEDB(Optional ByVal pForceAsk As Boolean = False) As String
        If SBOcomp.UseTrusted = False Then
            If SQLLogin = "" OrElse pForceAsk Then
                Dim li_AskSqlCon As New AskSqlCon
                li_AskSqlCon.Login = SBOcomp.DbUserName
                If li_AskSqlCon.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    SQLLogin = li_AskSqlCon.Login
                    SQLPassword = li_AskSqlCon.Pass
                End If
            End If
        End If
        If SBOcomp.UseTrusted = False Then
            Return ADONETTools.GetConnectionStringFromParameters(GetType(System.Data.OleDb.OleDbConnection), SBOcomp.Server, SQLLogin, SQLPassword, SBOcomp.UseTrusted, SBOcomp.CompanyDB, ADONETTools.en_DataServerTypes.dst_MSSQL2012)
        Else
            Return ADONETTools.GetConnectionStringFromParameters(GetType(System.Data.OleDb.OleDbConnection), SBOcomp.Server, "", "", SBOcomp.UseTrusted, SBOcomp.CompanyDB, ADONETTools.en_DataServerTypes.dst_MSSQL2012)
        End If
    End Function
    ''' <summary>
    ''' Same as the OLE DB variant, but for ODBC, again with the server type fixed to MSSQL2012.
    ''' </summary>
    Public Shared Function GetConnectionStringODBC(Optional ByVal pForceAsk As Boolean = False) As String
        If SBOcomp.UseTrusted = False Then
            If SQLLogin = "" OrElse pForceAsk Then
                Dim li_AskSqlCon As New AskSqlCon
                li_AskSqlCon.Login = SBOcomp.DbUserName
                If li_AskSqlCon.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    SQLLogin = li_AskSqlCon.Login
                    SQLPassword = li_AskSqlCon.Pass
                End If
            End If
        End If
        If SBOcomp.UseTrusted = False Then
            Return ADONETTools.GetConnectionStringFromParameters(GetType(System.Data.Odbc.OdbcConnection), SBOcomp.Server, SQLLogin, SQLPassword, SBOcomp.UseTrusted, SBOcomp.CompanyDB, ADONETTools.en_DataServerTypes.dst_MSSQL2012)
        Else
            Return ADONETTools.GetConnectionStringFromParameters(GetType(System.Data.Odbc.OdbcConnection), SBOcomp.Server, "", "", SBOcomp.UseTrusted, SBOcomp.CompanyDB, ADONETTools.en_DataServerTypes.dst_MSSQL2012)
        End If
    End Function


    ''' <summary>
    ''' The provider is chosen by pCn's runtime type, so pCn must not be Nothing. The DI server type
    ''' is mapped to the matching ADONETTools value; for example, dst_MSSQL2016 maps to
    ''' dst_MSSQL2016, and any type not listed maps to dst_UNKNOWN.
    ''' </summary>
    Public Shared Function GetConnectionString(ByVal pCn As Object, Optional ByVal pForceAsk As Boolean = False) As String
        Dim li_res As String
        Dim li_DSType As ADONETTools.en_DataServerTypes
        If SBOcomp.UseTrusted = False Then
            If SQLLogin = "" OrElse pForceAsk Then
                Dim li_AskSqlCon As New AskSqlCon
                li_AskSqlCon.Login = SBOcomp.DbUserName
                If li_AskSqlCon.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    SQLLogin = li_AskSqlCon.Login
                    SQLPassword = li_AskSqlCon.Pass
                End If
            End If
        End If
        Select Case SBOcomp.DbServerType
            Case BoDataServerTypes.dst_HANADB
                li_DSType = ADONETTools.en_DataServerTypes.dst_HANADB
            Case BoDataServerTypes.dst_MSSQL
                li_DSType = ADONETTools.en_DataServerTypes.dst_MSSQL
            Case BoDataServerTypes.dst_MSSQL2005
                li_DSType = ADONETTools.en_DataServerTypes.dst_MSSQL2005
            Case BoDataServerTypes.dst_MSSQL2008
                li_DSType = ADONETTools.en_DataServerTypes.dst_MSSQL2008
            Case BoDataServerTypes.dst_MSSQL2012
                li_DSType = ADONETTools.en_DataServerTypes.dst_MSSQL2012
            Case BoDataServerTypes.dst_MSSQL2014
                li_DSType = ADONETTools.en_DataServerTypes.dst_MSSQL2014
            Case BoDataServerTypes.dst_MSSQL2016
                li_DSType = ADONETTools.en_DataServerTypes.dst_MSSQL2016
            Case Else
                li_DSType = ADONETTools.en_DataServerTypes.dst_UNKNOWN
        End Select

        li_res = ""
        If SBOcomp.UseTrusted = False Then
            li_res = ADONETTools.GetConnectionStringFromParameters(pCn.GetType, SBOcomp.Server, SQLLogin, SQLPassword, SBOcomp.UseTrusted, SBOcomp.CompanyDB, li_DSType)
        Else
            li_res = ADONETTools.GetConnectionStringFromParameters(pCn.GetType, SBOcomp.Server, "", "", SBOcomp.UseTrusted, SBOcomp.CompanyDB, li_DSType)
        End If
        Return li_res
    End Function

    ''' <summary>
    ''' If opening fails, it retries with credentials from the global registry, then from the table,
    ''' and then prompts under the original mode. For example, in Auto with a failing first open and
    ''' working registry credentials, the connection opens and the mode returns to Auto. If the
    ''' prompted attempt also fails, the exception propagates with the mode already restored.
    ''' </summary>
    Shared Function GetADOcnx() As ADODB.Connection
        Dim li_Res As ADODB.Connection = New ADODB.ConnectionClass
        ' The call without arguments builds the ADO provider string without forcing a prompt.
        li_Res.ConnectionString = GetConnectionString
        Try
            li_Res.Open()
        Catch ex As Exception
            Dim li_BackupLaSaveMode As SBOTools.enSQLSaveMode = SBOTools.SQLSaveMode
            SBOTools.SQLSaveMode = SBOTools.enSQLSaveMode.Global_Registre
            Try
                li_Res.ConnectionString = GetConnectionString
                li_Res.Open()
            Catch ex1 As Exception
                SBOTools.SQLSaveMode = SBOTools.enSQLSaveMode.Database
                Try
                    li_Res.ConnectionString = GetConnectionString
                    li_Res.Open()
                Catch ex2 As Exception
                    SBOTools.SQLSaveMode = li_BackupLaSaveMode
                    li_Res.ConnectionString = GetConnectionString(True)
                    li_Res.Open()
                End Try
            End Try
            SBOTools.SQLSaveMode = li_BackupLaSaveMode
        End Try

        ' On HANA, this sets the company database as the default schema so that unqualified table
        ' names resolve.
        If IsB1HVersion Then li_Res.Execute("SET SCHEMA " + SBOcomp.CompanyDB)
        ' The connection is also published as the shared ADO connection, replacing any earlier
        ' one.
        SBOTools.ADO.ADOcnSBO = li_Res
        Return li_Res
    End Function

    ''' <summary>
    ''' Uses the same fallback chain as GetADOcnx, but with SqlClient strings. It sets no schema and
    ''' does not store the connection in a shared field, so the caller owns it.
    ''' </summary>
    Shared Function GetSQLDataConnexion() As SqlClient.SqlConnection
        Dim li_Res As New System.Data.SqlClient.SqlConnection
        li_Res.ConnectionString = GetConnectionString(False, False)
        Try
            li_Res.Open()
        Catch ex As Exception
            Dim li_BackupLaSaveMode As SBOTools.enSQLSaveMode = SBOTools.SQLSaveMode
            SBOTools.SQLSaveMode = SBOTools.enSQLSaveMode.Global_Registre
            Try
                li_Res.ConnectionString = GetConnectionString(False, False)
                li_Res.Open()
            Catch ex1 As Exception
                SBOTools.SQLSaveMode = SBOTools.enSQLSaveMode.Database
                Try
                    li_Res.ConnectionString = GetConnectionString(False, False)
                    li_Res.Open()
                Catch ex2 As Exception
                    SBOTools.SQLSaveMode = li_BackupLaSaveMode
                    li_Res.ConnectionString = GetConnectionString(True, False)
                    li_Res.Open()
                End Try
            End Try
            SBOTools.SQLSaveMode = li_BackupLaSaveMode
        End Try
        Return li_Res
    End Function

End Class

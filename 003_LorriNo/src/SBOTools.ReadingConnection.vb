Imports SAPbobsCOM
Imports SAPbouiCOM
Imports System.Data.OleDb
Imports IXVINOR_ClassLib.Objets
Partial Public Class SBOTools

    ''' <summary>
    ''' Permet de se connnecter a SQL avec les donnes de connexions presente dans SBO
    ''' </summary>
    ''' <remarks>Utilise principalement pour les connexions Out->SQL</remarks>
    Public Shared Function GetADONETcnx() As OleDb.OleDbConnection
        ' Returns an open OleDb connection, trying up to four connection strings in turn. The
        ' first attempt uses the current SQLSaveMode, the next two force Global_Registre and then
        ' Database, and the last restores the saved mode and calls GetConnectionString with True
        ' as its first argument. Only an exception from that last Open reaches the caller, and the
        ' caller then owns the open connection.
        Dim lRet As New OleDb.OleDbConnection
        Dim lSavedMode As enSQLSaveMode

        lRet.ConnectionString = GetConnectionString(False, True)

        Try
            lRet.Open()
        Catch ex As Exception
            ' The mode is saved only once the first attempt has failed. Every later path puts it
            ' back, at 472 or 477, so SQLSaveMode ends as it was whenever an attempt succeeds.
            lSavedMode = SQLSaveMode
            SQLSaveMode = enSQLSaveMode.Global_Registre
            Try
                lRet.ConnectionString = GetConnectionString(False, True)
                lRet.Open()
            Catch exx As Exception
                SQLSaveMode = enSQLSaveMode.Database
                Try
                    lRet.ConnectionString = GetConnectionString(False, True)
                    lRet.Open()
                Catch exxx As Exception
                    ' The mode is restored before the last attempt, so SQLSaveMode is already back
                    ' even if this Open throws and 477 is skipped.
                    SQLSaveMode = lSavedMode
                    lRet.ConnectionString = GetConnectionString(True, True)
                    lRet.Open()
                End Try
            End Try
            SQLSaveMode = lSavedMode
        End Try
        Return lRet
    End Function
    ''' <summary>
    ''' Follows the same four-step ladder as GetADONETcnx, using GetConnectionStringODBC strings and
    ''' an Odbc connection. The first three attempts pass False and the last one passes True.
    ''' </summary>
    Public Shared Function GetADONETODBCcnx() As Odbc.OdbcConnection
        Dim lRet As New Odbc.OdbcConnection
        Dim lSavedMode As enSQLSaveMode

        lRet.ConnectionString = GetConnectionStringODBC(False)

        Try
            lRet.Open()
        Catch ex As Exception
            lSavedMode = SQLSaveMode
            SQLSaveMode = enSQLSaveMode.Global_Registre
            Try
                lRet.ConnectionString = GetConnectionStringODBC(False)
                lRet.Open()
            Catch exx As Exception
                SQLSaveMode = enSQLSaveMode.Database
                Try
                    lRet.ConnectionString = GetConnectionStringODBC(False)
                    lRet.Open()
                Catch exxx As Exception
                    SQLSaveMode = lSavedMode
                    lRet.ConnectionString = GetConnectionStringODBC(True)
                    lRet.Open()
                End Try
            End Try
            SQLSaveMode = lSavedMode
        End Try
        Return lRet
    End Function

    ''' <summary>
    ''' Permet de se connnecter a SQL avec les donnes de connexions presente dans SBO
    ''' </summary>
    ''' <remarks>Utilise principalement pour les connexions Out->SQL</remarks>
    Public Shared Function GetADONETcnx(ByVal pCn) As Object
        ' pCn is late bound, so any object with ConnectionString and Open works. lRet is that same
        ' object, not a copy, and the caller gets back the object it passed in, now open.
        Dim lSavedMode As enSQLSaveMode
        Dim lRet = pCn

        lRet.ConnectionString = GetConnectionString(pCn, False)

        Try
            lRet.Open()
        Catch ex As Exception
            lSavedMode = SQLSaveMode
            SQLSaveMode = enSQLSaveMode.Global_Registre
            Try
                lRet.ConnectionString = GetConnectionString(pCn, False)
                lRet.Open()
            Catch exx As Exception
                SQLSaveMode = enSQLSaveMode.Database
                Try
                    lRet.ConnectionString = GetConnectionString(pCn, False)
                    lRet.Open()
                Catch exxx As Exception
                    SQLSaveMode = lSavedMode
                    ' After the mode is restored, the string is rebuilt with the same arguments as
                    ' the earlier attempts. Only the SQLSaveMode in force differs from the second
                    ' and third tries.
                    lRet.ConnectionString = GetConnectionString(pCn, False)
                    lRet.Open()
                End Try
            End Try
            SQLSaveMode = lSavedMode
        End Try
        ' On HANA the session schema is set to the company database, so unqualified table names in
        ' later statements on pCn resolve there.
        If SBOcomp.DbServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB Then
            Call IXVINOR_ClassLib.ADONETTools.SqlExecute(pCn, "SET SCHEMA """ & SBOcomp.CompanyDB & """")
        End If

        Return lRet
    End Function

    ''' <summary>
    ''' Creates the user table and its five fields only when the table does not exist yet. Each Add
    ''' is checked, and the first nonzero result returns False at once.
    ''' </summary>
    Public Shared Function initIXVINOR_SBO_READPARAMS() As Boolean
        Dim lRet As Integer
        Dim UDTMD As SAPbobsCOM.UserTablesMD
        Dim UDFMD As SAPbobsCOM.UserFieldsMD
        Dim lTableName As String

        lTableName = "IXVINOR_SBO_READPARAMS"
        ' Fields are added only in the same call that creates the table. A later call after a
        ' partial failure finds the table and adds none of the missing fields.
        If UDTExists(lTableName) = False Then
            UDTMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
            UDTMD.TableName = lTableName
            UDTMD.TableDescription = "Paramètres B1A"
            UDTMD.TableType = SAPbobsCOM.BoUTBTableType.bott_NoObject
            lRet = UDTMD.Add
            SBOTools.ReleaseComObject(UDTMD)
            If lRet <> 0 Then Return False

            UDFMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            UDFMD.TableName = lTableName
            ' The fields are named without a prefix, and the queries below read them as U_Active,
            ' U_Server, U_Port, U_Login and U_Password.
            UDFMD.Name = "Active"
            UDFMD.Description = "Connexion de lecture active"
            UDFMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            UDFMD.EditSize = 1
            lRet = UDFMD.Add
            SBOTools.ReleaseComObject(UDFMD)
            If lRet <> 0 Then Return False

            UDFMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            UDFMD.TableName = lTableName
            UDFMD.Name = "Server"
            UDFMD.Description = "Server SQL"
            UDFMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            UDFMD.EditSize = 250
            lRet = UDFMD.Add
            SBOTools.ReleaseComObject(UDFMD)
            If lRet <> 0 Then Return False

            UDFMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            UDFMD.TableName = lTableName
            UDFMD.Name = "Port"
            UDFMD.Description = "Port"
            UDFMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            UDFMD.EditSize = 250
            lRet = UDFMD.Add
            SBOTools.ReleaseComObject(UDFMD)
            If lRet <> 0 Then Return False

            UDFMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            UDFMD.TableName = lTableName
            UDFMD.Name = "Login"
            UDFMD.Description = "Login"
            UDFMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            UDFMD.EditSize = 250
            lRet = UDFMD.Add
            SBOTools.ReleaseComObject(UDFMD)
            If lRet <> 0 Then Return False

            UDFMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            UDFMD.TableName = lTableName
            UDFMD.Name = "Password"
            UDFMD.Description = "Password"
            UDFMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            UDFMD.EditSize = 250
            lRet = UDFMD.Add
            SBOTools.ReleaseComObject(UDFMD)
            If lRet <> 0 Then Return False

        End If
        UDTMD = Nothing
        UDFMD = Nothing
        ' The COM metadata objects were already released, and the references are cleared before
        ' GC.Collect.
        GC.Collect()
        Return True
    End Function

    ''' <summary>
    ''' Shows the reading-connection dialog prefilled for pAppname. Only when the user confirms with
    ''' OK are the values written back and True returned.
    ''' </summary>
    Public Shared Function DefineReadingCon(ByVal pAppname As String) As Boolean
        Dim fParam As New frmReadingParams
        Dim rs As SAPbobsCOM.Recordset
        Dim pass As Object
        rs = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        ' The same key derivation from pAppname appears in GetReadingCnxString and GetReadingCnx.
        ' A password stored here must be read back with that same key.
        pass = MD5(pAppname & "K¨.", False)

        rs.DoQuery("Select * from [@IXVINOR_SBO_READPARAMS] where Name='" & StrClean(pAppname, False) & "'")
        If Not rs.EoF Then
            fParam.cReadingActive.Checked = (rs.Fields.Item("U_Active").Value = "Y")
            fParam.tSQLServer2.Text = rs.Fields.Item("U_Server").Value
            fParam.tPort.Text = rs.Fields.Item("U_Port").Value
            fParam.tSQLLogin2.Text = rs.Fields.Item("U_Login").Value
            fParam.tSQLPassword2.Text = StrDecrypt(rs.Fields.Item("U_Password").Value, pass, False)
        Else
            ' With no saved row, host and instance are read from the SBO-COMMON server settings.
            ' The port is built as "3" + instance + "15", so instance 00 gives 30015.
            rs.DoQuery("SELECT CAST(hana_host AS VARCHAR(200))Host,'3'+CAST(instance AS VARCHAR(2))+'15' Port FROM  
(SELECT ParamValue as 'hana_host' FROM [SBO-COMMON]..SLSP T0  
   INNER JOIN [SBO-COMMON]..SLSPP T1 ON T1.CompID=T0.CompID AND T0.CompType='IMCEsrv' WHERE ParamKey='host')v1  
, 
(SELECT ParamValue as 'instance' FROM [SBO-COMMON]..SLSP T0 
   INNER JOIN [SBO-COMMON]..SLSPP T1 ON T1.CompID=T0.CompID AND T0.CompType='IMCEsrv' WHERE ParamKey='inst')v2")
            If Not rs.EoF Then
                fParam.tSQLServer2.Text = rs.Fields.Item("Host").Value
                fParam.tPort.Text = rs.Fields.Item("Port").Value
                ' The login is prefilled only in this fallback branch, and the password is left
                ' empty.
                fParam.tSQLLogin2.Text = "SYSTEM"
            End If
        End If

        fParam.TopMost = True
        If fParam.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Delete then Insert replaces the row. Code and Name are both set to pAppname, so each
            ' application keeps one row.
            rs.DoQuery("Delete from [@IXVINOR_SBO_READPARAMS] where Name='" & StrClean(pAppname, False) & "'")
            rs.DoQuery("Insert into [@IXVINOR_SBO_READPARAMS] (Code, Name, U_Active, U_Server, U_Port ,  U_Login, U_Password) values ('" & StrClean(pAppname, False) & "'," &
                       "'" & StrClean(pAppname, False) & "'," &
                       "'" & IIf(fParam.cReadingActive.Checked, "Y", "N") & "'," &
                       "'" & StrClean(fParam.tSQLServer2.Text, False) & "'," &
                       "'" & StrClean(fParam.tPort.Text, False) & "'," &
                      "'" & StrClean(fParam.tSQLLogin2.Text, False) & "'," &
                       "'" & StrClean(StrCrypt(fParam.tSQLPassword2.Text, pass), False) & "')")
            ' The password is encrypted before it is escaped and stored, and DefineReadingCon
            ' decrypts it on load with the same key.
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when pAppname has no row. The Active flag is not checked here, so an
    ''' inactive row still yields a string.
    ''' </summary>
    Public Shared Function GetReadingCnxString(ByVal pAppname As String) As String
        Dim rs As SAPbobsCOM.Recordset
        Dim pass As Object
        rs = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        pass = MD5(pAppname & "K¨.", False)

        rs.DoQuery("Select * from [@IXVINOR_SBO_READPARAMS] where Name='" & StrClean(pAppname, False) & "'")
        If rs.EoF = False Then
            ' The HDBODBC32 ODBC driver string joins server and port as host:port and sets
            ' DATABASE to the current company database.
            Return "DRIVER={HDBODBC32};UID=" & rs.Fields.Item("U_Login").Value & ";PWD=" & StrDecrypt(rs.Fields.Item("U_Password").Value, pass, False) & ";SERVERNODE=" & rs.Fields.Item("U_Server").Value & ":" & rs.Fields.Item("U_Port").Value & ";DATABASE=" & SBOcomp.CompanyDB
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no row, when U_Active is exactly "N", or when any step of
    ''' opening fails. Any other flag value goes on to connect.
    ''' </summary>
    Public Shared Function GetReadingCnx(ByVal pAppname As String) As ADODB.Connection
        Dim lConStr As String
        Dim rs As SAPbobsCOM.Recordset
        Dim pass As Object
        rs = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        pass = MD5(pAppname & "K¨.", False)

        rs.DoQuery("Select * from [@IXVINOR_SBO_READPARAMS] where Name='" & StrClean(pAppname, False) & "'")
        If rs.EoF = False Then
            If rs.Fields.Item("U_Active").Value = "N" Then Return Nothing
            GetReadingCnx = New ADODB.Connection
            Try
                lConStr = GetReadingCnxString(pAppname)
                ' Client-side cursors are set before Open, since the property must be set before
                ' the connection opens.
                GetReadingCnx.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                GetReadingCnx.ConnectionString = lConStr
                GetReadingCnx.Open()
                ' Setting the schema lets later statements use company table names without
                ' qualification. A failure here also falls into the Catch and yields Nothing.
                GetReadingCnx.Execute("SET SCHEMA """ & SBOcomp.CompanyDB & """")

            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function


End Class

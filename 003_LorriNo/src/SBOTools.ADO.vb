' Works out which stored status code SAP Business One writes for each service-contract status, and
' provides catalog helpers over a shared ADO connection. GetEnumValueForStatut reads that mapping
' from a user table keyed by the B1 version. When no row exists, UpdateCtrStatuts rebuilds it:
' CheckEffectiveStatut adds a throwaway contract for each status, reads back its stored Status,
' then rolls the transaction back. In the ADO part, VerifCnx lazily creates ADOcnSBO, which the
' helpers that query use. Each existence check branches on IsB1HVersion between HANA catalog views
' and SQL Server's sys.objects or INFORMATION_SCHEMA.
Imports System.Runtime.InteropServices.Marshal
Imports IXVINOR_ClassLib

Partial Public Class SBOTools


#Region "DI"
    Partial Public Class DI

#Region "ServiceContracts"
        Partial Public Class ServiceContracts
            ''' <summary>
            ''' Static locals keep the four values for the life of the process, so the user table is
            ''' read at most until one successful load. If no row is found even after a rebuild, the
            ''' values stay -1 and later calls query again.
            ''' </summary>
            Public Shared Function GetEnumValueForStatut(pRequiredStatus As SAPbobsCOM.BoSvcContractStatus) As Integer
                Static sApproved As Integer = -1
                Static sDraft As Integer = -1
                Static sFrozen As Integer = -1
                Static sTerminated As Integer = -1
                Dim RSet As SAPbobsCOM.Recordset
                RSet = Nothing
                ' Only sApproved serves as the "not loaded" marker because all four values are
                ' filled together.
                If sApproved = -1 Then
                    RSet = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                    RSet.DoQuery("SELECT * from ""@OPT1_CTR_STATUS"" where ""U_B1Version""='" & SBOcomp.Version.ToString & "' ")
                    ' No row for the running B1 version means the mapping is missing or stale, so
                    ' it is rebuilt. The rebuild throws if the caller was inside a transaction.
                    If RSet.EoF Then UpdateCtrStatuts()
                    ' Re-reads the row UpdateCtrStatuts has just written.
                    RSet.DoQuery("SELECT * from ""@OPT1_CTR_STATUS"" where ""U_B1Version""='" & SBOcomp.Version.ToString & "' ")
                    If Not RSet.EoF Then
                        sDraft = RSet.Fields.Item("U_DraftValue").Value
                        sFrozen = RSet.Fields.Item("U_FrozenValue").Value
                        sApproved = RSet.Fields.Item("U_ApprovedValue").Value
                        sTerminated = RSet.Fields.Item("U_TerminatedValue").Value
                    End If
                    ReleaseComObject(RSet)
                End If
                Select Case pRequiredStatus
                    Case SAPbobsCOM.BoSvcContractStatus.cs_Approved : Return sApproved
                    Case SAPbobsCOM.BoSvcContractStatus.cs_Draft : Return sDraft
                    Case SAPbobsCOM.BoSvcContractStatus.cs_Frozen : Return sFrozen
                    Case SAPbobsCOM.BoSvcContractStatus.cs_Terminated : Return sTerminated
                    Case Else
                End Select
                ' Returning Nothing from an Integer function yields 0 for any status not listed
                ' above.
                Return Nothing
            End Function
            ''' <summary>
            ''' CheckEffectiveStatut opens its own transaction, so an open caller transaction is
            ''' rolled back first. The exception at the end then tells the user to rerun the
            ''' interrupted work.
            ''' </summary>
            Private Shared Sub UpdateCtrStatuts()
                Dim sSQL As String
                Dim sKey As String
                Dim DicCtr As Dictionary(Of String, Integer)
                Dim wasInTrans As Boolean
                wasInTrans = False
                ' Maps the status text stored in OCTR to the enum value that produced it. Two
                ' statuses storing the same text would make Add throw on the duplicate key.
                DicCtr = New Dictionary(Of String, Integer)
                If SBOcomp.InTransaction Then wasInTrans = True : SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                DicCtr.Add(CheckEffectiveStatut(SAPbobsCOM.BoSvcContractStatus.cs_Approved), SAPbobsCOM.BoSvcContractStatus.cs_Approved)
                DicCtr.Add(CheckEffectiveStatut(SAPbobsCOM.BoSvcContractStatus.cs_Draft), SAPbobsCOM.BoSvcContractStatus.cs_Draft)
                DicCtr.Add(CheckEffectiveStatut(SAPbobsCOM.BoSvcContractStatus.cs_Frozen), SAPbobsCOM.BoSvcContractStatus.cs_Frozen)
                DicCtr.Add(CheckEffectiveStatut(SAPbobsCOM.BoSvcContractStatus.cs_Terminated), SAPbobsCOM.BoSvcContractStatus.cs_Terminated)

                ' The table is emptied and a single row with Code '1' is created, so the
                ' unconditional UPDATE below touches exactly that row.
                SQLExec("DELETE FROM ""@OPT1_CTR_STATUS""")
                SQLExec("Insert into ""@OPT1_CTR_STATUS"" (""Code"", ""Name"") values ('1','1')")

                sSQL = "Update ""@OPT1_CTR_STATUS"" set U_B1Version='" & SBOcomp.Version.ToString & "' "
                ' Only the texts D, F, A and T set a column; any other stored text is skipped and
                ' its column keeps its default.
                For Each sKey In DicCtr.Keys
                    Select Case sKey
                        Case "D" : sSQL &= ", U_DraftValue=" & DicCtr(sKey).ToString
                        Case "F" : sSQL &= ", U_FrozenValue=" & DicCtr(sKey).ToString
                        Case "A" : sSQL &= ", U_ApprovedValue=" & DicCtr(sKey).ToString
                        Case "T" : sSQL &= ", U_TerminatedValue=" & DicCtr(sKey).ToString
                        Case Else
                    End Select
                Next
                SQLExec(sSQL)
                If wasInTrans Then
                    Throw New Exception("Transaction interrompue. Veuillez relancer le traitement")
                End If
            End Sub
            ''' <summary>
            ''' Proves the stored status by adding a real contract for the first customer whose
            ''' FrozenFor is 'N', reading its Status back from OCTR by the new key, and rolling
            ''' everything back so nothing persists.
            ''' </summary>
            Private Shared Function CheckEffectiveStatut(pStatus As SAPbobsCOM.BoSvcContractStatus, Optional pWithTermination As Boolean = False) As String
                Dim NewKey As Integer
                Dim Ctr As SAPbobsCOM.ServiceContracts
                Ctr = Nothing

                SBOcomp.StartTransaction()
                Try
                    Ctr = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oServiceContracts)
                    Ctr.ServiceType = SAPbobsCOM.BoServiceTypes.srvcRegular
                    Ctr.StartDate = Now
                    Ctr.EndDate = Now
                    Ctr.CustomerCode = GetSelect("SELECT TOP 1 ""CardCode"" from OCRD where ""CardType""='C' and ""FrozenFor"" = 'N'")
                    Ctr.ContractType = SAPbobsCOM.BoContractTypes.ct_Customer
                    Ctr.Status = pStatus
                    If pWithTermination Then Ctr.TerminationDate = Now
                    ' On a failed Add, one retry is made with a termination date set. A second
                    ' failure throws the DI error text, so the recursion goes at most one level
                    ' deep.
                    If Not Ctr.Add() = 0 Then
                        ' Rolled back before the retry because the recursive call starts a new
                        ' transaction.
                        If SBOcomp.InTransaction Then SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                        If pWithTermination Then
                            Throw New Exception(SBOcomp.GetLastErrorDescription)
                        Else
                            Return CheckEffectiveStatut(pStatus, True)
                        End If
                    End If
                    NewKey = SBOcomp.GetNewObjectKey
                    Dim sStatus As String
                    ' Read while the transaction is still open, since the contract exists only
                    ' until the rollback below.
                    sStatus = GetSelect("SELECT ""Status"" from OCTR where ""ContractId"" = " & NewKey.ToString)
                    If SBOcomp.InTransaction Then SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                    Return sStatus
                Catch ex As Exception
                    ' Any failure still ends the transaction before rethrowing.
                    If SBOcomp.InTransaction Then SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                    Throw
                End Try
            End Function
        End Class
#End Region

    End Class
#End Region

#Region "ADO"
    Partial Public Class ADO
        Private Const FieldSBO As String = "@IXVINOR_DVTC_DFEVTS.U_action;@IXVINOR_DVTC_PARAMS.U_ReqSqlInfosItem"
        Private Const FieldWebConnect As String = "Flux.PreSAPAction;Flux.PostSAPAction"
        Private Const FieldCrystalBox As String = "CRExports.EmailsSQL;CRExports.AfterScriptOnSuccess;CRExports.AfterScriptOnError"
        ''' <summary>
        ''' Created on first use by VerifCnx. A connection object that exists but is closed is
        ''' reused as it is.
        ''' </summary>
        Public Shared ADOcnSBO As ADODB.Connection = Nothing
        Public Shared Sub VerifCnx()
            If ADOcnSBO Is Nothing Then ADOcnSBO = GetADOcnx()
        End Sub
        ''' <summary>
        ''' On HANA the view is looked up by name within schema pDataBaseName. On SQL Server
        ''' pDataBaseName is not used, and sys.objects of the connection's current database is
        ''' searched. Single quotes are doubled so names can sit inside string literals.
        ''' </summary>
        Public Shared Function ViewExists(ByVal pDataBaseName As String, ByVal pViewName As String) As Boolean
            Dim oRec As New ADODB.Recordset
            Dim SQL As String
            VerifCnx()
            SQL = "select 1 from "
            If IsB1HVersion Then
                SQL &= "public." & "objects where object_name = '" & Replace(pViewName, "'", "''") & "'  and Schema_Name='" & Replace(pDataBaseName, "'", "''") & "' "
                SQL &= " and Object_type ='VIEW'"
            Else
                SQL &= "sys.objects where name = '" & Replace(pViewName, "'", "''") & "'  "
                SQL &= " and type ='V'"
            End If

            oRec.Open(SQL, ADOcnSBO)
            ViewExists = Not oRec.EOF
            oRec.Close()
        End Function
        ''' <summary>
        ''' Same lookup as ViewExists, with PROCEDURE on HANA and type 'P' on SQL Server.
        ''' </summary>
        Public Shared Function ProcExists(ByVal pDataBaseName As String, ByVal pProcName As String) As Boolean
            Dim oRec As New ADODB.Recordset
            Dim SQL As String
            VerifCnx()
            SQL = "select 1 from "
            If IsB1HVersion Then
                SQL &= "public." & "objects where object_name = '" & Replace(pProcName, "'", "''") & "'  and Schema_Name='" & Replace(pDataBaseName, "'", "''") & "' "
                SQL &= " and Object_type ='PROCEDURE' "
            Else
                SQL &= "sys.objects where name = '" & Replace(pProcName, "'", "''") & "'  "
                SQL &= " and type ='P' "
            End If
            oRec.Open(SQL, ADOcnSBO)
            ProcExists = Not oRec.EOF
            oRec.Close()
        End Function
        ''' <summary>
        ''' On SQL Server the types IF, FN and TF cover inline, scalar and multi-statement
        ''' table-valued functions.
        ''' </summary>
        Public Shared Function FunctionExists(ByVal pDataBaseName As String, ByVal pProcName As String) As Boolean
            Dim oRec As New ADODB.Recordset
            Dim SQL As String
            VerifCnx()
            SQL = "select 1 from "
            If IsB1HVersion Then
                SQL &= "public." & "objects where object_name = '" & Replace(pProcName, "'", "''") & "'  and Schema_Name='" & Replace(pDataBaseName, "'", "''") & "' "
                SQL &= " and Object_type ='FUNCTION' "
            Else
                SQL &= "sys.objects where name = '" & Replace(pProcName, "'", "''") & "'  "
                SQL &= " and type  in ('IF','FN','TF')"
            End If
            oRec.Open(SQL, ADOcnSBO)
            FunctionExists = Not oRec.EOF
            oRec.Close()
        End Function
        ''' <summary>
        ''' HANA matches object type TABLE, while SQL Server matches 'TT', user-defined table types.
        ''' </summary>
        Public Shared Function TableTypeExists(ByVal pDataBaseName As String, ByVal pTableTypeName As String) As Boolean
            Dim oRec As New ADODB.Recordset
            Dim SQL As String
            VerifCnx()
            SQL = "select 1 from "
            If IsB1HVersion Then
                SQL &= "public." & "objects where object_name = '" & Replace(pTableTypeName, "'", "''") & "'  and Schema_Name='" & Replace(pDataBaseName, "'", "''") & "' "
                SQL &= " and Object_type ='TABLE' "
            Else
                SQL &= "sys.objects where name = '" & Replace(pTableTypeName, "'", "''") & "'  "
                SQL &= " and  type ='TT' "
            End If
            oRec.Open(SQL, ADOcnSBO)
            TableTypeExists = Not oRec.EOF
            oRec.Close()
        End Function

        ''' <summary>
        ''' Has no declared return type, so it returns an Object holding the Boolean. On SQL Server,
        ''' pDataBaseName becomes a quoted three-part prefix with embedded double quotes doubled.
        ''' </summary>
        Public Shared Function TableExists(pDataBaseName As String, pTableName As String)
            Dim oRec As New ADODB.Recordset
            VerifCnx()
            If IsB1HVersion Then
                oRec.Open("SELECT 1 FROM PUBLIC.TABLES WHERE SCHEMA_NAME='" & Replace(pDataBaseName, "'", "''") & "' AND TABLE_NAME='" & Replace(pTableName, "'", "''") & "'", ADOcnSBO)
            Else
                oRec.Open("SELECT 1 FROM """ & Replace(pDataBaseName, """", """""") & """.INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME='" & Replace(pTableName, "'", "''") & "'", ADOcnSBO)
            End If
            TableExists = Not oRec.EOF
            oRec.Close()
        End Function
        ''' <summary>
        ''' The column name goes through Objets.StrClean(…, False) before the comparison, and
        ''' GetColumnInfos does the same.
        ''' </summary>
        Public Shared Function ColumnExists(ByVal pDataBaseName As String, ByVal pTableName As String, ByVal pColumnName As String) As Boolean
            Dim oRec As New ADODB.Recordset
            VerifCnx()
            If IsB1HVersion Then
                oRec.Open("SELECT 1 FROM PUBLIC.TABLE_COLUMNS WHERE SCHEMA_NAME='" & Replace(pDataBaseName, "'", "''") & "' AND TABLE_NAME='" & Replace(pTableName, "'", "''") & "' AND COLUMN_NAME='" & Replace(Objets.StrClean(pColumnName, False), "'", "''") & "'", ADOcnSBO)
            Else
                oRec.Open("SELECT 1 FROM """ & Replace(pDataBaseName, """", """""") & """.INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='" & Replace(pTableName, "'", "''") & "' AND COLUMN_NAME='" & Replace(Objets.StrClean(pColumnName, False), "'", "''") & "'", ADOcnSBO)
            End If
            ColumnExists = Not oRec.EOF
            oRec.Close()
        End Function
        ''' <summary>
        ''' Returns the recordset still open, so the caller reads and closes it. On HANA, LENGTH is
        ''' aliased as both length and precision so callers see the SQL Server column names.
        ''' </summary>
        Public Shared Function GetColumnInfos(ByVal pDataBaseName As String, ByVal pTableName As String, ByVal pColumnName As String) As ADODB.Recordset
            Dim oRec As New ADODB.Recordset
            VerifCnx()
            If IsB1HVersion Then
                oRec.Open("SELECT DATA_TYPE_NAME AS DATA_TYPE, LENGTH AS CHARACTER_MAXIMUM_LENGTH, LENGTH AS  NUMERIC_PRECISION, SCALE AS NUMERIC_SCALE FROM PUBLIC.TABLE_COLUMNS WHERE SCHEMA_NAME='" & Replace(pDataBaseName, "'", "''") & "' AND TABLE_NAME='" & Replace(pTableName, "'", "''") & "' AND COLUMN_NAME='" & Replace(Objets.StrClean(pColumnName, False), "'", "''") & "'", ADOcnSBO)
            Else
                oRec.Open("SELECT DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE FROM """ & Replace(pDataBaseName, """", """""") & """.INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='" & Replace(pTableName, "'", "''") & "' AND COLUMN_NAME='" & Replace(Objets.StrClean(pColumnName, False), "'", "''") & "'", ADOcnSBO)
            End If
            Return oRec
        End Function
        ''' <summary>
        ''' pType is inserted verbatim as the column type. HANA wraps the column definition in
        ''' parentheses, while SQL Server uses db..table, which targets the default schema.
        ''' </summary>
        Public Shared Sub AddColumn(ByVal pDataBaseName As String, ByVal pTableName As String, ByVal pColumnName As String, ByVal pType As String)
            Dim SQL As String
            VerifCnx()
            If IsB1HVersion Then
                SQL = "ALTER TABLE """ & Replace(pDataBaseName, """", """""") & """.""" & Replace(pTableName, """", """""") & """ ADD ( """ & Replace(pColumnName, """", """""") & """ " & pType & ")"
            Else
                SQL = "ALTER TABLE """ & Replace(pDataBaseName, """", """""") & """..""" & Replace(pTableName, """", """""") & """ ADD """ & Replace(pColumnName, """", """""") & """ " & pType
            End If

            ADOcnSBO.Execute(SQL)
        End Sub
        ''' <summary>
        ''' ADO reports -1 when the cursor cannot give a count. The recordset's Source SQL is then
        ''' wrapped in a counting subquery, so "SELECT * FROM OCRD" becomes "SELECT COUNT(*) FROM
        ''' (SELECT * FROM OCRD)v". This needs Source to be SQL text that is valid as a subquery.
        ''' </summary>
        Public Shared Function GetRecordCount(ByVal pTb As ADODB.Recordset) As Integer
            GetRecordCount = pTb.RecordCount
            If GetRecordCount = -1 Then
                VerifCnx()
                Dim SQL As String = "SELECT COUNT(*) FROM (" + pTb.Source + ")v"
                Dim rst As New ADODB.Recordset
                rst.Open(SQL, ADOcnSBO)
                GetRecordCount = rst.Fields(0).Value
                rst.Close()
            End If
        End Function
    End Class
#End Region

End Class

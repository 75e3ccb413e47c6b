' Provides shared helpers for an SAP Business One add-in: the DI company and UI application
' handles, a logging pipeline, transaction wrapping and status-bar messages. InitLogTable is meant
' to run once SBOcomp is set: it creates the log, archive and parameter user tables when absent,
' loads the logging settings from the parameter rows and installs an archiving procedure. AddLog
' formats each entry, writes it to the file and queues an insert statement in logs. FlushLog runs
' that queue at once, or after EndTransaction while a DI transaction is open. StartTransaction and
' EndTransaction pair around DI work, saving two backup collections and restoring them on
' rollback, and StatusBarSetText shows a message and, depending on LogAutoType, logs it too.
Imports IXVINOR_ClassLib.Objets
Imports System.Threading
Imports System.ComponentModel
Imports System.Linq
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class SBOTools
    ''' <summary>
    ''' Set by the SBOcomp setter; when it is true, every query built here uses the HANA dialect,
    ''' and FlushLog assigns the log codes itself.
    ''' </summary>
    Public Shared IsB1HVersion As Boolean
    ' NE PAS INITIALISER LES VAR DANS une constructeur partagé. Bug .NET !

    Public Shared LogFile As String
    Public Shared LogAutoType As EnumLogType                                                                                                                      ' Filtre sur statusbarmessage en fonction de son type, directement dans le log

    'COMMON INFOS
    Public Shared WithEvents SBOapp As SAPbouiCOM.Application
    ''' <summary>
    ''' The client's active form, or Nothing when there is none or no client.
    ''' </summary>
    Public Shared ReadOnly Property SboActiveForm As SAPbouiCOM.Form
        Get
            Try
                Return SBOapp.Forms.ActiveForm
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Private Shared _SBOcomp As SAPbobsCOM.Company
    ''' <summary>
    ''' The DI company every helper works on. Setting it also sets IsB1HVersion from its server type.
    ''' </summary>
    Public Shared Property SBOcomp As SAPbobsCOM.Company
        Get
            Return _SBOcomp
        End Get
        Set(value As SAPbobsCOM.Company)
            _SBOcomp = value
            ' The flag changes only for a non-null company, so setting SBOcomp to Nothing keeps
            ' the last dialect choice.
            If value IsNot Nothing Then IsB1HVersion = (value.DbServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB)
        End Set
    End Property
    ''' <summary>
    ''' Releases a COM object of the SAP APIs. An object that is not a COM object holds nothing to release.
    ''' </summary>
    Public Shared Function ReleaseComObject(ByVal o As Object) As Integer
        If Not System.Runtime.InteropServices.Marshal.IsComObject(o) Then Return 0
        Return System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
    End Function
    ''' <summary>
    ''' Loaded by InitLogTable from the parameter rows. LogLevel is an upper bound: AddLog drops any
    ''' message whose level is greater than it.
    ''' </summary>
    Public Shared LogInDB As Boolean, LogInFile As Boolean, LogLevel As Integer

#Region "iniLog"

    ' Create/check s'assure l'existence des tbls des logs 
    Public Shared Function InitLogTable() As Boolean
        ' Returns False at the first metadata Add that reports a nonzero code, and keeps what was
        ' created so far; a later call skips every table for which UDTExists returns True, so
        ' fields are only added together with their table.
        Dim RetVal As Integer
        Dim oUserTablesMD As SAPbobsCOM.UserTablesMD = Nothing                                      ' APPEL EN DESTRUC
        Dim oUserFieldsMD As SAPbobsCOM.UserFieldsMD = Nothing                                      ' APPEL EN DESTRUC
        Dim IXVINOR_SBOToolsLogTable As String
        Dim IXVINOR_SBOTLog As String = "IXVINOR_SBOTLog", IXVINOR_SBOTLogArc As String = "IXVINOR_SBOTLogArc", IXVINOR_SBOTLogP As String = "IXVINOR_SBOTLogP"

        'Log 
        For Each IXVINOR_SBOToolsLogTable In {IXVINOR_SBOTLog, IXVINOR_SBOTLogArc}
            If Not UDTExists(IXVINOR_SBOToolsLogTable) Then
                oUserTablesMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
                ' Each metadata object is released right after its Add, before the next one is
                ' fetched for the next field.
                oUserTablesMD.TableName = IXVINOR_SBOToolsLogTable : oUserTablesMD.TableDescription = "Logs IXVINOR_SBOTools" : oUserTablesMD.TableType = SAPbobsCOM.BoUTBTableType.bott_NoObject : RetVal = oUserTablesMD.Add() : SBOTools.ReleaseComObject(oUserTablesMD)
                If RetVal <> 0 Then Return False                                                         ' FIN EN ERREUR
                oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                oUserFieldsMD.TableName = IXVINOR_SBOToolsLogTable : oUserFieldsMD.Name = "DateTime" : oUserFieldsMD.Description = "Date et heure" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.EditSize = 50 : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False                          ' FIN EN ERREUR
                oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                oUserFieldsMD.TableName = IXVINOR_SBOToolsLogTable : oUserFieldsMD.Name = "Login" : oUserFieldsMD.Description = "Login SBO" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.EditSize = 30 : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False                          ' FIN EN ERREUR
                oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                oUserFieldsMD.TableName = IXVINOR_SBOToolsLogTable : oUserFieldsMD.Name = "UserName" : oUserFieldsMD.Description = "Utilisateur Win" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.EditSize = 100 : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False ' FIN EN ERREUR
                oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                oUserFieldsMD.TableName = IXVINOR_SBOToolsLogTable : oUserFieldsMD.Name = "HostName" : oUserFieldsMD.Description = "Poste" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.EditSize = 100 : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False ' FIN EN ERREUR
                oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                ' Details is a memo field, so no EditSize is set for the message text.
                oUserFieldsMD.TableName = IXVINOR_SBOToolsLogTable : oUserFieldsMD.Name = "Details" : oUserFieldsMD.Description = "Details" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Memo : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD)
                oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                If RetVal <> 0 Then Return False                             ' FIN EN ERREUR
                oUserFieldsMD.TableName = IXVINOR_SBOToolsLogTable : oUserFieldsMD.Name = "Level" : oUserFieldsMD.Description = "Level" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Numeric : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False ' FIN EN ERREUR
                oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                oUserFieldsMD.TableName = IXVINOR_SBOToolsLogTable : oUserFieldsMD.Name = "TypeSBO" : oUserFieldsMD.Description = "Type SBO" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.Size = 30 : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False ' FIN EN ERREUR 
            End If
        Next

        'Infos log (Table pour stocker les paramètres)
        If Not UDTExists(IXVINOR_SBOTLogP) Then
            oUserTablesMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
            oUserTablesMD.TableName = IXVINOR_SBOTLogP : oUserTablesMD.TableDescription = "Paramètres Logs IXVINOR_SBOTools" : oUserTablesMD.TableType = SAPbobsCOM.BoUTBTableType.bott_NoObject : RetVal = oUserTablesMD.Add() : SBOTools.ReleaseComObject(oUserTablesMD) : If RetVal <> 0 Then Return False
            oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            ' Username and Hostname default to "*", which the query below treats as matching any
            ' user or any machine.
            oUserFieldsMD.TableName = IXVINOR_SBOTLogP : oUserFieldsMD.Name = "Username" : oUserFieldsMD.Description = "Username" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.Size = 30 : oUserFieldsMD.DefaultValue = "*" : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False
            oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            oUserFieldsMD.TableName = IXVINOR_SBOTLogP : oUserFieldsMD.Name = "Hostname" : oUserFieldsMD.Description = "Hostname" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.Size = 30 : oUserFieldsMD.DefaultValue = "*" : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False
            oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            ' The "-" default means that a row leaves the current LogInFile or LogInDB setting
            ' unchanged.
            oUserFieldsMD.TableName = IXVINOR_SBOTLogP : oUserFieldsMD.Name = "LogInFile" : oUserFieldsMD.Description = "LogInFile" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.Size = 1 : oUserFieldsMD.ValidValues.Value = "Y" : oUserFieldsMD.ValidValues.Description = "Yes" : oUserFieldsMD.ValidValues.Add() : oUserFieldsMD.ValidValues.Value = "N" : oUserFieldsMD.ValidValues.Description = "No" : oUserFieldsMD.ValidValues.Add() : oUserFieldsMD.ValidValues.Value = "-" : oUserFieldsMD.ValidValues.Description = "UserReg Pref." : oUserFieldsMD.DefaultValue = "-" : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False
            oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            oUserFieldsMD.TableName = IXVINOR_SBOTLogP : oUserFieldsMD.Name = "LogInDB" : oUserFieldsMD.Description = "LogInDB" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.ValidValues.Value = "Y" : oUserFieldsMD.ValidValues.Description = "Yes" : oUserFieldsMD.ValidValues.Add() : oUserFieldsMD.ValidValues.Value = "N" : oUserFieldsMD.ValidValues.Description = "No" : oUserFieldsMD.ValidValues.Add() : oUserFieldsMD.ValidValues.Value = "-" : oUserFieldsMD.ValidValues.Description = "UserReg Pref." : oUserFieldsMD.Size = 1 : oUserFieldsMD.DefaultValue = "-" : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False
            oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            ' A default of -1 plays the same role for the numeric LogLevel and LogAutoType
            ' settings.
            oUserFieldsMD.TableName = IXVINOR_SBOTLogP : oUserFieldsMD.Name = "LogLevel" : oUserFieldsMD.Description = "LogLevel" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Numeric : oUserFieldsMD.DefaultValue = -1 : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False
            oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            oUserFieldsMD.TableName = IXVINOR_SBOTLogP : oUserFieldsMD.Name = "LogAutoType" : oUserFieldsMD.Description = "LogAutoType" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Numeric : oUserFieldsMD.DefaultValue = -1 : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False
            oUserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
            ' An empty LogFile keeps the path that is already set.
            oUserFieldsMD.TableName = IXVINOR_SBOTLogP : oUserFieldsMD.Name = "LogFile" : oUserFieldsMD.Description = "LogFile" : oUserFieldsMD.Type = SAPbobsCOM.BoFieldTypes.db_Alpha : oUserFieldsMD.Size = 250 : oUserFieldsMD.DefaultValue = "" : RetVal = oUserFieldsMD.Add() : SBOTools.ReleaseComObject(oUserFieldsMD) : If RetVal <> 0 Then Return False
        End If

        'Ménage
        If oUserTablesMD IsNot Nothing Then SBOTools.ReleaseComObject(oUserTablesMD)
        If oUserFieldsMD IsNot Nothing Then SBOTools.ReleaseComObject(oUserFieldsMD)
        oUserTablesMD = Nothing : oUserFieldsMD = Nothing : GC.Collect()

        'Paramètres : lignes "*" puis celles de l'utilisateur et du poste ; "-", -1 et "" laissent le réglage en cours
        Dim rPrm As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        ' The rows come from general to specific: (*,*), then (*,host), then (user,*), then
        ' (user,host), so a specific row read later overrides a general one. Example: (*,*) with
        ' LogInFile "Y", then (user,*) with "N", gives False for that user and True for everyone
        ' else.
        rPrm.DoQuery("SELECT ""U_Username"", ""U_Hostname"", ""U_LogInFile"", ""U_LogInDB"", ""U_LogLevel"", ""U_LogAutoType"", ""U_LogFile"" FROM ""@IXVINOR_SBOTLOGP"" ORDER BY CASE WHEN ""U_Username""='*' THEN 0 ELSE 1 END, CASE WHEN ""U_Hostname""='*' THEN 0 ELSE 1 END")
        While Not rPrm.EoF
            ' A row applies only when its first key is "*" or the DI login name, and its second
            ' key is "*" or this machine's name.
            If (rPrm.Fields.Item(0).Value = "*" Or rPrm.Fields.Item(0).Value = SBOcomp.UserName) And (rPrm.Fields.Item(1).Value = "*" Or rPrm.Fields.Item(1).Value = Environment.MachineName) Then
                If rPrm.Fields.Item(2).Value = "Y" Or rPrm.Fields.Item(2).Value = "N" Then LogInFile = (rPrm.Fields.Item(2).Value = "Y")
                If rPrm.Fields.Item(3).Value = "Y" Or rPrm.Fields.Item(3).Value = "N" Then LogInDB = (rPrm.Fields.Item(3).Value = "Y")
                If rPrm.Fields.Item(4).Value <> -1 Then LogLevel = rPrm.Fields.Item(4).Value
                If rPrm.Fields.Item(5).Value <> -1 Then LogAutoType = rPrm.Fields.Item(5).Value
                If rPrm.Fields.Item(6).Value <> "" Then LogFile = rPrm.Fields.Item(6).Value
            End If
            rPrm.MoveNext()
        End While
        SBOTools.ReleaseComObject(rPrm)

        'Proc stock
        Dim rset As SAPbobsCOM.Recordset : rset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        Try
            If IsB1HVersion = False Then
                rset.DoQuery("SELECT 1 FROM sysobjects WHERE name='IXVINOR_ArchiveLog' and xtype='P'")
                If rset.EoF Then
                    ' Entries are archived when they are 7 days old or older, counted from the
                    ' current time. For example, a run at 14:00 moves entries up to 14:00 seven
                    ' days earlier. Insert and delete share one transaction, so an entry is never
                    ' both copied and kept; xact_abort rolls it back when the insert fails (e.g. a
                    ' code already archived), so the delete never drops entries that were not copied.
                    Dim IXVINOR_ArchiveLog As String = "create proc IXVINOR_ArchiveLog as" & vbTab & vbTab & _
                            "set xact_abort on" & vbTab & vbTab & _
                            "begin tran" & vbTab & vbTab & _
                            "declare @DatePivot as datetime" & vbTab & vbTab & _
                            "select @DatePivot =DateAdd(d,-7,GetDate())" & vbTab & vbTab & _
                            "insert into [@IXVINOR_SBOTLogArc] select * from [@IXVINOR_SBOTLog] where U_DateTime<=@DatePivot" & vbTab & vbTab & _
                            "delete from [@IXVINOR_SBOTLog] where U_DateTime<=@DatePivot" & vbTab & vbTab & _
                            "commit tran"
                    rset.DoQuery(IXVINOR_ArchiveLog)
                End If
            Else
                ' On HANA the lookup is limited to the schema named after the company database;
                ' the name goes through StrClean before it is spliced into the SQL.
                rset.DoQuery("SELECT 1 FROM ""SYS"".""OBJECTS"" where ""OBJECT_NAME""='IXVINOR_ArchiveLog' and ""OBJECT_TYPE""='PROCEDURE' and ""SCHEMA_NAME""='" & StrClean(SBOcomp.CompanyDB, False) & "'")
                If rset.EoF Then
                    ' Unlike the SQL Server version, the pivot here is built from Current_Date, so
                    ' it falls at midnight: a run at any time of day D archives the entries up to
                    ' the start of day D minus 7.
                    Dim IXVINOR_ArchiveLog As String = _
                        "create procedure ""IXVINOR_ArchiveLog"" " & vbNewLine & _
                        "LANGUAGE SQLSCRIPT " & vbNewLine & _
                        "AS " & vbNewLine & _
                        "DatePivot timestamp; " & vbNewLine & _
                        "begin " & vbNewLine & _
                        "DatePivot:= ADD_DAYS(Current_Date,-7) ; " & vbNewLine & _
                        "insert into ""@IXVINOR_SBOTLOGARC"" select * from ""@IXVINOR_SBOTLOG"" where ""U_DateTime""<=:DatePivot; " & vbNewLine & _
                        "delete from ""@IXVINOR_SBOTLOG"" where ""U_DateTime""<=:DatePivot; " & vbNewLine & _
                        "end"
                    rset.DoQuery(IXVINOR_ArchiveLog)
                End If
            End If
            SBOTools.ReleaseComObject(rset)
        Catch ex As Exception : SBOTools.ReleaseComObject(rset) : Throw ex : End Try


        Return True                                                                                 ' TOUT EST OK
    End Function

#End Region

#Region "Log"
    ''' <summary>
    ''' InTransaction tracks this class's own transaction, separately from SBOcomp.InTransaction.
    ''' StartTransaction saves the two public collections into the private copies, and a rollback in
    ''' EndTransaction restores them.
    ''' </summary>
    Public Shared colBackupLinkServiceContract As Collection = New Collection : Private Shared SAVcolBackupLinkServiceContract As Collection : Public Shared InTransaction As Boolean                 'Log auto
    Public Shared colBackupLinkCustomerEquipmentCard As Collection = New Collection : Private Shared SAVcolBackupLinkCustomerEquipmentCard As Collection                               'Log auto    
    ''' <summary>
    ''' Holds SQL insert texts that wait for FlushLog; it is emptied only after a flush completes.
    ''' </summary>
    Public Shared logs As Collection = New Collection
    Public Shared Sub AddLog(ByVal pMessage As String, ByVal pLevel As Integer, ByVal Type As SAPbouiCOM.BoStatusBarMessageType)
        ' The level filter runs first, so a filtered message reaches neither the file nor the
        ' database. Example: with LogLevel 3, the level-5 entry from StartTransaction is dropped.
        If pLevel > LogLevel Then Exit Sub
        Dim IXVINOR_SBOToolsLog As String, SessionLog As String
        SessionLog = Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " - " & pLevel.ToString & " - " & Type.ToString & " - "
        If SBOcomp IsNot Nothing Then SessionLog &= SBOcomp.UserName Else SessionLog &= "N/A"
        'AAAAMMjj - hhmmss - Level - Type - UserNameSBO - UserWin - Host - Message
        SessionLog &= " - " & Environment.UserName & " - " & Environment.MachineName & " - " & pMessage   ' ajout host dans le log
        'Log File    
        If LogInFile Then FileWrite(LogFile, SessionLog & vbNewLine, True, False, Nothing)                ' écriture dans le fichier de log en externe sauf si interdit
        If LogInDB Then
            IXVINOR_SBOToolsLog = ""                                                         ' écriture du log dans la table des logs si possible
            If IsB1HVersion = False Then
                ' On SQL Server the batch computes its own code while it holds a lock on the
                ' table. Example: a highest Code of 41 gives "42", and stuff places it at position
                ' 7 of "00000000", which gives "00000042".
                IXVINOR_SBOToolsLog = "begin tran" & vbNewLine & _
                                                "declare @NextCode as varchar(8) ;" & vbNewLine & _
                                                "select @NextCode=cast(coalesce(Max(cast(Code as int)),0)+1 as varchar(8)) FROM [@IXVINOR_SBOTLog] with (updlock, holdlock) ; " & vbNewLine & _
                                                "select @NextCode=stuff('00000000',9-len(@NextCode),len(@NextCode),@NextCode) ; " & vbNewLine
            End If
            ' On HANA the text keeps the @NextCode placeholder, and FlushLog replaces it with a
            ' quoted code. Each text value goes through StrClean before it is embedded, and the
            ' timestamp uses the sortable yyyy-MM-dd HH:mm:ss form that the archive comparison
            ' reads. This branch reads SBOcomp.UserName, so SBOcomp must be set.
            IXVINOR_SBOToolsLog &= "insert into ""@IXVINOR_SBOTLOG"" (""Code"",""Name"", ""U_DateTime"", ""U_Login"",""U_UserName"",""U_HostName"",""U_Details"", ""U_Level"", ""U_TypeSBO"") VALUES (@NextCode, @NextCode, '" & StrClean(Format(Date.Now, "yyyy-MM-dd HH:mm:ss"), False) & "', '" & StrClean(SBOcomp.UserName, False) & "','" & StrClean(Environment.UserName, False) & "','" & StrClean(Environment.MachineName, False) & "','" & StrClean(pMessage, False) & "'," & pLevel.ToString & ",'" & StrClean(Type.ToString, False) & "'" & ")"
            If IsB1HVersion = False Then IXVINOR_SBOToolsLog &= "; " & vbNewLine & "commit" & vbNewLine

            logs.Add(IXVINOR_SBOToolsLog)
            ' While the DI company has an open transaction, the insert is only queued;
            ' EndTransaction flushes the queue after it closes the transaction.
            If SBOcomp.InTransaction = False Then FlushLog()
        End If
    End Sub
    ''' <summary>
    ''' The default Nothing for an Integer is 0, so this overload logs at level 0, which passes any
    ''' LogLevel of 0 or more, and it passes -1 cast to the message type as the type.
    ''' </summary>
    Public Shared Sub AddLog(ByVal pMessage As String, Optional ByVal pLevel As Integer = Nothing)
        AddLog(pMessage, pLevel, CType(-1, SAPbouiCOM.BoStatusBarMessageType))
    End Sub
    Public Shared Sub AddLog(ByVal pMessage As String, ByVal Type As SAPbouiCOM.BoStatusBarMessageType)
        ' Passing Nothing as the level gives level 0 here as well.
        AddLog(pMessage, Nothing, Type)
    End Sub
    Public Shared Sub LogSystemInfos(Optional ByVal pLevel As Integer = 3)
        ' Logs GetSystemInfos at level 3 by default, so it is written only when LogLevel is 3 or
        ' more.
        AddLog(GetSystemInfos(), pLevel)
    End Sub
    Public Shared Sub FlushLog()
        Dim NextCode, QueuedSql As String : NextCode = "00000000"
        Dim rset As SAPbobsCOM.Recordset : rset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        Try
            If IsB1HVersion Then
                ' On HANA the table is locked exclusively, the highest code is read once and codes
                ' are handed out locally in queue order; the COMMIT below ends the locked work.
                ' Because codes are padded to 8 digits, the text MAX equals the numeric maximum:
                ' "00000041" gives "00000042" for the first queued entry and "00000043" for the
                ' next.
                rset.DoQuery("LOCK TABLE ""@IXVINOR_SBOTLOG"" IN EXCLUSIVE MODE")
                rset.DoQuery("SELECT MAX(""Code"") FROM ""@IXVINOR_SBOTLOG""")
                NextCode = Format(xVal(GetStr(rset.Fields.Item(0).Value, False)) + 1, "00000000")
            End If
            For Each QueuedSql In logs
                Try
                    If IsB1HVersion Then
                        QueuedSql = QueuedSql.Replace("@NextCode", "'" & NextCode & "'")
                        rset.DoQuery(QueuedSql)
                    Else : rset.DoQuery(QueuedSql) : End If
                Catch ex As Exception
                    ' A failed statement is retried once. If the retry fails too, the first error
                    ' goes to the log file when LogInFile is set, and the loop moves on to the
                    ' next entry.
                    Try : rset.DoQuery(QueuedSql)
                    Catch exx As Exception
                        If LogInFile Then FileWrite(LogFile, "Attention : impossible d'enregistrer le log dans la base de données : " & ex.Message & vbNewLine, True, False, Nothing)
                    End Try
                End Try
                ' The counter advances for every entry, including a failed one, so no code repeats
                ' within a flush. On SQL Server the counter is computed but unused, because each
                ' batch sets its own code.
                NextCode = Format(xVal(GetStr(NextCode, False)) + 1, "00000000")
            Next
            If IsB1HVersion Then rset.DoQuery("COMMIT")
            SBOTools.ReleaseComObject(rset)
        Catch ex As Exception : SBOTools.ReleaseComObject(rset) : Throw : End Try
        logs.Clear()
    End Sub

#End Region

#Region "StartTransaction/EndTransaction"
    Public Shared Sub StartTransaction(Optional ByVal pInfos As String = "")
        If Not InTransaction Then
            ' The entry is logged before the DI transaction opens, so FlushLog writes it at once
            ' instead of queuing it.
            AddLog("Début de transaction : " & pInfos, 5)
            CopyCol(colBackupLinkCustomerEquipmentCard, SAVcolBackupLinkCustomerEquipmentCard)
            CopyCol(colBackupLinkServiceContract, SAVcolBackupLinkServiceContract)
            ' Only one transaction at a time: a second call logs at level 1 and throws without
            ' touching the DI company.
            SBOTools.InTransaction = True : SBOcomp.StartTransaction()
            ' Alerts stay off for the whole transaction; EndTransaction turns them back on whether
            ' it succeeds or throws.
            If Not SBOapp Is Nothing Then SBOapp.Company.EnableAlerts = False                       ' Alertes
        Else : AddLog("Tentative de début de transaction échouée : transaction déjà ouverte", 1) : Throw New Exception("Transaction déja ouverte. Impossible d'en ouvrir une autre") : End If
    End Sub

    Public Shared Sub EndTransaction(ByVal pType As SAPbobsCOM.BoWfTransOpt, Optional ByVal pLogIfRollback As Boolean = True, Optional ByVal pLogLevel As Integer = 3, Optional ByVal pMessageBoxIfRollback As Boolean = False, Optional ByVal pMessageBox_Text As String = "Opération annulée")
        Try
            If SBOTools.InTransaction Then
                ' If the DI side has already ended its transaction, it is not ended again; on a
                ' rollback only the log message differs.
                If SBOcomp.InTransaction Then
                    SBOcomp.EndTransaction(pType) : If pType = SAPbobsCOM.BoWfTransOpt.wf_RollBack Then If pLogIfRollback Then AddLog("Rollback DI effectué", 3)
                Else : If pType = SAPbobsCOM.BoWfTransOpt.wf_RollBack Then If pLogIfRollback Then AddLog("Rollback DI déja effectué", 3)
                End If
                If pType = SAPbobsCOM.BoWfTransOpt.wf_RollBack Then
                    ' The arguments are in the reverse order of StartTransaction, which puts the
                    ' saved copies back into the public collections.
                    CopyCol(SAVcolBackupLinkCustomerEquipmentCard, colBackupLinkCustomerEquipmentCard)
                    CopyCol(SAVcolBackupLinkServiceContract, colBackupLinkServiceContract)
                    If pMessageBoxIfRollback Then SBOapp.MessageBox(pMessageBox_Text, 1, "Ok", "", "")

                End If
                ' The flag is cleared before FlushLog, so the rollback entries queued above are
                ' written now that the DI transaction is closed.
                SBOTools.InTransaction = False : FlushLog()
            Else : Throw New Exception("Aucune transaction ouverte. Impossible de fermer la transaction") : End If
            If Not SBOapp Is Nothing Then SBOapp.Company.EnableAlerts = True
        Catch ex As Exception
            If Not SBOapp Is Nothing Then SBOapp.Company.EnableAlerts = True
            Throw
        End Try
    End Sub
#End Region

#Region "StatusBar"
    Public Shared Sub StatusBarSetText(ByVal pMessage As String, Optional ByVal Seconds As SAPbouiCOM.BoMessageTime = 20, Optional ByVal Type As SAPbouiCOM.BoStatusBarMessageType = SAPbouiCOM.BoStatusBarMessageType.smt_Success)
        ' Log si doit logguer ( Log auto si pas de log (none). Si pas All, le type de barre de statut détermine si log (warning ou erreur)
        If Not LogAutoType = EnumLogType.LogNone Then If LogAutoType = EnumLogType.LogAll OrElse (LogAutoType = EnumLogType.LogError And Type = SAPbouiCOM.BoStatusBarMessageType.smt_Error) OrElse (LogAutoType = EnumLogType.LogWarningAndError And (Type = SAPbouiCOM.BoStatusBarMessageType.smt_Error Or Type = SAPbouiCOM.BoStatusBarMessageType.smt_Warning)) Then AddLog(pMessage, If(Type = SAPbouiCOM.BoStatusBarMessageType.smt_Error, 0, If(Type = SAPbouiCOM.BoStatusBarMessageType.smt_Warning, 1, 3)), Type)

        ' The logging above runs even without a UI application; only the status bar display needs
        ' SBOapp.
        If Not SBOapp Is Nothing Then SBOapp.StatusBar.SetText(pMessage, Seconds, Type)
    End Sub
    Public Shared Sub SetStatusBarMessage(ByVal pMessage As String, Optional ByVal Seconds As SAPbouiCOM.BoMessageTime = 20, Optional ByVal IsError As Boolean = True)
        ' A False IsError shows the message as a success, never as a warning.
        If IsError Then StatusBarSetText(pMessage, Seconds, SAPbouiCOM.BoStatusBarMessageType.smt_Error) Else StatusBarSetText(pMessage, Seconds, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
    End Sub
#End Region

End Class

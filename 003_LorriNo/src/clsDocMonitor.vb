''' <summary>
''' Tracks which documents shown in forms of type FormDevis are open, and where, in a shared user
''' table, so that opening a document already held elsewhere can show a message or be blocked.
''' CheckInstall builds the table. Init wires the UI application events, the DI company or an
''' optional ADO connection, the two action settings and a refresh timer, then purges rows of dead
''' local processes. Each FormDevis data load writes a row through WriteOpen, each timer tick
''' rebuilds this process's rows through AutoActu, and close, unload, new and find remove them
''' through WriteClose. GetOpenState reads the table back, and every routine that writes, clears or
''' handles an event returns at once while Enabled is False.
''' </summary>
Public Class clsDocMonitor
#Region "Attributs, prop & meth clss"
    ''' <summary>
    ''' Created lazily by SetTimerAutoActu; its Tick runs AutoActu, and its Interval, while the
    ''' timer runs, also sets the default age limit in GetOpenState.
    ''' </summary>
    Public Shared WithEvents TimerAutoActu As Timer = Nothing

    ''' <summary>
    ''' Assigning this field, as Init does, hooks the FormDataEvent, ItemEvent and MenuEvent
    ''' handlers below; AutoActu and the handlers read its Forms collection.
    ''' </summary>
    Public Shared WithEvents SBOapp As SAPbouiCOM.Application

    ''' <summary>
    ''' DI company used for every Recordset query when UseADOcnx is False; CheckInstall,
    ''' ClearForProcess and Init fill it from SBOTools or the UI application when it is still
    ''' Nothing.
    ''' </summary>
    Public Shared SBOcomp As SAPbobsCOM.Company = Nothing
    ''' <summary>
    ''' Set to True only by Init when an ADO connection is passed; every read and write then goes
    ''' through ADOcnx instead of a DI Recordset.
    ''' </summary>
    Public Shared UseADOcnx As Boolean = False
    Public Shared ADOcnx As ADODB.Connection
    ''' <summary>
    ''' Used only as the prefix of status bar messages; rows written by the handlers carry the
    ''' literal application name "SAP" instead.
    ''' </summary>
    Public Shared AppName As String = Application.ProductName
#End Region

#Region "En / Dis able"
    ''' <summary>
    ''' Action taken when the loaded document already has a recent row from the "SAP" application;
    ''' combined with the field below to derive _Enabled.
    ''' </summary>
    Private Shared _ActionOuvertureSAP_DevisDejaOuvertDansSAP As en_TypeAction = en_TypeAction.Ignore
    Private Shared _ActionOuvertureSAP_DevisDejaOuvertDansAutre As en_TypeAction = en_TypeAction.Ignore
    ''' <summary>
    ''' Declared without a type, so the property is Object. The setter stores the value and
    ''' recomputes _Enabled, which is False only when both actions are Ignore: Ignore with Informe
    ''' gives True, Ignore with Ignore gives False.
    ''' </summary>
    Public Shared Property ActionOuvertureSAP_DevisDejaOuvertDansSAP
        Get
            Return _ActionOuvertureSAP_DevisDejaOuvertDansSAP
        End Get
        Set(value)
            _ActionOuvertureSAP_DevisDejaOuvertDansSAP = value
            _Enabled = If(_ActionOuvertureSAP_DevisDejaOuvertDansSAP = en_TypeAction.Ignore AndAlso _ActionOuvertureSAP_DevisDejaOuvertDansAutre = en_TypeAction.Ignore, False, True)
        End Set
    End Property
    ''' <summary>
    ''' Mirror of the property above for rows written by any application other than "SAP"; setting
    ''' either property overwrites any value given earlier through Enabled.
    ''' </summary>
    Public Shared Property ActionOuvertureSAP_DevisDejaOuvertDansAutre
        Get
            Return _ActionOuvertureSAP_DevisDejaOuvertDansAutre
        End Get
        Set(value)
            _ActionOuvertureSAP_DevisDejaOuvertDansAutre = value
            _Enabled = If(_ActionOuvertureSAP_DevisDejaOuvertDansAutre = en_TypeAction.Ignore AndAlso _ActionOuvertureSAP_DevisDejaOuvertDansSAP = en_TypeAction.Ignore, False, True)
        End Set
    End Property
#End Region

#Region "Checkinstall"
    ''' <summary>
    ''' Creates, when absent, the user table, its nine alpha fields of size 250 and an index on
    ''' DocNum, and returns True when at least one table or field was created. Each step checks for
    ''' existence first, so repeated calls only add what is missing. A failed table or field
    ''' creation throws with the DI error text, while a failed index only shows a warning.
    ''' </summary>
    Public Shared Function CheckInstall() As Boolean
        Dim pResult As Boolean = False
        ' Lets CheckInstall run before Init has set the company.
        If SBOcomp Is Nothing Then SBOcomp = SBOTools.SBOcomp

        ' CREATE TABLES
        Dim rc As Long
        ' The table must exist before any field can be attached to it, so it is created first; the
        ' queries below address it as @IXVINOR_DocOuverts and its fields with a U_ prefix.
        If Not SBOTools.UDTExists("IXVINOR_DocOuverts") Then
            Dim oUserTable As SAPbobsCOM.UserTablesMD
            oUserTable = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)

            oUserTable.TableName = "IXVINOR_DocOuverts"
            oUserTable.TableDescription = "Documents ouverts"
            ' No-object table: rows are plain Code/Name records written by SQL, not through a
            ' business object.
            oUserTable.TableType = SAPbobsCOM.BoUTBTableType.bott_NoObject
            rc = oUserTable.Add()

            If rc <> 0 Then _
                Throw New Exception("Impossible de créer la table IXVINOR_DocOuverts : " & SBOcomp.GetLastErrorDescription)
            SBOTools.ReleaseComObject(oUserTable)
            pResult = True
        End If

        ' CREATE FIELDS
        Dim oUserField As SAPbobsCOM.UserFieldsMD
        If Not SBOTools.UDFExists("IXVINOR_DocOuverts", "AppName") Then
            oUserField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

            oUserField.TableName = "IXVINOR_DocOuverts"
            oUserField.Name = "AppName"
            oUserField.Description = "Application"
            ' Every field, timestamps and numbers included, is stored as text of up to 250
            ' characters; WriteOpen writes dates as 'yyyy-MM-dd HH:mm:ss' strings, and the
            ' DATEDIFF filters depend on SQL Server converting them back to dates.
            oUserField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            oUserField.EditSize = 250

            rc = oUserField.Add()
            If rc <> 0 Then _
                Throw New Exception("Impossible de créer le champ 'AppName' pour la table 'IXVINOR_DocOuverts' : " & SBOcomp.GetLastErrorDescription)

            SBOTools.ReleaseComObject(oUserField)
            pResult = True
        End If

        If Not SBOTools.UDFExists("IXVINOR_DocOuverts", "HostName") Then
            oUserField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

            oUserField.TableName = "IXVINOR_DocOuverts"
            oUserField.Name = "HostName"
            oUserField.Description = "Poste"
            oUserField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            oUserField.EditSize = 250

            rc = oUserField.Add()
            If rc <> 0 Then _
                Throw New Exception("Impossible de créer le champ 'HostName' pour la table 'IXVINOR_DocOuverts' : " & SBOcomp.GetLastErrorDescription)

            SBOTools.ReleaseComObject(oUserField)
            pResult = True
        End If

        If Not SBOTools.UDFExists("IXVINOR_DocOuverts", "ProcessID") Then
            oUserField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

            oUserField.TableName = "IXVINOR_DocOuverts"
            oUserField.Name = "ProcessID"
            oUserField.Description = "ProcessID"
            oUserField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            oUserField.EditSize = 250

            rc = oUserField.Add()
            If rc <> 0 Then _
                Throw New Exception("Impossible de créer le champ 'ProcessID' pour la table 'IXVINOR_DocOuverts' : " & SBOcomp.GetLastErrorDescription)

            SBOTools.ReleaseComObject(oUserField)
            pResult = True
        End If

        If Not SBOTools.UDFExists("IXVINOR_DocOuverts", "LoginWin") Then
            oUserField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

            oUserField.TableName = "IXVINOR_DocOuverts"
            oUserField.Name = "LoginWin"
            oUserField.Description = "Login Windows"
            oUserField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            oUserField.EditSize = 250

            rc = oUserField.Add()
            If rc <> 0 Then _
                Throw New Exception("Impossible de créer le champ 'LoginWin' pour la table 'IXVINOR_DocOuverts' : " & SBOcomp.GetLastErrorDescription)

            SBOTools.ReleaseComObject(oUserField)
            pResult = True
        End If

        If Not SBOTools.UDFExists("IXVINOR_DocOuverts", "LoginSBO") Then
            oUserField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

            oUserField.TableName = "IXVINOR_DocOuverts"
            oUserField.Name = "LoginSBO"
            oUserField.Description = "Login SAP"
            oUserField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            oUserField.EditSize = 250

            rc = oUserField.Add()
            If rc <> 0 Then _
                Throw New Exception("Impossible de créer le champ 'LoginSBO' pour la table 'IXVINOR_DocOuverts' : " & SBOcomp.GetLastErrorDescription)

            SBOTools.ReleaseComObject(oUserField)
            pResult = True
        End If

        If Not SBOTools.UDFExists("IXVINOR_DocOuverts", "Series") Then
            oUserField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

            oUserField.TableName = "IXVINOR_DocOuverts"
            oUserField.Name = "Series"
            oUserField.Description = "Souche"
            oUserField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            oUserField.EditSize = 250

            rc = oUserField.Add()
            If rc <> 0 Then _
                Throw New Exception("Impossible de créer le champ 'Series' pour la table 'IXVINOR_DocOuverts' : " & SBOcomp.GetLastErrorDescription)

            SBOTools.ReleaseComObject(oUserField)
            pResult = True
        End If

        If Not SBOTools.UDFExists("IXVINOR_DocOuverts", "DocNum") Then
            oUserField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

            oUserField.TableName = "IXVINOR_DocOuverts"
            oUserField.Name = "DocNum"
            oUserField.Description = "Numero"
            oUserField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            oUserField.EditSize = 250

            rc = oUserField.Add()
            If rc <> 0 Then _
                Throw New Exception("Impossible de créer le champ 'DocNum' pour la table 'IXVINOR_DocOuverts' : " & SBOcomp.GetLastErrorDescription)

            SBOTools.ReleaseComObject(oUserField)
            pResult = True
        End If

        ' WriteOpen gives FirstSeen and LastSeen the same current time; only WriteUpdate moves
        ' LastSeen later.
        If Not SBOTools.UDFExists("IXVINOR_DocOuverts", "FirstSeen") Then
            oUserField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

            oUserField.TableName = "IXVINOR_DocOuverts"
            oUserField.Name = "FirstSeen"
            oUserField.Description = "FirstSeen"
            oUserField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            oUserField.EditSize = 250

            rc = oUserField.Add()
            If rc <> 0 Then _
                Throw New Exception("Impossible de créer le champ 'FirstSeen' pour la table 'IXVINOR_DocOuverts' : " & SBOcomp.GetLastErrorDescription)

            SBOTools.ReleaseComObject(oUserField)
            pResult = True
        End If

        If Not SBOTools.UDFExists("IXVINOR_DocOuverts", "LastSeen") Then
            oUserField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

            oUserField.TableName = "IXVINOR_DocOuverts"
            oUserField.Name = "LastSeen"
            oUserField.Description = "LastSeen"
            oUserField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
            oUserField.EditSize = 250

            rc = oUserField.Add()
            If rc <> 0 Then _
                Throw New Exception("Impossible de créer le champ 'LastSeen' pour la table 'IXVINOR_DocOuverts' : " & SBOcomp.GetLastErrorDescription)

            SBOTools.ReleaseComObject(oUserField)
            pResult = True
        End If

        ' DocNum is the column that WriteUpdate, WriteClose and GetOpenState filter on; when the
        ' index can't be created, the install still goes on and only a status bar warning is
        ' shown.
        If Not SBOTools.IndexExists("IXVINOR_DocOuverts", "ixDocNum") Then
            Dim lret As Integer = SBOTools.CreateIndex("IXVINOR_DocOuverts", "ixDocNum", "DocNum", False)
            If lret <> 0 Then
                SBOTools.SetStatusBarMessage(AppName & " : Création de l'index @IXVINOR_DocOuverts.ixDocNum impossible. Performances réduites. " & SBOcomp.GetLastErrorDescription, SAPbouiCOM.BoMessageTime.bmt_Medium, True)
            End If
        End If

        ' True means something was created, not that everything exists; False also results when
        ' all parts were already present.
        Return pResult
    End Function
#End Region

#Region "Enable->Writes"
    ''' <summary>
    ''' True by default, then recomputed by each action property setter; every write, clear, timer
    ''' and handler routine returns at once while it is False.
    ''' </summary>
    Private Shared _Enabled As Boolean = True
    Public Shared Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            _Enabled = value
        End Set
    End Property

#Region "Write Open"
    ''' <summary>
    ''' Inserts one row for the current process, machine, Windows user and DI user, with both
    ''' timestamps set to now. It does nothing while disabled and only logs on B1H. Existing rows
    ''' are not checked, so calling it twice for the same document writes two rows.
    ''' </summary>
    Public Shared Sub WriteOpen(pAppName As String, pSeries As Long, pDocNum As Long)
        If Not Enabled Then Exit Sub
        If SBOTools.IsB1HVersion Then
            SBOTools.AddLog("B1H not supported by clsDocMonitor.WriteOpen")
            Exit Sub
        End If
        ' Code is the highest numeric Code plus one, left-padded to eight digits. With a current
        ' maximum of 41, @NextCode becomes '42', and stuff replaces the two characters of
        ' '00000000' that start at position 9-2=7, giving '00000042'; an empty table yields
        ' '00000001'. The updlock and holdlock hints keep the range locked until the commit, so
        ' two concurrent callers can't compute the same Code.
        Dim req_ins_Begin As String = "begin tran" & vbCrLf & _
                "declare @NextCode as varchar(8) ;" & vbCrLf & _
                "select @NextCode=cast(coalesce(Max(cast(Code as int)),0)+1 as varchar(8)) FROM [@IXVINOR_DocOuverts] with (updlock, holdlock) ; " & vbCrLf & _
                "select @NextCode=stuff('00000000',9-len(@NextCode),len(@NextCode),@NextCode) ; " & vbCrLf

        ' Name repeats Code. Text values pass through StrClean before being quoted, while the
        ' process id, series and number are quoted as their plain ToString.
        Dim req_ins_Values As String = "insert into [@IXVINOR_DocOuverts] (Code,Name, U_AppName, U_HostName,U_ProcessID, U_LoginWin, U_LoginSBO, U_Series, U_DocNum, U_FirstSeen, U_LastSeen) " & _
               "VALUES (@NextCode, @NextCode, '" & IXVINOR_ClassLib.Objets.StrClean(pAppName) & "', '" & IXVINOR_ClassLib.Objets.StrClean(System.Environment.MachineName) & "', '" & System.Diagnostics.Process.GetCurrentProcess().Id.ToString & "', '" & IXVINOR_ClassLib.Objets.StrClean(System.Environment.UserName) & "', '" & IXVINOR_ClassLib.Objets.StrClean(SBOcomp.UserName) & "', '" & pSeries.ToString & "', '" & pDocNum.ToString & "', '" & IXVINOR_ClassLib.Objets.StrClean(Format(Date.Now, "yyyy-MM-dd HH:mm:ss")) & "', '" & IXVINOR_ClassLib.Objets.StrClean(Format(Date.Now, "yyyy-MM-dd HH:mm:ss")) & "' ) ;" & vbCrLf

        Dim req_ins_End As String = "commit"
        Dim req As String = req_ins_Begin & _
            req_ins_Values & _
            req_ins_End

        ' The same batch runs on either channel; on ADO the transaction statements run as sent on
        ' ADOcnx.
        If UseADOcnx Then
            ADOcnx.Execute(req)
        Else
            Dim rec As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            rec.DoQuery(req)
            SBOTools.ReleaseComObject(rec)
        End If
    End Sub
#End Region
#Region "Write Update"
    ''' <summary>
    ''' Moves LastSeen to now on the matching rows. An empty pAppName leaves the application
    ''' unfiltered, and any negative pSeries leaves the series unfiltered, so WriteUpdate("", -1,
    ''' 42) touches every row for document number 42.
    ''' </summary>
    Public Shared Sub WriteUpdate(pAppName As String, pSeries As Long, pDocNum As Long)
        If Not Enabled Then Exit Sub
        Dim req As String = "UPDATE ""@IXVINOR_DOCOUVERTS"" SET ""U_LastSeen""='" & IXVINOR_ClassLib.Objets.StrClean(Format(Date.Now, "yyyy-MM-dd HH:mm:ss")) & "' WHERE ""U_DocNum""='" & pDocNum.ToString & "'"
        If pAppName <> "" Then req &= " AND ""U_AppName""='" & IXVINOR_ClassLib.Objets.StrClean(pAppName) & "'"
        If pSeries >= 0 Then req &= " AND ""U_Series""='" & pSeries.ToString & "'"
        If UseADOcnx Then
            ADOcnx.Execute(req)
        Else
            Dim rec As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            rec.DoQuery(req)
            SBOTools.ReleaseComObject(rec)
        End If
    End Sub
#End Region
#Region "Write Close"
    ''' <summary>
    ''' Deletes every row for the document, whichever process, machine or user wrote it. Only
    ''' pSeries = -1 drops the series filter, so other negative values are still compared; an empty
    ''' pAppName drops the application filter.
    ''' </summary>
    Public Shared Sub WriteClose(pSeries As Long, pDocNum As Long, Optional pAppName As String = "")
        If Not Enabled Then Exit Sub
        Dim req As String = "DELETE FROM ""@IXVINOR_DOCOUVERTS"" WHERE ""U_DocNum""='" & pDocNum.ToString & "'"
        If pSeries <> -1 Then req &= " AND ""U_Series""='" & pSeries.ToString & "'"
        If pAppName <> "" Then req &= " AND ""U_AppName""='" & IXVINOR_ClassLib.Objets.StrClean(pAppName) & "'"
        If UseADOcnx Then
            ADOcnx.Execute(req)
        Else
            Dim rec As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            rec.DoQuery(req)
            SBOTools.ReleaseComObject(rec)
        End If
    End Sub
#End Region
#Region "Clear For Process"
    ''' <summary>
    ''' Deletes all rows written under one process id, on every machine, optionally for one
    ''' application only. Errors on the DI path are logged and swallowed, while on the ADO path they
    ''' reach the caller.
    ''' </summary>
    Public Shared Sub ClearForProcess(pID As Long, Optional pOnlyAppName As String = "")
        If Not Enabled Then Exit Sub
        Dim req As String = "DELETE FROM ""@IXVINOR_DOCOUVERTS"" WHERE ""U_ProcessID""='" & pID.ToString & "'"
        If pOnlyAppName <> "" Then req &= " AND ""U_AppName""='" & IXVINOR_ClassLib.Objets.StrClean(pOnlyAppName) & "'"
        SBOTools.AddLog("clsDocMonitor.ClearForProcess - UseADOcnx : " & UseADOcnx.ToString, 6)
        SBOTools.AddLog("clsDocMonitor.ClearForProcess - ReqSql : " & req, 6)

        If UseADOcnx Then
            ADOcnx.Execute(req)
        Else
            Try
                ' ClearForProcess can be reached before Init, so the company is filled here.
                If SBOcomp Is Nothing Then SBOcomp = SBOTools.SBOcomp
                Dim rec As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                rec.DoQuery(req)
                SBOTools.ReleaseComObject(rec)
            Catch ex As Exception
                SBOTools.AddLog("clsDocMonitor.ClearForProcess : " & ex.Message)
            End Try
        End If
    End Sub
#End Region
#Region "Clear For My Process"
    ''' <summary>
    ''' Removes the current process's rows; AutoActu calls it with "SAP" just before rewriting them.
    ''' </summary>
    Public Shared Sub ClearForMyProcess(Optional pOnlyAppName As String = "")
        If Not Enabled Then Exit Sub
        Dim pProcess As Process = System.Diagnostics.Process.GetCurrentProcess
        If Not pProcess Is Nothing Then
            SBOTools.AddLog("clsDocMonitor.ClearForMyProcess - pProcess.Id : " & pProcess.Id.ToString, 6)
            SBOTools.AddLog("clsDocMonitor.ClearForMyProcess - pOnlyAppName : " & pOnlyAppName, 6)
            ClearForProcess(pProcess.Id, pOnlyAppName)
        End If
    End Sub
#End Region
#Region "Clear For Inexistant Processes"
    ''' <summary>
    ''' Selects the process ids recorded for this machine and Windows user, and deletes every row of
    ''' any id that is no longer running here, whatever application wrote it.
    ''' </summary>
    Public Shared Sub ClearInexistantProcess()
        If Not Enabled Then Exit Sub
        Dim req As String = "SELECT ""U_ProcessID"" FROM ""@IXVINOR_DOCOUVERTS"" WHERE ""U_HostName""='" & IXVINOR_ClassLib.Objets.StrClean(System.Environment.MachineName) & "' AND ""U_LoginWin""='" & IXVINOR_ClassLib.Objets.StrClean(System.Environment.UserName) & "'"

        If UseADOcnx Then
            Dim rec As New ADODB.Recordset
            With rec
                .Open(req, ADOcnx)
                While Not .EOF
                    Dim pID As Long = CType(.Fields(0).Value, Long)
                    Dim p As Process = Nothing
                    Try
                        ' GetProcessById throws when no process has that id; the exception is
                        ' swallowed, so p stays Nothing and that process's rows are removed.
                        p = Process.GetProcessById(pID)
                    Catch ex As Exception
                    End Try
                    ' A process object that exists but has already exited counts as gone too. An
                    ' id found on several rows triggers several deletes, and the later ones find
                    ' nothing.
                    If p Is Nothing OrElse p.HasExited Then
                        ClearForProcess(pID)
                    End If
                    .MoveNext()
                End While
            End With
        Else
            ' ClearForProcess runs its delete through a separate Recordset while this one is still
            ' being read.
            Dim recX As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            recX.DoQuery(req)
            While Not recX.EoF
                Dim pID As Long = CType(recX.Fields.Item(0).Value, Long)
                Dim p As Process = Nothing
                Try
                    p = Process.GetProcessById(pID)
                Catch ex As Exception
                End Try
                If p Is Nothing OrElse p.HasExited Then
                    ClearForProcess(pID)
                End If
                recX.MoveNext()
            End While
            SBOTools.ReleaseComObject(recX)
        End If

    End Sub
#End Region
#Region "Clear Older Than"
    ''' <summary>
    ''' Deletes rows whose LastSeen is more than pSeconds old by the database server clock: with
    ''' pSeconds = 120, a row last seen 121 s ago is removed and one seen 120 s ago stays. Rows of
    ''' every application and machine are affected; on B1H it only logs.
    ''' </summary>
    Public Shared Sub ClearOlderThan(pSeconds As Long)
        If Not Enabled Then Exit Sub
        If SBOTools.IsB1HVersion Then
            SBOTools.AddLog("B1H not supported by clsDocMonitor.ClearOlderThan")
            Exit Sub
        End If
        Dim req As String = "DELETE FROM ""@IXVINOR_DocOuverts"" WHERE DATEDIFF(s,U_LastSeen,GetDate())>" & pSeconds.ToString
        If UseADOcnx Then
            ADOcnx.Execute(req)
        Else
            Dim rec As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            rec.DoQuery(req)
            SBOTools.ReleaseComObject(rec)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds this process's "SAP" rows from the forms now open. It first deletes them all, then
    ''' writes one fresh row for each qualifying FormDevis form. Deleting first keeps rows from
    ''' piling up on each tick and drops documents whose forms went away without a close event. Each
    ''' rewritten row gets a new Code and a FirstSeen equal to now.
    ''' </summary>
    Public Shared Sub AutoActu()
        If Not Enabled Then Exit Sub
        Dim FormsCol As SAPbouiCOM.Forms = SBOapp.Forms
        ClearForMyProcess("SAP")
        Dim form As SAPbouiCOM.Form
        ' The collection is walked by index on each pass, so forms opened or closed between ticks
        ' are picked up on the next one.
        For i As Integer = 0 To FormsCol.Count - 1
            Try
                form = FormsCol.Item(i)
                ' Only forms of type FormDevis in OK, edit or update mode are written. A form whose
                ' values fail to convert is skipped without any message.
                If form.TypeEx = SBOTools.FormStrings.FormDevis Then
                    If form.Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE OrElse form.Mode = SAPbouiCOM.BoFormMode.fm_EDIT_MODE OrElse form.Mode = SAPbouiCOM.BoFormMode.fm_UPDATE_MODE Then
                        ' Item "88" supplies the series through its combo box value and item "8"
                        ' the number through its edit text value, both converted to Long.
                        WriteOpen("SAP", CType(CType(form.Items.Item("88").Specific, SAPbouiCOM.ComboBox).Value, Long), CType(CType(form.Items.Item("8").Specific, SAPbouiCOM.EditText).Value, Long))
                    End If
                End If
            Catch ex As Exception
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Runs AutoActu on each tick once the UI application is set. An error goes to the status bar
    ''' with its stack trace, and if the status bar itself fails, a message box shows both errors.
    ''' </summary>
    Private Shared Sub Timer_Tick(sender As Object, e As EventArgs) Handles TimerAutoActu.Tick
        If Not Enabled Then Exit Sub
        Try
            If Not SBOapp Is Nothing Then AutoActu()
        Catch ex As Exception
            Try
                SBOTools.StatusBarSetText("clsDocMonitor : " & ex.Message & ex.StackTrace, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Catch ex2 As Exception
                MsgBox("clsDocMonitor : " & ex.Message & ex.StackTrace & "; " & ex2.Message & ex2.StackTrace)
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Converts seconds to milliseconds and starts the timer, so 30 gives an Interval of 30000;
    ''' zero or a negative value stops it. While disabled it returns before creating the timer, so
    ''' GetOpenState then finds no timer and applies no default age limit.
    ''' </summary>
    Public Shared Sub SetTimerAutoActu(pSeconds As Integer)
        If Not Enabled Then Exit Sub
        If TimerAutoActu Is Nothing Then TimerAutoActu = New Timer
        If pSeconds > 0 Then
            TimerAutoActu.Interval = pSeconds * 1000
            TimerAutoActu.Enabled = (TimerAutoActu.Interval <> 0)
        Else
            TimerAutoActu.Enabled = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns a French message naming the Windows login, application, SAP login and machine of the
    ''' first matching row, or "" when no row matches, when disabled or on B1H. pAppName keeps only
    ''' that application and pNotAppName excludes one; callers treat "" as not open.
    ''' </summary>
    Public Shared Function GetOpenState(pSeries As Long, pDocNum As String, Optional pSecondsMax As Long = -1, Optional pGetSecondsMaxFromTimer As Boolean = True, Optional pAppName As String = "", Optional pNotAppName As String = "") As String
        If Not Enabled Then Return ""
        If SBOTools.IsB1HVersion Then
            SBOTools.AddLog("B1H not supported by clsDocMonitor.GetOpenState")
            Return ""
        End If
        ' The series is inserted unquoted, while the document number is quoted with any single
        ' quotes doubled.
        Dim req As String = "SELECT * FROM ""@IXVINOR_DocOuverts"" WHERE ""U_Series""=" & pSeries.ToString & " AND ""U_DocNum""='" & pDocNum.ToString.Replace("'", "''") & "'"
        If pAppName <> "" Then req &= " AND ""U_AppName""='" & IXVINOR_ClassLib.Objets.StrClean(pAppName) & "'"
        If pNotAppName <> "" Then req &= " AND ""U_AppName""<>'" & IXVINOR_ClassLib.Objets.StrClean(pNotAppName) & "'"
        ' An explicit pSecondsMax of 0 or more takes precedence, so 60 keeps only rows seen less
        ' than 60 s ago. Otherwise, when allowed and the timer runs, the limit is the timer
        ' interval in seconds (30000 ms gives 30), so a row not rewritten within one interval is
        ' ignored. With neither, rows of any age match.
        If pSecondsMax > -1 Then
            req &= " AND DATEDIFF(s,U_LastSeen,GetDate())<" & pSecondsMax.ToString
        ElseIf pGetSecondsMaxFromTimer AndAlso Not TimerAutoActu Is Nothing AndAlso TimerAutoActu.Enabled Then
            req &= " AND DATEDIFF(s,U_LastSeen,GetDate())<" & (TimerAutoActu.Interval / 1000).ToString
        End If

        If UseADOcnx Then
            Dim rec As New ADODB.Recordset
            With rec
                .Open(req, ADOcnx)
                ' Only the first row is read; when several holders match, the others are not
                ' reported.
                If .EOF Then Return ""
                Return "Ce document est déjà ouvert par '" + .Fields("U_LoginWin").Value + "' dans " + .Fields("U_AppName").Value + " avec le login '" + .Fields("U_LoginSBO").Value + "' sur le poste '" + .Fields("U_HostName").Value + "'"
            End With
        Else
            Dim rec As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            rec.DoQuery(req)
            If rec.EoF Then Return ""
            Return "Ce document est déjà ouvert par '" + rec.Fields.Item("U_LoginWin").Value + "' dans " + rec.Fields.Item("U_AppName").Value + " avec le login '" + rec.Fields.Item("U_LoginSBO").Value + "' sur le poste '" + rec.Fields.Item("U_HostName").Value + "'"
        End If
        Return ""
    End Function






#Region "Handelers"
#Region "FormDataEvent"
    ''' <summary>
    ''' On a FormDevis data load, the before phase releases the row of the document the form is
    ''' leaving, and the after phase checks the newly loaded one. Series and number are read in both
    ''' phases, so before the load they belong to the old document and after it to the new one.
    ''' </summary>
    Private Shared Sub SBOapp_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean) Handles SBOapp.FormDataEvent
        If Not Enabled Then Exit Sub
        Try
            Try

                If BusinessObjectInfo.FormTypeEx = SBOTools.FormStrings.FormDevis AndAlso BusinessObjectInfo.EventType = SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD Then
                    Dim f As SAPbouiCOM.Form = SBOapp.Forms.Item(BusinessObjectInfo.FormUID)
                    Dim Series As Integer = IXVINOR_ClassLib.Objets.xVal(CType(f.Items.Item("88").Specific, SAPbouiCOM.ComboBox).Value)
                    Dim DocNum As Long = IXVINOR_ClassLib.Objets.xVal(CType(f.Items.Item("8").Specific, SAPbouiCOM.EditText).Value)

                    If BusinessObjectInfo.BeforeAction Then
                        ' Item "1" is disabled only when this handler blocked the document, and
                        ' then no row was written for it; skipping WriteClose in that case keeps
                        ' this call from deleting the "SAP" rows that other machines hold for the
                        ' same document.
                        If f.Items.Item("1").Enabled Then WriteClose(Series, DocNum, "SAP")
                    Else
                        Dim reponse As String = ""
                        Dim Bloque As Boolean = False
                        ' Re-enabled before the checks so that a block left from the previous
                        ' document doesn't carry over.
                        f.Items.Item("1").Enabled = True
                        ' pAppName "SAP" looks for rows from the same application on any machine
                        ' or process, with the default age limit taken from the timer.
                        If ActionOuvertureSAP_DevisDejaOuvertDansSAP <> en_TypeAction.Ignore Then
                            reponse = GetOpenState(Series, DocNum, , , "SAP")
                            If reponse <> "" Then
                                SBOapp.MessageBox(reponse)
                                If ActionOuvertureSAP_DevisDejaOuvertDansSAP = en_TypeAction.Bloque Then Bloque = True
                            End If
                        End If
                        ' pNotAppName "SAP" looks for rows written by any other application.
                        ' Informe only shows the message, Bloque also sets Bloque, and either
                        ' check alone can block.
                        If ActionOuvertureSAP_DevisDejaOuvertDansAutre <> en_TypeAction.Ignore Then
                            reponse = GetOpenState(Series, DocNum, , , , "SAP")
                            If reponse <> "" Then
                                SBOapp.MessageBox(reponse)
                                If ActionOuvertureSAP_DevisDejaOuvertDansAutre = en_TypeAction.Bloque Then Bloque = True
                            End If
                        End If

                        ' A blocked document gets item "1" disabled and no row, so other users are
                        ' not told that this form holds it; otherwise the row is written now
                        ' rather than at the next tick.
                        If Bloque Then
                            f.Items.Item("1").Enabled = False
                        Else
                            f.Items.Item("1").Enabled = True
                            WriteOpen("SAP", Series, DocNum)
                        End If

                    End If

                End If


            Catch ex As Exception
                ' The inner catch reports on the status bar; the outer one shows a message box
                ' only if that report itself fails.
                SBOTools.SetStatusBarMessage(AppName & " : " & "SBOapp_FormDataEvent : " & ex.Message & ex.StackTrace, SAPbouiCOM.BoMessageTime.bmt_Short, True)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "Exception DocMonitor")
        End Try
    End Sub
#End Region
#Region "ItemEvent"
    ''' <summary>
    ''' Before a FormDevis form closes or unloads, deletes the "SAP" rows for the document it shows,
    ''' unless the form is in find or add mode or its number field is empty.
    ''' </summary>
    Private Shared Sub SBOapp_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean) Handles SBOapp.ItemEvent
        If Not Enabled Then Exit Sub
        Try
            Try
                If pVal.FormTypeEx = SBOTools.FormStrings.FormDevis Then
                    If (pVal.EventType = SAPbouiCOM.BoEventTypes.et_FORM_CLOSE OrElse pVal.EventType = SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD) And pVal.BeforeAction Then
                        Dim form As SAPbouiCOM.Form = SBOapp.Forms.Item(pVal.FormUID)
                        If form.Mode <> SAPbouiCOM.BoFormMode.fm_FIND_MODE AndAlso form.Mode <> SAPbouiCOM.BoFormMode.fm_ADD_MODE Then
                            If Not CType(form.Items.Item("8").Specific, SAPbouiCOM.EditText).Value Is Nothing AndAlso CType(form.Items.Item("8").Specific, SAPbouiCOM.EditText).Value <> "" Then
                                ' The combo box and edit text values are strings passed to Long
                                ' parameters, so they are converted implicitly; a series text that
                                ' isn't numeric throws and is reported by the catch below.
                                WriteClose(CType(form.Items.Item("88").Specific, SAPbouiCOM.ComboBox).Value, CType(form.Items.Item("8").Specific, SAPbouiCOM.EditText).Value, "SAP")
                            End If
                        End If
                    End If


                End If
            Catch ex As Exception
                SBOTools.SetStatusBarMessage(AppName & " : " & "SBOapp_ItemEvent : " & ex.Message & ex.StackTrace, SAPbouiCOM.BoMessageTime.bmt_Short, True)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "Exception DocMonitor")
        End Try

    End Sub
#End Region
#Region "MenuEvent"
    ''' <summary>
    ''' The form is read in the before phase because after the menu acts it is in add or find mode,
    ''' where ItemEvent skips closing, so this is the last point at which the shown document's rows
    ''' can be removed.
    ''' </summary>
    Private Shared Sub SBOapp_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean) Handles SBOapp.MenuEvent
        If Not Enabled Then Exit Sub
        Try
            Try
                If pVal.BeforeAction Then
                    ' Before menu MenuCherche or MenuNouveau acts, the row of the active form is
                    ' removed. This happens only when that form is of type FormDevis and outside
                    ' find and add mode.
                    If pVal.MenuUID = SBOTools.MenuStrings.MenuNouveau OrElse pVal.MenuUID = SBOTools.MenuStrings.MenuCherche Then
                        If Not SBOTools.SboActiveForm Is Nothing AndAlso SBOTools.SboActiveForm.TypeEx = SBOTools.FormStrings.FormDevis AndAlso SBOTools.SboActiveForm.Mode <> SAPbouiCOM.BoFormMode.fm_FIND_MODE AndAlso SBOTools.SboActiveForm.Mode <> SAPbouiCOM.BoFormMode.fm_ADD_MODE Then
                            Dim form As SAPbouiCOM.Form = SBOTools.SboActiveForm
                            WriteClose(CType(form.Items.Item("88").Specific, SAPbouiCOM.ComboBox).Value, CType(form.Items.Item("8").Specific, SAPbouiCOM.EditText).Value, "SAP")
                        End If
                    End If
                End If

            Catch ex As Exception
                SBOTools.SetStatusBarMessage(AppName & " : " & "SBOapp_MenuEvent : " & ex.Message & ex.StackTrace, SAPbouiCOM.BoMessageTime.bmt_Short, True)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "Exception DocMonitor")
        End Try

    End Sub
#End Region
#End Region

    ''' <summary>
    ''' The order of steps matters. The UI application (parameter, else SBOTools) is assigned first,
    ''' which hooks the handlers; the DI company comes from that application or from SBOTools; a
    ''' passed ADO connection switches every query to ADO. The actions are applied before
    ''' SetTimerAutoActu because they recompute Enabled, which SetTimerAutoActu and
    ''' ClearInexistantProcess check. With the defaults, SAP-to-SAP checks are ignored, other
    ''' applications block and no timer runs.
    ''' </summary>
    Public Shared Sub Init(Optional pSBOApp As SAPbouiCOM.Application = Nothing, Optional pActionOuvertureSAP_DevisDejaOuvertDansSAP As en_TypeAction = en_TypeAction.Ignore, Optional pActionOuvertureSAP_DevisDejaOuvertDansAutre As en_TypeAction = en_TypeAction.Bloque, Optional pTimerAutoActu As Integer = -1, Optional pNotCheckInstall As Boolean = False, Optional pADOcnx As ADODB.Connection = Nothing)
        SBOTools.AddLog("clsDocMonitor.Init - Start", 4)
        SBOapp = pSBOApp ' Affect. du prop
        If SBOapp Is Nothing Then SBOapp = SBOTools.SBOapp

        If SBOcomp Is Nothing Then
            If Not SBOapp Is Nothing Then
                SBOcomp = CType(SBOapp.Company.GetDICompany(), SAPbobsCOM.Company)
            Else
                SBOcomp = SBOTools.SBOcomp
            End If
        End If

        If Not pADOcnx Is Nothing Then
            ADOcnx = pADOcnx
            UseADOcnx = True
        End If
        ' Table creation runs only when the DI user name is exactly "manager" and pNotCheckInstall
        ' is False.
        If Not pNotCheckInstall Then If SBOcomp.UserName = "manager" Then CheckInstall()

        ActionOuvertureSAP_DevisDejaOuvertDansSAP = pActionOuvertureSAP_DevisDejaOuvertDansSAP
        ActionOuvertureSAP_DevisDejaOuvertDansAutre = pActionOuvertureSAP_DevisDejaOuvertDansAutre

        ' Conn au timer
        SetTimerAutoActu(pTimerAutoActu)
        ' Clear des resto
        ClearInexistantProcess()

        SBOTools.AddLog("clsDocMonitor.Init - Done", 4)
    End Sub

#Region "Enum"
    ''' <summary>
    ''' Ignore skips the check, Informe shows the message only, and Bloque shows it and also
    ''' disables item "1" on the form.
    ''' </summary>
    Public Enum en_TypeAction
        Ignore = 0
        Informe = 1
        Bloque = 2
    End Enum
#End Region

End Class

' Provides a base class for add-on forms built on the SAPbouiCOM UI API, plus a nested helper that
' ties a form's user data sources to one user-defined table through the SAPbobsCOM DI API. A
' derived form creates clsAutoManage with itself and a table name. The constructor finds the form
' item bound to the key data source and enables the browse menus. After that, Save, Load, Clear,
' the Move methods and Search move values between the form's data sources and the table. Load
' reports back through OnAutoManageLoad. Every such form needs a user data source whose UID equals
' KeyField. Close and Remove keep the shared form registry, keyed by FormUID, in step with the
' forms on screen.
Imports IXVINOR_ClassLib.Objets
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports LorriNo.SBOTools
Imports LorriNo.SBOTools.UI

''' <summary>
''' Derived forms implement the four event handlers and Load; the base class supplies closing,
''' registry removal and optional hooks.
''' </summary>
Public MustInherit Class clsSBOForms
    Friend Shared cptForm As Integer
    Public SBOForm As SAPbouiCOM.Form
    Public FormUID As String
    Public CFLAutoManaged As Boolean = False
    Public AutoManaged As Boolean = False
    Public PickerClicked As Boolean = False
    Public PickerClicked_ItemUID As String = ""
    Public PickerClicked_ColUID As String = ""
    Public PickerClicked_Row As Integer = 0
    ''' <summary>
    ''' Stays Nothing unless the derived form creates a helper for itself.
    ''' </summary>
    Public AutoManage As clsAutoManage = Nothing


#Region "Classes"
    ''' <summary>
    ''' Maps each user data source of MyForm to a column of UserTable. A data source with UID "Name"
    ''' goes to the table's Name. Any other UID X goes to user field U_X, and only when that field
    ''' exists on the table.
    ''' </summary>
    Public Class clsAutoManage
        Public MyForm As clsSBOForms
        Public UserTable As String
        ''' <summary>
        ''' Holds "Code", "Name", or a user field name without its "U_" prefix; the methods below
        ''' add the prefix themselves for any other value.
        ''' </summary>
        Public KeyField As String = "Code"
        ''' <summary>
        ''' UniqueID of the form item bound to KeyField. It is found once by CheckKeyField_ItemName
        ''' and reused by Load, Search and the formatted search.
        ''' </summary>
        Public KeyField_ItemName As String = ""
        ''' <summary>
        ''' When True, Save numbers a new row itself if the Code data source is empty; when False,
        ''' it refuses to save.
        ''' </summary>
        Public CodeAuto As Boolean = True
        ''' <summary>
        ''' When True, Save copies Code into Name if no Name was supplied.
        ''' </summary>
        Public NameAuto As Boolean = True
        Public AutoSave As Boolean = True
        Public AutoNew As Boolean = True
        Public AutoSearch As Boolean = True
        Public AutoBrowse As Boolean = True
        Public FormType As String = ""
        ''' <summary>
        ''' Cache of the table's user field names, all with their "U_" prefix, used as a set for
        ''' quick existence checks.
        ''' </summary>
        Private htChampsTable As Hashtable
        ''' <summary>
        ''' Fills the cache on the first call only; later calls leave it as it is, so fields added
        ''' to the table afterwards are not seen by this instance.
        ''' </summary>
        Private Sub CheckhtChampsTable()
            Dim oTable As SAPbobsCOM.UserTable = SBOcomp.UserTables.Item(UserTable)
            Dim oFields As SAPbobsCOM.Fields = oTable.UserFields.Fields
            If htChampsTable Is Nothing Then
                htChampsTable = New Hashtable
                For i As Integer = 0 To oFields.Count() - 1
                    htChampsTable.Add(oFields.Item(i).Name, oFields.Item(i).Name)
                Next i
            End If
        End Sub
        ''' <summary>
        ''' Requires the form to hold an edit or combo item bound to the key data source, otherwise
        ''' CheckKeyField_ItemName throws and construction fails.
        ''' </summary>
        Public Sub New(ByVal pMyForm As clsSBOForms, ByVal pUserTable As String, Optional ByVal pKeyField As String = "Code")
            MyForm = pMyForm
            FormType = MyForm.SBOForm.TypeEx
            UserTable = pUserTable
            KeyField = pKeyField
            CheckKeyField_ItemName()
            EnableBrowseMenus(True)
        End Sub


        ''' <summary>
        ''' Writes the data sources into UserTable as an update when the key finds an existing row,
        ''' or as an add when it does not. Returns the DI API result code of Add or Update, or -1
        ''' when the key is empty and CodeAuto is off. LastErrorString then explains the failure.
        ''' </summary>
        Public Function Save() As Integer
            Dim form As SAPbouiCOM.Form = MyForm.SBOForm
            Dim oDataSources As SAPbouiCOM.UserDataSources = form.DataSources.UserDataSources
            Dim RetCode As Integer
            Dim oTable As SAPbobsCOM.UserTable = SBOcomp.UserTables.Item(UserTable)
            Dim oFields As SAPbobsCOM.Fields = oTable.UserFields.Fields
            ' When a caller already has a transaction open, Save joins it and leaves the commit or
            ' rollback to that caller.
            Dim AlreadyInTransact As Boolean = SBOcomp.InTransaction
            If Not AlreadyInTransact Then
                SBOTools.StartTransaction("")
            End If

            ' A failure below rolls back the transaction opened here, so that it never stays open on
            ' the company's connection.
            Try
                SBOTools.LastErrorString = ""
                SBOTools.LastErrorSource = "clsAutoManage.Save"
                Dim isUpdate As Boolean = False
                ' With Code as key, the data source value goes straight to GetByKey.
                If KeyField = "Code" Then
                    isUpdate = oTable.GetByKey(oDataSources.Item(KeyField).ValueEx)
                    If isUpdate = False Then
                        oTable.Code = oDataSources.Item("Code").ValueEx
                        If oTable.Code = "" Then
                            If CodeAuto Then
                                ' The next Code is the largest numeric Code plus one, zero-padded
                                ' to eight digits: with a maximum of 41 the new Code is
                                ' "00000042". It is written back to the form so the user sees it.
                                oTable.Code = Format(CInt(SBOTools.GetSelect("SELECT ISNULL(MAX(CAST(Code AS INT)),0)+1 " & _
                                                                             " FROM [@" & UserTable & "]")), "00000000")
                                oDataSources.Item("Code").ValueEx = oTable.Code
                            Else
                                ' Returning here skips the commit below, so this rollback is the
                                ' only one that closes the transaction for this path.
                                If Not AlreadyInTransact Then
                                    SBOTools.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack, True, 3, False, "Opération annulée")
                                End If
                                SBOTools.LastErrorString = KeyField & " non renseigné."
                                Return -1
                            End If
                        End If
                    End If
                Else
                    ' When the key is Name or a user field, the row's Code is looked up through that
                    ' field. If nothing matches, a new row is added with the next numeric Code.
                    Dim KeyVal As String = SBOTools.GetSelect("SELECT Code FROM [@" & UserTable & "] WHERE [" & If(KeyField = "Name", "", "U_") & KeyField & _
                                                               "]='" & StrClean(oDataSources.Item(KeyField).ValueEx, False) & "'")
                    If KeyVal <> "" Then
                        isUpdate = oTable.GetByKey(KeyVal)
                    Else
                        isUpdate = False
                    End If
                    ' For a new row the key value itself is not assigned here; it reaches
                    ' U_KeyField through the data-source loop below.
                    If isUpdate = False Then
                        KeyVal = Format(CInt(SBOTools.GetSelect("SELECT ISNULL(MAX(CAST(Code AS INT)),0)+1 " & _
                                                                     " FROM [@" & UserTable & "]")), "00000000")
                        oTable.Code = KeyVal
                    End If
                End If
                ' Must run before the loop, which tests each data source against the cache.
                CheckhtChampsTable()
                Dim k As String
                Dim v As String
                For i As Integer = 0 To oDataSources.Count - 1
                    k = oDataSources.Item(i).UID
                    v = oDataSources.Item(i).ValueEx
                    ' A "Code" data source maps to U_Code, which the cache does not hold, so the
                    ' Code decided above is not overwritten.
                    If k = "Name" Then
                        oTable.Name = v
                    Else
                        k = "U_" & k
                        If htChampsTable.ContainsKey(k) Then
                            ' Date data sources hold text, so they are converted back to a date
                            ' before being stored.
                            If oDataSources.Item(i).DataType = SAPbouiCOM.BoDataType.dt_DATE Then
                                oFields.Item(k).Value = SBOTools.DStr2Date(v)
                            Else
                                oFields.Item(k).Value = v
                            End If
                        End If
                    End If
                Next
                If oTable.Name = "" AndAlso NameAuto Then
                    oTable.Name = oTable.Code
                End If
                ' isUpdate is True only when GetByKey found the row, so an unknown key always
                ' produces an Add.
                If isUpdate Then
                    RetCode = oTable.Update
                Else
                    RetCode = oTable.Add
                End If
            Catch ex As Exception
                If Not AlreadyInTransact Then SBOTools.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack, True, 3, False, "Opération annulée")
                Throw
            End Try
            ' Commits only the transaction opened by this call, after Add or Update has run.
            If Not AlreadyInTransact Then
                SBOTools.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit, True, 3, False, "Opération annulée")
            End If

            Return RetCode
        End Function

        ''' <summary>
        ''' Resets every data source: numeric types to 0, everything else to "".
        ''' </summary>
        Public Sub Clear()
            Dim oDataSources As SAPbouiCOM.UserDataSources = MyForm.SBOForm.DataSources.UserDataSources
            For i As Integer = 0 To oDataSources.Count - 1
                ' A data source that rejects its value is skipped so the rest are still cleared.
                Try
                    With oDataSources.Item(i)
                        Select Case .DataType
                            Case SAPbouiCOM.BoDataType.dt_SHORT_NUMBER, SAPbouiCOM.BoDataType.dt_LONG_NUMBER,
                                 SAPbouiCOM.BoDataType.dt_PRICE, SAPbouiCOM.BoDataType.dt_RATE,
                                 SAPbouiCOM.BoDataType.dt_QUANTITY, SAPbouiCOM.BoDataType.dt_PERCENT,
                                 SAPbouiCOM.BoDataType.dt_SUM, SAPbouiCOM.BoDataType.dt_MEASURE
                                .ValueEx = 0
                            Case Else
                                .ValueEx = ""
                        End Select
                    End With

                Catch ex As Exception
                End Try
            Next i

        End Sub
        ''' <summary>
        ''' Loads the smallest non-empty key. Keys are compared as text; the eight-digit zero
        ''' padding from Save keeps that order in line with numeric order for generated Codes.
        ''' </summary>
        Public Sub MoveFirst()
            Dim Fld As String = KeyField
            If Not KeyField = "Code" And Not KeyField = "Name" Then
                Fld = "U_" & KeyField
            End If
            Load(SBOTools.GetSelect("SELECT MIN([" & Fld & "]) FROM [@" & UserTable & "] WHERE ISNULL([" & Fld & "],'')<>''"))
        End Sub
        ''' <summary>
        ''' Loads the largest key below the one currently on the form, and wraps to the last record
        ''' when there is none.
        ''' </summary>
        Public Sub MovePrevious()
            Dim Fld As String = KeyField
            If Not KeyField = "Code" And Not KeyField = "Name" Then
                Fld = "U_" & KeyField
            End If
            Dim PK As String = SBOTools.GetSelect("SELECT MAX([" & Fld & "]) FROM [@" & UserTable & "] WHERE [" & Fld & "]<'" & _
                                    StrClean(MyForm.SBOForm.DataSources.UserDataSources.Item(KeyField).ValueEx, False) & "'")
            If PK <> "" Then
                Load(PK)
            Else
                MoveLast()
            End If
        End Sub
        ''' <summary>
        ''' Loads the smallest key above the current one, and wraps to the first record after the
        ''' last.
        ''' </summary>
        Public Sub MoveNext()
            Dim Fld As String = KeyField
            If Not KeyField = "Code" And Not KeyField = "Name" Then
                Fld = "U_" & KeyField
            End If

            Dim PK As String = SBOTools.GetSelect("SELECT MIN([" & Fld & "]) FROM [@" & UserTable & "] WHERE [" & Fld & "]>'" & _
                                    StrClean(MyForm.SBOForm.DataSources.UserDataSources.Item(KeyField).ValueEx, False) & "'")
            If PK <> "" Then
                Load(PK)
            Else
                MoveFirst()
            End If
        End Sub
        ''' <summary>
        ''' Unlike MoveFirst, this does not filter out empty keys.
        ''' </summary>
        Public Sub MoveLast()
            Dim Fld As String = KeyField
            If Not KeyField = "Code" And Not KeyField = "Name" Then
                Fld = "U_" & KeyField
            End If

            Load(SBOTools.GetSelect("SELECT MAX([" & Fld & "]) FROM [@" & UserTable & "]"))
        End Sub

        ''' <summary>
        ''' Reads one row into the data sources and returns False if any single field failed to
        ''' convert. It throws if the row cannot be found. pKeyVal is a KeyField value, not
        ''' necessarily a Code. When it is empty, the value already in the key data source is used.
        ''' </summary>
        Public Function Load(Optional ByVal pKeyVal As String = "") As Boolean
            Dim form As SAPbouiCOM.Form = MyForm.SBOForm
            Dim oDataSources As SAPbouiCOM.UserDataSources = form.DataSources.UserDataSources
            Dim oTable As SAPbobsCOM.UserTable = SBOcomp.UserTables.Item(UserTable)
            Dim oFields As SAPbobsCOM.Fields = oTable.UserFields.Fields
            Dim RetVal As Boolean = True
            Dim KeyVal As String = pKeyVal
            If KeyVal = "" Then KeyVal = oDataSources.Item(KeyField).ValueEx
            If KeyField <> "Code" Then
                ' A key held in Name or in a user field is translated to the row's Code before
                ' GetByKey is called.
                KeyVal = SBOTools.GetSelect("SELECT Code FROM [@" & UserTable & "] WHERE [" & If(KeyField = "Name", "", "U_") & KeyField & _
                                            "]='" & StrClean(KeyVal, False) & "'")
            End If
            ' An empty or unmatched key from the lookup above makes GetByKey fail, so the message
            ' shows the original pKeyVal.
            If Not oTable.GetByKey(KeyVal) Then
                Throw New Exception("Impossible d'accéder à l'enregistrement " & pKeyVal & " : " & SBOcomp.GetLastErrorDescription)
            End If
            Dim k As String
            Dim v As String
            CheckhtChampsTable()
            ' Freezing keeps the form from repainting once per data source while they are filled.
            form.Freeze(True)

            For i As Integer = 0 To oDataSources.Count - 1
                k = oDataSources.Item(i).UID
                If k = "Code" Then
                    oDataSources.Item(i).ValueEx = oTable.Code
                ElseIf k = "Name" Then
                    oDataSources.Item(i).ValueEx = oTable.Name
                Else
                    k = "U_" & k
                    If htChampsTable.ContainsKey(k) Then
                        v = ""
                        Try
                            v = oFields.Item(k).Value

                            Select Case oDataSources.Item(i).DataType
                                Case SAPbouiCOM.BoDataType.dt_DATE
                                    ' A date field with no value comes back as "00:00:00"; it is
                                    ' shown as an empty date instead of being parsed.
                                    If v = "00:00:00" Then
                                        oDataSources.Item(i).ValueEx = ""
                                    Else
                                        oDataSources.Item(i).ValueEx = SBOTools.Date2Str(CDate(v))
                                    End If
                                Case SAPbouiCOM.BoDataType.dt_LONG_NUMBER, SAPbouiCOM.BoDataType.dt_MEASURE,
                                     SAPbouiCOM.BoDataType.dt_PERCENT, SAPbouiCOM.BoDataType.dt_PRICE,
                                     SAPbouiCOM.BoDataType.dt_QUANTITY, SAPbouiCOM.BoDataType.dt_RATE,
                                     SAPbouiCOM.BoDataType.dt_SHORT_NUMBER, SAPbouiCOM.BoDataType.dt_SUM
                                    ' Str always writes a period as the decimal separator and
                                    ' leaves a leading space for positive numbers, which Trim
                                    ' removes.
                                    v = Trim(Str(xVal(v)))
                                    oDataSources.Item(i).ValueEx = v

                                Case Else
                                    oDataSources.Item(i).ValueEx = v
                            End Select
                        Catch ex As Exception
                            SBOTools.LastErrorString = ex.Message
                            SBOTools.LastErrorSource = ex.StackTrace
                            SBOTools.SetStatusBarMessage(My.Application.Info.ProductName & " : " & FormType & "." &
                                                         k & "='" & v & "' : " &
                                                         ex.Message & ex.StackTrace, 20, True)
                            RetVal = False
                        End Try
                    End If
                End If

            Next
            ' A freshly loaded record is shown unchanged, so the form is put in OK mode.
            If MyForm.SBOForm.Mode <> SAPbouiCOM.BoFormMode.fm_OK_MODE Then
                MyForm.SBOForm.Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE
            End If
            ' The hook runs while the form is still frozen, so derived forms can adjust items
            ' without flicker.
            MyForm.OnAutoManageLoad(RetVal)
            MyForm.SBOForm.Freeze(False)
            ' The key item is locked so a loaded record's key cannot be edited; a failure here is
            ' only logged and does not change the return value.
            Try
                CheckKeyField_ItemName()
                Dim oItem As SAPbouiCOM.Item = form.Items.Item(KeyField_ItemName)
                oItem.Specific.Active = False
                oItem.Enabled = False
                oItem = Nothing
            Catch ex As Exception
                SBOTools.AddLog(My.Application.Info.ProductName & " : " & MyForm.SBOForm.TypeEx & ".AutoManage.Load : " &
                                ex.Message & ex.StackTrace, 2)
            End Try
            Return RetVal
        End Function
        ''' <summary>
        ''' Builds a LIKE search from the current data-source values. One hit is loaded, several
        ''' hits fill the grid of a selection form, and none gives a status-bar message.
        ''' </summary>
        Private Sub oldSearchAndLoad()
            Dim form As SAPbouiCOM.Form = MyForm.SBOForm
            Dim oDataSources As SAPbouiCOM.UserDataSources = form.DataSources.UserDataSources
            Dim oTable As SAPbobsCOM.UserTable = SBOcomp.UserTables.Item(UserTable)
            Dim oFields As SAPbobsCOM.Fields = oTable.UserFields.Fields
            Dim ChampsTable As New Hashtable
            For i As Integer = 0 To oFields.Count - 1
                ChampsTable.Add(oFields.Item(i).Name, oFields.Item(i).Name)
            Next i
            Dim strSql As String
            Dim sSELECT As String = "SELECT Code, "
            Dim sWHERE As String = " FROM [@" & UserTable & "] WHERE 1=1 "
            For i As Integer = 0 To oDataSources.Count - 1
                Dim k As String = oDataSources.Item(i).UID
                Dim x As String = oDataSources.Item(i).ValueEx
                ' Each value is turned into a LIKE pattern before use; empty values add no
                ' condition.
                x = Recherche2SQL(x)
                If k = "Code" Then
                    If Not x = "" Then sWHERE &= " AND Code LIKE '" & x & "'"
                ElseIf k = "Name" Then
                    sSELECT &= "Name, "
                    If Not x = "" Then sWHERE &= " AND Name LIKE '" & x & "'"
                Else
                    k = "U_" & k
                    If ChampsTable.Contains(k) Then
                        sSELECT &= "[" & k & "], "
                        ' For user fields a bare "%" is treated like an empty value and adds no
                        ' filter.
                        If Not x = "%" AndAlso Not x = "" Then sWHERE &= " AND [" & k & "] LIKE '" & x & "'"
                    End If
                End If

            Next
            ' Cuts the trailing ", "; sSELECT always holds at least "SELECT Code, ", so the cut is
            ' never out of range. For example "SELECT Code, Name, " becomes "SELECT Code, Name".
            strSql = sSELECT.Substring(0, sSELECT.Length - 2) & sWHERE
            Dim Rset As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            Rset.DoQuery(strSql)

            Select Case Rset.RecordCount
                Case 1
                    SBOTools.ReleaseComObject(Rset)
                    If KeyField = "Code" Then
                        Load(Rset.Fields.Item("Code").Value)
                    Else
                        Load(Rset.Fields.Item(If(KeyField = "Name", "", "U_") & KeyField).Value)
                    End If
                Case Is > 1
                    SBOTools.ReleaseComObject(Rset)
                    Dim Frm As String = SBOTools.UI.Forms.LoadFromXML("frmSelect.srf", "")
                    With SBOTools.SBOforms.Item(Frm)
                        .Title = "Recherche " & MyForm.SBOForm.Title
                        CType(.Items.Item("ZeGrid").Specific, SAPbouiCOM.Grid).DataTable.ExecuteQuery(strSql)

                    End With

                Case Else
                    SBOTools.SetStatusBarMessage(My.Application.Info.ProductName & " : " & MyForm.SBOForm.Title & " : Aucun enregistrement trouvé.", 5, False)
            End Select

        End Sub
        ''' <summary>
        ''' Makes sure the key item and its formatted search exist, then opens that search by
        ''' clicking the key item's picker.
        ''' </summary>
        Public Sub Search()
            CheckKeyField_ItemName()
            CheckSearchQuery()
            CType(MyForm.SBOForm.Items.Item(KeyField_ItemName).Specific, SAPbouiCOM.EditText).ClickPicker()

        End Sub

        ''' <summary>
        ''' Creates, or recreates when pForceRebuild is True, a stored query named "Search " plus
        ''' FormType and attaches it as a formatted search to the key item. An existing query is
        ''' left untouched unless a rebuild is forced.
        ''' </summary>
        Public Sub CheckSearchQuery(Optional ByVal pForceRebuild As Boolean = False)
            Dim QueryName As String = StrClean("Search " & FormType, False)
            If pForceRebuild OrElse SBOTools.GetSelect("SELECT 1 FROM OUQR WHERE QName='" & QueryName & "'") <> "1" Then
                CheckhtChampsTable()
                Dim ItemID As String

                Dim ColID As String

                Dim ItemTest As String

                ' The key column comes first in the result, and the loop below does not add it a
                ' second time.
                Dim sSELECT As String = "SELECT " & If(KeyField = "Code" OrElse KeyField = "Name", "", "U_") & KeyField
                Dim sWHERE As String = " FROM [@" & UserTable & "] WHERE 1=1"
                Dim ud As SAPbouiCOM.UserDataSource
                For i As Integer = 0 To MyForm.SBOForm.Items.Count - 1
                    With MyForm.SBOForm.Items.Item(i)
                        Dim Ityp As SAPbouiCOM.BoFormItemTypes = .Type
                        ItemID = ""
                        Try
                            Select Case Ityp
                                Case SAPbouiCOM.BoFormItemTypes.it_EDIT
                                    ' Items without a data binding throw on DataBind, leave ItemID
                                    ' empty and are skipped.
                                    ItemID = DirectCast(.Specific, SAPbouiCOM.EditText).DataBind.Alias
                                Case SAPbouiCOM.BoFormItemTypes.it_COMBO_BOX
                                    ItemID = DirectCast(.Specific, SAPbouiCOM.ComboBox).DataBind.Alias
                            End Select
                        Catch ex As Exception
                        End Try
                        If ItemID = "Code" OrElse ItemID = "Name" Then
                            ColID = ItemID
                        Else
                            ColID = "U_" & ItemID
                        End If
                        If ItemID <> "" Then
                            If ItemID = "Code" OrElse ItemID = "Name" OrElse
                                     htChampsTable.ContainsKey(ColID) Then
                                ' Items bound to Code, Name or an existing user field become both
                                ' a result column and a filter.
                                If Not ItemID = KeyField Then
                                    sSELECT &= ", " & ColID
                                End If
                                ' Reads the user data source whose UID equals the bound alias to
                                ' pick a numeric or text filter.
                                ud = MyForm.SBOForm.DataSources.UserDataSources.Item(ItemID)
                                Select Case ud.DataType
                                    Case SAPbouiCOM.BoDataType.dt_SHORT_NUMBER, SAPbouiCOM.BoDataType.dt_LONG_NUMBER,
                                     SAPbouiCOM.BoDataType.dt_PERCENT, SAPbouiCOM.BoDataType.dt_PRICE,
                                     SAPbouiCOM.BoDataType.dt_QUANTITY, SAPbouiCOM.BoDataType.dt_RATE,
                                     SAPbouiCOM.BoDataType.dt_SUM, SAPbouiCOM.BoDataType.dt_MEASURE
                                        ' The $[$item...] placeholders refer to each form item by
                                        ' UniqueID. A numeric item equal to 0 leaves its column
                                        ' unfiltered. Otherwise the column must contain the item's
                                        ' value, with any '*' removed.
                                        ItemTest = "$[$" & .UniqueID & ".0.NUMBER]"
                                        sWHERE &= " AND ((" & ItemTest & "=0) OR ([" & ColID & "] LIKE '%'+REPLACE(" & ItemTest & ", '*','')+'%'))"
                                    Case Else
                                        ' Same rule for text items: an empty item adds no
                                        ' restriction, so an empty form lists every row.
                                        ItemTest = "$[$" & .UniqueID & ".0.0]"
                                        sWHERE &= " AND ((ISNULL(" & ItemTest & ",'')='') OR ([" & ColID & "] LIKE '%'+REPLACE(" & ItemTest & ", '*','')+'%'))"
                                End Select
                            End If
                        End If
                    End With
                Next
                Dim strSql As String = sSELECT & sWHERE

                AddLog(My.Application.Info.ProductName & " : (re)Build " & QueryName & " = " & strSql, 5)
                ' Registers the SQL under QueryName for FormType on the key item.
                SBOTools.CheckFormatedSearch("IXVINOR_SBOTools", QueryName, strSql, FormType, KeyField_ItemName, "-1", Nothing, pForceRebuild)
            End If
        End Sub

        ''' <summary>
        ''' Scans the form's items once, in order, for the first edit or combo box bound to KeyField
        ''' and caches its UniqueID. Throws if no such item exists.
        ''' </summary>
        Public Sub CheckKeyField_ItemName()
            If KeyField_ItemName = "" Then
                With MyForm.SBOForm.Items
                    Dim i As Integer = 0
                    Dim Found As Boolean = False
                    Dim oItem As SAPbouiCOM.Item = Nothing
                    ' Stops at the first match, so oItem still points to the matching item after
                    ' the loop.
                    Do While i <= .Count - 1 AndAlso Not Found
                        oItem = .Item(i)
                        ' Items with no data binding throw here, as in CheckSearchQuery, and are
                        ' skipped.
                        Try
                            Select Case oItem.Type
                                Case SAPbouiCOM.BoFormItemTypes.it_EDIT
                                    Found = DirectCast(oItem.Specific, SAPbouiCOM.EditText).DataBind.Alias = KeyField
                                Case SAPbouiCOM.BoFormItemTypes.it_COMBO_BOX
                                    Found = DirectCast(oItem.Specific, SAPbouiCOM.ComboBox).DataBind.Alias = KeyField
                            End Select
                        Catch ex As Exception
                        End Try
                        i += 1
                    Loop
                    If Found Then
                        KeyField_ItemName = oItem.UniqueID
                    Else
                        Throw New Exception("Impossible de trouver un item associé à la datasource " & KeyField)
                    End If
                End With
            End If
        End Sub
        ''' <summary>
        ''' Turns on or off, together, the four form menus given by ID.
        ''' </summary>
        Public Sub EnableBrowseMenus(Optional ByVal pEnable As Boolean = True)
            MyForm.SBOForm.EnableMenu("1290", pEnable)
            MyForm.SBOForm.EnableMenu("1289", pEnable)
            MyForm.SBOForm.EnableMenu("1288", pEnable)
            MyForm.SBOForm.EnableMenu("1291", pEnable)
        End Sub

    End Class
#End Region

    ''' <summary>
    ''' Handlers each derived form must supply; events are handed to them as Object, and ByRef flags
    ''' let them stop an event.
    ''' </summary>
    Public MustOverride Sub ItemEvent(ByRef pEvent As Object, ByRef pBubbleEvent As Boolean)
    Public MustOverride Sub FormDataEvent(ByRef BusinessObjectInfo As Object, ByRef BubbleEvent As Boolean)
    Public MustOverride Sub MenuEvent(ByRef pVal As Object, ByRef BubbleEvent As Boolean)
    Public MustOverride Sub PickerEvent(ByVal pItemUID As String, ByVal pColUID As String, ByVal pRowUID As String)
    Public MustOverride Function Load(Optional ByVal pFormUID As String = "") As String

    ''' <summary>
    ''' Only takes the form out of the shared registry; the form on screen is not closed.
    ''' </summary>
    Public Sub Remove()
        SBOTools.UI.Forms.htForms.Remove(FormUID)
    End Sub
    ''' <summary>
    ''' Closes the screen form and then unregisters it. If Close throws, Remove is skipped and the
    ''' exception is only logged.
    ''' </summary>
    Public Sub Close()
        Try
            SBOForm.Close()
            Remove()
        Catch ex As Exception
            SBOTools.AddLog(My.Application.Info.ProductName & " : Une exception non critique s'est produite lors du SBOForm.Close de la form " & _
                            FormUID & " : " & ex.Message & ex.StackTrace, 1)
        End Try
    End Sub
    ''' <summary>
    ''' Empty by default, so derived forms override it only when they handle right clicks.
    ''' </summary>
    Public Overridable Sub RightClickEvent(ByRef eventInfo As Object, ByRef BubbleEvent As Boolean)
    End Sub

    ''' <summary>
    ''' Called by clsAutoManage.Load after every load with its success flag; the default does
    ''' nothing.
    ''' </summary>
    Public Overridable Sub OnAutoManageLoad(ByVal pLoadOk As Boolean)

    End Sub

End Class

' Helpers for an SAP Business One add-on that read field metadata and get or set values on open
' forms. The metadata lookups normalize a table name and a field alias, query the CUFD user-field
' table through a DI API recordset, and release that recordset before returning. The form helpers
' go through the shared SBOforms collection, find the form by UID and then the item or user data
' source. They catch errors, show the message on the status bar and return an empty value or
' False. GetValItem picks a typed getter from the item's type, while WaitForm polls FormTypeExists
' or the active form until a timeout.
Imports LorriNo.SBOTools
Imports System.Threading
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic
Imports IXVINOR_ClassLib
Imports System.Xml

Partial Public Class SBOTools

#Region "GetUDFDescription - Retourne la description d'une UDF de n'importe quel objet SAP"
    ''' <summary>
    ''' Returns the CUFD description for the field, or Nothing when no row matches. The table and
    ''' the alias are both compared in upper case, so callers may pass any case.
    ''' </summary>
    Public Shared Function GetUDFDescription(ByVal pTable As String, ByVal pNomUDF As String) As String
        Dim oRst As SAPbobsCOM.Recordset
        Dim mNomTable As String
        Dim mNomUDF As String
        mNomTable = pTable.ToUpper
        ' CUFD lists fields of user tables under the table name with a leading "@". Only names
        ' starting with IXVINOR or OPT1 get it added here, so any other user table must be passed
        ' with the "@" already in place.
        If mNomTable.StartsWith("IXVINOR") Or mNomTable.StartsWith("OPT1") Then
            mNomTable = "@" + mNomTable
        End If
        ' CUFD stores aliases without the U_ prefix, so "u_Color " becomes "COLOR" after trimming,
        ' upper-casing and stripping.
        mNomUDF = pNomUDF.ToUpper.Trim
        If mNomUDF.StartsWith("U_") Then
            mNomUDF = mNomUDF.Substring(2)
        End If
        oRst = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        oRst.DoQuery("SELECT ""Descr"" FROM CUFD WHERE UPPER(""TableID"")=UPPER('" + Objets.StrClean(mNomTable, False) + "') AND UPPER(""AliasID"")=UPPER('" + Objets.StrClean(mNomUDF, False) + "') ")
        If oRst.EoF Then
            GetUDFDescription = Nothing
        Else
            ' Only the first matching row is read; the recordset is released on both branches.
            GetUDFDescription = oRst.Fields.Item(0).Value
        End If
        SBOTools.ReleaseComObject(oRst)
    End Function
#End Region
#Region "GetUDFSize - Retourne la taille d'une UDF"
    ''' <summary>
    ''' Returns the SizeID of the field from CUFD, or -1 when no row matches, so callers can tell a
    ''' missing field from a real size.
    ''' </summary>
    Public Shared Function GetUDFSize(ByVal pTable As String, ByVal pNomUDF As String) As Integer
        Dim oRst As SAPbobsCOM.Recordset
        Dim mNomTable As String
        Dim mNomUDF As String
        mNomTable = pTable.ToUpper
        ' Unlike GetUDFDescription, only IXVINOR names get the "@" prefix here, so an OPT1 table
        ' must be passed as "@OPT1...".
        If mNomTable.StartsWith("IXVINOR") Then
            mNomTable = "@" + mNomTable
        End If
        mNomUDF = pNomUDF.ToUpper.Trim
        If mNomUDF.StartsWith("U_") Then
            mNomUDF = mNomUDF.Substring(2)
        End If
        oRst = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        oRst.DoQuery("SELECT ""SizeID"" FROM ""CUFD"" WHERE UPPER(""TableID"")=UPPER('" + Objets.StrClean(mNomTable, False) + "') AND UPPER(""AliasID"")=UPPER('" + Objets.StrClean(mNomUDF, False) + "')")
        If oRst.EoF Then
            GetUDFSize = -1
        Else
            GetUDFSize = oRst.Fields.Item(0).Value
        End If
        SBOTools.ReleaseComObject(oRst)
    End Function
#End Region
#Region "GetFieldID - Retourne l'identifiant d'un champ"
    ''' <summary>
    ''' Returns CUFD's FieldID for the field, or -1 when not found. It normalizes the table and
    ''' alias the same way as GetUDFSize, so only IXVINOR names get the "@" added.
    ''' </summary>
    Public Shared Function GetFieldID(ByVal pTable As String, ByVal pNomUDF As String) As Integer
        Dim oRst As SAPbobsCOM.Recordset
        Dim mNomTable As String
        Dim mNomUDF As String
        mNomTable = pTable.ToUpper
        If mNomTable.StartsWith("IXVINOR") Then
            mNomTable = "@" + mNomTable
        End If
        mNomUDF = pNomUDF.ToUpper.Trim
        If mNomUDF.StartsWith("U_") Then
            mNomUDF = mNomUDF.Substring(2)
        End If
        oRst = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        oRst.DoQuery("SELECT ""FieldID"" FROM ""CUFD"" WHERE UPPER(""TableID"")=UPPER('" + Objets.StrClean(mNomTable, False) + "') AND UPPER(""AliasID"")=UPPER('" + Objets.StrClean(mNomUDF, False) + "')")
        If oRst.EoF Then
            GetFieldID = -1
        Else
            GetFieldID = oRst.Fields.Item(0).Value
        End If
        SBOTools.ReleaseComObject(oRst)
    End Function
#End Region
#Region "Vérifie si une fenêtre existe déjà"
    ''' <summary>
    ''' Scans SBOforms by index and stops on the first match or on the last form. The final
    ''' comparison then decides the result, so a form found only in the last slot is still reported.
    ''' </summary>
    Public Shared Function FormExists(ByVal pFormUID As String) As Boolean
        Dim itm As Integer
        itm = 0
        While itm < SBOforms.Count - 1 And SBOforms.Item(itm).UniqueID <> pFormUID
            itm = itm + 1
        End While
        FormExists = SBOforms.Item(itm).UniqueID = pFormUID
    End Function
    ''' <summary>
    ''' Same scan as FormExists but on TypeEx, so it reports whether any open form of that type
    ''' exists, whatever its UID.
    ''' </summary>
    Public Shared Function FormTypeExists(ByVal pFormType As String) As Boolean
        Dim itm As Integer
        itm = 0
        While itm < SBOforms.Count - 1 And SBOforms.Item(itm).TypeEx <> pFormType
            itm = itm + 1
        End While
        FormTypeExists = SBOforms.Item(itm).TypeEx = pFormType
    End Function
    ''' <summary>
    ''' Counts the open forms of the given type and passes that count to GetFormByTypeAndCount. With
    ''' three forms of type "139" open, mCount is 3 and the third instance is returned.
    ''' </summary>
    Public Shared Function GetLastFormByType(ByVal pFormType As String) As SAPbouiCOM.Form
        Dim itm As Integer
        Dim mCount As Integer
        itm = 0
        mCount = 0
        While itm < SBOforms.Count
            If SBOforms.Item(itm).TypeEx = pFormType Then
                mCount = mCount + 1
            End If
            itm = itm + 1
        End While
        GetLastFormByType = SBOforms.GetFormByTypeAndCount(pFormType, mCount)
    End Function
    ''' <summary>
    ''' Busy-waits until a form of the type is open (or is the active form when pActive is set), or
    ''' until pTimeOut seconds have passed. It returns True as soon as one is found.
    ''' </summary>
    Public Shared Function WaitForm(ByVal pFormType As String, Optional ByVal pActive As Boolean = False, Optional ByVal pTimeOut As Integer = 5)
        Dim mFound As Boolean
        Dim mDateBegin As DateTime
        Dim mDateTimeOut As DateTime
        Dim mStr As String
        mDateBegin = Date.Now
        mDateTimeOut = mDateBegin.AddSeconds(pTimeOut)
        ' DoEvents on each pass lets the UI process events, so the awaited form can open while
        ' this loop runs on the UI thread.
        While Date.Now <= mDateTimeOut
            System.Windows.Forms.Application.DoEvents()
            If pActive Then
                ' AndAlso keeps TypeEx from being read when no form is active.
                mFound = Not SboActiveForm Is Nothing AndAlso SboActiveForm.TypeEx = pFormType
            Else
                mFound = FormTypeExists(pFormType)
            End If
            If mFound Then Return True
        End While
        ' Reached only after the deadline; the timeout is logged as an error and False is
        ' returned.
        mStr = "L'attente d'une fenêtre "
        If pActive Then
            mStr = mStr & "active "
        End If
        mStr = mStr + "de type " + pFormType + " a expiré. (TimeOut=" + pTimeOut.ToString + " secondes)"
        AddLog(mStr, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        Return False
    End Function

    ''' <summary>
    ''' Reports whether the form has a DB data source on the given table. The comparison is trimmed
    ''' and case-insensitive, and a form with no DB data sources returns False at once.
    ''' </summary>
    Public Shared Function DBSourceExists(ByVal pFormUID As String, ByVal pDBDatasource As String) As Boolean
        Dim z As Integer
        If SBOforms.Item(pFormUID).DataSources.DBDataSources.Count = 0 Then
            Return False
        Else
            z = 0

            ' The scan stops one short of the end so that the final comparison below always reads
            ' a valid index.
            While z < SBOforms.Item(pFormUID).DataSources.DBDataSources.Count - 1 And SBOforms.Item(pFormUID).DataSources.DBDataSources.Item(z).TableName.ToUpper.Trim <> pDBDatasource.ToUpper.Trim
                z = z + 1
            End While
            Return SBOforms.Item(pFormUID).DataSources.DBDataSources.Item(z).TableName.ToUpper.Trim = pDBDatasource.ToUpper.Trim
        End If
    End Function
#End Region

    ''' <summary>
    ''' Finds a column index in a recordset by name. "OCRD.CardCode" splits at the first dot into
    ''' table "OCRD" and field "CARDCODE" and must match the field's LinkedTable. A name with no dot
    ''' matches on field name alone.
    ''' </summary>
    Public Shared Function GetFieldIndex(ByVal pName As String, ByVal pTb As SAPbobsCOM.Recordset) As Integer
        Dim mTable As String
        Dim mName As String
        Dim i As Integer
        ' IndexOf > 0 means a name that starts with a dot keeps the dot in the field name and gets
        ' no table.
        If pName.IndexOf(".") > 0 Then
            mTable = pName.Substring(0, pName.IndexOf(".")).ToUpper
            mName = pName.Substring(pName.IndexOf(".") + 1).ToUpper
        Else
            mTable = ""
            mName = pName.ToUpper
        End If
        i = 0

        ' Advances until a field matches both the table (or no table was given) and the name,
        ' stopping at the last field.
        While i < pTb.Fields.Count - 1 And Not ((pTb.Fields.Item(i).LinkedTable.ToUpper = mTable Or mTable = "") And pTb.Fields.Item(i).Name.ToUpper = mName)
            i = i + 1
        End While

        ' The loop can end on the last field without a match, so the test is repeated and -1 is
        ' returned when it fails.
        If (pTb.Fields.Item(i).LinkedTable.ToUpper = mTable Or mTable = "") And pTb.Fields.Item(i).Name.ToUpper = mName Then
            Return i
        Else
            Return -1
        End If

    End Function


    ''' <summary>
    ''' Returns the item's value as a string by dispatching on its UI type. Item types not listed
    ''' return "", and any error is shown on the status bar and also yields "".
    ''' </summary>
    Public Shared Function GetValItem(ByVal pFormUID As String, ByVal pItemUID As String) As String
        Dim oItem As SAPbouiCOM.Item = Nothing
        Try
            oItem = SBOforms.Item(pFormUID).Items.Item(pItemUID)
            Select Case oItem.Type
                Case SAPbouiCOM.BoFormItemTypes.it_STATIC
                    GetValItem = GetValStaticText(pFormUID, pItemUID)
                Case SAPbouiCOM.BoFormItemTypes.it_EDIT
                    GetValItem = GetValEditText(pFormUID, pItemUID)
                Case SAPbouiCOM.BoFormItemTypes.it_BUTTON
                    GetValItem = GetValButton(pFormUID, pItemUID)
                Case SAPbouiCOM.BoFormItemTypes.it_CHECK_BOX
                    ' GetValCheckBox returns a Boolean, which is converted to its string form
                    ' ("True" or "False") here.
                    GetValItem = GetValCheckBox(pFormUID, pItemUID)
                Case SAPbouiCOM.BoFormItemTypes.it_COMBO_BOX
                    GetValItem = GetValComboBox(pFormUID, pItemUID)
                Case SAPbouiCOM.BoFormItemTypes.it_OPTION_BUTTON
                    GetValItem = GetValOption(pFormUID, pItemUID)
                Case Else
                    GetValItem = ""
            End Select
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            GetValItem = ""
        End Try
    End Function

    Public Shared Function GetValEditText(ByVal pFormUID As String, ByVal pItemUID As String) As String
        Try
            Dim oItem As SAPbouiCOM.EditText
            ' Specific returns the typed control; if the item is not an edit text, the assignment
            ' fails and the Catch returns "".
            oItem = SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific
            GetValEditText = oItem.Value.ToString
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            GetValEditText = ""
        End Try
    End Function

    ''' <summary>
    ''' Static text has no value, so its caption is the result.
    ''' </summary>
    Public Shared Function GetValStaticText(ByVal pFormUID As String, ByVal pItemUID As String) As String
        Try
            Dim oItem As SAPbouiCOM.StaticText
            oItem = SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific
            GetValStaticText = oItem.Caption.ToString
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            GetValStaticText = ""
        End Try
    End Function

    ''' <summary>
    ''' For buttons the caption is returned, as with static text.
    ''' </summary>
    Public Shared Function GetValButton(ByVal pFormUID As String, ByVal pItemUID As String) As String
        Try
            Dim oItem As SAPbouiCOM.Button
            oItem = SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific
            GetValButton = oItem.Caption.ToString
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            GetValButton = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the value (not the description) of the selected entry, or "" when nothing is
    ''' selected.
    ''' </summary>
    Public Shared Function GetValComboBox(ByVal pFormUID As String, ByVal pItemUID As String) As String
        Try
            Dim oItem As SAPbouiCOM.ComboBox
            oItem = SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific
            If (oItem.Selected Is Nothing) Then
                Return ""
            Else
                GetValComboBox = oItem.Selected.Value
            End If
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            GetValComboBox = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the checked state; an error is reported and gives False, so a missing item reads the
    ''' same as an unchecked one.
    ''' </summary>
    Public Shared Function GetValCheckBox(ByVal pFormUID As String, ByVal pItemUID As String) As Boolean
        Try
            Dim oItem As SAPbouiCOM.CheckBox
            oItem = SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific

            GetValCheckBox = oItem.Checked
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            GetValCheckBox = False
        End Try
    End Function

    ''' <summary>
    ''' Reads the user data source bound to the option button rather than the button itself. Buttons
    ''' of one group bound to the same alias therefore all return the group's current value.
    ''' </summary>
    Public Shared Function GetValOption(ByVal pFormUID As String, ByVal pItemUID As String) As String
        Try
            Dim oItem As SAPbouiCOM.OptionBtn
            oItem = SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific
            GetValOption = SBOforms.Item(pFormUID).DataSources.UserDataSources.Item(oItem.DataBind.Alias).Value.ToString
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            GetValOption = ""
        End Try
    End Function

    ''' <summary>
    ''' Reads a user data source directly by alias. On failure it records the error in LastErrorNum,
    ''' LastErrorString and LastErrorSource before returning "", and it shows the message only when
    ''' pShowError is set.
    ''' </summary>
    Public Shared Function GetValDataSource(ByVal pFormUID As String, ByVal pBindAlias As String, Optional ByVal pShowError As Boolean = True) As String
        Try
            GetValDataSource = SBOforms.Item(pFormUID).DataSources.UserDataSources.Item(pBindAlias).Value.ToString
        Catch ex As Exception
            LastErrorNum = -1
            LastErrorString = ex.Message
            LastErrorSource = "SBOTools.GetValDataSource(" & pFormUID & "," & pBindAlias & ")"
            If pShowError Then
                StatusBarSetText(LastErrorSource & " : " & LastErrorString)
            End If
            GetValDataSource = ""
        End Try
    End Function

    ''' <summary>
    ''' Sets an edit text's value, either directly or on a new thread through
    ''' clsAsynchronous.SetVal. In the async case the call returns as soon as the thread starts, so
    ''' the Catch covers only the thread setup, not the write.
    ''' </summary>
    Public Shared Sub SetValEditText(ByVal pFormUID As String, ByVal pItemUID As String, ByVal pStr As String, Optional ByVal UseAsyncMethod As Boolean = False)
        Try
            If UseAsyncMethod Then
                Dim newThread As New clsAsynchronous
                newThread.FormUID = pFormUID
                newThread.ItemUID = pItemUID
                newThread.Val = pStr
                Dim oThread = New Thread(New ThreadStart(AddressOf newThread.SetVal))
                oThread.Start()
            Else
                CType(SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific, SAPbouiCOM.EditText).Value = pStr
            End If

        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Matrix-cell overload: writes pStr into the EditText of cell (pColUID, pRowUID). The async
    ''' path also passes AsyncDelay on to the worker object as DelayBeforeSet.
    ''' </summary>
    Public Shared Sub SetValEditText(ByVal pFormUID As String, ByVal pItemUID As String, ByVal pColUID As String, ByVal pRowUID As Integer, ByVal pStr As String, Optional ByVal UseAsyncMethod As Boolean = False, Optional ByVal AsyncDelay As Long = 0)
        Try
            If UseAsyncMethod Then
                Dim newThread As New clsAsynchronous
                newThread.FormUID = pFormUID
                newThread.ItemUID = pItemUID
                newThread.ColUID = pColUID
                newThread.RowUID = pRowUID
                newThread.Val = pStr
                newThread.DelayBeforeSet = AsyncDelay
                Dim oThread = New Thread(New ThreadStart(AddressOf newThread.SetVal))
                oThread.Start()
            Else
                ' Goes from the matrix item to its column, the cell at the row and the cell's
                ' EditText, then assigns the value.
                CType(CType(SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific, SAPbouiCOM.Matrix).Columns.Item(pColUID).Cells.Item(pRowUID).Specific, SAPbouiCOM.EditText).Value = pStr
            End If
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the checkbox state through the control itself; errors are only shown on the status bar.
    ''' </summary>
    Public Shared Sub SetValCheckBox(ByVal pFormUID As String, ByVal pItemUID As String, ByVal pVal As Boolean)
        Try
            Dim oItem As SAPbouiCOM.CheckBox
            oItem = CType(SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific, SAPbouiCOM.CheckBox)
            oItem.Checked = pVal
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        End Try
    End Sub

    ''' <summary>
    ''' The button is selected only when pVal equals its ValOn value; any other string sets Selected
    ''' to False.
    ''' </summary>
    Public Shared Sub SetValOption(ByVal pFormUID As String, ByVal pItemUID As String, ByVal pVal As String)
        Try
            Dim oItem As SAPbouiCOM.OptionBtn
            oItem = CType(SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific, SAPbouiCOM.OptionBtn)
            oItem.Selected = (pVal = oItem.ValOn)
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Boolean overload: sets Selected directly without comparing against ValOn.
    ''' </summary>
    Public Shared Sub SetValOption(ByVal pFormUID As String, ByVal pItemUID As String, ByVal pVal As Boolean)
        Try
            Dim oItem As SAPbouiCOM.OptionBtn
            oItem = CType(SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific, SAPbouiCOM.OptionBtn)
            oItem.Selected = pVal
        Catch ex As Exception
            StatusBarSetText(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a value into a user data source, choosing the conversion from the data source's
    ''' declared type. Errors are recorded in the LastError fields like GetValDataSource, and the
    ''' message includes pValue.ToString.
    ''' </summary>
    Public Shared Sub SetValDataSource(ByVal pFormUID As String, ByVal pBindAlias As String, ByVal pValue As Object, Optional ByVal pShowError As Boolean = True)
        Dim oSboBob As SAPbobsCOM.SBObob
        Dim rs As SAPbobsCOM.Recordset
        Try
            ' Short and long numbers, dates and text are written as strings through ValueEx. Every
            ' other type goes through the DI API price formatting below.
            Select Case SBOforms.Item(pFormUID).DataSources.UserDataSources.Item(pBindAlias).DataType
                Case SAPbouiCOM.BoDataType.dt_SHORT_NUMBER, SAPbouiCOM.BoDataType.dt_LONG_NUMBER, SAPbouiCOM.BoDataType.dt_DATE, SAPbouiCOM.BoDataType.dt_SHORT_TEXT, SAPbouiCOM.BoDataType.dt_LONG_TEXT
                    SBOforms.Item(pFormUID).DataSources.UserDataSources.Item(pBindAlias).ValueEx = CStr(pValue)
                Case Else
                    ' The SBObob bridge formats the value with price precision, so CDbl(pValue)
                    ' must succeed or the Catch records the error.
                    oSboBob = CType(SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge), SAPbobsCOM.SBObob)
                    rs = CType(SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset), SAPbobsCOM.Recordset)
                    SBOTools.ReleaseComObject(rs)
                    ' Format_MoneyToString returns a recordset whose first field holds the
                    ' formatted string written below.
                    rs = oSboBob.Format_MoneyToString(CDbl(pValue), SAPbobsCOM.BoMoneyPrecisionTypes.mpt_Price)
                    SBOforms.Item(pFormUID).DataSources.UserDataSources.Item(pBindAlias).ValueEx = rs.Fields.Item(0).Value.ToString
                    SBOTools.ReleaseComObject(oSboBob)
                    SBOTools.ReleaseComObject(rs)
            End Select
        Catch ex As Exception
            LastErrorNum = -1
            LastErrorString = ex.Message
            LastErrorSource = "SBOTools.SetValDataSource(" & pFormUID & "," & pBindAlias & "," & pValue.ToString & ")"
            If pShowError Then
                StatusBarSetText(LastErrorSource & " : " & LastErrorString)
            End If
        End Try
    End Sub

End Class

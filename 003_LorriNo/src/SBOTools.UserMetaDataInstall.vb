' Compares the user tables, user fields and user keys described in the dataset ds with what the
' connected company database already has, and creates whatever is missing through the SAPbobsCOM
' metadata objects. SearchWhatToDo fills ColTablesToCreate, ColFieldsToCreate and
' ColIndexsToCreate. GetUserConfirmation shows those collections in a dialog. DoWhatToDo works
' through them in table, field, key order and updates the optional progress displays, and
' WaitForB1Notif then waits until the client has reloaded its metadata. DoCheckInstall chains
' these steps, so ds must be loaded before any of them runs, and the three collections carry state
' from one call to the next.
Imports System.Data.SqlClient

Imports IXVINOR_ClassLib
Imports IXVINOR_ClassLib.File

Partial Public Class SBOTools

    Partial Public Class DI

        Partial Public Class UserMetaDataDefinitionsManager

            ''' <summary>
            ''' Returns True when at least one table, field or key is queued for creation. Entries
            ''' are added to the shared collections and never removed here, so running it twice on
            ''' the same instance adds them again.
            ''' </summary>
            Public Function SearchWhatToDo() As Boolean
                If ds Is Nothing Then
                    Throw New Exception("UserMetaDataDefinitionsManager.SearchWhatToDo can't be called before UserMetaDataDefinitionsManager.LoadDefs !")
                End If

                Dim dtOutp As DataTable
                Dim CurTable As String
                Dim CurField As String
                Dim CurKey As String
                Dim i As Integer, j As Integer
                Dim LastTable As String = ""
                Dim rs As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                Dim FieldList As String = ""

                dtOutp = ds.Tables("OUTB")
                For i = 0 To dtOutp.Rows.Count - 1
                    CurTable = dtOutp.Rows(i)("TableName")
                    If GetSelect("SELECT 1 FROM OUTB WHERE ""TableName""='" & StrClean(CurTable.ToUpper, False) & "'") = "" Then
                        ColTablesToCreate.Add(CurTable, CurTable)
                    End If
                Next

                dtOutp = ds.Tables("CUFD")
                dtOutp.DefaultView.Sort = "TableID, AliasID"
                For i = 0 To dtOutp.Rows.Count - 1
                    CurTable = dtOutp.Rows(i)("TableID")
                    CurField = dtOutp.Rows(i)("AliasID")

                    ' CUFD table IDs carry the @ prefix while OUTB names do not, so "@MYTAB" is
                    ' reduced to "MYTAB" before the lookup. Every field of a table that is about
                    ' to be created is queued without querying the database.
                    If ColTablesToCreate.Contains(CurTable.Replace("@", "")) Then
                        ColFieldsToCreate.Add(CurTable & "." & CurField)
                    Else
                        ' The column list is fetched again only when the table differs from the
                        ' previous row, so consecutive rows for the same table reuse FieldList.
                        If CurTable <> LastTable Then
                            ' The query returns no rows and is used only for its column structure.
                            rs.DoQuery("SELECT * FROM """ & CurTable.ToUpper.Replace("""", """""") & """ WHERE 1=2")
                            Try
                                FieldList = rs.GetAsXML().Replace("/>", ">")
                            Catch ex As Exception
                                FieldList = ""
                                For j = 0 To rs.Fields.Count - 1
                                    FieldList &= "<" & rs.Fields.Item(j).Name & ">"
                                Next
                            End Try
                            LastTable = CurTable
                        End If

                        ' AliasID is stored without the U_ prefix, so alias "Color" is searched
                        ' for as "<U_Color>".
                        If FieldList.Contains("<U_" & CurField & ">") = False Then
                            ColFieldsToCreate.Add(CurTable & "." & CurField)
                        End If
                    End If

                Next

                dtOutp = ds.Tables("OUKD")
                For i = 0 To dtOutp.Rows.Count - 1
                    CurTable = dtOutp.Rows(i)("TableName")
                    CurKey = dtOutp.Rows(i)("KeyName")

                    ' A key counts as missing when OUKD has no row with both this upper-cased
                    ' table name and this key name.
                    If GetSelect("SELECT 1 FROM OUKD WHERE ""TableName""='" & StrClean(CurTable.ToUpper, False) & "' AND ""KeyName""='" & StrClean(CurKey, False) & "'") = "" Then
                        ColIndexsToCreate.Add(CurTable & "." & CurKey)
                    End If

                Next

                SBOTools.ReleaseComObject(rs)

                ' The return value tells DoCheckInstall whether there is anything to confirm and
                ' apply.
                Return (ColTablesToCreate.Count > 0 OrElse ColFieldsToCreate.Count > 0 OrElse ColIndexsToCreate.Count > 0)
            End Function

            ''' <summary>
            ''' Returns True only when the dialog result is Ok. With pExitAddOnIfNot set, any other
            ''' result closes the application after a message.
            ''' </summary>
            Public Function GetUserConfirmation(Optional pExitAddOnIfNot As Boolean = False) As Boolean
                Dim curform As New frmConfirmeMetaData
                Dim li As ListViewItem
                Dim o As String
                For Each o In ColTablesToCreate
                    li = curform.lvElts.Items.Add("Table")
                    li.SubItems.Add(o)
                Next
                For Each o In ColIndexsToCreate
                    ' Keys and fields that belong to a table already listed are left out, so the
                    ' dialog shows only the table. The part before the first dot, minus @, is
                    ' matched against the table collection: "@MYTAB.Color" is checked as "MYTAB".
                    If Not ColTablesToCreate.Contains(o.Substring(0, o.IndexOf(".")).Replace("@", "")) Then
                        li = curform.lvElts.Items.Add("Index")
                        li.SubItems.Add(o)
                    End If
                Next
                For Each o In ColFieldsToCreate
                    If Not ColTablesToCreate.Contains(o.Substring(0, o.IndexOf(".")).Replace("@", "")) Then
                        li = curform.lvElts.Items.Add("Champs")
                        li.SubItems.Add(o)
                    End If
                Next

                curform.ShowDialog()

                If pExitAddOnIfNot AndAlso curform.Result <> MsgBoxResult.Ok Then
                    MsgBox("Impossible de continuer si la structure de la base n'est pas modifiée." & vbCrLf & "L'add-on va se terminer.", MsgBoxStyle.Information)
                    Application.Exit()
                End If

                Return (curform.Result = MsgBoxResult.Ok)
            End Function

            ''' <summary>
            ''' Creates every queued item and throws on the first one the DI API rejects. Tables go
            ''' first so that fields and keys queued for new tables have a table to attach to. The
            ''' progress maximum is the total item count: 2 tables, 5 fields and 1 key give 8 steps.
            ''' </summary>
            Public Sub DoWhatToDo(Optional ByVal pUseB1ProgressBar As Boolean = True, Optional ByVal pUseB1StatusBar As Boolean = True, Optional ByVal pWinFormProgressBar As ProgressBar = Nothing, Optional ByVal pWinFormLabel As Label = Nothing)
                Dim CurDesc As DataRow
                Dim CurLines() As DataRow
                Dim dtOutp As DataTable
                Dim dtChild As DataTable
                Dim CurField As String
                Dim CurKey As String
                Dim B1Connected As Boolean = Not SBOapp Is Nothing
                Dim b1ProgressBar As Boolean = B1Connected AndAlso pUseB1ProgressBar, b1StatusBar As Boolean = B1Connected AndAlso pUseB1StatusBar
                Dim msg As String
                Dim pb As SAPbouiCOM.ProgressBar = Nothing
                Dim MaxValue As Integer = ColTablesToCreate.Count + ColFieldsToCreate.Count + ColIndexsToCreate.Count, FieldCounter As Integer = 0
                Dim rc As Integer
                Dim MetadataAutoRefresh As Boolean = False
                Dim oField As SAPbobsCOM.UserFieldsMD
                Dim oCT As SAPbobsCOM.UserTablesMD
                Dim oIndex As SAPbobsCOM.UserKeysMD
                Dim TableSeaching As String

                ' Automatic metadata refresh is turned off while items are added and turned back
                ' on at the end only if it was on before.
                If B1Connected Then
                    MetadataAutoRefresh = SBOapp.MetadataAutoRefresh
                    If MetadataAutoRefresh Then SBOapp.MetadataAutoRefresh = False
                End If

                If b1ProgressBar Then
                    pb = SBOapp.StatusBar.CreateProgressBar("Mise à jour de la structure de la base de données...", MaxValue, False)
                End If

                If Not pWinFormProgressBar Is Nothing Then
                    pWinFormProgressBar.Maximum = MaxValue
                End If

                dtOutp = ds.Tables("OUTB")
                For Each CurElt As String In ColTablesToCreate
                    msg = "Création de la table utilisateur " & CurElt
                    If b1StatusBar Then SBOapp.StatusBar.SetText(msg, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                    If Not pWinFormLabel Is Nothing Then
                        pWinFormLabel.Text = msg
                    End If

                    ' Takes the first OUTB row for the table name. If no row matches, indexing
                    ' with (0) throws.
                    CurDesc = dtOutp.Select("TableName='" & StrClean(CurElt, False) & "'")(0)
                    oCT = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
                    oCT.TableName = CurDesc("TableName")
                    oCT.TableDescription = CurDesc("Descr")
                    oCT.TableType = CurDesc("ObjectType")
                    ' Only "Y" makes the table archivable. Any other value gives tNO.
                    oCT.Archivable = IIf(CurDesc("Archivable") = "Y", SAPbobsCOM.BoYesNoEnum.tYES, SAPbobsCOM.BoYesNoEnum.tNO)
                    rc = oCT.Add
                    If rc <> 0 Then Throw New Exception("Impossible de créer la table " & CurElt & " : " & SBOcomp.GetLastErrorDescription)
                    SBOTools.ReleaseComObject(oCT)

                    FieldCounter += 1
                    If b1ProgressBar Then
                        pb.Value = FieldCounter
                    End If
                    If Not pWinFormProgressBar Is Nothing Then
                        pWinFormProgressBar.Value = FieldCounter
                    End If
                Next

                dtOutp = ds.Tables("CUFD")
                dtChild = ds.Tables("UFD1")
                dtChild.DefaultView.Sort = "TableID, FieldID, IndexID"
                For Each CurElt As String In ColFieldsToCreate
                    msg = "Création du champ utilisateur " & CurElt
                    If b1StatusBar Then StatusBarSetText(msg, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                    If Not pWinFormLabel Is Nothing Then
                        pWinFormLabel.Text = msg
                    End If

                    ' The queued entry has the form Table.Alias, so the text before the first dot
                    ' is the CUFD TableID and the text after it is the AliasID.
                    TableSeaching = CurElt.Substring(0, CurElt.IndexOf("."))
                    CurField = CurElt.Substring(CurElt.IndexOf(".") + 1)

                    CurDesc = dtOutp.Select("TableID='" & TableSeaching & "' AND AliasID='" & CurField & "'")(0)
                    oField = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                    oField.TableName = CurDesc("TableID")
                    oField.Name = CurDesc("AliasID")
                    oField.Description = CurDesc("Descr")

                    ' A TypeID outside A, D, B, M and N leaves the field type unset.
                    Select Case CurDesc("TypeID")
                        Case "A" : oField.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
                        Case "D" : oField.Type = SAPbobsCOM.BoFieldTypes.db_Date
                        Case "B" : oField.Type = SAPbobsCOM.BoFieldTypes.db_Float
                        Case "M" : oField.Type = SAPbobsCOM.BoFieldTypes.db_Memo
                        Case "N" : oField.Type = SAPbobsCOM.BoFieldTypes.db_Numeric
                    End Select

                    Dim sEditType As String = GetStr(CurDesc("EditType"), False)
                    ' An empty EditType selects no subtype. An unlisted code leaves SubType
                    ' unchanged.
                    If sEditType = "" Then
                        oField.SubType = SAPbobsCOM.BoFldSubTypes.st_None
                    Else
                        Select Case sEditType
                            Case "?" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Address
                            Case "Q" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Quantity
                            Case "%" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Percentage
                            Case "I" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Image
                            Case "B" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Link
                            Case "M" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Measurement
                            Case "#" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Phone
                            Case "P" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Price
                            Case "T" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Time
                            Case "R" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Rate
                            Case "S" : oField.SubType = SAPbobsCOM.BoFldSubTypes.st_Sum
                        End Select
                    End If

                    oField.Size = CInt(GetVal(CurDesc("SizeID"), 0))
                    oField.EditSize = CInt(GetVal(CurDesc("EditSize"), 0))
                    If GetStr(CurDesc("Dflt"), False) <> "" Then
                        oField.DefaultValue = GetStr(CurDesc("Dflt"), False)
                    End If
                    ' Any NotNull value other than "N" makes the field mandatory.
                    If GetStr(CurDesc("NotNull"), False) <> "N" Then
                        oField.Mandatory = SAPbobsCOM.BoYesNoEnum.tYES
                    End If
                    If GetStr(CurDesc("RTable"), False) <> "" Then
                        oField.LinkedTable = GetStr(CurDesc("RTable"), False)
                    End If
                    ' Valid values are the UFD1 rows with the same TableID and numeric FieldID as
                    ' the field definition.
                    CurLines = dtChild.Select("TableID='" + CurDesc("TableID") + "' AND FieldID=" + GetVal(CurDesc("FieldID"), 0).ToString)
                    ' The ValidValues object starts with one current line, so Add is called only
                    ' between entries. Three values run as fill, Add, fill, Add, fill, which
                    ' leaves three lines and no empty one at the end.
                    For k As Integer = 0 To CurLines.Length - 1
                        oField.ValidValues.Value = CurLines(k)("FldValue")
                        oField.ValidValues.Description = CurLines(k)("Descr")
                        If k < CurLines.Length - 1 Then
                            oField.ValidValues.Add()
                        End If
                    Next
                    rc = oField.Add
                    If rc <> 0 Then Throw New Exception("Impossible de créer le champ " & CurElt & " : " & SBOcomp.GetLastErrorDescription)
                    SBOTools.ReleaseComObject(oField)

                    FieldCounter += 1
                    If b1ProgressBar Then
                        pb.Value = FieldCounter
                    End If
                    If Not pWinFormProgressBar Is Nothing Then
                        pWinFormProgressBar.Value = FieldCounter
                    End If
                Next

                dtOutp = ds.Tables("OUKD")
                dtChild = ds.Tables("UKD1")
                dtChild.DefaultView.Sort = "TableName, KeyID, SubKeyID"
                For Each CurElt As String In ColIndexsToCreate
                    msg = "Création de l'index utilisateur " & CurElt
                    If b1StatusBar Then StatusBarSetText(msg, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                    If Not pWinFormLabel Is Nothing Then
                        pWinFormLabel.Text = msg
                    End If

                    ' Same Table.Key split as for fields. The table name is upper-cased for the
                    ' key object to match how SearchWhatToDo looked keys up in OUKD.
                    TableSeaching = CurElt.Substring(0, CurElt.IndexOf("."))
                    CurKey = CurElt.Substring(CurElt.IndexOf(".") + 1)
                    CurDesc = dtOutp.Select("TableName='" & TableSeaching & "' AND KeyName='" & CurKey & "'")(0)

                    oIndex = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserKeys)
                    oIndex.TableName = TableSeaching.ToUpper
                    oIndex.KeyName = CurKey
                    ' Only "Y" makes the key unique.
                    oIndex.Unique = IIf(CurDesc("UniqueKey") = "Y", SAPbobsCOM.BoYesNoEnum.tYES, SAPbobsCOM.BoYesNoEnum.tNO)
                    ' The key's columns are the UKD1 rows with the same TableName and numeric
                    ' KeyID. Elements follows the same fill-then-Add pattern as ValidValues, so no
                    ' empty element is added.
                    CurLines = dtChild.Select("TableName='" + CurDesc("TableName") + "' AND KeyID=" + GetVal(CurDesc("KeyID"), 0).ToString)
                    For k As Integer = 0 To CurLines.Length - 1
                        oIndex.Elements.ColumnAlias = CurLines(k)("ColAlias")
                        If k < CurLines.Length - 1 Then
                            oIndex.Elements.Add()
                        End If
                    Next
                    rc = oIndex.Add
                    If rc <> 0 Then Throw New Exception("Impossible de créer l'index " & CurElt & " : " & SBOcomp.GetLastErrorDescription)
                    SBOTools.ReleaseComObject(oIndex)

                    FieldCounter += 1
                    If b1ProgressBar Then
                        pb.Value = FieldCounter
                    End If
                    If Not pWinFormProgressBar Is Nothing Then
                        pWinFormProgressBar.Value = FieldCounter
                    End If
                Next

                If b1ProgressBar Then
                    pb.Stop()
                    SBOTools.ReleaseComObject(pb)
                End If
                If B1Connected Then
                    If MetadataAutoRefresh Then SBOapp.MetadataAutoRefresh = MetadataAutoRefresh
                End If
            End Sub

            ''' <summary>
            ''' Blocks the caller until the marker form is gone. The status text asks the user to
            ''' accept the client's request to close all windows, and that closes this form too.
            ''' </summary>
            Public Sub WaitForB1Notif()
                Dim frm As SAPbouiCOM.Form
                Dim i As Integer = 0, Anim() As String = {"[|  ]", "[/  ]", "[-  ]", "[\  ]", "[ | ]", "[ / ]", "[ - ]", "[ \ ]", "[  |]", "[  /]", "[  -]", "[  \]"}

                AddLog("Attente de la notification par SAP de la prise en compte de ces modifications.", 4)

                ' The form exists only so that its disappearance can be polled below.
                frm = SBOforms.Add("frmTemoin", SAPbouiCOM.BoFormTypes.ft_Fixed, -1)
                frm.Top = 8000
                frm.Left = 8000
                ' Turning refresh back on after DoWhatToDo lets the client pick up the new tables
                ' and fields.
                SBOapp.MetadataAutoRefresh = True

                While FormExists("frmTemoin")
                    ' The index is incremented before use, so the first frame shown is Anim(1).
                    ' After Anim(11) it wraps to 0, which gives a twelve-frame spinner updated
                    ' about three times a second.
                    i += 1
                    If i > Anim.Length - 1 Then i = 0
                    StatusBarSetText(My.Application.Info.ProductName & " : Initialisation de la base... cliquez sur 'Oui' quand SAP vous demandera la fermeture de toutes les fenêtres... " & Anim(i), SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                    Threading.Thread.Sleep(333)
                End While

                StatusBarSetText(My.Application.Info.ProductName & " : Initialisation de la base terminée.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End Sub

            ''' <summary>
            ''' Returns True only when changes were found, accepted when pAskUserConfirmation is
            ''' set, and applied. A non-empty file name resets ds and reloads the definitions first.
            ''' An empty name keeps whatever definitions were already loaded.
            ''' </summary>
            Public Function DoCheckInstall(Optional ByVal pFileName As String = "", Optional ByVal pAskUserConfirmation As Boolean = True, Optional ByVal pWaitForB1Notif As Boolean = True, Optional ByVal pUseB1ProgressBar As Boolean = True, Optional ByVal pUseB1StatusBar As Boolean = True, Optional ByVal pWinFormProgressBar As ProgressBar = Nothing, Optional ByVal pWinFormLabel As Label = Nothing) As Boolean
                If pFileName <> "" Then
                    Init_ds()
                    LoadDefs(pFileName)
                End If

                If SearchWhatToDo() Then
                    ' Passing True means that refusing in the dialog closes the application rather
                    ' than returning False.
                    If Not pAskUserConfirmation OrElse GetUserConfirmation(True) Then
                        DoWhatToDo(pUseB1ProgressBar, pUseB1StatusBar, pWinFormProgressBar, pWinFormLabel)
                        ' Without a client (DI only) there is no metadata reload to wait for.
                        If pWaitForB1Notif Then WaitForB1Notif()
                        Return True
                    End If
                End If

                Return False
            End Function

        End Class

    End Class

End Class

' Routes SAP Business One UI item, menu and right-click events to the clsSBOForms objects
' registered in the shared Forms.htForms table, which is keyed by form unique ID. On top of each
' form's own handlers it adds optional automatic behaviour: picker follow-up, copying
' choose-from-list values, and save, search and browse handling for forms bound to a user table
' through AutoManage. Forms.Add loads a form, registers it and widens the application event filter
' for its form type, and a form must go through it before any handler here reacts to it. The item
' handler calls the form's own ItemEvent first on before-action events, so the form can veto
' through BubbleEvent; on after-action events it calls it only after picker and choose-from-list
' handling. Forms also holds XML loading and sizing helpers, while Menus wraps menu creation and
' removal with existence checks.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Imports System.IO
Imports IXVINOR_ClassLib.Objets

Partial Public Class SBOTools

    Partial Public Class UI

        ''' <summary>
        ''' SBOApp_ItemEvent
        ''' </summary>
        ''' <param name="FormUID"></param>
        ''' <param name="pVal"></param>
        ''' <param name="BubbleEvent"></param>
        ''' <remarks></remarks>
        Private Shared Sub SBOapp_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean) Handles SBOApp.ItemEvent
#Disable Warning BC42105, BC42106
            ' The outer Try only catches failures raised while reporting an error in the inner
            ' Catch, and shows them in a message box.
            Try
                ' Static, so one flag is shared by every call and every registered form; it starts
                ' True and is cleared by the first after-action picker event below, after which
                ' all picker bookkeeping is skipped.
                Static sbProcessingPickerClicked As Boolean = True

                Try
                    ' Events for forms that were not registered through Forms.Add are ignored.
                    If Forms.htForms.ContainsKey(FormUID) Then

                        Dim SBOForm As clsSBOForms = Forms.htForms.Item(FormUID)
                        Dim SBOFormItems = SBOForm.SBOForm.Items

                        ' Before-action events can be cancelled by setting BubbleEvent to False;
                        ' the form's handler runs first so its veto is seen by the picker and
                        ' auto-manage code that follows.
                        If pVal.BeforeAction Then
                            'BEFORE
                            SBOForm.ItemEvent(pVal, BubbleEvent)

                            If sbProcessingPickerClicked Then
                                ' Picker state is only recorded when the form's handler let the
                                ' event proceed; the item, column and row are stored on the form
                                ' so the after-action form activation can replay them.
                                If BubbleEvent AndAlso pVal.EventType = SAPbouiCOM.BoEventTypes.et_PICKER_CLICKED Then
                                    With SBOForm
                                        .PickerClicked = True
                                        .PickerClicked_ItemUID = pVal.ItemUID
                                        .PickerClicked_ColUID = pVal.ColUID
                                        .PickerClicked_Row = pVal.Row
                                    End With
                                End If
                            End If

                        Else 'AFTER
                            If sbProcessingPickerClicked Then
                                If pVal.EventType = SAPbouiCOM.BoEventTypes.et_PICKER_CLICKED Then
                                    sbProcessingPickerClicked = False
                                ElseIf pVal.EventType = SAPbouiCOM.BoEventTypes.et_FORM_ACTIVATE AndAlso SBOForm.PickerClicked Then
                                    With SBOForm
                                        ' For an item bound to a user data source (empty table
                                        ' name), the displayed value is pushed into the data
                                        ' source so the binding holds the picked value; any
                                        ' failure here is swallowed so PickerEvent still runs.
                                        Try 'SuperUSER Forced Case 84602
                                            Dim oTxt = SBOFormItems.Item(.PickerClicked_ItemUID).Specific
                                            If oTxt.DataBind.DataBound AndAlso oTxt.DataBind.TableName = "" Then
                                                SBOForm.SBOForm.DataSources.UserDataSources.Item(oTxt.DataBind.Alias).ValueEx = oTxt.Value
                                            End If
                                        Catch ex As Exception
                                        End Try
                                        .PickerEvent(.PickerClicked_ItemUID, .PickerClicked_ColUID, .PickerClicked_Row)
                                        ' Clearing the flag keeps later activations of the same
                                        ' form from replaying the picker.
                                        .PickerClicked = False
                                    End With
                                End If
                            End If

                            ' Only forms registered with pCFLAutoManaged get the selected value
                            ' copied automatically, and only on the after-action choose-from-list
                            ' event.
                            If SBOForm.CFLAutoManaged Then
                                If pVal.EventType = SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST Then
                                    ManageCFLEvent(pVal)
                                End If
                            End If

                            If Not pVal.BeforeAction Then
                                SBOForm.ItemEvent(pVal, BubbleEvent)
                            End If
                        End If

                        ' Auto-management applies only to forms given a user table in Forms.Add;
                        ' it reacts to presses of item "1" and, after action, to form activation.
                        If SBOForm.AutoManaged Then
                            If pVal.BeforeAction Then
                                If BubbleEvent Then
                                    If pVal.ItemUID = "1" AndAlso pVal.EventType = SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED Then
                                        ' Before the press goes through, the form mode decides the
                                        ' action: OK mode closes the form, update, add and edit
                                        ' modes save, and find mode searches.
                                        Select Case SBOForm.SBOForm.Mode
                                            Case SAPbouiCOM.BoFormMode.fm_OK_MODE
                                                SBOForm.Close()
                                            Case SAPbouiCOM.BoFormMode.fm_UPDATE_MODE,
                                                 SAPbouiCOM.BoFormMode.fm_ADD_MODE,
                                                 SAPbouiCOM.BoFormMode.fm_EDIT_MODE
                                                If SBOForm.AutoManage.AutoSave Then
                                                    ' A return of 0 from Save is treated as success: the
                                                    ' key field loses focus and is disabled, and the
                                                    ' form returns to OK mode.
                                                    If SBOForm.AutoManage.Save = 0 Then
                                                        SBOFormItems.Item(SBOForm.AutoManage.KeyField_ItemName).Specific.Active = False
                                                        SBOForm.SBOForm.Items.Item(SBOForm.AutoManage.KeyField_ItemName).Enabled = False
                                                        SBOForm.SBOForm.Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE
                                                    Else
                                                        ' Any other return cancels the press; the exception
                                                        ' carries the module's last error text or, when that
                                                        ' is empty, the company's last error description,
                                                        ' and the Catch below reports it in the status bar.
                                                        BubbleEvent = False
                                                        If LastErrorString <> "" Then
                                                            Throw New Exception(LastErrorString)
                                                        Else
                                                            Throw New Exception(SBOCOMP.GetLastErrorDescription)
                                                        End If
                                                    End If
                                                End If
                                            Case SAPbouiCOM.BoFormMode.fm_FIND_MODE
                                                If SBOForm.AutoManage.AutoSearch Then
                                                    SBOForm.AutoManage.Search()
                                                End If
                                        End Select
                                    End If
                                End If
                            Else
                                If BubbleEvent Then
                                    Select Case pVal.EventType
                                        Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                                            If pVal.ItemUID = "1" Then
                                                Select Case SBOForm.SBOForm.Mode
                                                    Case SAPbouiCOM.BoFormMode.fm_FIND_MODE
                                                        ' After a find-mode press, the key field's value is
                                                        ' loaded only when this form is still the active
                                                        ' one; an empty key only shows a no-matching-record
                                                        ' status message.
                                                        If SboActiveForm.UniqueID = FormUID Then
                                                            If SBOForm.AutoManage.AutoSearch Then
                                                                Dim KeyValueToLoad As String = CType(SBOForm.SBOForm.Items.Item(SBOForm.AutoManage.KeyField_ItemName).Specific, SAPbouiCOM.EditText).Value
                                                                If KeyValueToLoad <> "" Then
                                                                    SBOForm.AutoManage.Load(KeyValueToLoad)
                                                                Else
                                                                    SetStatusBarMessage("Aucun enregistrement concordant trouvé  '" & SBOForm.SBOForm.Title & "' (" & My.Application.Info.ProductName & "." & SBOForm.SBOForm.TypeEx & ")", SAPbouiCOM.BoMessageTime.bmt_Short, True)
                                                                End If
                                                            End If
                                                        End If
                                                End Select
                                            End If
                                        ' Activating a form in find mode while the key field is
                                        ' focused loads the record whose key is typed there.
                                        Case SAPbouiCOM.BoEventTypes.et_FORM_ACTIVATE
                                            If SBOForm.AutoManage.AutoSearch Then
                                                If SBOForm.SBOForm.Mode = SAPbouiCOM.BoFormMode.fm_FIND_MODE Then
                                                    If SBOForm.SBOForm.ActiveItem = SBOForm.AutoManage.KeyField_ItemName Then
                                                        SBOForm.AutoManage.Load(CType(SBOForm.SBOForm.Items.Item(SBOForm.AutoManage.KeyField_ItemName).Specific, SAPbouiCOM.EditText).Value)
                                                    End If
                                                End If
                                            End If
                                            ' Browse menus are enabled or disabled on each
                                            ' after-action activation to match this form's
                                            ' AutoBrowse setting.
                                            SBOForm.AutoManage.EnableBrowseMenus(SBOForm.AutoManage.AutoBrowse)
                                    End Select
                                End If
                            End If
                        End If
                    End If

                Catch ex As Exception

                    ' Errors from the form handlers or the auto-manage code land here and appear
                    ' as a short status-bar error with the form type, form UID, item UID, event
                    ' type and stack trace; they are not re-raised.
                    SetStatusBarMessage(My.Application.Info.ProductName & " : SBOapp_ItemEvent : " & ex.Message & " (Détails: FormType=" & pVal.FormTypeEx.ToString & ",FormUID=" & pVal.FormUID.ToString & ",ItemUID=" & pVal.ItemUID.ToString & ",Evt=" & pVal.EventType.ToString & " " & ex.StackTrace & ")", SAPbouiCOM.BoMessageTime.bmt_Short, True)

                End Try

            Catch ex As Exception
                MsgBox(ex.Message & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "Exception SBOTOOLS")
            End Try
#Enable Warning BC42105, BC42106
        End Sub

        ''' <summary>
        ''' Choose-from-list (après action) : la valeur choisie (colonne ChooseFromListAlias de l'élément) va
        ''' dans la source de données utilisateur de l'élément d'en-tête, sinon dans l'élément ou la cellule.
        ''' </summary>
        Public Shared Sub ManageCFLEvent(ByRef pVal As SAPbouiCOM.ItemEvent)
            ' The item event object is reused as a ChooseFromListEvent; SelectedObjects is Nothing
            ' when no row was chosen, and in that case nothing is written.
            Dim oCFLEvent As SAPbouiCOM.ChooseFromListEvent = pVal
            If oCFLEvent.SelectedObjects Is Nothing Then Exit Sub
            Dim oForm As SAPbouiCOM.Form = SBOTools.SBOapp.Forms.Item(pVal.FormUID)
            Dim oSrc As Object = oForm.Items.Item(pVal.ItemUID).Specific
            Dim oDst As Object = oSrc
            ' For a matrix or grid column, the alias comes from the column and the value goes to
            ' the cell in pVal.Row; otherwise the item serves as both source and destination.
            If pVal.ColUID <> "" Then
                oSrc = oSrc.Columns.Item(pVal.ColUID)
                oDst = oSrc.Cells.Item(pVal.Row).Specific
            End If
            ' Only the first selected row (index 0) is used, read from the field named by
            ' ChooseFromListAlias.
            Dim sVal As String = oCFLEvent.SelectedObjects.GetValue(oSrc.ChooseFromListAlias, 0).ToString
            ' A header item bound to a user data source gets the value through that data source so
            ' the bound value and the display stay in step; column cells and table-bound items get
            ' Value set directly.
            If pVal.ColUID = "" AndAlso oSrc.DataBind.DataBound AndAlso oSrc.DataBind.TableName = "" Then
                oForm.DataSources.UserDataSources.Item(oSrc.DataBind.Alias).ValueEx = sVal
            Else
                oDst.Value = sVal
            End If
        End Sub

        ''' <summary>
        ''' SBOApp_MenuEvent
        ''' </summary>
        ''' <param name="pVal"></param>
        ''' <param name="BubbleEvent"></param>
        ''' <remarks></remarks>
        Private Shared Sub SBOApp_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean) Handles SBOApp.MenuEvent
#Disable Warning BC42105, BC42106

            Try
                Try
                    Try
                        ' The menu event carries no form, so it is routed to the currently active
                        ' form; if there is none, or reading it fails, the menu is left to the
                        ' application.
                        If SboActiveForm Is Nothing Then
                            Exit Sub
                        End If
                    Catch ex As Exception
                        Exit Sub
                    End Try

                    Dim currentformUniqueId As String = SboActiveForm.UniqueID

                    If Forms.htForms.ContainsKey(currentformUniqueId) Then

                        Dim SBOForm As clsSBOForms = Forms.htForms.Item(currentformUniqueId)

                        ' The form's own MenuEvent runs first and may cancel the event through
                        ' BubbleEvent, in which case the automatic handling below is skipped.
                        SBOForm.MenuEvent(pVal, BubbleEvent)

                        If SBOForm.AutoManaged Then

                            If pVal.BeforeAction Then

                                If BubbleEvent Then
                                    Select Case pVal.MenuUID
                                        ' Only before-action events are handled; add and find
                                        ' clear the form and re-enable the key field that a
                                        ' successful save had disabled.
                                        Case "1282", "1281" ' ajouter ou rechercher
                                            If SBOForm.AutoManage.AutoNew Then
                                                SBOForm.AutoManage.Clear()
                                                SBOForm.SBOForm.Items.Item(SBOForm.AutoManage.KeyField_ItemName).Enabled = True
                                            End If

                                        ' Navigation menus are passed to AutoManage only when
                                        ' AutoBrowse is set; otherwise BubbleEvent is left as it
                                        ' is and the event continues.
                                        Case "1290" ' First
                                            If SBOForm.AutoManage.AutoBrowse Then SBOForm.AutoManage.MoveFirst()

                                        Case "1289" ' Previous
                                            If SBOForm.AutoManage.AutoBrowse Then SBOForm.AutoManage.MovePrevious()

                                        Case "1288" ' Next
                                            If SBOForm.AutoManage.AutoBrowse Then SBOForm.AutoManage.MoveNext()

                                        Case "1291" 'Last
                                            If SBOForm.AutoManage.AutoBrowse Then SBOForm.AutoManage.MoveLast()

                                    End Select
                                End If

                            End If

                        End If

                    End If

                Catch ex As Exception
                    ' Errors are reported in the status bar without cancelling the menu action.
                    SetStatusBarMessage(My.Application.Info.ProductName & " : SBOApp_MenuEvent : " & ex.Message & ex.StackTrace, SAPbouiCOM.BoMessageTime.bmt_Short, True)
                End Try

            Catch ex As Exception
                MsgBox(ex.Message & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "Exception SBOTOOLS")
            End Try
#Enable Warning BC42105, BC42106
        End Sub

        ''' <summary>
        ''' SBOApp_RightClickEvent
        ''' </summary>
        ''' <param name="eventInfo"></param>
        ''' <param name="BubbleEvent"></param>
        ''' <remarks></remarks>
        Private Shared Sub SBOApp_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean) Handles SBOApp.RightClickEvent

            Try
                Try
                    ' Like the menu handler, the right-click goes to the active form; there is no
                    ' automatic behaviour, and only the form's RightClickEvent is called.
                    If SboActiveForm Is Nothing Then
                        Exit Sub
                    End If
                Catch ex As Exception
                    Exit Sub
                End Try

                Dim currentformUniqueId As String = SboActiveForm.UniqueID

                If Forms.htForms.ContainsKey(currentformUniqueId) Then

                    Dim SBOForm As clsSBOForms = Forms.htForms.Item(currentformUniqueId)

                    SBOForm.RightClickEvent(eventInfo, BubbleEvent)

                End If

            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "Exception SBOTOOLS")
            End Try
        End Sub

        ''' <summary>
        ''' Class UI.Forms
        ''' </summary>
        Public Class Forms
            ''' <summary>
            ''' Holds the registered clsSBOForms objects keyed by the form UID that their Load
            ''' returned; every event handler above looks forms up here.
            ''' </summary>
            Public Shared htForms As New Hashtable

            ''' <summary>
            ''' Add forms to the handled forms Hashtable and add neudes events
            ''' </summary>
            ''' <param name="pForm"></param>
            ''' <param name="pAutoAddEvents"></param>
            ''' <remarks></remarks>
            Public Shared Sub Add(ByVal pForm As clsSBOForms, Optional ByVal pAutoAddEvents As Boolean = True,
                        Optional ByVal pCFLAutoManaged As Boolean = False,
                        Optional ByVal pAutoManageUserTable As String = "",
                        Optional ByVal pAutoManageUserTableKeyField As String = "Code")

                ' The form's Load returns the UID of the created form; the SBO form object is
                ' attached before AutoManage is built, since clsAutoManage is given pForm, which
                ' by then holds it.
                Dim FormUID = pForm.Load("")
                pForm.FormUID = FormUID
                pForm.SBOForm = SBOTools.UI.SBOApp.Forms.Item(FormUID)
                pForm.CFLAutoManaged = pCFLAutoManaged

                If pAutoManageUserTable <> "" Then
                    ' "@" and square brackets are stripped from the table name, so "[@MYTABLE]"
                    ' and "MYTABLE" give the same AutoManage table; the key field defaults to
                    ' Code.
                    pForm.AutoManage = New clsSBOForms.clsAutoManage(pForm, pAutoManageUserTable.Replace("@", "").Replace("[", "").Replace("]", ""), pAutoManageUserTableKeyField)
                    pForm.AutoManaged = True
                End If

                ' Hashtable.Add throws on a duplicate key, so registering a second wrapper under a
                ' UID already present fails after the form has been loaded.
                htForms.Add(FormUID, pForm)

                ' htAddedForms is static, so each form type extends the event filter at most once
                ' per process, whichever instance registers it first.
                If pAutoAddEvents Then
                    Static htAddedForms As New Hashtable

                    Dim FormType = pForm.SBOForm.TypeEx
                    If Not htAddedForms.ContainsKey(FormType) Then
                        Dim Filters As SAPbouiCOM.EventFilters = SBOTools.UI.SBOApp.GetFilter
                        ' The filter is extended only when a filter is already set: without one,
                        ' every event passes. The type is recorded either way, so a later call for
                        ' that type never adds one.
                        If Filters.Count > 0 Then
                            ' A filter covering all event types is added, restricted to this form
                            ' type, and then applied to the application.
                            Dim oFilter = Filters.Add(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS)
                            oFilter.AddEx(FormType)
                            SBOTools.UI.SBOApp.SetFilter(Filters)
                        End If

                        htAddedForms.Add(FormType, FormType)
                    End If
                End If

            End Sub

            ''' <summary>
            ''' Adds a Form from an XML file
            ''' </summary>
            ''' <param name="pXMLFile"></param>
            ''' <param name="pFormUID"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function LoadFromXML(ByVal pXMLFile As String, Optional ByVal pFormUID As String = "") As String
                ' Static counter shared by all calls; it is incremented before use, so the first
                ' generated UID ends in 2, and it also advances when the caller supplies a UID.
                Static loadedforms As Integer = 1
                Dim xmlDoc As New Xml.XmlDocument
                Dim FormUID As String = pFormUID
                Dim FilePath As String = pXMLFile
                Dim strFormUID As String = ""

                ' A bare file name is resolved against the application folder; any path containing
                ' a backslash is used as given.
                If FilePath.Contains("\") = False Then
                    FilePath = IXVINOR_ClassLib.Objets.AppPath(True) & FilePath
                End If

                xmlDoc.Load(FilePath)

                ' A fixed absolute image-folder prefix inside the XML is replaced by the
                ' application folder, then the markup is passed through StrCleanInnerXML.
                xmlDoc.InnerXml = IXVINOR_ClassLib.Objets.StrCleanInnerXML(xmlDoc.InnerXml.Replace("F:\Valdanor\IXVINOR\Opti-One\Dev_VB.NET\Common Library\Images\", IXVINOR_ClassLib.Objets.AppPath(True)), False)

                loadedforms += 1

                ' Without a caller UID, the FormType attribute plus the counter forms the UID,
                ' e.g. FormType "X" on the third call gives "X4" (the counter goes 2, 3, 4).
                If FormUID = "" Then
                    strFormUID = xmlDoc.SelectSingleNode("/Application/forms/action/form/@FormType").Value
                    FormUID = strFormUID & loadedforms.ToString
                End If

                ' The uid attribute is always overwritten so the created form carries the returned
                ' ID; if the XML has no such attribute, SelectSingleNode returns Nothing and the
                ' call throws.
                xmlDoc.SelectSingleNode("/Application/forms/action/form/@uid").Value = FormUID
                SBOTools.FormXMLLoadSettings(My.Application.Info.ProductName, xmlDoc, True, False, "")
                ' The form is created from the cleaned XML through LoadBatchActions, and the
                ' returned UID lets the caller find it in SBOApp.Forms.
                SBOApp.LoadBatchActions(StrCleanInnerXML(xmlDoc.InnerXml, False))

                Return FormUID
            End Function

            ''' <summary>
            ''' Checks if the item exists within the Form
            ''' </summary>
            ''' <param name="pForm"></param>
            ''' <param name="pItemUID"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function ExistsItem(ByVal pForm As SAPbouiCOM.Form, ByVal pItemUID As String) As Boolean
                Dim found As Boolean = False

                ' Linear scan by index that stops at the first item whose UniqueID matches; a form
                ' with no items gives False.
                Dim i As Integer = 0 : Dim cnt As Integer = pForm.Items.Count
                Do While Not found AndAlso i < cnt
                    found = (pForm.Items.Item(i).UniqueID = pItemUID)
                    i += 1
                Loop

                Return found
            End Function

            ''' <summary>
            ''' Check form size to ensure visible buttons and item finding.
            ''' </summary>
            ''' <param name="pForm"></param>
            ''' <remarks></remarks>
            Public Shared Sub CorrigeFormSize(ByRef pForm As SAPbouiCOM.Form)
#Disable Warning BC42105, BC42106
                Dim xmlToCheck As Xml.XmlDocument = New Xml.XmlDocument()

                ' The form is updated before its XML is read, and all item geometry is then taken
                ' from that XML rather than from the item objects.
                pForm.Update()
                xmlToCheck.InnerXml = IXVINOR_ClassLib.Objets.StrCleanInnerXML(pForm.GetAsXML(), False)

                Dim Top As Integer = 0
                Dim Left As Integer = 0

                ' Top and Left end up holding the largest bottom edge (top + height) and right
                ' edge (left + width) over the items, e.g. an item at top 300 with height 20 gives
                ' 320.
                For Each nodDet As Xml.XmlNode In xmlToCheck.SelectSingleNode("/Application/forms/action/form/items/action").ChildNodes
                    ' Picture items are left out of the extent.
                    If CType(nodDet.Attributes("type").Value, Integer) <> SAPbouiCOM.BoFormItemTypes.it_PICTURE Then
                        Dim currentTop As Integer = CType(nodDet.Attributes("top").Value, Integer) + CType(nodDet.Attributes("height").Value, Integer)
                        Dim currentLeft As Integer = CType(nodDet.Attributes("left").Value, Integer) + CType(nodDet.Attributes("width").Value, Integer)
                        If Top < currentTop Then Top = currentTop
                        If Left < currentLeft Then Left = currentLeft
                    End If
                Next

                ' The maximum size is only ever raised here: with ClientHeight 310 and a bottom
                ' edge of 320, MaxHeight becomes 320, while a client area already 400 high leaves
                ' MaxHeight unchanged.
                If pForm.ClientHeight < Top Then pForm.MaxHeight = Top
                If pForm.ClientWidth < Left Then pForm.MaxWidth = Left
#Enable Warning BC42105, BC42106
            End Sub

            ''' <summary>
            ''' The maximum size is first pinned to the current client size; the form is then
            ''' resized, and CorrigeFormSize raises the maximum to the items' extent wherever the
            ''' client area is smaller than that extent.
            ''' </summary>
            Public Shared Sub Resize(pform As SAPbouiCOM.Form, pHeight As Integer, pWidth As Integer)
                pform.MaxHeight = pform.ClientHeight
                pform.MaxWidth = pform.ClientWidth
                pform.Resize(pHeight, pWidth)
                CorrigeFormSize(pform)
            End Sub

        End Class


        ''' <summary>
        ''' Class UI.Menus
        ''' </summary>
        Partial Public Class Menus
            ''' <summary>
            ''' Add Menus and submenus. Manage if already exists.
            ''' </summary>
            ''' <param name="pParentMenu"></param>
            ''' <param name="pMenuUID"></param>
            ''' <param name="pMenuString"></param>
            ''' <param name="pType"></param>
            ''' <param name="pPosition"></param>
            ''' <param name="pRemoveIfExists"></param>
            ''' <param name="pNoCheckIfExists"></param>
            ''' <param name="pImageName"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function Add(ByVal pParentMenu As SAPbouiCOM.Menus, ByVal pMenuUID As String, ByVal pMenuString As String, ByVal pType As SAPbouiCOM.BoMenuType, Optional ByVal pPosition As Integer = 0, Optional ByVal pRemoveIfExists As Boolean = True, Optional ByVal pNoCheckIfExists As Boolean = False, Optional ByVal pImageName As String = "") As SAPbouiCOM.MenuItem

                ' A Nothing parent gives Nothing instead of raising an error.
                If pParentMenu Is Nothing Then Return Nothing

                ' Creation parameters are built from the arguments and handed to AddEx, which
                ' applies the existence rules; an image is set only when a name is given.
                Dim objMenuItemParams As SAPbouiCOM.MenuCreationParams = SBOTools.UI.SBOApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_MenuCreationParams)
                objMenuItemParams.UniqueID = pMenuUID
                objMenuItemParams.String = pMenuString
                objMenuItemParams.Type = pType
                objMenuItemParams.Position = pPosition
                ' ajout de image dans la toolbar
                If pImageName <> String.Empty Then objMenuItemParams.Image = pImageName

                Return SBOTools.UI.Menus.AddEx(pParentMenu, objMenuItemParams, pRemoveIfExists, pNoCheckIfExists)

            End Function

            Public Shared Function AddEx(ByVal pParentMenu As SAPbouiCOM.Menus, ByVal pMenuItemParams As SAPbouiCOM.MenuCreationParams, Optional ByVal pRemoveIfExists As Boolean = True, Optional ByVal pNoCheckIfExists As Boolean = False) As SAPbouiCOM.MenuItem

                If pParentMenu Is Nothing Then Return Nothing

                Dim oMenuItem As SAPbouiCOM.MenuItem
                Dim AlreadyExists As Boolean = False

                ' With pNoCheckIfExists set, the existence test is skipped and the add is
                ' attempted even if the UID is already present.
                If pNoCheckIfExists = False Then AlreadyExists = SBOTools.UI.Menus.Exists(pParentMenu, pMenuItemParams.UniqueID)

                ' An existing entry is removed and re-created when pRemoveIfExists is True (the
                ' default); otherwise the existing item is returned and the new parameters are
                ' ignored.
                If AlreadyExists Then
                    If pRemoveIfExists Then
                        RemoveEx(pParentMenu, pMenuItemParams.UniqueID)
                        AlreadyExists = False
                    End If
                End If

                If Not AlreadyExists Then
                    Try
                        oMenuItem = pParentMenu.AddEx(pMenuItemParams)
                    Catch ex As Exception
                        ' One retry is made when the failure message contains this exact text; a
                        ' failure of the retry, and every other exception, goes to the caller.
                        If ex.Message.Contains("Addition has failed  [66000-5]") Then
                            oMenuItem = pParentMenu.AddEx(pMenuItemParams)
                        Else
                            Throw
                        End If
                    End Try
                Else
                    Return pParentMenu.Item(pMenuItemParams.UniqueID)
                End If

                Return oMenuItem

            End Function

            ''' <summary>
            ''' Unlike RemoveEx, this accepts a Nothing parent and a menu that is not there.
            ''' </summary>
            Public Shared Sub RemoveIfExists(ByVal pParentMenu As SAPbouiCOM.Menus, ByVal pMenuUID As String)
                If pParentMenu Is Nothing Then Exit Sub
                If Exists(pParentMenu, pMenuUID) Then
                    RemoveEx(pParentMenu, pMenuUID)
                End If
            End Sub

            ''' <summary>
            ''' No checks are made, so callers must pass an existing parent and UID.
            ''' </summary>
            Public Shared Sub RemoveEx(ByVal pParentMenu As SAPbouiCOM.Menus, ByVal pMenuUID As String)
                pParentMenu.RemoveEx(pMenuUID)
            End Sub

            ''' <summary>
            ''' Removes by the item's UID, so pMenu must not be Nothing.
            ''' </summary>
            Public Shared Sub Remove(ByVal pParentMenu As SAPbouiCOM.Menus, ByVal pMenu As SAPbouiCOM.MenuItem)
                RemoveEx(pParentMenu, pMenu.UID)
            End Sub

            ''' <summary>
            ''' A Nothing parent counts as not found, so RemoveIfExists and AddEx treat it as a menu
            ''' that is absent.
            ''' </summary>
            Public Shared Function Exists(ByVal pParentMenu As SAPbouiCOM.Menus, ByVal pMenuUID As String) As Boolean
                If pParentMenu Is Nothing Then Return False
                Return pParentMenu.Exists(pMenuUID)
            End Function


        End Class

    End Class

End Class

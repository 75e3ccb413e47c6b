' Shared helpers around the SAP Business One UI application object: bringing the client window to
' the front, opening a document by DocEntry through a menu and find mode, and building the event
' filters that decide which events reach the add-in. LoadFilters replaces the whole filter set
' from a text file, while CheckEventFilter merges one event type and form type into the current
' set, so a later LoadFilters discards earlier merges. Form data events are routed by form UID to
' the clsSBOForms object registered in UI.Forms.htForms. Forms not registered there are ignored.
Imports System.Runtime.InteropServices

Partial Public Class SBOTools

    Partial Class UI
        ''' <summary>
        ''' Set from SBOTools.SBOapp when this class is first used, and again by Connect and ConnectOnlyUI.
        ''' WithEvents lets FormDataEvent be handled below, and the item, menu and right-click events
        ''' in SBOTools.UIEvents.vb.
        ''' </summary>
        Public Shared WithEvents SBOApp As SAPbouiCOM.Application = SBOTools.SBOapp

        ''' <summary>
        ''' The process is found by setting a temporary title made of the user name and current time
        ''' and comparing it with each candidate's main window title, so several running clients can
        ''' be told apart.
        ''' </summary>
        Public Shared Sub SetFocusToB1()
            Dim i As Integer = 0

            ' Temporarily change the title of the SAP B1 main window to a known string.
            Dim sOldWinTitle As String = SBOApp.Desktop.Title
            SBOApp.Desktop.Title = "SBO under " & SBOApp.Company.UserName & " - " & Now.ToString

            Dim ProcessArray() As Process = Process.GetProcessesByName("SAP Business One")

            ' Enumerate the process and find the process handle for the window whose title 
            ' contains the known string. Once that handle is found, change the title of 
            ' the SAP B1 main window back to its original value and bring the matching 
            ' window to the foreground (i.e., set the focus onto it). 
            For i = 0 To ProcessArray.Length - 1
                If ProcessArray(i).MainWindowTitle = SBOApp.Desktop.Title Then
                    SBOApp.Desktop.Title = sOldWinTitle
                    AppActivate(ProcessArray(i).Id)
                    Exit Sub
                End If
            Next
            ' Reached only when no process had the temporary title, so the original title still
            ' has to be restored.
            SBOApp.Desktop.Title = sOldWinTitle


        End Sub

        ''' <summary>
        ''' Returns the UniqueID of the opened form, or an empty string when the menu does not leave
        ''' a form of type 149 active. In that form, find mode is set, item 8 receives the DocNum
        ''' read from OQUT for pDocEntry, and item 1 is clicked to run the search. If no row
        ''' matches, the form stays in find mode with nothing entered.
        ''' </summary>
        Public Shared Function OpenDevis(ByVal pDocEntry As Integer) As String
            OpenDevis = ""
            Dim oForm As SAPbouiCOM.Form = Nothing
            Dim rstTemp As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            SBOApp.ActivateMenuItem("2049")
            If SboActiveForm.TypeEx = "149" Then
                oForm = SboActiveForm
                OpenDevis = oForm.UniqueID
                oForm.Mode = SAPbouiCOM.BoFormMode.fm_FIND_MODE
                rstTemp.DoQuery("SELECT ""DocNum"" FROM OQUT WHERE ""DocEntry""=" & pDocEntry.ToString)
                If Not rstTemp.EoF Then
                    CType(oForm.Items.Item("8").Specific, SAPbouiCOM.EditText).Value = rstTemp.Fields.Item(0).Value.ToString
                    oForm.Items.Item("1").Click(SAPbouiCOM.BoCellClickType.ct_Regular)
                End If
            End If
            ' The recordset is released on both paths, whether or not the form was found.
            SBOTools.ReleaseComObject(rstTemp)
        End Function
        ''' <summary>
        ''' Replaces the application's whole filter set. A line starting with Events opens a new
        ''' filter whose event type is the number after the line's second space, e.g. "Events X 5"
        ''' gives type 5. Each later line adds the text after its first "&gt;" as a form type, or
        ''' the whole line when there is no "&gt;". Lines before the first Events line are ignored.
        ''' </summary>
        Public Shared Sub LoadFilters(ByVal pFileName As String, Optional ByRef pSboApp As SAPbouiCOM.Application = Nothing)
            Dim strRead As String = ""
            Dim sType As String = ""
            Dim curFilter As SAPbouiCOM.EventFilter = Nothing
            Dim oSboFilters As SAPbouiCOM.EventFilters
            Dim streamReader As System.IO.StreamReader
            Dim oTargetApp As SAPbouiCOM.Application
            If Not pSboApp Is Nothing Then
                oTargetApp = pSboApp
            Else
                oTargetApp = SBOApp
            End If
            oSboFilters = New SAPbouiCOM.EventFilters()
            streamReader = New System.IO.StreamReader(pFileName)
            Do While Not streamReader.EndOfStream
                strRead = streamReader.ReadLine
                If strRead.StartsWith("Events") Then
                    sType = strRead.Substring(strRead.IndexOf(" ") + 1)
                    curFilter = oSboFilters.Add(CInt(sType.Substring(sType.IndexOf(" "))))
                ElseIf Not curFilter Is Nothing Then
                    curFilter.AddEx(strRead.Substring(strRead.IndexOf(">") + 1))
                End If
            Loop
            oTargetApp.SetFilter(oSboFilters)
            streamReader.Close()
        End Sub
        ''' <summary>
        ''' An empty set, or a lone ALL_EVENTS filter holding only ALL_FORMS, is swapped for a new
        ''' empty set, so after the first call only event types added here get through. When the
        ''' form type is already listed the sub returns without SetFilter, since nothing changed.
        ''' </summary>
        Public Shared Sub CheckEventFilter(ByVal pEventType As SAPbouiCOM.BoEventTypes, Optional ByVal pFormType As String = Nothing)
            If Not SBOApp Is Nothing Then
                Dim oFilters As SAPbouiCOM.EventFilters = SBOApp.GetFilter
                If oFilters Is Nothing OrElse _
                    oFilters.Count = 0 OrElse _
                    (oFilters.Count = 1 AndAlso oFilters.Item(0).EventType = SAPbouiCOM.BoEventTypes.et_ALL_EVENTS AndAlso oFilters.Item(0).Count = 1 AndAlso oFilters.Item(0).Item(0).StringValue = "ALL_FORMS") Then
                    oFilters = New SAPbouiCOM.EventFilters
                End If
                Dim oFilter As SAPbouiCOM.EventFilter = Nothing
                Dim i As Integer
                For i = 0 To oFilters.Count - 1
                    If oFilters.Item(i).EventType = pEventType Then
                        oFilter = oFilters.Item(i)
                        Exit For
                    End If
                Next
                If oFilter Is Nothing Then oFilter = oFilters.Add(pEventType)
                If Not pFormType Is Nothing Then
                    For i = 0 To oFilter.Count - 1
                        If oFilter.Item(i).StringValue = pFormType Then
                            Exit Sub
                        End If
                    Next
                    oFilter.AddEx(pFormType)
                End If
                SBOApp.SetFilter(oFilters)
            End If

        End Sub

        ''' <summary>
        ''' BubbleEvent is passed on by reference so the form object can cancel the action. Errors
        ''' from the form code go to the status bar with form type, UID and event type, and only
        ''' failures outside that block show a message box.
        ''' </summary>
        Private Shared Sub SBOapp_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean) Handles SBOApp.FormDataEvent
            Dim FormUID As String
            Try
                FormUID = BusinessObjectInfo.FormUID
                Try
                    With UI.Forms.htForms
                        If .ContainsKey(FormUID) Then
                            CType(.Item(FormUID), clsSBOForms).FormDataEvent(BusinessObjectInfo, BubbleEvent)
                        End If
                    End With
                Catch ex As Exception
                    SBOTools.SetStatusBarMessage(My.Application.Info.ProductName & " : SBOapp_FormDataEvent : " & ex.Message & " (Détails: FormType=" & BusinessObjectInfo.FormTypeEx.ToString & ",FormUID=" & FormUID.ToString & ",Evt=" & BusinessObjectInfo.EventType.ToString & " " & ex.StackTrace & ")", SAPbouiCOM.BoMessageTime.bmt_Medium, True)
                End Try
            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "Exception SBOTOOLS")
            End Try
        End Sub

    End Class


End Class

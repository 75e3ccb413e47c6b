' Stand-in for the SAP Business One client UI API (SAPbouiCOM): the client application, its connection and events.
' No SAP client runs here. A driver (a test, the example) starts a plain in-memory client with
' Application.Start(diCompany); SboGuiApi.Connect/GetApplication attach to it. Nothing is rendered; the client
' starts with its main menu form (type 169) open and its own menus that add-ons use.
' The events reach the handlers when the driver raises them (RaiseItemEvent, RaiseMenuEvent, RaiseFormDataEvent,
' RaiseRightClickEvent) or when the client's own actions cause them (Item.Click, Form.Close,
' ActivateMenuItem, EditText.ClickPicker). Event filters set with SetFilter are honoured.

Public Class SboGuiApi
    Private mApp As Application

    Public Sub Connect(ConnectionString As String)
        If String.IsNullOrEmpty(ConnectionString) Then Throw New Exception("SboGuiApi.Connect: the connection string is empty")
        If Application.Running Is Nothing Then Throw New Exception("SboGuiApi.Connect: no client is running")
        mApp = Application.Running
    End Sub

    Public Function GetApplication(Optional Index As Integer = -1) As Application
        If mApp Is Nothing Then Throw New Exception("SboGuiApi.GetApplication: not connected")
        Return mApp
    End Function
End Class

Public Class SboGuiApiClass
    Inherits SboGuiApi
End Class

Public Class Application
    Inherits MarshalByRefObject ' other application domains (extensions) reach it by reference, as they reach the COM object
    Private Shared mRunning As Application
    Private mFilters As New EventFilters
    Private mBatchResult As String = ""
    Private mAutoRefresh As Boolean = True

    ''' <summary>The client that SboGuiApi.Connect attaches to, set by Start.</summary>
    Public Shared ReadOnly Property Running As Application
        Get
            Return mRunning
        End Get
    End Property

    ''' <summary>Starts the client, logged into the given (connected) DI company.</summary>
    Public Shared Function Start(DICompany As SAPbobsCOM.Company) As Application
        mRunning = New Application(DICompany)
        Return mRunning
    End Function

    Private Sub New(DICompany As SAPbobsCOM.Company)
        Company = New Company(DICompany)
        Forms = New Forms(Me)
        Menus = New Menus(Me)
        ' The client's main menu is a form (type 169) that stays open, so Forms.Item(0) always exists.
        Forms.Add(MainMenuType).Visible = True
        ' The client's own menus that add-ons activate, enable or react to.
        For Each m As String() In {({"1281", "Rechercher"}), ({"1282", "Créer"}), ({"1288", "Enregistrement suivant"}), ({"1289", "Enregistrement précédent"}),
                                   ({"1290", "Premier enregistrement"}), ({"1291", "Dernier enregistrement"}), ({QuotationMenu, "Offre"})}
            Menus.Add(m(0), m(1), BoMenuType.mt_STRING, -1)
        Next
    End Sub

    Friend Const MainMenuType As String = "169"
    Friend Const QuotationMenu As String = "2049"

    Public Event ItemEvent(FormUID As String, ByRef pVal As Global.SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
    Public Event MenuEvent(ByRef pVal As Global.SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
    Public Event FormDataEvent(ByRef BusinessObjectInfo As BusinessObjectInfo, ByRef BubbleEvent As Boolean)
    Public Event RightClickEvent(ByRef eventInfo As ContextMenuInfo, ByRef BubbleEvent As Boolean)

    Public ReadOnly Property Company As Company
    Public ReadOnly Property Forms As Forms
    Public ReadOnly Property Menus As Menus
    Public ReadOnly Property StatusBar As New StatusBar
    Public ReadOnly Property Desktop As New Desktop
    ''' <summary>Every text shown by MessageBox, in order.</summary>
    Public ReadOnly Property MessageBoxTexts As New List(Of String)

    ''' <summary>Answers with the default button.</summary>
    Public Function MessageBox(Text As String, Optional DefaultBtn As Integer = 1, Optional Btn1Caption As String = "Ok", Optional Btn2Caption As String = "", Optional Btn3Caption As String = "") As Integer
        MessageBoxTexts.Add(Text)
        Return DefaultBtn
    End Function

    ''' <summary>Setting it to True makes the client reload its metadata, which closes the open forms
    ''' but the main menu.</summary>
    Public Property MetadataAutoRefresh As Boolean
        Get
            Return mAutoRefresh
        End Get
        Set(value As Boolean)
            mAutoRefresh = value
            If value Then
                For Each f In Forms.All.ToArray()
                    If f.TypeEx <> MainMenuType Then f.Close()
                Next
            End If
        End Set
    End Property

    Public Function CreateObject(ObjectType As BoCreatableObjectType) As Object
        Select Case ObjectType
            Case BoCreatableObjectType.cot_MenuCreationParams
                Return New MenuCreationParams
        End Select
        Throw New ArgumentException("CreateObject: " & ObjectType.ToString)
    End Function

    Public Function GetFilter() As EventFilters
        Return mFilters
    End Function

    Public Sub SetFilter(Filters As EventFilters)
        mFilters = If(Filters, New EventFilters)
    End Sub

    ''' <summary>Runs the form actions of the XML (see Forms.RunBatch); the errors go to GetLastBatchResults.</summary>
    Public Sub LoadBatchActions(XmlStr As String)
        Dim errs As New System.Text.StringBuilder
        For Each msg In Forms.RunBatch(XmlStr)
            errs.Append("<error code=""-1"" descr=""" & System.Security.SecurityElement.Escape(msg) & """/>")
        Next
        mBatchResult = "<?xml version=""1.0"" encoding=""UTF-16""?><result>" & If(errs.Length = 0, "<errors/>", "<errors>" & errs.ToString & "</errors>") & "</result>"
    End Sub

    Public Function GetLastBatchResults() As String
        Return mBatchResult
    End Function

    ''' <summary>Activates a menu: MenuEvent before, the client's own action (1281 find mode, 1282 add mode on the active form,
    ''' 2049 opens a sales quotation form), MenuEvent after.</summary>
    Public Sub ActivateMenuItem(MenuUID As String)
        Dim m As MenuItem = Menus.Item(MenuUID)
        If Not m.Enabled Then Throw New Exception("ActivateMenuItem: menu " & MenuUID & " is disabled")
        If Not RaiseMenuEvent(New Global.SAPbouiCOM.MenuEvent With {.MenuUID = MenuUID, .BeforeAction = True}) Then Exit Sub
        Dim f As Form = Forms.ActiveForm
        If f IsNot Nothing AndAlso MenuUID = "1281" Then f.Mode = BoFormMode.fm_FIND_MODE
        If f IsNot Nothing AndAlso MenuUID = "1282" Then f.Mode = BoFormMode.fm_ADD_MODE
        If MenuUID = QuotationMenu Then Forms.OpenQuotation()
        RaiseMenuEvent(New Global.SAPbouiCOM.MenuEvent With {.MenuUID = MenuUID, .BeforeAction = False})
    End Sub

#Region "Raising events (the driver's side)"
    ''' <summary>Sends an item event to the handlers; returns BubbleEvent as they leave it.</summary>
    Public Function RaiseItemEvent(FormUID As String, pVal As Global.SAPbouiCOM.ItemEvent) As Boolean
        If pVal.FormUID = "" Then pVal.FormUID = FormUID
        If pVal.FormTypeEx = "" AndAlso Forms.Find(FormUID) IsNot Nothing Then pVal.FormTypeEx = Forms.Find(FormUID).TypeEx
        Dim bubble As Boolean = True
        If Passes(pVal.EventType, pVal.FormTypeEx) Then RaiseEvent ItemEvent(FormUID, pVal, bubble)
        Return bubble
    End Function

    Public Function RaiseMenuEvent(pVal As Global.SAPbouiCOM.MenuEvent) As Boolean
        Dim bubble As Boolean = True
        If Passes(BoEventTypes.et_MENU_CLICK, "") Then RaiseEvent MenuEvent(pVal, bubble)
        Return bubble
    End Function

    Public Function RaiseFormDataEvent(BusinessObjectInfo As BusinessObjectInfo) As Boolean
        If BusinessObjectInfo.FormTypeEx = "" AndAlso Forms.Find(BusinessObjectInfo.FormUID) IsNot Nothing Then BusinessObjectInfo.FormTypeEx = Forms.Find(BusinessObjectInfo.FormUID).TypeEx
        Dim bubble As Boolean = True
        If Passes(BusinessObjectInfo.EventType, BusinessObjectInfo.FormTypeEx) Then RaiseEvent FormDataEvent(BusinessObjectInfo, bubble)
        Return bubble
    End Function

    Public Function RaiseRightClickEvent(eventInfo As ContextMenuInfo) As Boolean
        Dim bubble As Boolean = True
        If Passes(BoEventTypes.et_RIGHT_CLICK, "") Then RaiseEvent RightClickEvent(eventInfo, bubble)
        Return bubble
    End Function

    ' No filter lets every event pass; otherwise one must name the event type (or all) and the form type (or none).
    Private Function Passes(EventType As BoEventTypes, FormTypeEx As String) As Boolean
        If mFilters.Count = 0 Then Return True
        For i As Integer = 0 To mFilters.Count - 1
            Dim f As EventFilter = mFilters.Item(i)
            If f.EventType = BoEventTypes.et_ALL_EVENTS OrElse f.EventType = EventType Then
                If f.Count = 0 OrElse FormTypeEx = "" OrElse f.Has(FormTypeEx) Then Return True
            End If
        Next
        Return False
    End Function
#End Region
End Class

''' <summary>The client's company: the DI company it is logged into.</summary>
Public Class Company
    Private ReadOnly mDI As SAPbobsCOM.Company
    Public Property EnableAlerts As Boolean = True

    Friend Sub New(DICompany As SAPbobsCOM.Company)
        mDI = DICompany
    End Sub

    Public Function GetDICompany() As Object
        Return mDI
    End Function

    ''' <summary>The context that a DI company, given this cookie, passes to SetSboLoginContext to log into the client's company.</summary>
    Public Function GetConnectionContext(strCookie As String) As String
        If String.IsNullOrEmpty(strCookie) Then Throw New ArgumentException("GetConnectionContext: no cookie")
        Dim b As New System.Data.Common.DbConnectionStringBuilder
        b("Server") = mDI.Server
        b("CompanyDB") = mDI.CompanyDB
        b("DbServerType") = mDI.DbServerType.ToString
        b("UserName") = mDI.UserName
        Return b.ConnectionString
    End Function

    Public ReadOnly Property UserName As String
        Get
            Return mDI.UserName
        End Get
    End Property
End Class

Public Class Desktop
    Public Property Width As Integer = 1280
    Public Property Height As Integer = 1024
    Public Property Title As String = "SAP Business One"
End Class

Public Class StatusBar
    Inherits MarshalByRefObject ' reached by reference from extensions, as the Application
    ''' <summary>Every text set, in order.</summary>
    Public ReadOnly Property Messages As New List(Of String)

    Public Sub SetText(Text As String, Optional Seconds As BoMessageTime = BoMessageTime.bmt_Short, Optional Type As BoStatusBarMessageType = BoStatusBarMessageType.smt_Error)
        Messages.Add(Text)
    End Sub

    Public Function CreateProgressBar(Text As String, Maximum As Integer, Stopable As Boolean) As ProgressBar
        Return New ProgressBar With {.Text = Text, .Maximum = Maximum}
    End Function
End Class

Public Class ProgressBar
    Public Property Text As String
    Public Property Maximum As Integer
    Public Property Value As Integer
    Public Property Stopped As Boolean

    Public Sub [Stop]()
        Stopped = True
    End Sub
End Class

Public Class EventFilters
    Private ReadOnly mList As New List(Of EventFilter)

    Public Function Add(EventType As BoEventTypes) As EventFilter
        Dim f As New EventFilter With {.EventType = EventType}
        mList.Add(f)
        Return f
    End Function

    Public Function Item(Index As Integer) As EventFilter
        Return mList(Index)
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property
End Class

Public Class EventFilter
    Private ReadOnly mForms As New List(Of EventForm)
    Public Property EventType As BoEventTypes

    Public Sub AddEx(FormType As String)
        mForms.Add(New EventForm With {.StringValue = FormType})
    End Sub

    Public Function Item(Index As Integer) As EventForm
        Return mForms(Index)
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return mForms.Count
        End Get
    End Property

    Friend Function Has(FormType As String) As Boolean
        Return mForms.Exists(Function(x) x.StringValue = FormType)
    End Function
End Class

Public Class EventForm
    Public Property StringValue As String
End Class

Public Class ItemEvent
    Public Property FormUID As String = ""
    Public Property FormTypeEx As String = ""
    Public Property ItemUID As String = ""
    Public Property ColUID As String = ""
    Public Property Row As Integer = -1
    Public Property EventType As BoEventTypes
    Public Property BeforeAction As Boolean
    Public Property Modifiers As BoModifiersEnum
End Class

''' <summary>The item event of a choose-from-list: the rows chosen are in SelectedObjects (Nothing when none).</summary>
Public Class ChooseFromListEvent
    Inherits ItemEvent
    Public Property SelectedObjects As DataTable
End Class

Public Class MenuEvent
    Public Property MenuUID As String = ""
    Public Property BeforeAction As Boolean
End Class

Public Class BusinessObjectInfo
    Public Property FormUID As String = ""
    Public Property FormTypeEx As String = ""
    Public Property EventType As BoEventTypes
    Public Property BeforeAction As Boolean
End Class

Public Class ContextMenuInfo
    Public Property FormUID As String = ""
    Public Property ItemUID As String = ""
    Public Property BeforeAction As Boolean
End Class

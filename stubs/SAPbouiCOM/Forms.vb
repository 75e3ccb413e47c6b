' Stand-in for the SAP Business One client UI API (SAPbouiCOM): the open forms of the in-memory client,
' their items and data sources, and forms made from batch XML (Application.LoadBatchActions).
' Nothing is drawn: a form keeps its values, positions and sizes, and gives them back.
Imports System.Xml

Public Class Forms
    Inherits MarshalByRefObject ' the forms, a form, its items: reached by reference from extensions, as the Application
    Private ReadOnly mList As New List(Of Form)
    Private mActive As Form
    Private mOpened As Integer
    Friend ReadOnly App As Application

    Friend Sub New(pApp As Application)
        App = pApp
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    ''' <summary>A form by its position (number) or its unique ID (string).</summary>
    Public Function Item(Index As Object) As Form
        Dim f As Form
        If TypeOf Index Is String Then
            f = Find(CStr(Index))
        Else
            f = If(CInt(Index) >= 0 AndAlso CInt(Index) < mList.Count, mList(CInt(Index)), Nothing)
        End If
        If f Is Nothing Then Throw New Exception("Forms.Item: no form " & CStr(Index))
        Return f
    End Function

    ''' <summary>An empty, hidden form whose type is its unique ID.</summary>
    Public Function Add(UniqueID As String, Optional FormType As BoFormTypes = BoFormTypes.ft_Sizable, Optional Count As Integer = -1) As Form
        Dim f As Form = Create(UniqueID, UniqueID)
        f.BorderStyle = If(FormType = BoFormTypes.ft_Fixed, BoFormBorderStyle.fbs_Fixed, BoFormBorderStyle.fbs_Sizable)
        Return f
    End Function

    ''' <summary>The Count-th open form (from 1) of the type.</summary>
    Public Function GetFormByTypeAndCount(Type As Object, Count As Integer) As Form
        Dim l As List(Of Form) = mList.FindAll(Function(x) x.TypeEx = CStr(Type))
        If Count < 1 OrElse Count > l.Count Then Throw New Exception("Forms.GetFormByTypeAndCount: no form " & CStr(Type) & " number " & Count)
        Return l(Count - 1)
    End Function

    ''' <summary>The form last selected or shown that is still open, or Nothing.</summary>
    Public ReadOnly Property ActiveForm As Form
        Get
            Return mActive
        End Get
    End Property

    ''' <summary>The client's sales quotation form (type 149), shown in add mode, with the items that add-ons use:
    ''' "8" the document number, "1" the button.</summary>
    Friend Sub OpenQuotation()
        mOpened += 1
        Dim f As Form = Create("F_" & mOpened, "149")
        f.Items.Add("8", BoFormItemTypes.it_EDIT)
        f.Items.Add("1", BoFormItemTypes.it_BUTTON)
        f.Mode = BoFormMode.fm_ADD_MODE
        f.Visible = True
    End Sub

    Friend Function Find(UID As String) As Form
        Return mList.Find(Function(x) x.UniqueID = UID)
    End Function

    Friend Function All() As List(Of Form)
        Return mList
    End Function

    Friend Sub Activate(f As Form)
        mActive = f
    End Sub

    Friend Sub Remove(f As Form)
        mList.Remove(f)
        If mActive Is f Then mActive = mList.FindLast(Function(x) x.Visible)
    End Sub

    Private Function Create(UID As String, TypeEx As String) As Form
        If Find(UID) IsNot Nothing Then Throw New Exception("Forms: form " & UID & " already exists")
        Dim f As New Form(Me, UID, TypeEx)
        mList.Add(f)
        Return f
    End Function

    ''' <summary>Runs the form actions of a batch XML: /Application/forms/action[@type=add|update]/form. Returns the errors.</summary>
    Friend Function RunBatch(XmlStr As String) As List(Of String)
        Dim errs As New List(Of String)
        Dim doc As New XmlDocument
        doc.LoadXml(XmlStr)
        For Each act In BatchXml.Kids(doc.DocumentElement, "forms/action")
            For Each fx In BatchXml.Kids(act, "form")
                Try
                    Dim uid As String = BatchXml.Attr(fx, "uid")
                    Select Case LCase(BatchXml.Attr(act, "type"))
                        Case "add"
                            Dim typeEx As String = BatchXml.Attr(fx, "FormType")
                            Create(uid, If(String.IsNullOrEmpty(typeEx), uid, typeEx)).Apply(fx)
                        Case "update"
                            Item(uid).Apply(fx)
                        Case Else
                            Throw New Exception("form action " & BatchXml.Attr(act, "type") & " is not known")
                    End Select
                Catch ex As Exception
                    errs.Add(ex.Message)
                End Try
            Next
        Next
        Return errs
    End Function
End Class

Public Class Form
    Inherits MarshalByRefObject
    Private ReadOnly mForms As Forms
    Private mVisible As Boolean

    Friend Sub New(pForms As Forms, UID As String, pTypeEx As String)
        mForms = pForms
        UniqueID = UID
        TypeEx = pTypeEx
        Items = New Items(Me)
        DataSources = New DataSources(Me)
    End Sub

    Friend ReadOnly Property App As Application
        Get
            Return mForms.App
        End Get
    End Property

    Public ReadOnly Property UniqueID As String
    Public ReadOnly Property TypeEx As String
    Public ReadOnly Property Items As Items
    Public ReadOnly Property DataSources As DataSources
    Public Property Title As String = ""
    Public Property Mode As BoFormMode = BoFormMode.fm_OK_MODE
    Public Property State As BoFormStateEnum = BoFormStateEnum.fs_Restore
    Public Property BorderStyle As BoFormBorderStyle = BoFormBorderStyle.fbs_Sizable
    Public Property Left As Integer
    Public Property Top As Integer
    ' The stand-in draws no frame: the client area is the whole form.
    Public Property Width As Integer = 300
    Public Property Height As Integer = 200
    Public Property MaxWidth As Integer
    Public Property MaxHeight As Integer
    ''' <summary>The unique ID of the item that has the focus, or "".</summary>
    Public Property ActiveItem As String = ""

    Public Property ClientWidth As Integer
        Get
            Return Width
        End Get
        Set(value As Integer)
            Width = value
        End Set
    End Property

    Public Property ClientHeight As Integer
        Get
            Return Height
        End Get
        Set(value As Integer)
            Height = value
        End Set
    End Property

    ''' <summary>Showing a form makes it the active form.</summary>
    Public Property Visible As Boolean
        Get
            Return mVisible
        End Get
        Set(value As Boolean)
            mVisible = value
            If value Then mForms.Activate(Me)
        End Set
    End Property

    Public Sub [Select]()
        Visible = True
        App.RaiseItemEvent(UniqueID, New ItemEvent With {.EventType = BoEventTypes.et_FORM_ACTIVATE})
    End Sub

    ''' <summary>Closes the form unless a handler cancels et_FORM_CLOSE before the action.</summary>
    Public Sub Close()
        If Not App.RaiseItemEvent(UniqueID, New ItemEvent With {.EventType = BoEventTypes.et_FORM_CLOSE, .BeforeAction = True}) Then Exit Sub
        mForms.Remove(Me)
        ' Close raises no et_FORM_UNLOAD in this stub. SAP Business One also sends et_FORM_UNLOAD
        ' when a closed form is destroyed.
        App.RaiseItemEvent(UniqueID, New ItemEvent With {.EventType = BoEventTypes.et_FORM_CLOSE, .FormTypeEx = TypeEx})
    End Sub

    ' Freeze and Update only govern drawing, and nothing is drawn.
    Public Sub Freeze(newVal As Boolean)
    End Sub

    Public Sub Update()
    End Sub

    Public Sub Resize(lWidth As Integer, lHeight As Integer)
        Width = lWidth
        Height = lHeight
    End Sub

    ''' <summary>
    ''' EnableMenu has an empty body in this stub, so the menu entry's state never changes. SAP
    ''' Business One enables or disables the entry while this form is active.
    ''' </summary>
    Public Sub EnableMenu(MenuUID As String, EnableFlag As Boolean)
    End Sub

    ''' <summary>The form and its items as batch XML, in the shape Application.LoadBatchActions reads.</summary>
    Public Function GetAsXML() As String
        ' Data sources, menus and each item's specific part (caption, binding, valid values) are
        ' left out of this XML. The GetAsXML of SAP Business One includes them.
        Dim doc As New XmlDocument
        doc.LoadXml("<Application><forms><action type=""update""><form/></action></forms></Application>")
        Dim fx As XmlElement = CType(doc.SelectSingleNode("/Application/forms/action/form"), XmlElement)
        Dim attrs As String() = {"uid", UniqueID, "FormType", TypeEx, "title", Title, "left", CStr(Left), "top", CStr(Top), "width", CStr(Width), "height", CStr(Height),
                                 "client_width", CStr(ClientWidth), "client_height", CStr(ClientHeight), "BorderStyle", CStr(CInt(BorderStyle)), "visible", If(Visible, "1", "0")}
        For i As Integer = 0 To attrs.Length - 1 Step 2
            fx.SetAttribute(attrs(i), attrs(i + 1))
        Next
        Dim ix As XmlElement = CType(fx.AppendChild(doc.CreateElement("items")).AppendChild(doc.CreateElement("action")), XmlElement)
        ix.SetAttribute("type", "add")
        For Each it In Items.All
            Dim e As XmlElement = CType(ix.AppendChild(doc.CreateElement("item")), XmlElement)
            attrs = {"uid", it.UniqueID, "type", CStr(CInt(it.Type)), "left", CStr(it.Left), "top", CStr(it.Top), "width", CStr(it.Width), "height", CStr(it.Height),
                     "visible", If(it.Visible, "1", "0"), "enabled", If(it.Enabled, "1", "0")}
            For i As Integer = 0 To attrs.Length - 1 Step 2
                e.SetAttribute(attrs(i), attrs(i + 1))
            Next
        Next
        Return doc.OuterXml
    End Function

    ' Applies a <form> element of batch XML: attributes, data sources, menus, item actions; "visible" last.
    Friend Sub Apply(x As XmlElement)
        Title = If(BatchXml.Attr(x, "title"), Title)
        Left = BatchXml.Num(x, "left", Left)
        Top = BatchXml.Num(x, "top", Top)
        Width = BatchXml.Num(x, "client_width", BatchXml.Num(x, "width", Width))
        Height = BatchXml.Num(x, "client_height", BatchXml.Num(x, "height", Height))
        BorderStyle = CType(BatchXml.Num(x, "BorderStyle", BorderStyle), BoFormBorderStyle)
        For Each d In BatchXml.Kids(x, "datasources/userdatasources/action/datasource")
            DataSources.UserDataSources.Add(BatchXml.Attr(d, "uid"), CType(BatchXml.Num(d, "type", BoDataType.dt_SHORT_TEXT), BoDataType), BatchXml.Num(d, "size", 10))
        Next
        For Each d In BatchXml.Kids(x, "datasources/dbdatasources/action/datasource")
            DataSources.DBDataSources.Add(BatchXml.Attr(d, "tablename"))
        Next
        For Each d In BatchXml.Kids(x, "datasources/DataTables/DataTable")
            Dim dt As DataTable = DataSources.DataTables.Add(BatchXml.Attr(d, "Uid"))
            For Each c In BatchXml.Kids(d, "Columns/Column")
                dt.Columns.Add(BatchXml.Attr(c, "Uid"), CType(BatchXml.Num(c, "Type", BoFieldsType.ft_AlphaNumeric), BoFieldsType), BatchXml.Num(c, "MaxLength", 0))
            Next
        Next
        For Each a In BatchXml.Kids(x, "Menus/action")
            For Each m In BatchXml.Kids(a, "Menu")
                EnableMenu(BatchXml.Attr(m, "uid"), LCase(BatchXml.Attr(a, "type")) = "enable")
            Next
        Next
        For Each a In BatchXml.Kids(x, "items/action")
            For Each ix In BatchXml.Kids(a, "item")
                Select Case LCase(BatchXml.Attr(a, "type"))
                    Case "add"
                        Items.Add(BatchXml.Attr(ix, "uid"), CType(BatchXml.Num(ix, "type", 0), BoFormItemTypes)).Apply(ix)
                    Case "update"
                        Items.Item(BatchXml.Attr(ix, "uid")).Apply(ix)
                    Case Else
                        Throw New Exception("item action " & BatchXml.Attr(a, "type") & " is not known")
                End Select
            Next
        Next
        If BatchXml.Attr(x, "visible") IsNot Nothing Then Visible = (BatchXml.Attr(x, "visible") = "1")
    End Sub
End Class

Public Class Items
    Inherits MarshalByRefObject
    Private ReadOnly mForm As Form
    Private ReadOnly mList As New List(Of Item)

    Friend Sub New(f As Form)
        mForm = f
    End Sub

    Public Function Add(UniqueID As String, Type As BoFormItemTypes) As Item
        If Find(UniqueID) IsNot Nothing Then Throw New Exception("Items.Add: item " & UniqueID & " already exists")
        Dim it As New Item(mForm, UniqueID, Type)
        mList.Add(it)
        Return it
    End Function

    ''' <summary>An item by its position (number) or its unique ID (string).</summary>
    Public Function Item(Index As Object) As Item
        Dim it As Item
        If TypeOf Index Is String Then
            it = Find(CStr(Index))
        Else
            it = If(CInt(Index) >= 0 AndAlso CInt(Index) < mList.Count, mList(CInt(Index)), Nothing)
        End If
        If it Is Nothing Then Throw New Exception("Items.Item: no item " & CStr(Index) & " on form " & mForm.UniqueID)
        Return it
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    Friend Function Find(UID As String) As Item
        Return mList.Find(Function(x) x.UniqueID = UID)
    End Function

    Friend Function All() As List(Of Item)
        Return mList
    End Function
End Class

''' <summary>An item of a form. Its value, caption and valid values are kept here; Specific gives the typed view (EditText, ComboBox...).</summary>
Public Class Item
    Inherits MarshalByRefObject
    Private ReadOnly mSpecific As Object
    Private mValue As String = ""
    Friend ReadOnly Form As Form
    Friend ReadOnly Bind As New DataBind
    Friend ReadOnly ValidValues As New ValidValues
    Friend Caption As String = ""
    Friend CflAlias As String = ""
    Friend ValOn As String = "Y"
    Friend ValOff As String = "N"

    Friend Sub New(f As Form, UID As String, pType As BoFormItemTypes)
        Form = f
        UniqueID = UID
        Type = pType
        ' A picture item (it_PICTURE) matches no case here, so its Specific is Nothing. In SAP
        ' Business One its Specific is a PictureBox.
        Select Case pType
            Case BoFormItemTypes.it_EDIT : mSpecific = New EditText(Me)
            Case BoFormItemTypes.it_STATIC : mSpecific = New StaticText(Me)
            Case BoFormItemTypes.it_BUTTON : mSpecific = New Button(Me)
            Case BoFormItemTypes.it_BUTTON_COMBO : mSpecific = New ButtonCombo(Me)
            Case BoFormItemTypes.it_COMBO_BOX : mSpecific = New ComboBox(Me)
            Case BoFormItemTypes.it_CHECK_BOX : mSpecific = New CheckBox(Me)
            Case BoFormItemTypes.it_OPTION_BUTTON : mSpecific = New OptionBtn(Me)
            Case BoFormItemTypes.it_MATRIX : mSpecific = New Matrix(Me)
            Case BoFormItemTypes.it_GRID : mSpecific = New Grid(Me)
        End Select
    End Sub

    Public ReadOnly Property UniqueID As String
    Public ReadOnly Property Type As BoFormItemTypes
    Public Property Left As Integer
    Public Property Top As Integer
    Public Property Width As Integer = 80
    Public Property Height As Integer = 15
    Public Property Enabled As Boolean = True
    Public Property Visible As Boolean = True

    ''' <summary>The typed item (EditText, StaticText, Button, ButtonCombo, ComboBox, CheckBox, OptionBtn, Matrix, Grid); Nothing for other kinds.</summary>
    Public ReadOnly Property Specific As Object
        Get
            Return mSpecific
        End Get
    End Property

    ''' <summary>A click: et_CLICK, and et_ITEM_PRESSED for buttons, each before then after; a handler can cancel.
    ''' A disabled item takes no click.</summary>
    Public Sub Click(Optional ClickType As BoCellClickType = BoCellClickType.ct_Regular)
        If Not Enabled Then Exit Sub
        Dim evs As New List(Of BoEventTypes) From {BoEventTypes.et_CLICK}
        If Type = BoFormItemTypes.it_BUTTON OrElse Type = BoFormItemTypes.it_BUTTON_COMBO Then evs.Add(BoEventTypes.et_ITEM_PRESSED)
        For Each et In evs
            If Not Form.App.RaiseItemEvent(Form.UniqueID, New ItemEvent With {.ItemUID = UniqueID, .EventType = et, .BeforeAction = True}) Then Exit Sub
            Form.App.RaiseItemEvent(Form.UniqueID, New ItemEvent With {.ItemUID = UniqueID, .EventType = et})
        Next
    End Sub

    ''' <summary>The item's value: that of the user data source it is bound to, else its own.</summary>
    Friend Property Value As String
        Get
            Dim ds As UserDataSource = BoundSource()
            Return If(ds Is Nothing, mValue, ds.ValueEx)
        End Get
        Set(v As String)
            Dim ds As UserDataSource = BoundSource()
            If ds Is Nothing Then mValue = If(v, "") Else ds.ValueEx = v
        End Set
    End Property

    Private Function BoundSource() As UserDataSource
        If Not Bind.DataBound OrElse Bind.TableName <> "" Then Return Nothing
        Return Form.DataSources.UserDataSources.Find(Bind.Alias)
    End Function

    ' Applies an <item> element of batch XML: position, state, and its <specific> (caption, binding, valid values, grid/matrix parts).
    Friend Sub Apply(x As XmlElement)
        Left = BatchXml.Num(x, "left", Left)
        Top = BatchXml.Num(x, "top", Top)
        Width = BatchXml.Num(x, "width", Width)
        Height = BatchXml.Num(x, "height", Height)
        If BatchXml.Attr(x, "visible") IsNot Nothing Then Visible = BatchXml.Attr(x, "visible") = "1"
        If BatchXml.Attr(x, "enabled") IsNot Nothing Then Enabled = BatchXml.Attr(x, "enabled") = "1"
        For Each sp In BatchXml.Kids(x, "specific")
            Caption = If(BatchXml.Attr(sp, "caption"), Caption)
            CflAlias = If(BatchXml.Attr(sp, "ChooseFromListAlias"), CflAlias)
            ValOn = If(BatchXml.Attr(sp, "val_on"), ValOn)
            ValOff = If(BatchXml.Attr(sp, "val_off"), ValOff)
            For Each b In BatchXml.Kids(sp, "databind")
                Bind.SetBound(BatchXml.Attr(b, "databound") = "1", If(BatchXml.Attr(b, "table"), ""), If(BatchXml.Attr(b, "alias"), ""))
            Next
            BatchXml.AddValidValues(ValidValues, sp)
            If TypeOf mSpecific Is Grid Then CType(mSpecific, Grid).Apply(sp)
            If TypeOf mSpecific Is Matrix Then CType(mSpecific, Matrix).Apply(sp)
        Next
    End Sub
End Class

Public Class DataBind
    Public Property DataBound As Boolean
    Public Property TableName As String = ""
    Public Property [Alias] As String = ""

    ''' <summary>Binds to a user data source (TableName "") or to a column of a DB data source.</summary>
    Public Sub SetBound(Bound As Boolean, Optional TableName As String = "", Optional [Alias] As String = "")
        DataBound = Bound
        Me.TableName = TableName
        Me.Alias = [Alias]
    End Sub
End Class

Public Class DataSources
    Friend Sub New(f As Form)
        UserDataSources = New UserDataSources
        DBDataSources = New DBDataSources
        DataTables = New DataTables(f)
    End Sub

    Public ReadOnly Property UserDataSources As UserDataSources
    Public ReadOnly Property DBDataSources As DBDataSources
    Public ReadOnly Property DataTables As DataTables
End Class

Public Class UserDataSources
    Private ReadOnly mList As New List(Of UserDataSource)

    Public Function Add(UID As String, DataType As BoDataType, Optional Length As Integer = 10) As UserDataSource
        If Find(UID) IsNot Nothing Then Throw New Exception("UserDataSources.Add: " & UID & " already exists")
        Dim ds As New UserDataSource With {.UID = UID, .DataType = DataType, .Length = Length}
        mList.Add(ds)
        Return ds
    End Function

    ''' <summary>A data source by its position (number) or its UID (string).</summary>
    Public Function Item(Index As Object) As UserDataSource
        Dim ds As UserDataSource = If(TypeOf Index Is String, Find(CStr(Index)), If(CInt(Index) >= 0 AndAlso CInt(Index) < mList.Count, mList(CInt(Index)), Nothing))
        If ds Is Nothing Then Throw New Exception("UserDataSources.Item: no data source " & CStr(Index))
        Return ds
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    Friend Function Find(UID As String) As UserDataSource
        Return mList.Find(Function(x) x.UID = UID)
    End Function
End Class

Public Class UserDataSource
    Public Property UID As String
    Public Property DataType As BoDataType
    Public Property Length As Integer
    Public Property ValueEx As String = ""

    Public Property Value As String
        Get
            Return ValueEx
        End Get
        Set(v As String)
            ValueEx = v
        End Set
    End Property
End Class

Public Class DBDataSources
    Private ReadOnly mList As New List(Of DBDataSource)

    Public Function Add(TableName As String) As DBDataSource
        Dim ds As New DBDataSource With {.TableName = TableName}
        mList.Add(ds)
        Return ds
    End Function

    ''' <summary>A data source by its position (number) or its table name (string).</summary>
    Public Function Item(Index As Object) As DBDataSource
        Dim ds As DBDataSource = If(TypeOf Index Is String, mList.Find(Function(x) x.TableName = CStr(Index)), If(CInt(Index) >= 0 AndAlso CInt(Index) < mList.Count, mList(CInt(Index)), Nothing))
        If ds Is Nothing Then Throw New Exception("DBDataSources.Item: no data source " & CStr(Index))
        Return ds
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property
End Class

''' <summary>
''' This stub's DBDataSource keeps only its table name and holds no records. A SAP Business One DB
''' data source holds the rows it has loaded.
''' </summary>
Public Class DBDataSource
    Public Property TableName As String
End Class

Public Class DataTables
    Private ReadOnly mForm As Form
    Private ReadOnly mList As New List(Of DataTable)

    Friend Sub New(f As Form)
        mForm = f
    End Sub

    Public Function Add(UID As String) As DataTable
        If mList.Exists(Function(x) x.UniqueID = UID) Then Throw New Exception("DataTables.Add: " & UID & " already exists")
        Dim dt As New DataTable(mForm, UID)
        mList.Add(dt)
        Return dt
    End Function

    ''' <summary>A data table by its position (number) or its unique ID (string).</summary>
    Public Function Item(Index As Object) As DataTable
        Dim dt As DataTable = If(TypeOf Index Is String, mList.Find(Function(x) x.UniqueID = CStr(Index)), If(CInt(Index) >= 0 AndAlso CInt(Index) < mList.Count, mList(CInt(Index)), Nothing))
        If dt Is Nothing Then Throw New Exception("DataTables.Item: no data table " & CStr(Index))
        Return dt
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property
End Class

' Reading batch XML: element and attribute names compared without case.
Friend Module BatchXml
    Function Attr(x As XmlElement, name As String) As String
        For Each a As XmlAttribute In x.Attributes
            If String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase) Then Return a.Value
        Next
        Return Nothing
    End Function

    Function Num(x As XmlElement, name As String, dflt As Integer) As Integer
        Dim v As String = Attr(x, name)
        Return If(String.IsNullOrEmpty(v), dflt, CInt(Val(v)))
    End Function

    ''' <summary>The elements on a path of child names such as "items/action".</summary>
    Function Kids(x As XmlElement, path As String) As List(Of XmlElement)
        Dim cur As New List(Of XmlElement) From {x}
        For Each name In path.Split("/"c)
            cur = cur.SelectMany(Function(e) e.ChildNodes.OfType(Of XmlElement)()).Where(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)).ToList()
        Next
        Return cur
    End Function

    Sub AddValidValues(vv As ValidValues, x As XmlElement)
        For Each a In Kids(x, "ValidValues/action").Where(Function(e) LCase(Attr(e, "type")) = "add")
            For Each v In Kids(a, "ValidValue")
                vv.Add(Attr(v, "value"), If(Attr(v, "description"), ""))
            Next
        Next
    End Sub
End Module

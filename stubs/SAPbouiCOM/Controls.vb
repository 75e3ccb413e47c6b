' Stand-in for the SAP Business One client UI API (SAPbouiCOM): the typed items (Item.Specific) of the in-memory client.
' Each keeps its value in its Item, or in the user data source it is bound to; nothing is drawn.

Public Class EditText
    Private ReadOnly mItem As Item

    Friend Sub New(it As Item)
        mItem = it
    End Sub

    Public Property Value As String
        Get
            Return mItem.Value
        End Get
        Set(v As String)
            mItem.Value = v
        End Set
    End Property

    Public Property [String] As String
        Get
            Return mItem.Value
        End Get
        Set(v As String)
            mItem.Value = v
        End Set
    End Property

    ''' <summary>Whether the item has the focus on its form.</summary>
    Public Property Active As Boolean
        Get
            Return mItem.Form.ActiveItem = mItem.UniqueID
        End Get
        Set(v As Boolean)
            If v Then
                mItem.Form.ActiveItem = mItem.UniqueID
            ElseIf Active Then
                mItem.Form.ActiveItem = ""
            End If
        End Set
    End Property

    Public ReadOnly Property DataBind As DataBind
        Get
            Return mItem.Bind
        End Get
    End Property

    ''' <summary>The column of the chosen object whose value a choose-from-list puts in this item.</summary>
    Public Property ChooseFromListAlias As String
        Get
            Return mItem.CflAlias
        End Get
        Set(v As String)
            mItem.CflAlias = v
        End Set
    End Property

    ''' <summary>Raises et_PICKER_CLICKED before, and after unless a handler cancels.</summary>
    Public Sub ClickPicker()
        Dim f As Form = mItem.Form
        If f.App.RaiseItemEvent(f.UniqueID, New ItemEvent With {.ItemUID = mItem.UniqueID, .EventType = BoEventTypes.et_PICKER_CLICKED, .BeforeAction = True}) Then
            f.App.RaiseItemEvent(f.UniqueID, New ItemEvent With {.ItemUID = mItem.UniqueID, .EventType = BoEventTypes.et_PICKER_CLICKED})
        End If
    End Sub
End Class

Public Class StaticText
    Private ReadOnly mItem As Item

    Friend Sub New(it As Item)
        mItem = it
    End Sub

    Public Property Caption As String
        Get
            Return mItem.Caption
        End Get
        Set(v As String)
            mItem.Caption = v
        End Set
    End Property
End Class

Public Class Button
    Private ReadOnly mItem As Item

    Friend Sub New(it As Item)
        mItem = it
    End Sub

    Public Property Caption As String
        Get
            Return mItem.Caption
        End Get
        Set(v As String)
            mItem.Caption = v
        End Set
    End Property
End Class

Public Class ButtonCombo
    Private ReadOnly mItem As Item

    Friend Sub New(it As Item)
        mItem = it
    End Sub

    Public ReadOnly Property ValidValues As ValidValues
        Get
            Return mItem.ValidValues
        End Get
    End Property
End Class

Public Class ComboBox
    Private ReadOnly mItem As Item

    Friend Sub New(it As Item)
        mItem = it
    End Sub

    ''' <summary>The selected value ("" when none).</summary>
    Public ReadOnly Property Value As String
        Get
            Return mItem.Value
        End Get
    End Property

    ''' <summary>The selected valid value, or Nothing.</summary>
    Public ReadOnly Property Selected As ValidValue
        Get
            Return mItem.ValidValues.Find(mItem.Value)
        End Get
    End Property

    Public ReadOnly Property ValidValues As ValidValues
        Get
            Return mItem.ValidValues
        End Get
    End Property

    Public ReadOnly Property DataBind As DataBind
        Get
            Return mItem.Bind
        End Get
    End Property

    ''' <summary>Selects a valid value by its value or its position.</summary>
    Public Sub [Select](Index As Object, Optional SearchKey As BoSearchKey = BoSearchKey.psk_ByValue)
        mItem.Value = mItem.ValidValues.Pick(Index, SearchKey).Value
    End Sub
End Class

Public Class CheckBox
    Private ReadOnly mItem As Item

    Friend Sub New(it As Item)
        mItem = it
    End Sub

    ''' <summary>Checked when its value (or its data source's) equals the val_on of its XML ("Y" by default).</summary>
    Public Property Checked As Boolean
        Get
            Return mItem.Value = mItem.ValOn
        End Get
        Set(v As Boolean)
            mItem.Value = If(v, mItem.ValOn, mItem.ValOff)
        End Set
    End Property
End Class

''' <summary>An option button: selected when its value (or its data source's) equals ValOn.</summary>
Public Class OptionBtn
    Private ReadOnly mItem As Item

    Friend Sub New(it As Item)
        mItem = it
    End Sub

    Public Property Selected As Boolean
        Get
            Return mItem.Value = mItem.ValOn
        End Get
        Set(v As Boolean)
            If v Then
                mItem.Value = mItem.ValOn
            ElseIf Selected Then
                mItem.Value = ""
            End If
        End Set
    End Property

    Public Property ValOn As String
        Get
            Return mItem.ValOn
        End Get
        Set(v As String)
            mItem.ValOn = v
        End Set
    End Property

    Public ReadOnly Property DataBind As DataBind
        Get
            Return mItem.Bind
        End Get
    End Property
End Class

Public Class ValidValues
    Private ReadOnly mList As New List(Of ValidValue)

    Public Function Add(Value As String, Description As String) As ValidValue
        If Find(Value) IsNot Nothing Then Throw New Exception("ValidValues.Add: value " & Value & " already exists")
        Dim v As New ValidValue(Value, Description)
        mList.Add(v)
        Return v
    End Function

    Public Sub Remove(Index As Object, Optional SearchKey As BoSearchKey = BoSearchKey.psk_Index)
        mList.Remove(Pick(Index, SearchKey))
    End Sub

    ''' <summary>A valid value by its position (number) or its value (string).</summary>
    Public Function Item(Index As Object) As ValidValue
        Return Pick(Index, If(TypeOf Index Is String, BoSearchKey.psk_ByValue, BoSearchKey.psk_Index))
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    Friend Function Find(Value As String) As ValidValue
        Return mList.Find(Function(x) x.Value = Value)
    End Function

    Friend Function Pick(Index As Object, SearchKey As BoSearchKey) As ValidValue
        Dim v As ValidValue
        Select Case SearchKey
            Case BoSearchKey.psk_ByValue : v = Find(CStr(Index))
            Case Else : v = If(CInt(Index) >= 0 AndAlso CInt(Index) < mList.Count, mList(CInt(Index)), Nothing)
        End Select
        If v Is Nothing Then Throw New Exception("ValidValues: no valid value " & CStr(Index))
        Return v
    End Function
End Class

Public Class ValidValue
    Friend Sub New(pValue As String, pDescription As String)
        Value = pValue
        Description = pDescription
    End Sub

    Public ReadOnly Property Value As String
    Public ReadOnly Property Description As String
End Class

''' <summary>A matrix: columns whose cells hold typed items, rows added with AddRow (cells count from 1).</summary>
Public Class Matrix
    Private ReadOnly mItem As Item

    Friend Sub New(it As Item)
        mItem = it
        Columns = New Columns(Me, it.Form)
    End Sub

    Public ReadOnly Property Columns As Columns
    Public ReadOnly Property RowCount As Integer

    Public Sub AddRow(Optional RowCount As Integer = 1, Optional Position As Integer = -1)
        _RowCount += RowCount
    End Sub

    Friend Sub Apply(sp As Xml.XmlElement)
        For Each a In BatchXml.Kids(sp, "columns/action")
            For Each c In BatchXml.Kids(a, "column")
                Columns.Add(BatchXml.Attr(c, "uid"), CType(BatchXml.Num(c, "type", BoFormItemTypes.it_EDIT), BoFormItemTypes)).ChooseFromListAlias = If(BatchXml.Attr(c, "ChooseFromListAlias"), "")
            Next
        Next
    End Sub
End Class

Public Class Columns
    Private ReadOnly mMatrix As Matrix
    Private ReadOnly mForm As Form
    Private ReadOnly mList As New List(Of Column)

    Friend Sub New(m As Matrix, f As Form)
        mMatrix = m
        mForm = f
    End Sub

    Public Function Add(UniqueID As String, Type As BoFormItemTypes) As Column
        Dim c As New Column(mMatrix, mForm, UniqueID, Type)
        mList.Add(c)
        Return c
    End Function

    ''' <summary>A column by its position (number) or its unique ID (string).</summary>
    Public Function Item(Index As Object) As Column
        Dim c As Column = If(TypeOf Index Is String, mList.Find(Function(x) x.UniqueID = CStr(Index)), If(CInt(Index) >= 0 AndAlso CInt(Index) < mList.Count, mList(CInt(Index)), Nothing))
        If c Is Nothing Then Throw New Exception("Columns.Item: no column " & CStr(Index))
        Return c
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property
End Class

Public Class Column
    Friend Sub New(m As Matrix, f As Form, UID As String, pType As BoFormItemTypes)
        UniqueID = UID
        Cells = New Cells(m, f, UID, pType)
    End Sub

    Public ReadOnly Property UniqueID As String
    Public ReadOnly Property Cells As Cells
    Public Property ChooseFromListAlias As String = ""
End Class

Public Class Cells
    Private ReadOnly mMatrix As Matrix
    Private ReadOnly mForm As Form
    Private ReadOnly mUID As String
    Private ReadOnly mType As BoFormItemTypes
    Private ReadOnly mCells As New Dictionary(Of Integer, Cell)

    Friend Sub New(m As Matrix, f As Form, UID As String, pType As BoFormItemTypes)
        mMatrix = m
        mForm = f
        mUID = UID
        mType = pType
    End Sub

    ''' <summary>The cell of a row, from 1 to the matrix's RowCount.</summary>
    Public Function Item(Index As Integer) As Cell
        If Index < 1 OrElse Index > mMatrix.RowCount Then Throw New Exception("Cells.Item: no row " & Index)
        If Not mCells.ContainsKey(Index) Then mCells(Index) = New Cell(New Item(mForm, mUID, mType).Specific)
        Return mCells(Index)
    End Function
End Class

Public Class Cell
    Friend Sub New(pSpecific As Object)
        Specific = pSpecific
    End Sub

    Public ReadOnly Property Specific As Object
End Class

''' <summary>A grid showing a data table. With CollapseLevel n, rows are grouped on the first n columns: a group row
''' (level 0 to n-1) heads each run of equal values, data rows are leaves (level n). All rows are shown; the grid keeps which
''' group rows were expanded.</summary>
Public Class Grid
    Private ReadOnly mItem As Item

    Friend Sub New(it As Item)
        mItem = it
        Columns = New GridColumns(Me)
        Rows = New GridRows(Me)
    End Sub

    Public Property DataTable As DataTable
    Public ReadOnly Property Columns As GridColumns
    Public ReadOnly Property Rows As GridRows
    Public Property SelectionMode As BoMatrixSelect = BoMatrixSelect.ms_None
    Public Property CollapseLevel As Integer

    Friend Sub Apply(sp As Xml.XmlElement)
        If BatchXml.Attr(sp, "DataTable") IsNot Nothing Then DataTable = mItem.Form.DataSources.DataTables.Item(BatchXml.Attr(sp, "DataTable"))
        SelectionMode = CType(BatchXml.Num(sp, "SelectionMode", SelectionMode), BoMatrixSelect)
        CollapseLevel = BatchXml.Num(sp, "CollapseLevel", CollapseLevel)
    End Sub
End Class

''' <summary>The grid's columns: those of its data table, each keeping its own settings.</summary>
Public Class GridColumns
    Private ReadOnly mGrid As Grid
    Private ReadOnly mCols As New Dictionary(Of String, GridColumn)

    Friend Sub New(g As Grid)
        mGrid = g
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return If(mGrid.DataTable Is Nothing, 0, mGrid.DataTable.Columns.Count)
        End Get
    End Property

    ''' <summary>A column by its position (number) or its unique ID (string).</summary>
    Public Function Item(Index As Object) As GridColumn
        If mGrid.DataTable Is Nothing Then Throw New Exception("GridColumns.Item: the grid has no data table")
        Dim uid As String = mGrid.DataTable.Columns.Item(Index).Name
        If Not mCols.ContainsKey(uid) Then mCols(uid) = New GridColumn With {.Owner = Me, .UniqueID = uid}
        Return mCols(uid)
    End Function

    ' Changing a column's type gives it the object of that kind (a ComboBoxColumn for gct_ComboBox).
    Friend Sub Retype(c As GridColumn, Type As BoGridColumnType)
        Dim n As GridColumn = If(Type = BoGridColumnType.gct_ComboBox, New ComboBoxColumn, New GridColumn)
        n.Owner = Me
        n.UniqueID = c.UniqueID
        n.Editable = c.Editable
        n.Width = c.Width
        n.RightJustified = c.RightJustified
        mCols(c.UniqueID) = n
    End Sub
End Class

Public Class GridColumn
    Friend Owner As GridColumns
    Public Property UniqueID As String
    Public Property Editable As Boolean = True
    Public Property Width As Integer = 80
    Public Property RightJustified As Boolean

    ''' <summary>Setting it replaces the column: read it again from Columns.Item to get the new kind.</summary>
    Public Property Type As BoGridColumnType
        Get
            Return If(TypeOf Me Is ComboBoxColumn, BoGridColumnType.gct_ComboBox, BoGridColumnType.gct_EditText)
        End Get
        Set(v As BoGridColumnType)
            If v <> Type Then Owner.Retype(Me, v)
        End Set
    End Property
End Class

Public Class ComboBoxColumn
    Inherits GridColumn
    Public ReadOnly Property ValidValues As New ValidValues
End Class

Public Class GridRows
    Private ReadOnly mGrid As Grid

    Friend Sub New(g As Grid)
        mGrid = g
    End Sub

    Public ReadOnly Property SelectedRows As New SelectedRows
    Private ReadOnly mExpanded As New HashSet(Of Integer)

    Public ReadOnly Property Count As Integer
        Get
            Return Levels().Count
        End Get
    End Property

    Public Function IsSelected(Row As Integer) As Boolean
        Return SelectedRows.Has(Row)
    End Function

    Public Function IsLeaf(Row As Integer) As Boolean
        Return Levels()(Row) = mGrid.CollapseLevel
    End Function

    Public Function IsExpanded(Row As Integer) As Boolean
        Return mExpanded.Contains(Row)
    End Function

    Public Sub Expand(Row As Integer)
        mExpanded.Add(Row)
    End Sub

    ''' <summary>The group row that heads the row, or -1.</summary>
    Public Function GetParent(Row As Integer) As Integer
        Dim l As List(Of Integer) = Levels()
        For i As Integer = Row - 1 To 0 Step -1
            If l(i) < l(Row) Then Return i
        Next
        Return -1
    End Function

    ' The level of each row shown: group rows for the first CollapseLevel columns, then the data row.
    Private Function Levels() As List(Of Integer)
        Dim l As New List(Of Integer)
        Dim dt As DataTable = mGrid.DataTable
        If dt Is Nothing Then Return l
        Dim n As Integer = mGrid.CollapseLevel
        Dim prev As Object() = Nothing
        For r As Integer = 0 To dt.Rows.Count - 1
            Dim row As Integer = r
            Dim cur As Object() = Enumerable.Range(0, n).Select(Function(c) dt.GetValue(c, row)).ToArray()
            Dim first As Integer = n
            For c As Integer = n - 1 To 0 Step -1
                If prev Is Nothing OrElse Not Object.Equals(cur(c), prev(c)) Then first = c
            Next
            For c As Integer = first To n - 1
                l.Add(c)
            Next
            l.Add(n)
            prev = cur
        Next
        Return l
    End Function
End Class

Public Class SelectedRows
    Private ReadOnly mList As New List(Of Integer)

    Public Sub Add(Row As Integer)
        If Not mList.Contains(Row) Then mList.Add(Row)
    End Sub

    Public Sub AddRange(Row As Integer, Length As Integer)
        For i As Integer = Row To Row + Length - 1
            Add(i)
        Next
    End Sub

    Public Sub Remove(Row As Integer)
        mList.Remove(Row)
    End Sub

    Public Sub Clear()
        mList.Clear()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    ''' <summary>The selected row at a position, in selection order or in row order.</summary>
    Public Function Item(Index As Integer, Optional OrderType As BoOrderType = BoOrderType.ot_SelectionOrder) As Integer
        Return If(OrderType = BoOrderType.ot_SelectionOrder, mList(Index), mList.OrderBy(Function(x) x).ElementAt(Index))
    End Function

    Friend Function Has(Row As Integer) As Boolean
        Return mList.Contains(Row)
    End Function
End Class

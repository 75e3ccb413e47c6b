' Stand-in for the SAP Business One DI API over a SQLite company file: the generic table-backed
' business object. Each object type is a class whose auto-implemented properties are columns of its
' table (the column is the property's name unless <Col("...")> says otherwise); its properties of a
' DIRows type are child collections kept in their own tables (lines, prices, addresses...).
' Values live in rows (column -> value, as stored); Pull copies the current row into the properties,
' Push copies the properties back. User fields (U_...) are read and written in the row itself.
Imports System.Globalization
Imports System.Reflection
Imports System.Xml

''' <summary>
''' Each business object class is mapped by reflection onto a table row: Map pairs every simple
''' property backed by a "_Name" field with its column and caches the result per type. Rows are
''' case-insensitive dictionaries in which the child collections hang under "#" plus the property
''' name. GetByKey reads the row and, through LoadUnder, its children recursively. Bind and Pull
''' then show the first row. Add, Update and Remove first Push the properties back, then write
''' inside Comp.Write, where SaveUnder deletes each line collection and inserts it again, giving new
''' lines the next line number. ToXml and RowsFromXml turn the same nested rows into XML sections
''' and back, linking lines to their parent through BaseLineNumber.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Friend Class ColAttribute
    Inherits Attribute
    Public ReadOnly Name As String
    Public Sub New(pName As String)
        Name = pName
    End Sub
End Class

Friend Class PropMap
    Public Prop As PropertyInfo
    Public Store As FieldInfo
    Public Col As String
End Class

Public MustInherit Class DIRows
    Friend Comp As Company
    Friend Table As String
    ' Column numbering the rows under one parent (Nothing: a single row per parent).
    Friend LineCol As String
    ' Pairs: own column, parent column.
    Friend Links As String() = {}
    Friend Rows As New List(Of Dictionary(Of String, Object))
    Friend Cur As Integer
    Friend Kids As New List(Of KeyValuePair(Of String, DIRows))
    Private Shared ReadOnly MapCache As New Dictionary(Of Type, List(Of PropMap))

    Friend Sub New(pTable As String, pLineCol As String, ParamArray pLinks As String())
        Table = pTable
        LineCol = pLineCol
        Links = pLinks
    End Sub

    Friend Shared Function NewRow() As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    End Function

    Friend Overridable Sub Attach(pComp As Company, pRows As List(Of Dictionary(Of String, Object)))
        Comp = pComp
        For Each p As PropertyInfo In [GetType]().GetProperties()
            If GetType(DIRows).IsAssignableFrom(p.PropertyType) AndAlso p.GetIndexParameters().Length = 0 Then Kids.Add(New KeyValuePair(Of String, DIRows)(p.Name, CType(p.GetValue(Me, Nothing), DIRows)))
        Next
        For Each k As KeyValuePair(Of String, DIRows) In Kids
            k.Value.Attach(pComp, Nothing)
        Next
        Bind(pRows)
    End Sub

    ' Takes pRows (Nothing: one blank row) as this collection's rows and shows the first.
    Friend Sub Bind(pRows As List(Of Dictionary(Of String, Object)))
        If pRows Is Nothing Then pRows = New List(Of Dictionary(Of String, Object))
        If pRows.Count = 0 Then pRows.Add(NewRow())
        Rows = pRows
        Cur = 0
        Pull()
    End Sub

    Friend ReadOnly Property Row As Dictionary(Of String, Object)
        Get
            Return Rows(Cur)
        End Get
    End Property

    Friend Shared Function Map(t As Type) As List(Of PropMap)
        SyncLock MapCache
            Dim res As List(Of PropMap) = Nothing
            If MapCache.TryGetValue(t, res) Then Return res
            res = New List(Of PropMap)
            For Each p As PropertyInfo In t.GetProperties()
                Dim pt As Type = p.PropertyType
                If Not (pt.IsPrimitive OrElse pt.IsEnum OrElse pt Is GetType(String) OrElse pt Is GetType(Date)) OrElse p.GetIndexParameters().Length > 0 Then Continue For
                Dim st As FieldInfo = Nothing
                Dim tt As Type = t
                While st Is Nothing AndAlso tt IsNot Nothing
                    st = tt.GetField("_" & p.Name, BindingFlags.Instance Or BindingFlags.NonPublic)
                    tt = tt.BaseType
                End While
                If st Is Nothing Then Continue For
                Dim c As ColAttribute = CType(Attribute.GetCustomAttribute(p, GetType(ColAttribute)), ColAttribute)
                res.Add(New PropMap With {.Prop = p, .Store = st, .Col = If(c Is Nothing, p.Name, c.Name)})
            Next
            MapCache(t) = res
            Return res
        End SyncLock
    End Function

    ' Current row -> properties, and the child collections of the current row.
    Friend Sub Pull()
        For Each m As PropMap In Map([GetType]())
            Dim v As Object = Nothing
            Row.TryGetValue(m.Col, v)
            m.Store.SetValue(Me, FromDb(v, m.Prop.PropertyType))
        Next
        For Each k As KeyValuePair(Of String, DIRows) In Kids
            Dim l As Object = Nothing
            If Not Row.TryGetValue("#" & k.Key, l) Then
                l = New List(Of Dictionary(Of String, Object))
                Row("#" & k.Key) = l
            End If
            k.Value.Bind(CType(l, List(Of Dictionary(Of String, Object))))
        Next
    End Sub

    ' Properties -> current row, and the child collections (read-only properties come from the company).
    Friend Sub Push()
        For Each m As PropMap In Map([GetType]())
            If m.Prop.CanWrite Then Row(m.Col) = ToDb(m.Store.GetValue(Me))
        Next
        For Each k As KeyValuePair(Of String, DIRows) In Kids
            k.Value.Push()
        Next
    End Sub

    Friend Shared Function ToDb(v As Object) As Object
        If v Is Nothing Then Return Nothing
        If TypeOf v Is Date Then
            Dim d As Date = CDate(v)
            If d <= New Date(1899, 12, 30) Then Return Nothing
            Return SqliteCompany.DateText(d)
        End If
        If v.GetType().IsEnum Then
            ' A value that names no member (a blank line's) is kept as its number.
            Dim f As FieldInfo = v.GetType().GetField(v.ToString())
            Dim a As DbAttribute = If(f Is Nothing, Nothing, CType(Attribute.GetCustomAttribute(f, GetType(DbAttribute)), DbAttribute))
            Return If(a Is Nothing, CObj(Convert.ToInt32(v)), a.Code)
        End If
        Return v
    End Function

    Friend Shared Function FromDb(v As Object, t As Type) As Object
        If t.IsEnum Then
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return [Enum].ToObject(t, 0)
            For Each f As FieldInfo In t.GetFields(BindingFlags.Public Or BindingFlags.Static)
                Dim a As DbAttribute = CType(Attribute.GetCustomAttribute(f, GetType(DbAttribute)), DbAttribute)
                If a IsNot Nothing AndAlso a.Code = CStr(v).Trim() Then Return f.GetValue(Nothing)
            Next
            Return [Enum].ToObject(t, Convert.ToInt32(v))
        End If
        If v Is Nothing OrElse TypeOf v Is DBNull Then
            If t Is GetType(String) Then Return ""
            If t Is GetType(Date) Then Return New Date(1899, 12, 30)
            Return Activator.CreateInstance(t)
        End If
        If t Is GetType(Date) AndAlso TypeOf v Is String Then Return ParseDate(CStr(v))
        Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function ParseDate(s As String) As Date
        Dim d As Date
        If Date.TryParseExact(s, {"yyyyMMdd", "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Return Date.Parse(s, CultureInfo.InvariantCulture)
    End Function

    ' A row where nothing was set is not saved.
    Friend Function IsBlank(r As Dictionary(Of String, Object)) As Boolean
        For Each kv As KeyValuePair(Of String, Object) In r
            If kv.Key.StartsWith("#") OrElse Array.IndexOf(Links, kv.Key) >= 0 Then Continue For
            Dim v As Object = kv.Value
            If v Is Nothing OrElse TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then Continue For
            If (TypeOf v Is Integer OrElse TypeOf v Is Double OrElse TypeOf v Is Long) AndAlso Convert.ToDouble(v) = 0 Then Continue For
            Dim m As PropMap = Map([GetType]()).Find(Function(x) String.Equals(x.Col, kv.Key, StringComparison.OrdinalIgnoreCase))
            If m IsNot Nothing AndAlso m.Prop.PropertyType.IsEnum AndAlso Equals(v, ToDb([Enum].ToObject(m.Prop.PropertyType, 0))) Then Continue For
            Return False
        Next
        Return True
    End Function

    ' Reads the rows of this collection under pParent (and theirs), from the company.
    Friend Sub LoadUnder(pParent As Dictionary(Of String, Object), pKey As String)
        ' A collection whose table the company lacks (extensions of some document types) stays empty.
        If Comp.Columns(Table).Count = 0 Then
            pParent(pKey) = New List(Of Dictionary(Of String, Object))
            Return
        End If
        Dim where As New List(Of String), vals As New List(Of Object)
        For i As Integer = 0 To Links.Length - 1 Step 2
            where.Add("""" & Links(i) & """=@p" & vals.Count)
            vals.Add(pParent(Links(i + 1)))
        Next
        Dim res As SqlResult = Comp.Run("SELECT * FROM """ & Table & """ WHERE " & String.Join(" AND ", where) & If(LineCol Is Nothing, "", " ORDER BY """ & LineCol & """"), vals.ToArray())
        Dim l As New List(Of Dictionary(Of String, Object))
        For Each r As Object() In res.Rows
            Dim d As Dictionary(Of String, Object) = NewRow()
            For i As Integer = 0 To res.Names.Count - 1
                d(res.Names(i)) = If(TypeOf r(i) Is DBNull, Nothing, r(i))
            Next
            For Each k As KeyValuePair(Of String, DIRows) In Kids
                k.Value.LoadUnder(d, "#" & k.Key)
            Next
            l.Add(d)
        Next
        pParent(pKey) = l
    End Sub

    ' Replaces the rows of this collection under pParent (and theirs) in the company. A collection
    ' with a single row per parent shares it with others (tax and address extensions): it is updated.
    Friend Sub SaveUnder(pParent As Dictionary(Of String, Object), pKey As String, Optional pDelete As Boolean = False)
        Dim l As Object = Nothing
        pParent.TryGetValue(pKey, l)
        If Comp.Columns(Table).Count = 0 Then
            If l IsNot Nothing AndAlso Not CType(l, List(Of Dictionary(Of String, Object))).TrueForAll(AddressOf IsBlank) Then Throw New DIException(-1, "Table inexistante : " & Table)
            Return
        End If
        Dim where As New List(Of String), vals As New List(Of Object)
        For i As Integer = 0 To Links.Length - 1 Step 2
            where.Add("""" & Links(i) & """=@p" & vals.Count)
            vals.Add(pParent(Links(i + 1)))
        Next
        If LineCol Is Nothing AndAlso Not pDelete Then
            If l Is Nothing OrElse IsBlank(CType(l, List(Of Dictionary(Of String, Object)))(0)) Then Return
            Dim r As Dictionary(Of String, Object) = CType(l, List(Of Dictionary(Of String, Object)))(0)
            If Comp.Run("SELECT 1 FROM """ & Table & """ WHERE " & String.Join(" AND ", where), vals.ToArray()).Rows.Count = 0 Then
                For i As Integer = 0 To Links.Length - 1 Step 2
                    r(Links(i)) = pParent(Links(i + 1))
                Next
                Insert(r)
                Return
            End If
            Dim sets As New List(Of String)
            For Each kv As KeyValuePair(Of String, Object) In r
                If Comp.Columns(Table).Contains(kv.Key) AndAlso Array.IndexOf(Links, kv.Key) < 0 AndAlso (kv.Key.StartsWith("U_") OrElse Map([GetType]()).Exists(Function(m) String.Equals(m.Col, kv.Key, StringComparison.OrdinalIgnoreCase))) Then
                    sets.Add("""" & kv.Key & """=@p" & vals.Count)
                    vals.Add(kv.Value)
                End If
            Next
            If sets.Count > 0 Then Comp.Run("UPDATE """ & Table & """ SET " & String.Join(",", sets) & " WHERE " & String.Join(" AND ", where), vals.ToArray())
            Return
        End If
        Comp.Run("DELETE FROM """ & Table & """ WHERE " & String.Join(" AND ", where), vals.ToArray())
        If l Is Nothing OrElse pDelete Then Return
        ' Rows keep their line number; new rows take the next one.
        Dim n As Integer = -1
        For Each r As Dictionary(Of String, Object) In CType(l, List(Of Dictionary(Of String, Object)))
            Dim v As Object = Nothing
            If r.TryGetValue(LineCol, v) AndAlso IsNumeric(v) Then n = Math.Max(n, CInt(v))
        Next
        For Each r As Dictionary(Of String, Object) In CType(l, List(Of Dictionary(Of String, Object)))
            If IsBlank(r) Then Continue For
            For i As Integer = 0 To Links.Length - 1 Step 2
                r(Links(i)) = pParent(Links(i + 1))
            Next
            If Not r.ContainsKey(LineCol) OrElse r(LineCol) Is Nothing Then
                n += 1
                r(LineCol) = n
            End If
            Insert(r)
            For Each k As KeyValuePair(Of String, DIRows) In Kids
                k.Value.SaveUnder(r, "#" & k.Key)
            Next
        Next
    End Sub

    Friend Sub Insert(r As Dictionary(Of String, Object))
        InsertInto(Comp, Table, r)
    End Sub

    ' Inserts the values of r whose keys are columns of pTable.
    Friend Shared Sub InsertInto(pComp As Company, pTable As String, r As Dictionary(Of String, Object))
        Dim cols As New List(Of String), ps As New List(Of String), vals As New List(Of Object)
        For Each kv As KeyValuePair(Of String, Object) In r
            If pComp.Columns(pTable).Contains(kv.Key) Then
                cols.Add("""" & kv.Key & """")
                ps.Add("@p" & vals.Count)
                vals.Add(kv.Value)
            End If
        Next
        pComp.Run("INSERT INTO """ & pTable & """ (" & String.Join(",", cols) & ") VALUES (" & String.Join(",", ps) & ")", vals.ToArray())
    End Sub

    ' XML: one section named after the type, a <row> per row, an element per property and user field.
    Friend Sub ToXml(pBO As XmlElement, pRows As List(Of Dictionary(Of String, Object)), pParentLine As Integer)
        Dim doc As XmlDocument = pBO.OwnerDocument
        Dim name As String = [GetType]().Name
        Dim sect As XmlElement = CType(pBO.SelectSingleNode(name), XmlElement)
        If sect Is Nothing Then sect = CType(pBO.AppendChild(doc.CreateElement(name)), XmlElement)
        For i As Integer = 0 To pRows.Count - 1
            Dim r As Dictionary(Of String, Object) = pRows(i)
            If pRows.Count > 1 AndAlso IsBlank(r) Then Continue For
            Dim x As XmlElement = CType(sect.AppendChild(doc.CreateElement("row")), XmlElement)
            If pParentLine >= 0 Then x.AppendChild(doc.CreateElement("BaseLineNumber")).InnerText = pParentLine.ToString()
            For Each m As PropMap In Map([GetType]())
                Dim v As Object = Nothing
                r.TryGetValue(m.Col, v)
                Dim pv As Object = FromDb(v, m.Prop.PropertyType)
                x.AppendChild(doc.CreateElement(m.Prop.Name)).InnerText = If(m.Prop.PropertyType.IsEnum, pv.ToString(), DIObject.ToXmlText(pv))
            Next
            For Each kv As KeyValuePair(Of String, Object) In r
                If kv.Key.StartsWith("U_", StringComparison.OrdinalIgnoreCase) Then x.AppendChild(doc.CreateElement(kv.Key)).InnerText = DIObject.ToXmlText(kv.Value)
            Next
            For Each k As KeyValuePair(Of String, DIRows) In Kids
                Dim l As Object = Nothing
                If r.TryGetValue("#" & k.Key, l) Then k.Value.ToXml(pBO, CType(l, List(Of Dictionary(Of String, Object))), If(LineCol Is Nothing, -1, i))
            Next
        Next
    End Sub

    ' Rebuilds the rows from the XML sections (rows of nested collections carry BaseLineNumber).
    Friend Function RowsFromXml(pBO As XmlNode, pParentLine As Integer) As List(Of Dictionary(Of String, Object))
        Dim l As New List(Of Dictionary(Of String, Object))
        Dim maps As List(Of PropMap) = Map([GetType]())
        For Each x As XmlNode In pBO.SelectNodes([GetType]().Name & "/row")
            Dim bl As XmlNode = x.SelectSingleNode("BaseLineNumber")
            If pParentLine >= 0 AndAlso bl IsNot Nothing AndAlso CInt(bl.InnerText) <> pParentLine Then Continue For
            Dim r As Dictionary(Of String, Object) = NewRow()
            For Each e As XmlNode In x.ChildNodes
                If e.NodeType <> XmlNodeType.Element Then Continue For
                Dim m As PropMap = maps.Find(Function(p) p.Prop.Name = e.Name)
                If m IsNot Nothing Then
                    Dim t As Type = m.Prop.PropertyType
                    Dim v As Object
                    If e.InnerText = "" AndAlso t IsNot GetType(String) Then
                        v = Nothing
                    ElseIf t.IsEnum Then
                        v = If(IsNumeric(e.InnerText), [Enum].ToObject(t, CInt(e.InnerText)), [Enum].Parse(t, e.InnerText))
                    ElseIf t Is GetType(Date) Then
                        v = ParseDate(e.InnerText)
                    Else
                        v = Convert.ChangeType(e.InnerText, t, CultureInfo.InvariantCulture)
                    End If
                    r(m.Col) = ToDb(v)
                ElseIf e.Name.StartsWith("U_") Then
                    r(e.Name) = If(e.InnerText = "", Nothing, e.InnerText)
                End If
            Next
            For Each k As KeyValuePair(Of String, DIRows) In Kids
                r("#" & k.Key) = k.Value.RowsFromXml(pBO, If(LineCol Is Nothing, -1, l.Count))
            Next
            l.Add(r)
        Next
        Return l
    End Function
End Class

' A line collection (lines of a document, prices of an item...): a current line among its rows.
Public MustInherit Class DILines
    Inherits DIRows

    Friend Sub New(pTable As String, pLineCol As String, ParamArray pLinks As String())
        MyBase.New(pTable, pLineCol, pLinks)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Rows.Count
        End Get
    End Property

    Public Sub SetCurrentLine(ByVal LineNum As Integer)
        If LineNum < 0 OrElse LineNum >= Rows.Count Then Throw New ArgumentOutOfRangeException("LineNum", "Ligne " & LineNum & " inexistante.")
        Push()
        Cur = LineNum
        Pull()
    End Sub

    Public Sub Add()
        Push()
        Rows.Add(NewRow())
        Cur = Rows.Count - 1
        Pull()
    End Sub

    Public Sub Delete()
        Rows.RemoveAt(Cur)
        If Rows.Count = 0 Then Rows.Add(NewRow())
        Cur = Math.Min(Cur, Rows.Count - 1)
        Pull()
    End Sub

End Class

' A business object: one row of its table, found by its key columns.
Public MustInherit Class DIObject
    Inherits DIRows
    Friend Keys As String()
    ' Key filled by Add from the table's highest value + 1.
    Friend AutoKey As String

    Friend Sub New(pTable As String, ParamArray pKeys As String())
        MyBase.New(pTable, Nothing)
        Keys = pKeys
    End Sub

    Friend Overloads Function Attach(pComp As Company) As DIObject
        Attach(pComp, Nothing)
        Return Me
    End Function

    Public ReadOnly Property Browser As DataBrowser
        Get
            Return New DataBrowser(Me)
        End Get
    End Property

    Private Function KeyWhere(pValues As Object(), ByRef pVals As List(Of Object)) As String
        Dim where As New List(Of String)
        pVals = New List(Of Object)
        For i As Integer = 0 To Keys.Length - 1
            where.Add("""" & Keys(i) & """=@p" & i)
            pVals.Add(pValues(i))
        Next
        Return String.Join(" AND ", where)
    End Function

    Public Overridable Function GetByKey(ParamArray Key As Object()) As Boolean
        Dim vals As List(Of Object) = Nothing
        Dim w As String = KeyWhere(Key, vals)
        Dim res As SqlResult = Comp.Run("SELECT * FROM """ & Table & """ WHERE " & w, vals.ToArray())
        If res.Rows.Count = 0 Then
            Comp.SetError(-2028, "Aucun enregistrement correspondant trouvé (" & Table & ")")
            Return False
        End If
        Dim d As Dictionary(Of String, Object) = NewRow()
        For i As Integer = 0 To res.Names.Count - 1
            d(res.Names(i)) = If(TypeOf res.Rows(0)(i) Is DBNull, Nothing, res.Rows(0)(i))
        Next
        For Each k As KeyValuePair(Of String, DIRows) In Kids
            k.Value.LoadUnder(d, "#" & k.Key)
        Next
        Bind(New List(Of Dictionary(Of String, Object)) From {d})
        Return True
    End Function

    Private Function KeyValues() As Object()
        Dim l As New List(Of Object)
        For Each k As String In Keys
            l.Add(If(Row.ContainsKey(k), Row(k), Nothing))
        Next
        Return l.ToArray()
    End Function

    Protected Function Exists() As Boolean
        Dim vals As List(Of Object) = Nothing
        Return Comp.Run("SELECT 1 FROM """ & Table & """ WHERE " & KeyWhere(KeyValues(), vals), vals.ToArray()).Rows.Count > 0
    End Function

    Public Overridable Function Add() As Integer
        Push()
        Return Comp.Write(Sub() AddRow())
    End Function

    Friend Overridable Sub AddRow()
        If AutoKey IsNot Nothing Then
            ' The new key is the table's highest value plus one, so a key freed by deleting the
            ' last record is given out again. The DI API takes new entry numbers from the
            ' company's object numbering instead, so keys made here can differ from those a real
            ' company would assign.
            Row(AutoKey) = CInt(Comp.Run("SELECT IFNULL(MAX(""" & AutoKey & """),0)+1 FROM """ & Table & """").Rows(0)(0))
        End If
        If Comp.Columns(Table).Contains("ObjType") Then Row("ObjType") = CInt(TypeCode()).ToString()
        If Exists() Then Throw New DIException(-2035, "Cet enregistrement existe déjà (" & Table & ")")
        Insert(Row)
        For Each k As KeyValuePair(Of String, DIRows) In Kids
            k.Value.SaveUnder(Row, "#" & k.Key)
        Next
        Comp.NewKey = String.Join(vbTab, Array.ConvertAll(KeyValues(), Function(v) Convert.ToString(v, CultureInfo.InvariantCulture)))
        Pull()
    End Sub

    Public Overridable Function Update() As Integer
        Push()
        Return Comp.Write(Sub() UpdateRow())
    End Function

    Friend Overridable Sub UpdateRow()
        If Not Exists() Then Throw New DIException(-2028, "Aucun enregistrement correspondant trouvé (" & Table & ")")
        Dim sets As New List(Of String), vals As New List(Of Object)
        For Each kv As KeyValuePair(Of String, Object) In Row
            If Comp.Columns(Table).Contains(kv.Key) AndAlso Array.IndexOf(Keys, kv.Key) < 0 Then
                sets.Add("""" & kv.Key & """=@p" & vals.Count)
                vals.Add(kv.Value)
            End If
        Next
        Dim where As New List(Of String)
        For Each k As String In Keys
            where.Add("""" & k & """=@p" & vals.Count)
            vals.Add(Row(k))
        Next
        If sets.Count > 0 Then Comp.Run("UPDATE """ & Table & """ SET " & String.Join(",", sets) & " WHERE " & String.Join(" AND ", where), vals.ToArray())
        For Each k As KeyValuePair(Of String, DIRows) In Kids
            k.Value.SaveUnder(Row, "#" & k.Key)
        Next
        Pull()
    End Sub

    Public Overridable Function Remove() As Integer
        Push()
        Return Comp.Write(Sub() RemoveRow())
    End Function

    Friend Overridable Sub RemoveRow()
        If Not Exists() Then Throw New DIException(-2028, "Aucun enregistrement correspondant trouvé (" & Table & ")")
        For Each k As KeyValuePair(Of String, DIRows) In Kids
            k.Value.SaveUnder(Row, "#" & k.Key, True)
        Next
        Dim vals As List(Of Object) = Nothing
        Comp.Run("DELETE FROM """ & Table & """ WHERE " & KeyWhere(KeyValues(), vals), vals.ToArray())
    End Sub

    Friend Shared Function NewBO(pDoc As XmlDocument, pObject As String) As XmlElement
        Dim bo As XmlElement = CType(pDoc.AppendChild(pDoc.CreateElement("BOM")).AppendChild(pDoc.CreateElement("BO")), XmlElement)
        bo.AppendChild(pDoc.CreateElement("AdmInfo")).AppendChild(pDoc.CreateElement("Object")).InnerText = pObject
        Return bo
    End Function

    Friend Shared Function ToXmlText(v As Object) As String
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ' The object's own XML form: <BOM><BO><AdmInfo><Object>type</Object></AdmInfo><Type><row>...
    Public Function GetAsXML() As String
        ' The layout is always the same here, whatever the company's XmlExportType is set to. In
        ' the DI API that setting changes what GetAsXML and SaveXML produce.
        Push()
        Dim doc As New XmlDocument()
        ToXml(NewBO(doc, CInt(TypeCode()).ToString()), Rows, -1)
        Return doc.OuterXml
    End Function

    Public Sub SaveXML(ByRef FileName As String)
        IO.File.WriteAllText(FileName, GetAsXML())
    End Sub

    Friend Sub FromXml(pBO As XmlNode)
        Bind(RowsFromXml(pBO, -1))
    End Sub

    Friend MustOverride Function TypeCode() As BoObjectTypes
End Class

' Walks a recordset's rows and loads the object of each (its key columns, else the first column).
Public Class DataBrowser
    Private ReadOnly Obj As DIObject
    Private Shared ReadOnly RsOf As New Runtime.CompilerServices.ConditionalWeakTable(Of DIObject, Recordset)

    Friend Sub New(pObj As DIObject)
        Obj = pObj
    End Sub

    Public Property Recordset As Recordset
        Get
            Dim rs As Recordset = Nothing
            RsOf.TryGetValue(Obj, rs)
            Return rs
        End Get
        Set(value As Recordset)
            RsOf.Remove(Obj)
            RsOf.Add(Obj, value)
            value.MoveFirst()
            Load()
        End Set
    End Property

    Private Sub Load()
        Dim rs As Recordset = Recordset
        If rs.EoF Then Return
        Dim key As New List(Of Object)
        For Each k As String In Obj.Keys
            key.Add(If(rs.Res.Names.Exists(Function(n) String.Equals(n, k, StringComparison.OrdinalIgnoreCase)), rs.Fields.Item(k).Value, rs.Fields.Item(key.Count).Value))
        Next
        Obj.GetByKey(key.ToArray())
    End Sub

    Public ReadOnly Property EoF As Boolean
        Get
            Return Recordset Is Nothing OrElse Recordset.EoF
        End Get
    End Property

    Public Sub MoveNext()
        Recordset.MoveNext()
        Load()
    End Sub

    Public Sub ReadXml(ByVal FileName As String, ByVal ObjectIndex As Integer)
        Dim doc As New XmlDocument()
        If Obj.Comp.XMLAsString OrElse FileName.TrimStart().StartsWith("<") Then doc.LoadXml(FileName) Else doc.Load(FileName)
        Obj.FromXml(doc.SelectNodes("/BOM/BO")(ObjectIndex))
    End Sub
End Class

Public Interface IUserFields
    ReadOnly Property Fields As Fields
End Interface

' The user fields (U_ columns) of an object's or a line's current row.
Public Class UserFields
    Implements IUserFields
    Private ReadOnly Owner As DIRows

    Friend Sub New(pOwner As DIRows)
        Owner = pOwner
    End Sub

    Public ReadOnly Property Fields As Fields Implements IUserFields.Fields
        Get
            Dim defs As New Dictionary(Of String, Object())(StringComparer.OrdinalIgnoreCase)
            For Each r As Object() In Owner.Comp.Run("SELECT ""AliasID"", ""TypeID"", ""Dflt"", ""RTable"" FROM CUFD WHERE ""TableID""=@p0", Owner.Table).Rows
                defs("U_" & CStr(r(0))) = r
            Next
            Dim l As New List(Of Field)
            For Each c As String In Owner.Comp.Columns(Owner.Table)
                If Not c.StartsWith("U_", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim col As String = c
                Dim d As Object() = If(defs.ContainsKey(c), defs(c), {Nothing, "A", "", ""})
                l.Add(New Field(c, CType(DIRows.FromDb(d(1), GetType(BoFieldTypes)), BoFieldTypes),
                    Function()
                        Dim v As Object = Nothing
                        Owner.Row.TryGetValue(col, v)
                        Return v
                    End Function,
                    Sub(v) Owner.Row(col) = DIRows.ToDb(v), Convert.ToString(d(2)), Convert.ToString(d(3))))
            Next
            Return New Fields(l)
        End Get
    End Property
End Class

' Stand-in for the SAP Business One client UI API (SAPbouiCOM): a form's data table, held in memory.
' ExecuteQuery fills it from the DI company the client is logged into; SerializeAsXML/LoadSerializedXML use the
' <DataTable Uid><Columns><Column Uid Type MaxLength/></Columns><Rows><Row><Cells><Cell><ColumnUid/><Value/>... shape.
Imports System.Globalization
Imports System.Xml

Public Class DataTable
    Private ReadOnly mForm As Form
    Friend ReadOnly Data As New List(Of List(Of Object))

    Friend Sub New(f As Form, UID As String)
        mForm = f
        UniqueID = UID
        Columns = New DataColumns(Me)
        Rows = New DataRows(Me)
    End Sub

    Public ReadOnly Property UniqueID As String
    Public ReadOnly Property Columns As DataColumns
    Public ReadOnly Property Rows As DataRows

    ''' <summary>A cell by column (position or name) and row (from 0).</summary>
    Public Function GetValue(Column As Object, rowIndex As Integer) As Object
        Return Data(rowIndex)(Columns.IndexOf(Column))
    End Function

    Public Sub SetValue(Column As Object, rowIndex As Integer, Value As Object)
        Dim i As Integer = Columns.IndexOf(Column)
        Data(rowIndex)(i) = Columns.Item(i).ToValue(Value)
    End Sub

    ''' <summary>Replaces the columns and rows with the result of the query, run on the client's DI company.</summary>
    Public Sub ExecuteQuery(Query As String)
        Dim rs As SAPbobsCOM.Recordset = CType(mForm.App.Company.GetDICompany(), SAPbobsCOM.Company).GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        rs.DoQuery(Query)
        Clear()
        For i As Integer = 0 To rs.Fields.Count - 1
            Dim t As BoFieldsType
            Select Case rs.Fields.Item(i).Type
                Case SAPbobsCOM.BoFieldTypes.db_Numeric : t = BoFieldsType.ft_Integer
                Case SAPbobsCOM.BoFieldTypes.db_Float : t = BoFieldsType.ft_Float
                Case SAPbobsCOM.BoFieldTypes.db_Date : t = BoFieldsType.ft_Date
                Case SAPbobsCOM.BoFieldTypes.db_Memo : t = BoFieldsType.ft_Text
                Case Else : t = BoFieldsType.ft_AlphaNumeric
            End Select
            Columns.Add(rs.Fields.Item(i).Name, t, If(t = BoFieldsType.ft_AlphaNumeric, 254, 0))
        Next
        While Not rs.EoF
            Rows.Add()
            For i As Integer = 0 To Columns.Count - 1
                Data(Data.Count - 1)(i) = Columns.Item(i).ToValue(rs.Fields.Item(i).Value)
            Next
            rs.MoveNext()
        End While
    End Sub

    Public Sub Clear()
        Data.Clear()
        Columns.RemoveAll()
    End Sub

    ''' <summary>
    ''' XmlSelect is ignored in this stub, so the columns and the rows are always written. In SAP
    ''' Business One only dxs_All writes both.
    ''' </summary>
    Public Function SerializeAsXML(XmlSelect As BoDataTableXmlSelect) As String
        Dim doc As New XmlDocument
        Dim root As XmlElement = CType(doc.AppendChild(doc.CreateElement("DataTable")), XmlElement)
        root.SetAttribute("Uid", UniqueID)
        Dim cols As XmlNode = root.AppendChild(doc.CreateElement("Columns"))
        For i As Integer = 0 To Columns.Count - 1
            Dim c As XmlElement = CType(cols.AppendChild(doc.CreateElement("Column")), XmlElement)
            c.SetAttribute("Uid", Columns.Item(i).Name)
            c.SetAttribute("Type", CStr(CInt(Columns.Item(i).Type)))
            c.SetAttribute("MaxLength", CStr(Columns.Item(i).MaxLength))
        Next
        Dim rws As XmlNode = root.AppendChild(doc.CreateElement("Rows"))
        For r As Integer = 0 To Data.Count - 1
            Dim cells As XmlNode = rws.AppendChild(doc.CreateElement("Row")).AppendChild(doc.CreateElement("Cells"))
            For i As Integer = 0 To Columns.Count - 1
                Dim cell As XmlNode = cells.AppendChild(doc.CreateElement("Cell"))
                cell.AppendChild(doc.CreateElement("ColumnUid")).InnerText = Columns.Item(i).Name
                cell.AppendChild(doc.CreateElement("Value")).InnerText = Columns.Item(i).ToText(Data(r)(i))
            Next
        Next
        Return "<?xml version=""1.0"" encoding=""UTF-16""?>" & doc.OuterXml
    End Function

    ''' <summary>Replaces the columns (when the XML has some) and the rows with those of the XML.</summary>
    Public Sub LoadSerializedXML(XmlSelect As BoDataTableXmlSelect, XmlStr As String)
        ' XmlSelect is ignored here too: the XML is read the same way whichever value is passed.
        Dim doc As New XmlDocument
        doc.LoadXml(XmlStr)
        Dim cols As List(Of XmlElement) = BatchXml.Kids(doc.DocumentElement, "Columns/Column")
        If cols.Count > 0 Then Clear() Else Data.Clear()
        For Each c In cols
            Columns.Add(BatchXml.Attr(c, "Uid"), CType(BatchXml.Num(c, "Type", BoFieldsType.ft_AlphaNumeric), BoFieldsType), BatchXml.Num(c, "MaxLength", 0))
        Next
        For Each rw In BatchXml.Kids(doc.DocumentElement, "Rows/Row")
            Rows.Add()
            For Each cell In BatchXml.Kids(rw, "Cells/Cell")
                Dim i As Integer = Columns.IndexOf(BatchXml.Kids(cell, "ColumnUid")(0).InnerText)
                Dim v As List(Of XmlElement) = BatchXml.Kids(cell, "Value")
                Data(Data.Count - 1)(i) = Columns.Item(i).FromText(If(v.Count = 0, "", v(0).InnerText))
            Next
        Next
    End Sub
End Class

Public Class DataColumns
    Private ReadOnly mTable As DataTable
    Private ReadOnly mList As New List(Of DataColumn)

    Friend Sub New(t As DataTable)
        mTable = t
    End Sub

    Public Function Add(UID As String, ColFieldType As BoFieldsType, Optional MaxLength As Integer = 0) As DataColumn
        If mList.Exists(Function(x) x.Name = UID) Then Throw New Exception("DataColumns.Add: column " & UID & " already exists")
        Dim c As New DataColumn(UID, ColFieldType, MaxLength)
        mList.Add(c)
        For Each r In mTable.Data
            r.Add(c.ToValue(Nothing))
        Next
        Return c
    End Function

    ''' <summary>A column by its position (number) or its name (string).</summary>
    Public Function Item(Index As Object) As DataColumn
        Return mList(IndexOf(Index))
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    Friend Function IndexOf(Column As Object) As Integer
        Dim i As Integer = If(TypeOf Column Is String, mList.FindIndex(Function(x) x.Name = CStr(Column)), CInt(Column))
        If i < 0 OrElse i >= mList.Count Then Throw New Exception("DataColumns: no column " & CStr(Column))
        Return i
    End Function

    Friend Sub RemoveAll()
        mList.Clear()
    End Sub

    Friend Function All() As List(Of DataColumn)
        Return mList
    End Function
End Class

''' <summary>A column: a date column holds Date, number columns Integer or Double, text columns String.</summary>
Public Class DataColumn
    Friend Sub New(pName As String, pType As BoFieldsType, pMaxLength As Integer)
        Name = pName
        Type = pType
        MaxLength = pMaxLength
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property Type As BoFieldsType
    Public ReadOnly Property MaxLength As Integer

    Friend Function ToValue(v As Object) As Object
        If TypeOf v Is DBNull Then v = Nothing
        Select Case Type
            Case BoFieldsType.ft_Date
                If v Is Nothing OrElse TypeOf v Is Date Then Return If(v, New Date)
                Return FromText(CStr(v))
            Case BoFieldsType.ft_Integer, BoFieldsType.ft_ShortNumber
                Return If(v Is Nothing, 0, CInt(v))
            Case BoFieldsType.ft_Float, BoFieldsType.ft_Quantity, BoFieldsType.ft_Price, BoFieldsType.ft_Rate, BoFieldsType.ft_Measure, BoFieldsType.ft_Sum, BoFieldsType.ft_Percent
                Return If(v Is Nothing, 0.0, CDbl(v))
            Case Else
                Return If(v Is Nothing, "", CStr(v))
        End Select
    End Function

    ' Text form used by the XML: dates yyyyMMdd, numbers with a point.
    Friend Function ToText(v As Object) As String
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Friend Function FromText(s As String) As Object
        Select Case Type
            Case BoFieldsType.ft_Date
                If s = "" Then Return New Date
                If s.Length = 8 AndAlso IsNumeric(s) Then Return Date.ParseExact(s, "yyyyMMdd", CultureInfo.InvariantCulture)
                Return Date.Parse(s, CultureInfo.InvariantCulture)
            Case BoFieldsType.ft_AlphaNumeric, BoFieldsType.ft_Text
                Return s
            Case Else
                Return ToValue(If(s = "", 0, Double.Parse(s, CultureInfo.InvariantCulture)))
        End Select
    End Function
End Class

Public Class DataRows
    Private ReadOnly mTable As DataTable

    Friend Sub New(t As DataTable)
        mTable = t
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mTable.Data.Count
        End Get
    End Property

    ''' <summary>Adds empty rows at the end.</summary>
    Public Sub Add(Optional Count As Integer = 1)
        For n As Integer = 1 To Count
            mTable.Data.Add(mTable.Columns.All().Select(Function(c) c.ToValue(Nothing)).ToList())
        Next
    End Sub
End Class

' Shared by the stand-ins for the SAP Business One DI API and for Microsoft ADO (compiled into both):
' opens a company file <folder>/<database>.sqlite, adapts the project's SQL where SQLite lacks what it
' uses, and reads a statement's rows into memory.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Class SqlResult
    Public Names As New List(Of String)
    Public DeclTypes As New List(Of String)
    Public Rows As New List(Of Object())

    Public Function IndexOf(pName As String) As Integer
        For i As Integer = 0 To Names.Count - 1
            If String.Equals(Names(i), pName, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Throw New ArgumentException("Champ introuvable : " & pName)
    End Function
End Class

Friend Module SqliteCompany

    Public Function FilePath(pFolder As String, pDatabase As String) As String
        Return Path.Combine(If(pFolder, ""), pDatabase & ".sqlite")
    End Function

    ' Opens an existing company file; throws when it is missing.
    Public Function OpenCompany(pFolder As String, pDatabase As String) As SqliteConnection
        Dim f As String = FilePath(pFolder, pDatabase)
        If String.IsNullOrEmpty(pDatabase) OrElse Not File.Exists(f) Then Throw New FileNotFoundException("Base de la société introuvable : " & f, f)
        Dim cn As New SqliteConnection("Data Source=" & f & ";FailIfMissing=True;Default Timeout=30")
        cn.Open()
        Return cn
    End Function

    ' The one place where the project's SQL (T-SQL / HANA) is adapted to SQLite, outside string literals:
    ' TOP n -> LIMIT n, ISNULL -> IFNULL, GETDATE() -> the local date and time; LOCK TABLE, COMMIT.
    Public Function Adapt(pSql As String) As String
        ' HANA's LOCK TABLE only checks the table here (SQLite lets one writer in at a time); a COMMIT
        ' run on its own has nothing to end, as each statement outside a transaction is committed.
        Dim lk As Match = Regex.Match(pSql, "^\s*LOCK\s+TABLE\s+(\S+)\s+IN\s+\w+\s+MODE\s*;?\s*$", RegexOptions.IgnoreCase)
        If lk.Success Then Return "SELECT 1 FROM " & lk.Groups(1).Value & " LIMIT 0"
        If Regex.IsMatch(pSql, "^\s*COMMIT\s*;?\s*$", RegexOptions.IgnoreCase) Then Return "SELECT 1 LIMIT 0"
        Dim parts As String() = Regex.Split(pSql, "('(?:[^']|'')*')")
        Dim top As String = Nothing
        For i As Integer = 0 To parts.Length - 1 Step 2
            Dim s As String = parts(i)
            s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bGETDATE\s*\(\s*\)", "datetime('now','localtime')", RegexOptions.IgnoreCase)
            Dim m As Match = Regex.Match(s, "^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If i = 0 AndAlso m.Success Then
                top = m.Groups(2).Value
                s = m.Groups(1).Value & s.Substring(m.Length)
            End If
            parts(i) = s
        Next
        Dim res As String = String.Join("", parts)
        If top IsNot Nothing Then res = res.TrimEnd().TrimEnd(";"c) & " LIMIT " & top
        Return res
    End Function

    ' Dates are kept as text, 'yyyy-MM-dd' (with the time when there is one), as SQLite compares them.
    Public Function DateText(pDate As Date) As String
        Return pDate.ToString(If(pDate.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), Globalization.CultureInfo.InvariantCulture)
    End Function

    ' Runs pSql (adapted) with the values @p0, @p1... and reads its rows.
    Public Function Run(pCn As SqliteConnection, pSql As String, pTrans As SqliteTransaction, ParamArray pValues As Object()) As SqlResult
        Dim res As New SqlResult
        Using cmd As New SqliteCommand(Adapt(pSql), pCn, pTrans)
            For i As Integer = 0 To pValues.Length - 1
                Dim v As Object = If(pValues(i), DBNull.Value)
                If TypeOf v Is Date Then v = DateText(CDate(v))
                cmd.Parameters.AddWithValue("@p" & i, v)
            Next
            Using rd As SqliteDataReader = cmd.ExecuteReader()
                For i As Integer = 0 To rd.FieldCount - 1
                    res.Names.Add(rd.GetName(i))
                    res.DeclTypes.Add(rd.GetDataTypeName(i))
                Next
                While rd.Read()
                    Dim row(rd.FieldCount - 1) As Object
                    For i As Integer = 0 To rd.FieldCount - 1
                        row(i) = rd.GetValue(i)
                        ' SQLite integers are 64-bit; SQL Server and the DI API give Integer where it fits.
                        If TypeOf row(i) Is Long AndAlso CLng(row(i)) >= Integer.MinValue AndAlso CLng(row(i)) <= Integer.MaxValue Then row(i) = CInt(row(i))
                    Next
                    res.Rows.Add(row)
                End While
            End Using
        End Using
        Return res
    End Function
End Module

' Shared by the stand-ins for the SAP Business One DI API and for Microsoft ADO (compiled into both):
' opens a company file <folder>/<database>.sqlite (another database of the server is the file of its name
' in the same folder), adapts the project's SQL where SQLite lacks what it
' uses (T-SQL's STUFF, LEN and FORMAT are added to SQLite as functions; SQL functions and procedures are only
' catalogued), and reads a statement's rows into memory.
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
        If Not TsqlFunctionsRegistered Then
            SqliteFunction.RegisterFunction(GetType(TsqlStuff))
            SqliteFunction.RegisterFunction(GetType(TsqlLen))
            SqliteFunction.RegisterFunction(GetType(TsqlFormat))
            TsqlFunctionsRegistered = True
        End If
        Dim cn As New SqliteConnection("Data Source=" & f & ";FailIfMissing=True;Default Timeout=30")
        cn.Open()
        For Each v As String In CatalogViews
            Using cmd As New SqliteCommand(String.Format(v, "'" & pDatabase.Replace("'", "''") & "'"), cn)
                cmd.ExecuteNonQuery()
            End Using
        Next
        Return cn
    End Function

    ' The catalog views of SQL Server and HANA that the project's schema probes read, as temporary
    ' views over sqlite_master and the catalogue of routines ({0}: the company, which is its HANA schema).
    Private ReadOnly CatalogViews As String() = {
        "CREATE TEMP VIEW ""sys.objects"" AS SELECT name, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'TR' END AS type FROM main.sqlite_master WHERE type IN ('table','view','trigger') " &
            "UNION ALL SELECT ROUTINE_NAME, CASE ROUTINE_TYPE WHEN 'PROCEDURE' THEN 'P' ELSE 'FN' END FROM main.""INFORMATION_SCHEMA.ROUTINES""",
        "CREATE TEMP VIEW sysobjects AS SELECT name, type AS xtype FROM ""sys.objects""",
        "CREATE TEMP VIEW ""INFORMATION_SCHEMA.TABLES"" AS SELECT name AS TABLE_NAME, CASE type WHEN 'table' THEN 'BASE TABLE' ELSE 'VIEW' END AS TABLE_TYPE FROM main.sqlite_master WHERE type IN ('table','view')",
        "CREATE TEMP VIEW table_columns AS SELECT m.name AS TABLE_NAME, c.name AS COLUMN_NAME, rtrim(substr(c.type, 1, instr(c.type || '(', '(') - 1)) AS TYPE_NAME, " &
            "CASE WHEN instr(c.type, '(') > 0 THEN CAST(substr(c.type, instr(c.type, '(') + 1) AS INTEGER) END AS LENGTH, " &
            "CASE WHEN instr(c.type, ',') > 0 THEN CAST(substr(c.type, instr(c.type, ',') + 1) AS INTEGER) END AS SCALE FROM main.sqlite_master m JOIN pragma_table_info(m.name) c WHERE m.type IN ('table','view')",
        "CREATE TEMP VIEW ""INFORMATION_SCHEMA.COLUMNS"" AS SELECT TABLE_NAME, COLUMN_NAME, lower(TYPE_NAME) AS DATA_TYPE, CASE WHEN SCALE IS NULL THEN LENGTH END AS CHARACTER_MAXIMUM_LENGTH, " &
            "CASE WHEN SCALE IS NOT NULL THEN LENGTH END AS NUMERIC_PRECISION, SCALE AS NUMERIC_SCALE FROM table_columns",
        "CREATE TEMP VIEW ""PUBLIC.OBJECTS"" AS SELECT {0} AS SCHEMA_NAME, name AS OBJECT_NAME, upper(type) AS OBJECT_TYPE FROM main.sqlite_master WHERE type IN ('table','view','trigger') " &
            "UNION ALL SELECT {0}, ROUTINE_NAME, ROUTINE_TYPE FROM main.""INFORMATION_SCHEMA.ROUTINES""",
        "CREATE TEMP VIEW ""PUBLIC.TABLES"" AS SELECT {0} AS SCHEMA_NAME, name AS TABLE_NAME FROM main.sqlite_master WHERE type = 'table'",
        "CREATE TEMP VIEW ""PUBLIC.TABLE_COLUMNS"" AS SELECT {0} AS SCHEMA_NAME, TABLE_NAME, COLUMN_NAME, upper(TYPE_NAME) AS DATA_TYPE_NAME, LENGTH, SCALE FROM table_columns"}

    ' The company file is its one database and schema: a qualifier naming it ("<db>". or "<db>"..,
    ' as HANA and SQL Server write it) is dropped, and USE or SET SCHEMA naming it leaves nothing to
    ' run. A qualifier naming another database of the server reads that database's file beside the
    ' company's (see OtherDatabase). The catalog names read the views above (HANA's SYS.OBJECTS is
    ' PUBLIC.OBJECTS); HANA's ALTER TABLE ... ADD (<column>) loses its parentheses.
    Public Function AdaptToCompany(pSql As String, pCn As SqliteConnection, pTrans As SqliteTransaction) As String
        Dim pDatabase As String = pCn.DataSource
        Dim own As String = "(?:""" & Regex.Escape(pDatabase) & """|\[" & Regex.Escape(pDatabase) & "\])"
        If Regex.IsMatch(pSql, "^\s*(?:USE|SET\s+SCHEMA)\s+(?:" & own & "|" & Regex.Escape(pDatabase) & ")\s*;?\s*$", RegexOptions.IgnoreCase) Then Return ""
        Dim parts As String() = Regex.Split(pSql, "('(?:[^']|'')*')")
        For i As Integer = 0 To parts.Length - 1 Step 2
            parts(i) = Regex.Replace(parts(i), own & "\s*\.\.?", "", RegexOptions.IgnoreCase)
            parts(i) = Regex.Replace(parts(i), """SYS""\.""OBJECTS""", "PUBLIC.OBJECTS", RegexOptions.IgnoreCase)
            parts(i) = Regex.Replace(parts(i), "(?:\[([^\].]+)\]|""([^"".]+)"")\s*\.\.?", Function(m) OtherDatabase(pCn, pTrans, m))
            parts(i) = Regex.Replace(parts(i), "\b(sys\.objects|INFORMATION_SCHEMA\.(?:TABLES|COLUMNS)|PUBLIC\.(?:OBJECTS|TABLES|TABLE_COLUMNS))\b", """$1""", RegexOptions.IgnoreCase)
        Next
        Return Regex.Replace(String.Join("", parts), "^(\s*ALTER\s+TABLE\s+.+?\s+ADD)\s*\(\s*(.*)\)\s*$", "$1 $2", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    End Function

    ' A qualifier ([<db>].. or "<db>".) naming another database of the server, whose file is beside the
    ' company's, reads that file, attached under the database's name. The server's SBO-COMMON, made
    ' when it is missing, holds the tables that the code reads of it; other qualifiers are left as they are.
    Private Function OtherDatabase(pCn As SqliteConnection, pTrans As SqliteTransaction, pQualifier As Match) As String
        Dim name As String = pQualifier.Groups(1).Value & pQualifier.Groups(2).Value
        Dim f As String = FilePath(Path.GetDirectoryName(CStr(New System.Data.Common.DbConnectionStringBuilder With {.ConnectionString = pCn.ConnectionString}("Data Source"))), name)
        Dim common As Boolean = name.Equals("SBO-COMMON", StringComparison.OrdinalIgnoreCase)
        If Not common AndAlso Not File.Exists(f) Then Return pQualifier.Value
        If Run(pCn, "SELECT 1 FROM pragma_database_list WHERE name = @p0 COLLATE NOCASE", pTrans, name).Rows.Count = 0 Then
            If Not File.Exists(f) Then SqliteConnection.CreateFile(f)
            Run(pCn, "ATTACH DATABASE @p0 AS """ & name & """", pTrans, f)
            If common Then
                Run(pCn, "CREATE TABLE IF NOT EXISTS """ & name & """.SLSP (CompID INTEGER, CompType NVARCHAR(20))", pTrans)
                Run(pCn, "CREATE TABLE IF NOT EXISTS """ & name & """.SLSPP (CompID INTEGER, ParamKey NVARCHAR(50), ParamValue NVARCHAR(254))", pTrans)
            End If
        End If
        Return """" & name & """."
    End Function

    ' The one place where the project's SQL (T-SQL / HANA) is adapted to SQLite, outside string literals:
    ' TOP n -> LIMIT n, ISNULL -> IFNULL, GETDATE() -> the local date and time; LOCK TABLE, COMMIT, and the
    ' table hint WITH (UPDLOCK, HOLDLOCK), which SQLite needs no more than LOCK TABLE.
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
            s = Regex.Replace(s, "\s+WITH\s*\(\s*UPDLOCK\s*,\s*HOLDLOCK\s*\)", "", RegexOptions.IgnoreCase)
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
        If Regex.IsMatch(pSql, "^\s*(?:begin\s+tran\w*\s+)?declare\s+@", RegexOptions.IgnoreCase) Then Return RunBatch(pCn, pSql, pTrans)
        Dim routine As Match = Regex.Match(pSql, "^\s*(CREATE|DROP)\s+(FUNCTION|PROCEDURE|PROC)\s+[\[""]?([\w#@$]+)", RegexOptions.IgnoreCase)
        If routine.Success Then Return RunRoutine(pCn, routine, pSql, pTrans)
        Dim res As New SqlResult
        Dim sql As String = AdaptToCompany(Adapt(pSql), pCn, pTrans)
        If sql = "" Then Return res
        Using cmd As New SqliteCommand(sql, pCn, pTrans)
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

    ' SQLite has no SQL functions or procedures: CREATE (PROCEDURE or PROC) keeps the definition (without
    ' running it) in the server's catalogue INFORMATION_SCHEMA.ROUTINES (see company.sql), DROP removes it.
    Private Function RunRoutine(pCn As SqliteConnection, pRoutine As Match, pSql As String, pTrans As SqliteTransaction) As SqlResult
        Dim name As String = pRoutine.Groups(3).Value
        Dim kind As String = pRoutine.Groups(2).Value.ToUpperInvariant()
        If kind = "PROC" Then kind = "PROCEDURE"
        Dim found As Boolean = Run(pCn, "SELECT 1 FROM ""INFORMATION_SCHEMA.ROUTINES"" WHERE ROUTINE_NAME = @p0 COLLATE NOCASE", pTrans, name).Rows.Count > 0
        If found = pRoutine.Groups(1).Value.ToUpperInvariant.Equals("CREATE") Then Throw New InvalidOperationException(If(found, "Un objet nommé '" & name & "' existe déjà.", "Objet introuvable : " & name))
        Run(pCn, If(found, "DELETE FROM ""INFORMATION_SCHEMA.ROUTINES"" WHERE ROUTINE_NAME = @p0 COLLATE NOCASE", "INSERT INTO ""INFORMATION_SCHEMA.ROUTINES"" VALUES (@p1, @p0, @p2)"), pTrans, name, kind, pSql)
        Return New SqlResult
    End Function

    ' A T-SQL batch with local variables, as the project numbers the rows of its user tables: begin tran, declare @v,
    ' select @v = <expr> [from ...], statements that use @v, commit; one statement a line or ended by ";". Each
    ' statement runs on its own, the variables handed on as values; begin tran/commit are a savepoint. The rows of
    ' the last statement are returned.
    Private Function RunBatch(pCn As SqliteConnection, pSql As String, pTrans As SqliteTransaction) As SqlResult
        Dim stmts As New List(Of String) From {""}
        For Each p As String In Regex.Split(pSql, "('(?:[^']|'')*')")
            Dim bits As String() = If(p.StartsWith("'"), {p}, Regex.Split(p, "[;\r\n]"))
            stmts(stmts.Count - 1) &= bits(0)
            stmts.AddRange(bits.Skip(1))
        Next
        Dim vars As New List(Of String), vals As New List(Of Object), res As New SqlResult, saved As Boolean = False
        Try
            For Each s As String In stmts.Select(Function(x) x.Trim()).Where(Function(x) x <> "")
                Dim m As Match = Regex.Match(s, "^declare\s+(@\w+)", RegexOptions.IgnoreCase)
                If m.Success Then
                    vars.Add(m.Groups(1).Value.ToLowerInvariant())
                    vals.Add(Nothing)
                    Continue For
                End If
                If Regex.IsMatch(s, "^(?:begin|commit)(?:\s+tran\w*)?$", RegexOptions.IgnoreCase) Then
                    saved = s.StartsWith("b", StringComparison.OrdinalIgnoreCase)
                    Run(pCn, If(saved, "SAVEPOINT tsql", "RELEASE tsql"), pTrans)
                    Continue For
                End If
                Dim sv As Match = Regex.Match(s, "^select\s+(@\w+)\s*=\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                Dim parts As String() = Regex.Split(If(sv.Success, "SELECT " & sv.Groups(2).Value, s), "('(?:[^']|'')*')")
                For i As Integer = 0 To parts.Length - 1 Step 2
                    parts(i) = Regex.Replace(parts(i), "@\w+", Function(v) If(vars.Contains(v.Value.ToLowerInvariant()), "@p" & vars.IndexOf(v.Value.ToLowerInvariant()), v.Value))
                Next
                res = Run(pCn, String.Join("", parts), pTrans, vals.ToArray())
                If sv.Success Then vals(vars.IndexOf(sv.Groups(1).Value.ToLowerInvariant())) = If(res.Rows.Count = 0, Nothing, res.Rows(0)(0))
            Next
        Catch
            If saved Then Run(pCn, "ROLLBACK TO tsql", pTrans) : Run(pCn, "RELEASE tsql", pTrans)
            Throw
        End Try
        Return res
    End Function

    Private TsqlFunctionsRegistered As Boolean = False
End Module

' T-SQL's STUFF(text, start, length, replacement): the text with length characters from start (from 1) replaced.
<SqliteFunction(Name:="stuff", Arguments:=4, FuncType:=FunctionType.Scalar)>
Friend Class TsqlStuff
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If args.Any(Function(a) a Is Nothing OrElse IsDBNull(a)) Then Return DBNull.Value
        Dim t As String = CStr(args(0)), st As Integer = CInt(args(1)) - 1, n As Integer = CInt(args(2))
        If st < 0 OrElse st >= t.Length OrElse n < 0 Then Return DBNull.Value
        Return t.Substring(0, st) & CStr(args(3)) & t.Substring(Math.Min(t.Length, st + n))
    End Function
End Class

' T-SQL's LEN(text): its length without trailing spaces.
<SqliteFunction(Name:="len", Arguments:=1, FuncType:=FunctionType.Scalar)>
Friend Class TsqlLen
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
        Return Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture).TrimEnd(" "c).Length
    End Function
End Class

' T-SQL's FORMAT(number, format): the number written with the .NET format given, such as 'D4'.
<SqliteFunction(Name:="format", Arguments:=2, FuncType:=FunctionType.Scalar)>
Friend Class TsqlFormat
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If args.Any(Function(a) a Is Nothing OrElse IsDBNull(a)) Then Return DBNull.Value
        Return Convert.ToInt64(args(0)).ToString(CStr(args(1)), Globalization.CultureInfo.InvariantCulture)
    End Function
End Class

' Stand-in for the maker's general library (IXVINOR_ClassLib), which is not here: ADOTools, the ADO
' helpers that the project calls, written from their callers, over the ADODB stand-in.
' The company databases are SQLite files (see stubs/ADODB): the schema lookups read the SQLite
' catalogue, which is the same whatever server type the caller names (SQL Server or HANA). SQLite
' keeps no SQL functions or procedures: those found are the definitions that the ADO stand-in keeps
' in INFORMATION_SCHEMA.ROUTINES. A database other than the
' connection's is reached in the same folder as the connection's.
Imports System.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions

Public NotInheritable Class ADOTools
    Private Sub New()
    End Sub

    Public Enum en_DataServerTypes
        MSSQL
        HanaDB
        UsedForTempReplica
    End Enum

    Private Class CatalogueEntry
        Public Type, Name, Sql As String
    End Class

#Region "Chaînes de connexion"
    ''' <summary>ADO connection string (OLE DB provider for SQL Server, ODBC driver for HANA);
    ''' pServerType is an en_DataServerTypes or the DI API's server type.</summary>
    Public Shared Function GetConnectionStringFromParameters(ByVal pServer As String, ByVal pServerType As Object, ByVal pLogin As String, ByVal pPassword As String, ByVal pTrusted As Boolean, ByVal pDataBase As String) As String
        Dim b As New DbConnectionStringBuilder
        If IsHana(pServerType) Then
            b("Provider") = "MSDASQL" : b("Driver") = "{HDBODBC}"
            b("Server") = pServer : b("Database") = pDataBase
            If Not pTrusted Then b("UID") = pLogin : b("PWD") = pPassword
        Else
            b("Provider") = "SQLOLEDB"
            b("Data Source") = pServer : b("Initial Catalog") = pDataBase
            If pTrusted Then b("Integrated Security") = "SSPI" Else b("User ID") = pLogin : b("Password") = pPassword
        End If
        Return b.ConnectionString
    End Function

    ''' <summary>True for HANA, from an en_DataServerTypes or another server type enum (by name).</summary>
    Friend Shared Function IsHana(ByVal pServerType As Object) As Boolean
        If TypeOf pServerType Is en_DataServerTypes Then Return CType(pServerType, en_DataServerTypes) = en_DataServerTypes.HanaDB
        Return pServerType IsNot Nothing AndAlso pServerType.ToString.ToUpperInvariant.Contains("HANA")
    End Function
#End Region

#Region "Schéma"
    Public Shared Function DataBaseExists(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, Optional ByVal pServerType As Object = Nothing) As Boolean
        Try
            Return OnDataBase(pCn, pDataBase, Function(c) True)
        Catch ex As IO.FileNotFoundException
            Return False
        End Try
    End Function

    Public Shared Function TableExists(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, Optional ByVal pServerType As Object = Nothing) As Boolean
        Return Find(pCn, pDataBase, pName, "table") IsNot Nothing
    End Function

    Public Shared Function ViewExists(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, Optional ByVal pServerType As Object = Nothing) As Boolean
        Return Find(pCn, pDataBase, pName, "view") IsNot Nothing
    End Function

    Public Shared Function FunctionExists(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, Optional ByVal pServerType As Object = Nothing) As Boolean
        Return Find(pCn, pDataBase, pName, "function") IsNot Nothing
    End Function

    Public Shared Function ProcedureExists(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, Optional ByVal pServerType As Object = Nothing) As Boolean
        Return Find(pCn, pDataBase, pName, "procedure") IsNot Nothing
    End Function

    Public Shared Function ColumnExists(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pTable As String, ByVal pColumn As String, Optional ByVal pServerType As Object = Nothing) As Boolean
        Return OnDataBase(pCn, pDataBase, Function(c) Columns(c, pTable).ContainsKey(pColumn))
    End Function

    ''' <summary>Declared length of a column (the n of NVARCHAR(n)), 0 when it has none.</summary>
    Public Shared Function ColumnSize(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pTable As String, ByVal pColumn As String, Optional ByVal pServerType As Object = Nothing) As Integer
        Dim t As String = ""
        If Not OnDataBase(pCn, pDataBase, Function(c) Columns(c, pTable)).TryGetValue(pColumn, t) Then Throw New ArgumentException("Colonne introuvable : " & pTable & "." & pColumn)
        Dim m As Match = Regex.Match(t, "\(\s*(\d+)")
        Return If(m.Success, CInt(m.Groups(1).Value), 0)
    End Function

    ''' <summary>Source text of a SQL object, "" when there is none.</summary>
    Public Shared Function ObjectDefinition(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, Optional ByVal pServerType As Object = Nothing) As String
        Dim o As CatalogueEntry = Find(pCn, pDataBase, pName, Nothing)
        Return If(o Is Nothing, "", o.Sql)
    End Function

    Public Shared Function GetParametersOfFunction(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, Optional ByVal pServerType As Object = Nothing) As List(Of String)
        Return Parameters(ObjectDefinition(pCn, pDataBase, pName))
    End Function

    Public Shared Function GetParametersOfProcedure(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, Optional ByVal pServerType As Object = Nothing) As List(Of String)
        Return Parameters(ObjectDefinition(pCn, pDataBase, pName))
    End Function

    Public Shared Sub DropFunction(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, Optional ByVal pServerType As Object = Nothing)
        OnDataBase(pCn, pDataBase, Function(c) c.Execute("DROP FUNCTION " & QuoteName(pName)))
    End Sub

    Public Shared Sub DropProcedure(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, Optional ByVal pServerType As Object = Nothing)
        OnDataBase(pCn, pDataBase, Function(c) c.Execute("DROP PROCEDURE " & QuoteName(pName)))
    End Sub

    ''' <summary>Parameter names of a function or procedure, read from its header in its definition.</summary>
    Private Shared Function Parameters(ByVal pDefinition As String) As List(Of String)
        Dim res As New List(Of String)
        Dim m As Match = Regex.Match(pDefinition, "^\s*CREATE\s+(?:OR\s+REPLACE\s+)?(?:FUNCTION|PROCEDURE|PROC)\s+[\w.""\[\]@#$]+\s*(.*?)\b(?:RETURNS|AS|LANGUAGE|READS|BEGIN)\b", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then Return res
        Dim head As String = m.Groups(1).Value.Trim
        If head.StartsWith("(") AndAlso head.EndsWith(")") Then head = head.Substring(1, head.Length - 2)
        For Each p As String In Regex.Split(head, ",(?![^(]*\))")
            Dim w() As String = p.Trim.Split({" "c, vbTab(0), vbCr(0), vbLf(0)}, StringSplitOptions.RemoveEmptyEntries)
            If w.Length = 0 Then Continue For
            res.Add(If(w.Length > 1 AndAlso {"IN", "OUT", "INOUT"}.Contains(w(0).ToUpperInvariant), w(1), w(0)))
        Next
        Return res
    End Function

    Private Shared Function Find(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pName As String, ByVal pType As String) As CatalogueEntry
        Return OnDataBase(pCn, pDataBase, Function(c) Catalogue(c).FirstOrDefault(Function(o) (pType Is Nothing OrElse o.Type = pType) AndAlso String.Equals(o.Name, pName, StringComparison.OrdinalIgnoreCase)))
    End Function

    Private Shared Function Catalogue(ByVal pCn As ADODB.Connection) As List(Of CatalogueEntry)
        Dim res As New List(Of CatalogueEntry)
        Dim rs As ADODB.Recordset = pCn.Execute("SELECT type, name, sql FROM sqlite_master WHERE sql IS NOT NULL")
        While Not rs.EOF
            res.Add(New CatalogueEntry With {.Type = CStr(rs.Fields("type").Value), .Name = CStr(rs.Fields("name").Value), .Sql = CStr(rs.Fields("sql").Value)})
            rs.MoveNext()
        End While
        rs.Close()
        If res.Exists(Function(o) o.Name = "INFORMATION_SCHEMA.ROUTINES") Then
            rs = pCn.Execute("SELECT lower(ROUTINE_TYPE), ROUTINE_NAME, ROUTINE_DEFINITION FROM ""INFORMATION_SCHEMA.ROUTINES""")
            While Not rs.EOF
                res.Add(New CatalogueEntry With {.Type = CStr(rs.Fields(0).Value), .Name = CStr(rs.Fields(1).Value), .Sql = CStr(rs.Fields(2).Value)})
                rs.MoveNext()
            End While
        End If
        Return res
    End Function

    ''' <summary>Columns of a table or view and their declared types (none when it is absent).</summary>
    Private Shared Function Columns(ByVal pCn As ADODB.Connection, ByVal pTable As String) As Dictionary(Of String, String)
        Dim res As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim rs As ADODB.Recordset = pCn.Execute("PRAGMA table_info(" & QuoteName(pTable) & ")")
        While Not rs.EOF
            res(CStr(rs.Fields("name").Value)) = CStr(rs.Fields("type").Value)
            rs.MoveNext()
        End While
        rs.Close()
        Return res
    End Function

    Private Shared Function QuoteName(ByVal pName As String) As String
        Return """" & pName.Replace("""", """""") & """"
    End Function

    ''' <summary>Runs pWork on pCn when pDataBase is its database (or empty), else on a connection
    ''' to pDataBase in the same folder, closed afterwards.</summary>
    Private Shared Function OnDataBase(Of T)(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pWork As Func(Of ADODB.Connection, T)) As T
        Dim b As New DbConnectionStringBuilder With {.ConnectionString = pCn.ConnectionString}
        Dim current As Object = Nothing, folder As Object = Nothing
        If Not b.TryGetValue("Initial Catalog", current) Then b.TryGetValue("Database", current)
        If String.IsNullOrEmpty(pDataBase) OrElse String.Equals(pDataBase, CStr(current), StringComparison.OrdinalIgnoreCase) Then Return pWork(pCn)
        If Not b.TryGetValue("Data Source", folder) Then b.TryGetValue("Server", folder)
        Dim other As New ADODB.Connection
        other.Open(New DbConnectionStringBuilder From {{"Data Source", folder}, {"Initial Catalog", pDataBase}}.ConnectionString)
        Try
            Return pWork(other)
        Finally
            other.Close()
        End Try
    End Function
#End Region

#Region "Requêtes"
    ''' <summary>Rows of a query in a DataTable named pTableName.</summary>
    Public Shared Function QueryToDataTable(ByVal pSQL As String, ByVal pCn As ADODB.Connection, Optional ByVal pTableName As String = "") As DataTable
        Dim dt As New DataTable(pTableName)
        Dim rs As ADODB.Recordset = pCn.Execute(pSQL)
        For i As Integer = 0 To rs.Fields.Count - 1
            dt.Columns.Add(rs.Fields(i).Name, GetType(Object))
        Next
        While Not rs.EOF
            Dim row As DataRow = dt.NewRow
            For i As Integer = 0 To rs.Fields.Count - 1
                Dim v As Object = rs.Fields(i).Value
                row(i) = If(v Is Nothing, DBNull.Value, v)
            Next
            dt.Rows.Add(row)
            rs.MoveNext()
        End While
        rs.Close()
        Return dt
    End Function


    Private Shared Function NameRegex(ByVal pName As String) As Regex
        Return New Regex("(?<![\w@#$])" & Regex.Escape(pName) & "(?![\w@#$])", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>True when the SQL text names the object (as a whole name, quoted or not).</summary>
    Public Shared Function ExistsSQLObjectInReqSql(ByVal pReqSql As String, ByVal pName As String) As Boolean
        Return pReqSql IsNot Nothing AndAlso NameRegex(pName).IsMatch(pReqSql)
    End Function

    ''' <summary>The SQL text with each whole occurrence of the object's name replaced.</summary>
    Public Shared Function ReplaceSQLObjectInReqSql(ByVal pReqSql As String, ByVal pOldName As String, ByVal pNewName As String) As String
        If pReqSql Is Nothing Then Return Nothing
        Return NameRegex(pOldName).Replace(pReqSql, Function(m) pNewName)
    End Function

    ''' <summary>Renames a table or view and rewrites the views and triggers that name it. The
    ''' definitions as they were go to pBackupFile, the new ones to pCopyFile (each when given).</summary>
    Public Shared Sub RenameSQLObject(ByVal pCn As ADODB.Connection, ByVal pDataBase As String, ByVal pOldName As String, ByVal pNewName As String, Optional ByVal pBackupFile As String = "", Optional ByVal pCopyFile As String = "", Optional ByVal pServerType As Object = Nothing)
        OnDataBase(pCn, pDataBase,
            Function(c)
                Dim before As List(Of CatalogueEntry) = Catalogue(c)
                Dim obj As CatalogueEntry = before.FirstOrDefault(Function(o) String.Equals(o.Name, pOldName, StringComparison.OrdinalIgnoreCase))
                If obj Is Nothing Then Throw New ArgumentException("Objet SQL introuvable : " & pOldName)
                If obj.Type = "table" Then
                    c.Execute("ALTER TABLE " & QuoteName(obj.Name) & " RENAME TO " & QuoteName(pNewName))
                Else
                    c.Execute("DROP " & obj.Type.ToUpperInvariant & " " & QuoteName(obj.Name))
                    c.Execute(ReplaceSQLObjectInReqSql(obj.Sql, pOldName, pNewName))
                End If
                ' Dependants that still name the old object are created again with the new name.
                For Each o As CatalogueEntry In Catalogue(c).Where(Function(x) (x.Type = "view" OrElse x.Type = "trigger") AndAlso ExistsSQLObjectInReqSql(x.Sql, pOldName))
                    c.Execute("DROP " & o.Type.ToUpperInvariant & " " & QuoteName(o.Name))
                    c.Execute(ReplaceSQLObjectInReqSql(o.Sql, pOldName, pNewName))
                Next
                For Each o As CatalogueEntry In before.Where(Function(x) x Is obj OrElse ExistsSQLObjectInReqSql(x.Sql, pOldName))
                    If pBackupFile <> "" Then Objets.FileWrite(pBackupFile, o.Sql & ";" & vbCrLf, True)
                    If pCopyFile <> "" Then Objets.FileWrite(pCopyFile, ReplaceSQLObjectInReqSql(o.Sql, pOldName, pNewName) & ";" & vbCrLf, True)
                Next
                Return True
            End Function)
    End Sub
#End Region

End Class

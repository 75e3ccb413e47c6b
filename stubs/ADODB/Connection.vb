' Stand-in for Microsoft ADO (ADODB), over the SQLite company files of the SAP Business One DI API
' stand-in: a company is the file <folder>/<database>.sqlite.
'
' Connection string (keys case-insensitive, other keys such as Provider, User ID, Password,
' Integrated Security are accepted and ignored):
'   Data Source=<folder>;Initial Catalog=<database>
' "Server" may stand for "Data Source" and "Database" for "Initial Catalog"; a HANA ODBC string's
' ServerNode=<folder>:<port> names the folder too. As on the servers, SQL authentication (a User ID
' or UID key without Integrated Security) is refused when the login name is empty.
Imports System.Text.RegularExpressions
Imports System.Data.Common
Imports Mono.Data.Sqlite

Public Interface _ADO
End Interface

Public Interface _Collection
End Interface

Public Enum CursorLocationEnum
    adUseNone = 1
    adUseServer = 2
    adUseClient = 3
End Enum

Public Enum CursorTypeEnum
    adOpenUnspecified = -1
    adOpenForwardOnly = 0
    adOpenKeyset = 1
    adOpenDynamic = 2
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockUnspecified = -1
    adLockReadOnly = 1
    adLockPessimistic = 2
    adLockOptimistic = 3
    adLockBatchOptimistic = 4
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Class Connection
    Friend Cn As SqliteConnection
    Public Property ConnectionString As String = ""
    ''' <summary>
    ''' CursorLocation is stored but never used by Open or Execute in this stub.
    ''' </summary>
    Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

    Public ReadOnly Property State As ObjectStateEnum
        Get
            Return If(Cn Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
        End Get
    End Property

    ''' <summary>
    ''' The UserID, Password and Options arguments are ignored here, whereas ADO uses UserID and
    ''' Password to log in when they are given.
    ''' </summary>
    Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
        If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
        If Cn IsNot Nothing Then Throw New InvalidOperationException("La connexion est déjà ouverte.")
        Dim b As New DbConnectionStringBuilder()
        b.ConnectionString = Me.ConnectionString
        If Regex.IsMatch(Me.ConnectionString, "(?:^|;)\s*(?:User ID|UID)\s*=\s*(?:;|$)", RegexOptions.IgnoreCase) AndAlso Not b.ContainsKey("Integrated Security") Then Throw New InvalidOperationException("Échec de l'ouverture de session : nom de connexion vide.")
        Dim folder As String = Key(b, "Data Source", "Server")
        If folder = "" Then folder = Regex.Replace(Key(b, "ServerNode"), ":\d+$", "")
        Cn = SqliteCompany.OpenCompany(folder, Key(b, "Initial Catalog", "Database"))
    End Sub

    Private Shared Function Key(b As DbConnectionStringBuilder, ParamArray names As String()) As String
        For Each n As String In names
            If b.ContainsKey(n) Then Return CStr(b(n))
        Next
        Return ""
    End Function

    Public Function Execute(ByVal CommandText As String) As Recordset
        If Cn Is Nothing Then Throw New InvalidOperationException("La connexion est fermée.")
        Dim rs As New Recordset
        rs.Load(SqliteCompany.Run(Cn, CommandText, Nothing), CommandText)
        Return rs
    End Function

    Public Sub Close()
        If Cn Is Nothing Then Throw New InvalidOperationException("La connexion est fermée.")
        Cn.Dispose()
        Cn = Nothing
    End Sub
End Class

Public Class ConnectionClass
    Inherits Connection
End Class

Public Class Recordset
    Friend Result As SqlResult
    Private Pos As Integer
    Public Property Source As String = ""

    Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional ByVal Options As Integer = -1)
        If Result IsNot Nothing Then Throw New InvalidOperationException("L'objet est déjà ouvert.")
        If Source IsNot Nothing Then Me.Source = CStr(Source)
        ' The connection must be a Connection object here, and a connection string fails the cast,
        ' whereas ADO's Recordset.Open also accepts a connection string; CursorType and LockType
        ' are ignored.
        Dim cnx As Connection = CType(ActiveConnection, Connection)
        Load(SqliteCompany.Run(cnx.Cn, Me.Source, Nothing), Me.Source)
    End Sub

    Friend Sub Load(pResult As SqlResult, pSource As String)
        Result = pResult
        Source = pSource
        Pos = 0
    End Sub

    Private Function Opened() As SqlResult
        If Result Is Nothing Then Throw New InvalidOperationException("L'objet est fermé.")
        Return Result
    End Function

    Public ReadOnly Property EOF As Boolean
        Get
            Return Pos >= Opened().Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' This stub always gives the loaded row count, whereas ADO gives -1 with a forward-only
    ''' cursor.
    ''' </summary>
    Public ReadOnly Property RecordCount As Integer
        Get
            Return Opened().Rows.Count
        End Get
    End Property

    Public ReadOnly Property Fields As Fields
        Get
            Return New Fields(Me)
        End Get
    End Property

    Friend Function Row() As Object()
        If EOF Then Throw New InvalidOperationException("Aucun enregistrement courant (EOF).")
        Return Result.Rows(Pos)
    End Function

    Public Sub MoveNext()
        If EOF Then Throw New InvalidOperationException("Aucun enregistrement courant (EOF).")
        Pos += 1
    End Sub

    Public Sub MoveFirst()
        Opened()
        Pos = 0
    End Sub

    Public Sub Close()
        Opened()
        Result = Nothing
    End Sub
End Class

Public Class Fields
    Private ReadOnly Rs As Recordset

    Friend Sub New(pRs As Recordset)
        Rs = pRs
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Rs.Result.Names.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            Dim i As Integer = If(TypeOf Index Is String, Rs.Result.IndexOf(CStr(Index)), CInt(Index))
            If i < 0 OrElse i >= Count Then Throw New IndexOutOfRangeException("Champ " & i & " hors limites.")
            Return New Field(Rs, i)
        End Get
    End Property
End Class

Public Class Field
    Private ReadOnly Rs As Recordset
    Private ReadOnly Idx As Integer

    Friend Sub New(pRs As Recordset, pIdx As Integer)
        Rs = pRs
        Idx = pIdx
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Rs.Result.Names(Idx)
        End Get
    End Property

    Public ReadOnly Property Value As Object
        Get
            Return Rs.Row()(Idx)
        End Get
    End Property
End Class

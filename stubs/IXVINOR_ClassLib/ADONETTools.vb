' Stand-in for the maker's general library (IXVINOR_ClassLib), which is not here: ADONETTools, the
' ADO.NET helpers that the project calls, written from their callers.
Imports System.Data
Imports System.Data.Common

Public NotInheritable Class ADONETTools
    Private Sub New()
    End Sub

    Public Enum en_DataServerTypes
        dst_UNKNOWN
        dst_MSSQL
        dst_MSSQL2005
        dst_MSSQL2008
        dst_MSSQL2012
        dst_MSSQL2014
        dst_MSSQL2016
        dst_HANADB
    End Enum

    ''' <summary>Connection string in the format of the given connection type (SqlClient, ODBC,
    ''' OLE DB; other types get the SqlClient keys). pServerType is an en_DataServerTypes or the
    ''' DI API's server type (same member names).</summary>
    Public Shared Function GetConnectionStringFromParameters(ByVal pConnectionType As Type, ByVal pServer As String, ByVal pLogin As String, ByVal pPassword As String, ByVal pTrusted As Boolean, ByVal pDataBase As String, ByVal pServerType As Object) As String
        Dim hana As Boolean = ServerType(pServerType) = en_DataServerTypes.dst_HANADB
        Dim b As New DbConnectionStringBuilder
        Select Case pConnectionType.Name
            Case "OdbcConnection"
                If hana Then
                    b("Driver") = "{HDBODBC}" : b("ServerNode") = pServer : b("CS") = pDataBase
                Else
                    b("Driver") = "{SQL Server}" : b("Server") = pServer : b("Database") = pDataBase
                    If pTrusted Then b("Trusted_Connection") = "Yes"
                End If
                If Not pTrusted OrElse hana Then b("UID") = pLogin : b("PWD") = pPassword
                Return b.ConnectionString
            Case "OleDbConnection"
                Return ADOTools.GetConnectionStringFromParameters(pServer, If(hana, ADOTools.en_DataServerTypes.HanaDB, ADOTools.en_DataServerTypes.MSSQL), pLogin, pPassword, pTrusted, pDataBase)
            Case Else
                b("Data Source") = pServer : b("Initial Catalog") = pDataBase
                If pTrusted Then b("Integrated Security") = "True" Else b("User ID") = pLogin : b("Password") = pPassword
                Return b.ConnectionString
        End Select
    End Function

    Private Shared Function ServerType(ByVal pServerType As Object) As en_DataServerTypes
        If TypeOf pServerType Is en_DataServerTypes Then Return CType(pServerType, en_DataServerTypes)
        Dim res As en_DataServerTypes
        If pServerType IsNot Nothing AndAlso [Enum].TryParse(pServerType.ToString, res) AndAlso [Enum].IsDefined(GetType(en_DataServerTypes), res) Then Return res
        Return en_DataServerTypes.dst_UNKNOWN
    End Function

    ''' <summary>Runs a statement that returns no rows; gives the number of rows affected.</summary>
    Public Shared Function SqlExecute(ByVal pCn As IDbConnection, ByVal pSQL As String) As Integer
        Using cmd As IDbCommand = pCn.CreateCommand
            cmd.CommandText = pSQL
            Return cmd.ExecuteNonQuery
        End Using
    End Function
End Class

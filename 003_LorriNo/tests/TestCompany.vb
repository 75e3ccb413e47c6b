Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A company of the DI stand-in made for one test: a new folder with company.sql run into
''' &lt;folder&gt;/&lt;name&gt;.sqlite, connected and handed to SBOTools.
''' </summary>
Public Class TestCompany
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "b1apl-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Name As String
    Public ReadOnly Company As New SAPbobsCOM.Company

    Public Sub New(Optional ByVal pName As String = "TESTCO", Optional ByVal pServerType As SAPbobsCOM.BoDataServerTypes = SAPbobsCOM.BoDataServerTypes.dst_MSSQL2016, Optional ByVal pSql As String = "")
        Name = pName
        Directory.CreateDirectory(Folder)
        Exec(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "company.sql")) & pSql)
        Company.Server = Folder
        Company.CompanyDB = Name
        Company.DbServerType = pServerType
        Company.UserName = "manager"
        If Company.Connect() <> 0 Then Throw New Exception(Company.GetLastErrorDescription())
        LorriNo.SBOTools.SBOcomp = Company
    End Sub

    ''' <summary>Runs SQL straight on the company file (test set-up and checks).</summary>
    Public Sub Exec(ByVal pSql As String)
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(Folder, Name & ".sqlite")), cmd As SqliteCommand = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = pSql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The first column of the first row of a query, Nothing when there is none.</summary>
    Public Function Scalar(ByVal pSql As String) As Object
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(Folder, Name & ".sqlite")), cmd As SqliteCommand = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = pSql
            Dim v As Object = cmd.ExecuteScalar()
            Return If(IsDBNull(v), Nothing, v)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Company.Connected Then Company.Disconnect()
        LorriNo.SBOTools.SBOcomp = Nothing
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class

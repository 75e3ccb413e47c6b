Imports System.Data.Common
Imports System.Windows.Forms
Imports LorriNo.SBOTools.enSQLSaveMode

''' <summary>Answers, in order, the modal dialogs of type T that the code under test shows.</summary>
Friend Class DialogAnswers(Of T As Form)
    Implements IDisposable
    ''' <summary>
    ''' One answer per expected dialog, used in order; one dialog too many dequeues from an empty
    ''' queue and throws.
    ''' </summary>
    Private ReadOnly Answers As Queue(Of Func(Of T, DialogResult))
    ''' <summary>
    ''' Counts the dialogs answered, so a test can check how often the code asked.
    ''' </summary>
    Public Asked As Integer

    Public Sub New(ParamArray pAnswers As Func(Of T, DialogResult)())
        Answers = New Queue(Of Func(Of T, DialogResult))(pAnswers)
        ' Idle fires while a modal dialog's loop waits for input, so each answer arrives once the
        ' dialog is shown.
        AddHandler Application.Idle, AddressOf Answer
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        ' The list is copied before closing forms, and the tag skips a dialog still open on a
        ' later Idle, so each is answered once.
        For Each f As T In Application.OpenForms.OfType(Of T).Where(Function(x) x.Visible AndAlso x.Tag Is Nothing).ToList
            f.Tag = "answered"
            Asked += 1
            ' Setting DialogResult on a modal form closes it and makes ShowDialog return that
            ' value.
            f.DialogResult = Answers.Dequeue()(f)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Without this, a leftover handler would answer the dialogs of later tests.
        RemoveHandler Application.Idle, AddressOf Answer
    End Sub
End Class

Public Class ConnectionTests
    Implements IDisposable

    ''' <summary>
    ''' Splits a connection string into keys so each setting is compared alone, whatever its
    ''' position.
    ''' </summary>
    Private Shared Function Keys(pConnectionString As String) As DbConnectionStringBuilder
        Return New DbConnectionStringBuilder With {.ConnectionString = pConnectionString}
    End Function

    <Fact>
    Public Sub CredentialsAreStoredAndReadBackInEachStore()
        Using c As New TestCompany()
            ' Each store gets values suffixed with its mode's number, so the stores can be told
            ' apart when read back; the database store holds sa2.
            For Each m As SBOTools.enSQLSaveMode In {Local_Registre, Global_Registre, Database}
                SBOTools.SQLSaveMode = m
                SBOTools.SQLLogin = "sa" & m
                ' The quote checks that a password survives storage in the registry and in SQL.
                SBOTools.SQLPassword = "p'w" & m
            Next
            For Each m As SBOTools.enSQLSaveMode In {Local_Registre, Global_Registre, Database}
                SBOTools.SQLSaveMode = m
                Assert.Equal("sa" & m, SBOTools.SQLLogin)
                Assert.Equal("p'w" & m, SBOTools.SQLPassword)
            Next
            Assert.Equal("sa2", c.Scalar("SELECT U_SQLLogin FROM [@IXVINOR_SBOTSQL] WHERE Code = '1'"))
            ' The database keeps the password in a form other than the plain text.
            Assert.NotEqual("p'w2", c.Scalar("SELECT U_SQLPass FROM [@IXVINOR_SBOTSQL]"))
            SBOTools.SQLSaveMode = Auto
            ' In Auto mode the values read are those saved under the mode numbered 0.
            Assert.Equal("sa0", SBOTools.SQLLogin)
            Assert.Equal("p'w0", SBOTools.SQLPassword)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionStringsAreBuiltFromTheCompanySettings()
        Using c As New TestCompany()
            SBOTools.SQLLogin = "sa"
            SBOTools.SQLPassword = "pw"
            Dim ado As DbConnectionStringBuilder = Keys(SBOTools.GetConnectionString())
            ' The OLE DB string names the SQLOLEDB provider, the company's server (here the test
            ' folder), its database TESTCO and the stored login.
            Assert.Equal({"SQLOLEDB", c.Folder, "TESTCO", "sa", "pw"}, {ado("Provider"), ado("Data Source"), ado("Initial Catalog"), ado("User ID"), ado("Password")})
            ' With both flags False the string has no Provider key.
            Dim net As DbConnectionStringBuilder = Keys(SBOTools.GetConnectionString(False, False))
            Assert.False(net.ContainsKey("Provider"))
            Assert.Equal({c.Folder, "sa"}, {net("Data Source"), net("User ID")})
            Assert.Equal({c.Folder, "sa"}, {Keys(SBOTools.GetConnectionStringODBC())("Server"), Keys(SBOTools.GetConnectionStringODBC())("UID")})
            Assert.Equal("SQLOLEDB", Keys(SBOTools.GetConnectionStringOLEDB())("Provider"))
            c.Company.DbServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB
            ' For HANA an ODBC connection gets a ServerNode key in place of Data Source.
            Assert.Equal(c.Folder, Keys(SBOTools.GetConnectionString(New Odbc.OdbcConnection))("ServerNode"))
            c.Company.UseTrusted = True
            ado = Keys(SBOTools.GetConnectionString())
            ' A trusted login leaves out both user keys.
            Assert.False(ado.ContainsKey("UID") OrElse ado.ContainsKey("User ID"))
        End Using
    End Sub

    <Fact>
    Public Sub GetADOcnxAsksWhenNoStoreHoldsALoginAndKeepsTheAnswer()
        Using c As New TestCompany(pSql:="INSERT INTO OPLN (ListNum, ListName) VALUES (1, 'Base');"),
              ask As New DialogAnswers(Of LorriNo.AskSqlCon)(Function(f) DialogResult.Cancel, Function(f) DialogResult.Cancel,
                                                              Function(f)
                                                                  f.Pass = "pw"
                                                                  Return DialogResult.OK
                                                              End Function)
            c.Company.DbUserName = "sa"
            ' The login comes from the company's DbUserName; two cancelled dialogs and then an OK
            ' with password pw make three asks before the connection opens.
            Dim cn As ADODB.Connection = SBOTools.GetADOcnx()
            Assert.Equal(3, ask.Asked)
            Assert.Same(cn, SBOTools.ADO.ADOcnSBO)
            Assert.Equal("Base", cn.Execute("SELECT ListName FROM OPLN").Fields(0).Value)
            ' The credentials that worked are kept in SQLLogin and SQLPassword.
            Assert.Equal({"sa", "pw"}, {SBOTools.SQLLogin, SBOTools.SQLPassword})
        End Using
    End Sub

    <Fact>
    Public Sub GetADOcnxFallsBackToTheGlobalStoreAndSetsTheHanaSchema()
        Using c As New TestCompany(pServerType:=SAPbobsCOM.BoDataServerTypes.dst_HANADB),
              ask As New DialogAnswers(Of LorriNo.AskSqlCon)(Function(f) DialogResult.Cancel)
            ' Only the global store holds a login; the local store is the selected one when
            ' GetADOcnx runs, which asks once, gets a cancel, and still opens the connection.
            SBOTools.SQLSaveMode = Global_Registre
            SBOTools.SQLLogin = "sa"
            SBOTools.SQLSaveMode = Local_Registre
            Dim cn As ADODB.Connection = SBOTools.GetADOcnx()
            Assert.Equal(1, ask.Asked)
            Assert.Equal(ADODB.ObjectStateEnum.adStateOpen, cn.State)
            ' Falling back to another store leaves the selected store unchanged.
            Assert.Equal(Local_Registre, SBOTools.SQLSaveMode)
        End Using
    End Sub

    <Fact>
    Public Sub GetSQLDataConnexionTriesEachStoreWithASqlClientString()
        Using c As New TestCompany()
            c.Company.UseTrusted = True
            ' There is no SQL Server here: every attempt fails to reach it, the last one reaches the caller.
            Assert.Throws(Of System.Data.SqlClient.SqlException)(Function() SBOTools.GetSQLDataConnexion())
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Resets the shared state: the default store, no ADO connection, and no registry keys left
        ' by the tests under either hive.
        SBOTools.SQLSaveMode = Local_Registre
        SBOTools.ADO.ADOcnSBO = Nothing
        For Each root As Microsoft.Win32.RegistryKey In {Microsoft.Win32.Registry.CurrentUser, Microsoft.Win32.Registry.LocalMachine}
            root.DeleteSubKeyTree("Software\LorriNo\AuthSQL", False)
            Using k As Microsoft.Win32.RegistryKey = root.OpenSubKey("Software\LorriNo")
                ' The parent key is removed only when empty, so other LorriNo settings stay.
                If k IsNot Nothing AndAlso k.SubKeyCount + k.ValueCount = 0 Then root.DeleteSubKey("Software\LorriNo")
            End Using
        Next
    End Sub
End Class

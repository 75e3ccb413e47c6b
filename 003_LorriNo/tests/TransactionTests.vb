Imports LorriNo
Imports SAPbobsCOM

Public Class TransactionTests
    ''' <summary>
    ''' A backup entry only needs its ContractID and an empty line collection for these checks,
    ''' which test which keys are kept.
    ''' </summary>
    Private Shared Function Backup(pContractID As Integer) As SBOTools.structBackupLinkServiceContract
        Return New SBOTools.structBackupLinkServiceContract With {.ContractID = pContractID, .ContractLines = New Collection}
    End Function

    ''' <summary>
    ''' The same rollback and commit steps run on both a SQL Server type company and a HANA type
    ''' company.
    ''' </summary>
    <Theory>
    <InlineData(BoDataServerTypes.dst_MSSQL2016)>
    <InlineData(BoDataServerTypes.dst_HANADB)>
    Public Sub EndTransactionCommitsOrRollsBackWritesAndUnlinkBackups(pServerType As BoDataServerTypes)
        Using c As New TestCompany(pServerType:=pServerType)
            ' StartTransaction writes a log entry ("Début de transaction" in the last test), so
            ' the log table is made before it is called.
            SBOTools.InitLogTable()
            SBOTools.colBackupLinkServiceContract.Clear()
            ' Backup "1" is added before the transaction and must survive the rollback, while
            ' backup "2", added inside it, must be dropped.
            SBOTools.colBackupLinkServiceContract.Add(Backup(1), "1")
            Try
                SBOTools.StartTransaction("essai")
                SBOTools.SQLExec("INSERT INTO OPLN (""ListNum"", ""ListName"") VALUES (1, 'Annulée')")
                SBOTools.colBackupLinkServiceContract.Add(Backup(2), "2")
                SBOTools.EndTransaction(BoWfTransOpt.wf_RollBack)
                ' Scalar gives Nothing when no row is found, so Null shows that the insert was
                ' rolled back.
                Assert.Null(c.Scalar("SELECT ""ListName"" FROM OPLN"))
                Assert.False(SBOTools.colBackupLinkServiceContract.Contains("2"))
                Assert.Equal(1, SBOTools.colBackupLinkServiceContract.Item("1").ContractID)

                SBOTools.StartTransaction()
                SBOTools.SQLExec("INSERT INTO OPLN (""ListNum"", ""ListName"") VALUES (2, 'Gardée')")
                SBOTools.colBackupLinkServiceContract.Add(Backup(2), "2")
                SBOTools.EndTransaction(BoWfTransOpt.wf_Commit)
                Assert.Equal("Gardée", c.Scalar("SELECT ""ListName"" FROM OPLN"))
                ' After a commit, the backup added inside the transaction stays, giving two
                ' entries.
                Assert.Equal(2, SBOTools.colBackupLinkServiceContract.Count)
                Assert.False(c.Company.InTransaction)
            Finally
                ' The shared InTransaction flag is cleared even when an assertion fails, so the
                ' next test does not find SBOTools believing a transaction is open.
                SBOTools.InTransaction = False
                SBOTools.colBackupLinkServiceContract.Clear()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub OnlyOneTransactionOpensAndOnlyAnOpenOneEnds()
        Using c As New TestCompany()
            Try
                ' Ending with no open transaction throws, and so does a second start, while the
                ' company stays in the first transaction.
                Assert.ThrowsAny(Of Exception)(Sub() SBOTools.EndTransaction(BoWfTransOpt.wf_Commit))
                SBOTools.StartTransaction()
                Assert.ThrowsAny(Of Exception)(Sub() SBOTools.StartTransaction())
                Assert.True(c.Company.InTransaction)
            Finally
                SBOTools.InTransaction = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EntriesLoggedInARolledBackTransactionAreWrittenAfterIt()
        Using c As New TestCompany(pServerType:=BoDataServerTypes.dst_HANADB)
            SBOTools.InitLogTable()
            ' Level 5 lets the level 3 entry be written to the log table.
            SBOTools.LogInDB = True : SBOTools.LogLevel = 5
            Try
                SBOTools.StartTransaction("journal")
                SBOTools.AddLog("Pendant", 3)
                ' Seen through a separate connection, the table holds one entry in
                ' mid-transaction; after the rollback, the three entries read in Code order show
                ' that "Pendant" was written after the rollback and placed between the start entry
                ' and the rollback entry.
                Assert.Equal(1L, c.Scalar("SELECT COUNT(*) FROM ""@IXVINOR_SBOTLOG"""))
                SBOTools.EndTransaction(BoWfTransOpt.wf_RollBack)
                Assert.Equal("Début de transaction : journal|Pendant|Rollback DI effectué", c.Scalar("SELECT group_concat(""U_Details"", '|') FROM (SELECT ""U_Details"" FROM ""@IXVINOR_SBOTLOG"" ORDER BY ""Code"")"))
            Finally
                SBOTools.InTransaction = False
                LoggingTests.ResetLog()
            End Try
        End Using
    End Sub
End Class

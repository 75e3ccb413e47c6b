Imports LorriNo
Imports SAPbouiCOM

Public Class LoggingTests
    ' The log settings are shared by the whole library: each test sets them and puts them back.
    Friend Shared Sub ResetLog()
        SBOTools.LogInDB = False : SBOTools.LogInFile = False : SBOTools.LogLevel = 0 : SBOTools.LogFile = Nothing
        SBOTools.logs.Clear()
    End Sub

    <Fact>
    Public Sub InitLogTableAndAddLogWriteFileAndTableByLevel()
        Using c As New TestCompany(pServerType:=SAPbobsCOM.BoDataServerTypes.dst_HANADB)
            Dim logFile As String = Path.Combine(c.Folder, "log.txt")
            Try
                ' The archive procedure is checked in the server's catalog (SYS.OBJECTS), which a
                ' SQLite company lacks: that last step fails here, after the tables.
                Record.Exception(Function() SBOTools.InitLogTable())
                Assert.True(SBOTools.UDTExists("IXVINOR_SBOTLogArc"))
                c.Exec("INSERT INTO ""@IXVINOR_SBOTLOGP"" (""Code"", ""Name"", ""U_LogInFile"", ""U_LogInDB"", ""U_LogLevel"", ""U_LogFile"") VALUES ('1', '1', 'Y', 'Y', 1, '" & logFile & "');")
                Record.Exception(Function() SBOTools.InitLogTable())

                SBOTools.AddLog("Erreur", 0, BoStatusBarMessageType.smt_Error)
                SBOTools.AddLog("Attention", 1)
                SBOTools.AddLog("Fait", BoStatusBarMessageType.smt_Success)
                SBOTools.AddLog("Détail", 3)

                Assert.Equal(3L, c.Scalar("SELECT COUNT(*) FROM ""@IXVINOR_SBOTLOG"""))
                Assert.Equal("Attention", c.Scalar("SELECT ""U_Details"" FROM ""@IXVINOR_SBOTLOG"" WHERE ""Code""='00000002' AND ""U_Level""=1 AND ""U_Login""='manager'"))
                Assert.Equal("smt_Success", c.Scalar("SELECT ""U_TypeSBO"" FROM ""@IXVINOR_SBOTLOG"" WHERE ""Code""='00000003'"))
                Dim lines As String() = File.ReadAllLines(logFile)
                Assert.Equal(3, lines.Length)
                Assert.EndsWith(" - Fait", lines(2))
                Assert.Contains(" - 0 - smt_Error - manager - ", lines(0))
            Finally
                ResetLog()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnEntryTheDatabaseRefusesStillReachesTheFile()
        Using c As New TestCompany()
            ' No log table: both tries of the insert fail and the file says so.
            SBOTools.LogInDB = True : SBOTools.LogInFile = True : SBOTools.LogFile = Path.Combine(c.Folder, "log.txt")
            Try
                SBOTools.AddLog("Sans table")
                Dim lines As String() = File.ReadAllLines(SBOTools.LogFile)
                Assert.EndsWith(" - Sans table", lines(0))
                Assert.StartsWith("Attention : impossible d'enregistrer le log", lines(1))
                Assert.Equal(0, SBOTools.logs.Count)
            Finally
                ResetLog()
            End Try
        End Using
    End Sub
End Class

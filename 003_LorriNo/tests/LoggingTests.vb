Imports LorriNo
Imports SAPbouiCOM

''' <summary>
''' Tests of AddLog and InitLogTable, which write log entries to a file and to the IXVINOR_SBOTLOG
''' table.
''' </summary>
Public Class LoggingTests
    ' The log settings are shared by the whole library: each test sets them and puts them back.
    Friend Shared Sub ResetLog()
        ' Turns off both log targets, clears the level, file and in-memory entries, so no test
        ' leaks its settings into another.
        SBOTools.LogInDB = False : SBOTools.LogInFile = False : SBOTools.LogLevel = 0 : SBOTools.LogFile = Nothing
        SBOTools.logs.Clear()
    End Sub

    ''' <summary>
    ''' The log table and archive procedure are set up on both a HANA and an MSSQL server type.
    ''' </summary>
    <Theory>
    <InlineData(SAPbobsCOM.BoDataServerTypes.dst_HANADB)>
    <InlineData(SAPbobsCOM.BoDataServerTypes.dst_MSSQL2016)>
    Public Sub InitLogTableAndAddLogWriteFileAndTableByLevel(pServerType As SAPbobsCOM.BoDataServerTypes)
        Using c As New TestCompany(pServerType:=pServerType)
            Dim logFile As String = Path.Combine(c.Folder, "log.txt")
            Try
                Assert.True(SBOTools.InitLogTable())
                Assert.True(SBOTools.UDTExists("IXVINOR_SBOTLogArc"))
                ' The parameter row turns on file and database logging at level 1 and points the
                ' file into the company's folder.
                c.Exec("INSERT INTO ""@IXVINOR_SBOTLOGP"" (""Code"", ""Name"", ""U_LogInFile"", ""U_LogInDB"", ""U_LogLevel"", ""U_LogFile"") VALUES ('1', '1', 'Y', 'Y', 1, '" & logFile & "');")
                ' The second call finds the archive procedure in the server's catalog and keeps it.
                Assert.True(SBOTools.InitLogTable())
                ' group_concat would give "PROCEDURE,PROCEDURE" if the second call had created the
                ' procedure again.
                Assert.Equal("PROCEDURE", c.Scalar("SELECT group_concat(ROUTINE_TYPE) FROM ""INFORMATION_SCHEMA.ROUTINES"" WHERE ROUTINE_NAME = 'IXVINOR_ArchiveLog'"))

                SBOTools.AddLog("Erreur", 0, BoStatusBarMessageType.smt_Error)
                SBOTools.AddLog("Attention", 1)
                SBOTools.AddLog("Fait", BoStatusBarMessageType.smt_Success)
                ' With level 1 from the parameter row, the level 3 entry is dropped, so three
                ' entries reach the table and the file.
                SBOTools.AddLog("Détail", 3)

                Assert.Equal(3L, c.Scalar("SELECT COUNT(*) FROM ""@IXVINOR_SBOTLOG"""))
                ' Codes are eight-digit zero-padded counters, so the second entry is '00000002'.
                ' It records the level and the login of the connected user.
                Assert.Equal("Attention", c.Scalar("SELECT ""U_Details"" FROM ""@IXVINOR_SBOTLOG"" WHERE ""Code""='00000002' AND ""U_Level""=1 AND ""U_Login""='manager'"))
                Assert.Equal("smt_Success", c.Scalar("SELECT ""U_TypeSBO"" FROM ""@IXVINOR_SBOTLOG"" WHERE ""Code""='00000003'"))
                Dim lines As String() = File.ReadAllLines(logFile)
                Assert.Equal(3, lines.Length)
                Assert.EndsWith(" - Fait", lines(2))
                ' Each file line carries the level, message type and user between " - "
                ' separators, with the message last.
                Assert.Contains(" - 0 - smt_Error - manager - ", lines(0))
            Finally
                ResetLog()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnEntryTheDatabaseRefusesStillReachesTheFile()
        ' LogInDB is on, but the company has no log table.
        Using c As New TestCompany()
            ' No log table: both tries of the insert fail and the file says so.
            SBOTools.LogInDB = True : SBOTools.LogInFile = True : SBOTools.LogFile = Path.Combine(c.Folder, "log.txt")
            Try
                SBOTools.AddLog("Sans table")
                Dim lines As String() = File.ReadAllLines(SBOTools.LogFile)
                Assert.EndsWith(" - Sans table", lines(0))
                ' The entry itself is written first, and the warning about the refused insert
                ' follows it.
                Assert.StartsWith("Attention : impossible d'enregistrer le log", lines(1))
                ' The in-memory list holds no entry after the failed insert.
                Assert.Equal(0, SBOTools.logs.Count)
            Finally
                ResetLog()
            End Try
        End Using
    End Sub
End Class

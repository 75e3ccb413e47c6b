Imports LorriNo
Imports SAPbouiCOM

Public Class StatusBarTests
    <Fact>
    Public Sub StatusBarShowsEveryMessageAndLogsThoseOfTheChosenTypes()
        Using c As New TestCompany(), ui As New TestClient(c)
            ' Log lines go to a file in the test folder, so the assertions can read them back.
            SBOTools.LogInFile = True : SBOTools.LogLevel = 3 : SBOTools.LogFile = Path.Combine(c.Folder, "log.txt")
            ' Only error and warning messages are logged automatically, so three messages on the
            ' status bar give two log lines, and "Fait", sent with IsError:=False, is shown but
            ' not written.
            SBOTools.LogAutoType = SBOTools.EnumLogType.LogWarningAndError
            Try
                ' Without IsError the message is sent as an error, and its log line reads
                ' smt_Error.
                SBOTools.SetStatusBarMessage("Echec")
                SBOTools.StatusBarSetText("Attention", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
                SBOTools.SetStatusBarMessage("Fait", IsError:=False)
                Assert.Equal({"Echec", "Attention", "Fait"}, ui.App.StatusBar.Messages)
                Dim lines As String() = File.ReadAllLines(SBOTools.LogFile)
                Assert.Equal(2, lines.Length)
                ' Each line names the message type and the test company's user name, manager.
                Assert.Contains(" - 0 - smt_Error - manager - ", lines(0))
                Assert.Contains(" - 1 - smt_Warning - manager - ", lines(1))
            Finally
                SBOTools.LogAutoType = SBOTools.EnumLogType.LogNone
                LoggingTests.ResetLog()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SetMessageBoxShowsTheMessageWithoutWaitingAndInTheStatusBar()
        Using c As New TestCompany(), ui As New TestClient(c)
            ' SetMessageBox returns while its box is still open, which is why the box can be found
            ' among the open forms and its title, single label and status bar copy can be checked.
            SBOTools.SetMessageBox("Tarifs mis à jour", "Prix")
            Dim box As LorriNo.MessageBox = System.Windows.Forms.Application.OpenForms.OfType(Of LorriNo.MessageBox)().Single()
            Assert.Equal("Prix", box.Text)
            Assert.Equal("Tarifs mis à jour", box.Controls.OfType(Of System.Windows.Forms.Label)().Single().Text)
            Assert.Equal("Tarifs mis à jour", ui.App.StatusBar.Messages.Single())
            ' Clicking the box's only button closes it, so no open MessageBox is left for the next
            ' test.
            box.Controls.OfType(Of System.Windows.Forms.Button)().Single().PerformClick()
            Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType(Of LorriNo.MessageBox)())
        End Using
    End Sub
End Class

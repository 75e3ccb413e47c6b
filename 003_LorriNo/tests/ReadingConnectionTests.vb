Imports System.Windows.Forms

Public Class ReadingConnectionTests
    <Fact>
    Public Sub ReadingConnectionIsDefinedInTheTableItsInitialiserMakesThenOpened()
        Using c As New TestCompany()
            Assert.True(SBOTools.initIXVINOR_SBO_READPARAMS())
            ' A first definition is prefilled from SBO-COMMON, on SQL Server only: the row is set up here,
            ' its password encrypted with the key the code uses.
            c.Exec("INSERT INTO ""@IXVINOR_SBO_READPARAMS"" VALUES ('App', 'App', 'N', 'old', '1', 'SYSTEM', '" & IXVINOR_ClassLib.Objets.StrCrypt("secret", IXVINOR_ClassLib.Objets.MD5("App" & "K¨.", False)) & "')")
            Assert.Null(SBOTools.GetReadingCnx("App"))
            Dim prefill As String = ""
            Using ask As New DialogAnswers(Of LorriNo.frmReadingParams)(
                Function(f)
                    Dim t() As TextBox = f.Controls.OfType(Of TextBox).ToArray
                    prefill = String.Join(":", t.Select(Function(x) x.Text))
                    f.Controls.OfType(Of CheckBox).Single.Checked = True
                    t(0).Text = c.Folder : t(1).Text = "30015" : t(3).Text = "pw"
                    Return DialogResult.OK
                End Function)
                Assert.True(SBOTools.DefineReadingCon("App"))
            End Using
            Assert.Equal("old:1:SYSTEM:secret", prefill)
            Assert.NotEqual("pw", c.Scalar("SELECT U_Password FROM ""@IXVINOR_SBO_READPARAMS"""))
            Assert.Contains("UID=SYSTEM;PWD=pw;SERVERNODE=" & c.Folder & ":30015;DATABASE=TESTCO", SBOTools.GetReadingCnxString("App"))
            Dim cn As ADODB.Connection = SBOTools.GetReadingCnx("App")
            Assert.Equal(1, cn.Execute("SELECT COUNT(*) FROM ""@IXVINOR_SBO_READPARAMS""").Fields(0).Value)
        End Using
    End Sub
End Class

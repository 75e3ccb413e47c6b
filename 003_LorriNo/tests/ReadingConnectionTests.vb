Imports System.Windows.Forms

''' <summary>
''' The test leaves the server's SBO-COMMON without a HANA server, so the first definition dialog
''' opens empty and the second opens filled from the row the first one saved.
''' </summary>
Public Class ReadingConnectionTests
    <Fact>
    Public Sub ReadingConnectionIsDefinedInTheTableItsInitialiserMakesThenOpened()
        Using c As New TestCompany()
            ' DefineReadingCon saves its definition in the table this call makes, so the call must
            ' succeed first; the final count of 1 shows that two definitions of "App" leave a
            ' single row.
            Assert.True(SBOTools.initIXVINOR_SBO_READPARAMS())
            ' A first definition is prefilled from the server's SBO-COMMON, which holds no HANA server here;
            ' the next one from the stored row, its password decrypted.
            Dim prefill As New List(Of String)
            ' Each handler records the four text boxes joined with ":" before changing them, sets
            ' the form's only check box to pActive, fills the first four boxes from pValues and
            ' confirms with OK.
            Dim Answer = Function(pActive As Boolean, pValues As String()) _
                Function(f As LorriNo.frmReadingParams)
                    Dim t() As TextBox = f.Controls.OfType(Of TextBox).ToArray
                    prefill.Add(String.Join(":", t.Select(Function(x) x.Text)))
                    f.Controls.OfType(Of CheckBox).Single.Checked = pActive
                    For i As Integer = 0 To 3
                        t(i).Text = pValues(i)
                    Next
                    Return DialogResult.OK
                End Function
            Using ask As New DialogAnswers(Of LorriNo.frmReadingParams)(Answer(False, {"old", "1", "SYSTEM", "secret"}), Answer(True, {c.Folder, "30015", "SYSTEM", "pw"}))
                Assert.True(SBOTools.DefineReadingCon("App"))
                ' The first definition was saved with the check box cleared, and GetReadingCnx
                ' gives Nothing for it.
                Assert.Null(SBOTools.GetReadingCnx("App"))
                Assert.True(SBOTools.DefineReadingCon("App"))
            End Using
            ' ":::" is four empty boxes joined by three colons; the second entry shows the stored
            ' password read back in clear.
            Assert.Equal({":::", "old:1:SYSTEM:secret"}, prefill)
            Assert.NotEqual("pw", c.Scalar("SELECT U_Password FROM ""@IXVINOR_SBO_READPARAMS"""))
            ' The stored U_Password differs from "pw", yet the built string holds it in clear,
            ' with SERVERNODE made of the server field and the port.
            Assert.Contains("UID=SYSTEM;PWD=pw;SERVERNODE=" & c.Folder & ":30015;DATABASE=TESTCO", SBOTools.GetReadingCnxString("App"))
            Dim cn As ADODB.Connection = SBOTools.GetReadingCnx("App")
            Assert.Equal(1, cn.Execute("SELECT COUNT(*) FROM ""@IXVINOR_SBO_READPARAMS""").Fields(0).Value)
        End Using
    End Sub
End Class

' Stand-in for the maker's general library (IXVINOR_ClassLib), which is not here: a message box
' with up to three buttons of given captions, written from its callers.
Imports System.Drawing
Imports System.Windows.Forms

Public Class frmMessageBoxOO
    Inherits Form

    Public Enum en_TypeMsg
        Information
        Question
        Warning
        [Error]
    End Enum

    Private _Result As Integer

    ''' <summary>Shows pMessage with the buttons whose captions are given (Nothing or "" leaves a
    ''' button out) and returns the number (1 to 3) of the button clicked, 0 when closed.
    ''' pDefaultButton is the number of the button that Enter clicks.</summary>
    Public Shared Function ShowMsg(ByVal pMessage As String, ByVal pDefaultButton As Integer, ByVal pButton1 As String, ByVal pButton2 As String, ByVal pButton3 As String, ByVal pTitle As String, Optional ByVal pType As en_TypeMsg = en_TypeMsg.Information) As Integer
        Using f As New frmMessageBoxOO
            f.Text = pTitle
            f.FormBorderStyle = FormBorderStyle.FixedDialog : f.MaximizeBox = False : f.MinimizeBox = False
            f.StartPosition = FormStartPosition.CenterScreen : f.AutoSize = True : f.AutoSizeMode = AutoSizeMode.GrowAndShrink
            Dim icon As Icon = Choose(pType + 1, SystemIcons.Information, SystemIcons.Question, SystemIcons.Warning, SystemIcons.Error)
            Dim pic As New PictureBox With {.Image = icon.ToBitmap, .SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(12, 12)}
            Dim lab As New Label With {.Text = pMessage, .AutoSize = True, .MaximumSize = New Size(460, 0), .Location = New Point(60, 14)}
            Dim buttons As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Dock = DockStyle.Bottom, .Padding = New Padding(8)}
            f.Controls.AddRange(New Control() {pic, lab, buttons})
            Dim captions() As String = {pButton1, pButton2, pButton3}
            For i As Integer = 3 To 1 Step -1
                If String.IsNullOrEmpty(captions(i - 1)) Then Continue For
                Dim n As Integer = i
                Dim b As New Button With {.Text = captions(i - 1), .AutoSize = True}
                AddHandler b.Click, Sub()
                                        f._Result = n
                                        f.Close()
                                    End Sub
                buttons.Controls.Add(b)
                If n = pDefaultButton Then f.AcceptButton = b
            Next
            f.ShowDialog()
            Return f._Result
        End Using
    End Function
End Class

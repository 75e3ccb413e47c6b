Imports System.Reflection

''' <summary>
''' Answers the modal windows (message boxes, dialogs) that the program opens while the test runs:
''' each one's text is kept in Texts, then it is closed with the next of the given answers (OK once
''' none is left). A dialog to fill is handed to Fill first, when given.
''' </summary>
Public Class ModalAnswers
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Public Fill As Action(Of Form)
    Private ReadOnly Answers As Queue(Of DialogResult)
    Private WithEvents Ticker As New Timer With {.Interval = 50}

    Public Sub New(ParamArray pAnswers As DialogResult())
        Answers = New Queue(Of DialogResult)(pAnswers)
        Ticker.Start()
    End Sub

    Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If f.Modal AndAlso f.Visible AndAlso f.DialogResult = DialogResult.None Then
                Dim message As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Texts.Add(If(message Is Nothing, f.Text, CStr(message.GetValue(f))))
                If message Is Nothing AndAlso Fill IsNot Nothing Then Fill(f)
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue, DialogResult.OK)
            End If
        Next
    End Sub

    ''' <summary>Lets the window work until the condition holds (10 seconds at most).</summary>
    Public Shared Sub WaitFor(pCondition As Func(Of Boolean))
        Dim limit As Date = Now.AddSeconds(10)
        While Not pCondition() AndAlso Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class

''' <summary>
''' Sets an edit text of a client form, or a cell of a matrix column when ColUID is given, on its
''' own thread after DelayBeforeSet milliseconds (SBOTools.SetValEditText in async mode).
''' </summary>
Public Class clsAsynchronous
    Public FormUID As String, ItemUID As String, ColUID As String = "", RowUID As Integer, Val As String
    Public DelayBeforeSet As Long

    Public Sub SetVal()
        If DelayBeforeSet > 0 Then Threading.Thread.Sleep(CInt(DelayBeforeSet))
        If ColUID = "" Then
            SBOTools.SetValEditText(FormUID, ItemUID, Val)
        Else
            SBOTools.SetValEditText(FormUID, ItemUID, ColUID, RowUID, Val)
        End If
    End Sub
End Class

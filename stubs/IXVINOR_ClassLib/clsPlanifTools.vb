' Stand-in for the maker's general library (IXVINOR_ClassLib), which is not here: clsPlanifTools,
' the schedule editor that the project calls, written from its callers. The schedule is one text
' value in the settings (application, section, key given to New), for instance
' "Active=1;Frequence=Jour;Intervalle=60;Heure=02:00;Jours=1,2,3,4,5" (Frequence: Minutes, Jour or
' Semaine; Jours: 1 = Monday … 7 = Sunday, used with Semaine).
Imports System.Drawing
Imports System.Windows.Forms

Public Class clsPlanifTools
    Private ReadOnly _App, _Section, _Key As String
    Private ReadOnly _Local, _ReadOnly As Boolean
    Private Shared ReadOnly Frequences() As String = {"Minutes", "Jour", "Semaine"}

    ''' <param name="pLocal">the schedule is a local (per-user) setting instead of a global one</param>
    ''' <param name="pReadOnly">the window shows the schedule without saving it</param>
    Public Sub New(ByVal pApp As String, ByVal pSection As String, ByVal pKey As String, Optional ByVal pLocal As Boolean = False, Optional ByVal pReadOnly As Boolean = False)
        _App = pApp : _Section = pSection : _Key = pKey : _Local = pLocal : _ReadOnly = pReadOnly
    End Sub

    ''' <summary>The schedule as stored: its parts by name ("" when none is stored).</summary>
    Private Function Read() As Dictionary(Of String, String)
        Dim s As String = If(_Local, Objets.LocalGetSetting(_App, _Section, _Key, ""), Objets.GlobalGetSetting(_App, _Section, _Key, "", Nothing))
        Dim res As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each part As String In s.Split(";"c)
            Dim i As Integer = part.IndexOf("="c)
            If i > 0 Then res(part.Substring(0, i).Trim) = part.Substring(i + 1).Trim
        Next
        Return res
    End Function

    ''' <summary>Shows the schedule editor; True when a schedule was saved.</summary>
    Public Function ShowParamsWindows() As Boolean
        Dim cur As Dictionary(Of String, String) = Read()
        Dim v = Function(k As String, d As String) If(cur.ContainsKey(k), cur(k), d)
        Using f As New Form With {.Text = "Planification : " & _Key & " (" & _Section & ")", .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False, .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(430, 210)}
            Dim chActive As New CheckBox With {.Text = "Planification active", .Location = New Point(12, 12), .AutoSize = True, .Checked = v("Active", "0") = "1"}
            Dim cFreq As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(130, 40), .Width = 150}
            cFreq.Items.AddRange({"Toutes les N minutes", "Chaque jour", "Chaque semaine"})
            cFreq.SelectedIndex = Math.Max(0, Array.IndexOf(Frequences, v("Frequence", "Jour")))
            Dim nInterval As New NumericUpDown With {.Minimum = 1, .Maximum = 10080, .Location = New Point(130, 70), .Value = Math.Min(10080, Math.Max(1, CInt(Val(v("Intervalle", "60")))))}
            Dim tHeure As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "HH:mm", .ShowUpDown = True, .Location = New Point(130, 100), .Width = 80}
            Dim h As Date
            tHeure.Value = Date.Today.Add(If(Date.TryParse(v("Heure", "02:00"), h), h.TimeOfDay, New TimeSpan(2, 0, 0)))
            Dim jours As New List(Of CheckBox)
            Dim joursCoches() As String = v("Jours", "1,2,3,4,5").Split(","c)
            For i As Integer = 1 To 7
                jours.Add(New CheckBox With {.Text = {"Lu", "Ma", "Me", "Je", "Ve", "Sa", "Di"}(i - 1), .Tag = i.ToString, .AutoSize = True, .Location = New Point(12 + (i - 1) * 58, 135), .Checked = joursCoches.Contains(i.ToString)})
            Next
            Dim bOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(250, 172), .Enabled = Not _ReadOnly}
            Dim bCancel As New Button With {.Text = "Annuler", .DialogResult = DialogResult.Cancel, .Location = New Point(335, 172)}
            f.Controls.AddRange(New Control() {chActive, New Label With {.Text = "Fréquence", .Location = New Point(12, 43), .AutoSize = True}, cFreq,
                                               New Label With {.Text = "Intervalle (min)", .Location = New Point(12, 73), .AutoSize = True}, nInterval,
                                               New Label With {.Text = "Heure", .Location = New Point(12, 103), .AutoSize = True}, tHeure, bOk, bCancel})
            f.Controls.AddRange(jours.ToArray)
            f.AcceptButton = bOk : f.CancelButton = bCancel
            If f.ShowDialog() <> DialogResult.OK OrElse _ReadOnly Then Return False
            Dim s As String = "Active=" & If(chActive.Checked, "1", "0") & ";Frequence=" & Frequences(cFreq.SelectedIndex) &
                              ";Intervalle=" & CInt(nInterval.Value).ToString & ";Heure=" & tHeure.Value.ToString("HH:mm") &
                              ";Jours=" & String.Join(",", jours.Where(Function(c) c.Checked).Select(Function(c) CStr(c.Tag)))
            If _Local Then Objets.LocalSaveSetting(_App, _Section, _Key, s) Else Objets.GlobalSaveSetting(_App, _Section, _Key, s, Nothing)
            Return True
        End Using
    End Function
End Class

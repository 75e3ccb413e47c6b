Imports LorriNo
Imports System.Windows.Forms

''' <summary>
''' Tests of CheckInstall, which creates the tables, fields, valid values and keys from a
''' definitions file that the company lacks.
''' </summary>
Public Class MetadataInstallerTests
    ' A table with a field (two valid values) and a key, and a field of the items.
    Private Shared Function Definitions(c As TestCompany) As String
        ' Each "TABLE;" line names the columns of the rows that follow it, until the next such
        ' line.
        Dim f As String = Path.Combine(c.Folder, "essai.o1umd")
        File.WriteAllText(f, String.Join(vbCrLf,
            "TABLE;TableName;Descr;ObjectType;Archivable", "OUTB;IXVINOR_INST;Installée;0;N",
            "TABLE;TableID;FieldID;AliasID;Descr;TypeID;EditType;SizeID;EditSize;Dflt;NotNull;RTable",
            "CUFD;@IXVINOR_INST;0;Etat;Etat;A;;1;1;O;N;", "CUFD;OITM;0;Fret;Fret;B;P;16;16;;N;",
            "TABLE;TableID;FieldID;IndexID;FldValue;Descr", "UFD1;@IXVINOR_INST;0;0;O;Ouvert", "UFD1;@IXVINOR_INST;0;1;F;Fermé",
            "TABLE;TableName;KeyId;KeyName;UniqueKey", "OUKD;IXVINOR_INST;0;ixEtat;N",
            "TABLE;TableName;KeyId;SubKeyId;ColAlias", "UKD1;IXVINOR_INST;0;0;Etat"))
        Return f
    End Function

    ''' <summary>Runs pCall while pressing the default button of each window it opens; the lines of their
    ''' lists go to Shown.</summary>
    Friend Shared Function Answering(Of T)(pCall As Func(Of T), Shown As List(Of String)) As T
        ' For each open window, collects every list view row as its text and first subitem, then
        ' presses the default button, or closes the window if it has none.
        Return Answering(pCall, Sub(f)
                                    For Each lv As ListView In f.Controls.OfType(Of ListView)()
                                        Shown.AddRange(From li As ListViewItem In lv.Items Select li.Text & " " & li.SubItems(1).Text)
                                    Next
                                    If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.Close()
                                End Sub)
    End Function

    ''' <summary>Runs the call while each window it opens is handed to pAnswer.</summary>
    Friend Shared Function Answering(Of T)(pCall As Func(Of T), pAnswer As Action(Of Form)) As T
        ' A WinForms timer ticks through the message loop, so it only runs while pCall pumps
        ' messages, as a modal dialog does, about every 300 ms.
        Dim tm As New Timer With {.Interval = 300}
        AddHandler tm.Tick, Sub()
                                ' The open forms are copied first, because answering one can close
                                ' it and change Application.OpenForms during the loop.
                                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                    pAnswer(f)
                                Next
                            End Sub
        tm.Start()
        Try
            Return pCall()
        Finally
            ' Disposing in Finally stops the timer even if pCall throws, so it cannot answer
            ' windows of later code.
            tm.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub CheckInstallWithoutClientCreatesWhatTheCompanyLacks()
        Using c As New TestCompany()
            ' With no client application, CheckInstall must work on the company alone.
            SBOTools.SBOapp = Nothing
            Dim f As String = Definitions(c)
            Assert.True(SBOTools.CheckInstall(f, False, False))
            Assert.True(SBOTools.UDFExists("IXVINOR_INST", "Etat"))
            Assert.True(SBOTools.ValidValueExists("IXVINOR_INST", "Etat", "F"))
            ' The default value "O" from the definitions is stored on the field.
            Assert.Equal("O", c.Scalar("SELECT ""Dflt"" FROM CUFD WHERE ""AliasID""='Etat'"))
            Assert.True(SBOTools.UDFExists("OITM", "Fret"))
            Assert.True(SBOTools.IndexExists("IXVINOR_INST", "ixEtat"))
            ' With everything present the result is False. After Fret is removed, the result is
            ' True and the field is back, so the result tells whether anything was created.
            Assert.False(SBOTools.CheckInstall(f, False, False, False, False))
            Assert.Equal(0, SBOTools.RemoveUDF("OITM", "Fret"))
            Assert.True(SBOTools.CheckInstall(f, False, False, False, False))
            Assert.True(SBOTools.UDFExists("OITM", "Fret"))
        End Using
    End Sub

    <Fact>
    Public Sub CheckInstallAsksConfirmationWhenToldTo()
        Using c As New TestCompany()
            SBOTools.SBOapp = Nothing
            Dim f As String = Definitions(c)
            Dim shown As New List(Of String)
            ' The first True asks for confirmation in a window. Answering accepts it and collects
            ' what it lists.
            Assert.True(Answering(Function() SBOTools.CheckInstall(f, True, False, False, False), shown))
            ' The window lists the new table and the field added to OITM.
            Assert.Equal({"Table IXVINOR_INST", "Champs OITM.Fret"}, shown)
            Assert.True(SBOTools.UDTExists("IXVINOR_INST"))
        End Using
    End Sub
End Class

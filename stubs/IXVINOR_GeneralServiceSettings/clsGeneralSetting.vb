' Stand-in for the maker's settings library (IXVINOR_GeneralServiceSettings), which is not here:
' clsGeneralSetting, the list of company connections and the service log settings, written from its
' callers. A company is reached as the stand-ins do: Server is the folder of the company files and
' CompanyDB the company database (see stubs/ADODB). Server types are "MSSQL" or "HANA".
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports IXVINOR_ClassLib

Public Class clsGeneralSetting
    ''' <summary>Key that encrypts the passwords in ToXML and decrypts them in FromXML.</summary>
    Public Shared Key As String = ""

    ''' <summary>Service log: file ("" = beside the program) and level (1 Critical … 6 Details).</summary>
    Public LogFile As String = ""
    Public LogInFileLevel As String = "4"
    Private ReadOnly _DB As New List(Of clsDBSetting)

    Public ReadOnly Property DBCount As Integer
        Get
            Return _DB.Count
        End Get
    End Property

    Public Function DBItem(ByVal pIndex As Integer) As clsDBSetting
        Return _DB(pIndex)
    End Function

    ''' <summary>The connection of that name (case ignored), Nothing when there is none.</summary>
    Public Function DBItem(ByVal pName As String) As clsDBSetting
        Return _DB.Find(Function(d) String.Equals(d.name, pName, StringComparison.OrdinalIgnoreCase))
    End Function

#Region "XML"
    Public Function ToXML() As String
        Dim x As New XElement("GeneralSetting", New XAttribute("LogFile", LogFile), New XAttribute("LogInFileLevel", LogInFileLevel))
        For Each d As clsDBSetting In _DB
            Dim e As New XElement("DB")
            For Each f As FieldInfo In clsDBSetting.SettingFields
                Dim v As String = Objets.GetStr(f.GetValue(d))
                e.Add(New XAttribute(f.Name, If(f.Name.EndsWith("Password"), Objets.StrCrypt(v, Key), v)))
            Next
            x.Add(e)
        Next
        Return x.ToString
    End Function

    ''' <summary>Settings read from ToXML's text; Nothing when the text or a password (other
    ''' key) cannot be read.</summary>
    Public Shared Function FromXML(ByVal pXML As String) As clsGeneralSetting
        Try
            Dim x As XElement = XElement.Parse(pXML)
            If x.Name <> "GeneralSetting" Then Return Nothing
            Dim res As New clsGeneralSetting With {.LogFile = CStr(x.Attribute("LogFile")), .LogInFileLevel = CStr(x.Attribute("LogInFileLevel"))}
            For Each e As XElement In x.Elements("DB")
                Dim d As New clsDBSetting
                For Each f As FieldInfo In clsDBSetting.SettingFields
                    Dim v As String = If(CStr(e.Attribute(f.Name)), "")
                    If f.Name.EndsWith("Password") Then v = Objets.StrDecrypt(v, Key, False)
                    f.SetValue(d, If(f.FieldType Is GetType(Boolean), CObj(String.Equals(v, "true", StringComparison.OrdinalIgnoreCase)), v))
                Next
                res._DB.Add(d)
            Next
            Return res
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "Fenêtre de paramétrage"
    ''' <summary>Editor of the connections (one row each) and of the log settings; gives the
    ''' edited settings, these ones unchanged when cancelled.</summary>
    ''' <param name="pReadOnly">the settings are shown only</param>
    ''' <param name="pShowSecondaryServer">the secondary server columns are shown</param>
    ''' <param name="pShowLogSettings">the log settings are shown</param>
    Public Function ShowParamsWindows(ByVal pReadOnly As Boolean, ByVal pShowSecondaryServer As Boolean, ByVal pShowLogSettings As Boolean) As clsGeneralSetting
        Dim captions() As String = {"Nom", "Serveur (dossier)", "Base société", "Type de serveur", "Utilisateur BD", "Mot de passe BD", "Utilisateur SAP", "Mot de passe SAP", "Serveur de licences",
                                    "Serveur secondaire actif", "Type du serveur secondaire", "Serveur secondaire (dossier)", "Base du serveur secondaire", "Utilisateur du serveur secondaire", "Mot de passe du serveur secondaire"}
        Dim fields() As FieldInfo = clsDBSetting.SettingFields
        Dim dt As New DataTable
        For Each f As FieldInfo In fields
            dt.Columns.Add(f.Name, f.FieldType)
        Next
        For Each d As clsDBSetting In _DB
            dt.Rows.Add(fields.Select(Function(f) f.GetValue(d)).ToArray)
        Next
        Using frm As New Form With {.Text = "Paramètres généraux : connexions aux sociétés", .StartPosition = FormStartPosition.CenterParent, .Size = New Size(900, 420)}
            Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .ReadOnly = pReadOnly, .AllowUserToAddRows = Not pReadOnly}
            For i As Integer = 0 To fields.Length - 1
                Dim col As DataGridViewColumn
                If fields(i).FieldType Is GetType(Boolean) Then
                    col = New DataGridViewCheckBoxColumn
                ElseIf fields(i).Name.EndsWith("Type") Then
                    Dim c As New DataGridViewComboBoxColumn
                    c.Items.AddRange("", "MSSQL", "HANA")
                    col = c
                Else
                    col = New DataGridViewTextBoxColumn
                End If
                col.DataPropertyName = fields(i).Name : col.HeaderText = captions(i) : col.Name = fields(i).Name
                col.Visible = pShowSecondaryServer OrElse Not fields(i).Name.StartsWith("S_SERVEUR")
                grid.Columns.Add(col)
            Next
            AddHandler grid.CellFormatting, Sub(s, e)
                                                If grid.Columns(e.ColumnIndex).Name.EndsWith("Password") AndAlso Objets.GetStr(e.Value) <> "" Then e.Value = New String("*"c, 8) : e.FormattingApplied = True
                                            End Sub
            AddHandler grid.DataError, Sub(s, e) e.ThrowException = False
            grid.DataSource = dt
            Dim bottom As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .Padding = New Padding(6)}
            Dim tLogFile As New TextBox With {.Text = LogFile, .Width = 300, .ReadOnly = pReadOnly}
            Dim cLevel As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120, .Enabled = Not pReadOnly}
            cLevel.Items.AddRange([Enum].GetNames(GetType(Logger.En_LogDetail)))
            cLevel.SelectedIndex = Math.Min(5, Math.Max(0, CInt(Val(LogInFileLevel)) - 1))
            Dim bOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Enabled = Not pReadOnly}
            Dim bCancel As New Button With {.Text = "Annuler", .DialogResult = DialogResult.Cancel}
            If pShowLogSettings Then bottom.Controls.AddRange(New Control() {New Label With {.Text = "Fichier de log", .AutoSize = True, .Margin = New Padding(3, 8, 3, 3)}, tLogFile, New Label With {.Text = "Niveau", .AutoSize = True, .Margin = New Padding(3, 8, 3, 3)}, cLevel})
            bottom.Controls.AddRange(New Control() {bOk, bCancel})
            frm.Controls.AddRange(New Control() {grid, bottom})
            frm.AcceptButton = bOk : frm.CancelButton = bCancel
            If frm.ShowDialog() <> DialogResult.OK Then Return Me
            grid.EndEdit()
            ' A row still being typed is added to the table only when its edit ends.
            grid.BindingContext(dt).EndCurrentEdit()
            Dim res As New clsGeneralSetting With {.LogFile = tLogFile.Text, .LogInFileLevel = (cLevel.SelectedIndex + 1).ToString}
            For Each r As DataRow In dt.Rows
                If r.RowState = DataRowState.Deleted OrElse (Objets.GetStr(r("name")) = "" AndAlso Objets.GetStr(r("CompanyDB")) = "") Then Continue For
                Dim d As New clsDBSetting
                For Each f As FieldInfo In fields
                    f.SetValue(d, If(IsDBNull(r(f.Name)), If(f.FieldType Is GetType(Boolean), CObj(False), ""), r(f.Name)))
                Next
                If d.name = "" Then d.name = d.CompanyDB
                res._DB.Add(d)
            Next
            Return res
        End Using
    End Function
#End Region

    ''' <summary>The service log: a line per entry whose level is within _LogInFileLevel.</summary>
    Public Class Logger
        Public Enum En_LogDetail
            Critical = 1
            Errors = 2
            Warnings = 3
            Information = 4
            Minimal = 5
            Details = 6
        End Enum

        Public _LogFile As String
        ''' <summary>Highest level written (number as text, 1 to 6).</summary>
        Public _LogInFileLevel As String
        Private Shared ReadOnly _Lock As New Object

        ''' <param name="pLogFile">"" writes the file Log.txt beside the program</param>
        Public Sub New(ByVal pLogFile As String, ByVal pLogInFileLevel As String)
            _LogFile = If(String.IsNullOrEmpty(pLogFile), Objets.AppPath(True) & "Log.txt", pLogFile)
            _LogInFileLevel = pLogInFileLevel
        End Sub

        Public Sub AddLog(ByVal pMessage As String, ByVal pLevel As En_LogDetail)
            If pLevel > Val(_LogInFileLevel) Then Return
            SyncLock _Lock
                Objets.FileWrite(_LogFile, Format(Now, "yyyy-MM-dd HH:mm:ss") & vbTab & pLevel.ToString & vbTab & pMessage & vbNewLine, True, True)
            End SyncLock
        End Sub
    End Class
End Class

''' <summary>One company connection: what a DI API connection needs, and the secondary server.</summary>
Public Class clsDBSetting
    Public name As String = ""
    Public Server As String = ""
    Public CompanyDB As String = ""
    Public DbServerType As String = "MSSQL"
    Public DbUserName As String = ""
    Public DbPassword As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    Public LicenseServer As String = ""
    Public S_SERVEUR_Activated As Boolean
    Public S_SERVEUR_Type As String = ""
    Public S_SERVEUR_Server As String = ""
    Public S_SERVEUR_DB As String = ""
    Public S_SERVEUR_User As String = ""
    Public S_SERVEUR_Password As String = ""

    ''' <summary>The settings, in the order above.</summary>
    Friend Shared ReadOnly Property SettingFields As FieldInfo()
        Get
            Return GetType(clsDBSetting).GetFields(BindingFlags.Public Or BindingFlags.Instance).OrderBy(Function(f) f.MetadataToken).ToArray
        End Get
    End Property

    ''' <summary>Opened ADO connection: True, the company database; False, the secondary server's
    ''' database when the secondary server is activated, else the company database.</summary>
    Public Function GetADOcnx(ByVal pMainServer As Boolean) As ADODB.Connection
        Dim cn As New ADODB.Connection
        If pMainServer OrElse Not S_SERVEUR_Activated Then
            cn.Open(ADOTools.GetConnectionStringFromParameters(Server, DbServerType, DbUserName, DbPassword, False, CompanyDB))
        Else
            cn.Open(ADOTools.GetConnectionStringFromParameters(S_SERVEUR_Server, S_SERVEUR_Type, S_SERVEUR_User, S_SERVEUR_Password, False, S_SERVEUR_DB))
        End If
        Return cn
    End Function
End Class

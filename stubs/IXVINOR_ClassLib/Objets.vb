' Stand-in for the maker's general library (IXVINOR_ClassLib), which is not here: module Objets,
' the string, number, file, crypto and settings helpers that the project calls, written from its callers.
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Security.Cryptography
Imports Microsoft.Win32

Public Module Objets

#Region "Chaînes et nombres"
    ''' <summary>Value for a SQL '...' literal: quotes doubled. pTrim also trims it.</summary>
    Public Function StrClean(ByVal pStr As String, Optional ByVal pTrim As Boolean = False) As String
        If pStr Is Nothing Then Return ""
        If pTrim Then pStr = pStr.Trim
        Return pStr.Replace("'", "''")
    End Function

    ''' <summary>Text of a value; Nothing and DBNull give "".</summary>
    Public Function GetStr(ByVal pVal As Object, Optional ByVal pTrim As Boolean = False) As String
        If pVal Is Nothing OrElse IsDBNull(pVal) Then Return ""
        Return If(pTrim, pVal.ToString.Trim, pVal.ToString)
    End Function

    ''' <summary>The value, or pDefault when it is Nothing, DBNull or "".</summary>
    Public Function GetVal(ByVal pVal As Object, ByVal pDefault As Object) As Object
        If pVal Is Nothing OrElse IsDBNull(pVal) OrElse pVal.ToString = "" Then Return pDefault
        Return pVal
    End Function

    ''' <summary>Lenient number: "" and Nothing give 0; "," and "." are both decimal separators.</summary>
    Public Function xVal(ByVal pVal As Object) As Double
        If pVal Is Nothing OrElse IsDBNull(pVal) Then Return 0
        If TypeOf pVal Is IConvertible AndAlso Not TypeOf pVal Is String AndAlso Not TypeOf pVal Is Char Then Return Convert.ToDouble(pVal)
        Dim s As String = ValClean(pVal)
        Dim d As Double
        If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
        Return Val(s)
    End Function

    ''' <summary>Number text with "." as decimal separator and no group separators.</summary>
    Public Function ValClean(ByVal pVal As Object) As String
        Return GetStr(pVal).Trim.Replace(" ", "").Replace(ChrW(160), "").Replace(ChrW(8239), "").Replace(",", ".")
    End Function

    Public Function Max(ByVal pA As Integer, ByVal pB As Integer) As Integer
        Return Math.Max(pA, pB)
    End Function

    Public Function Min(ByVal pA As Integer, ByVal pB As Integer) As Integer
        Return Math.Min(pA, pB)
    End Function

    ''' <summary>Letters, digits and "_" kept; any other character becomes "_".</summary>
    Public Function CleanNomChamp(ByVal pStr As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In GetStr(pStr)
            sb.Append(If(Char.IsLetterOrDigit(c) OrElse c = "_"c, c, "_"c))
        Next
        Return sb.ToString
    End Function

    ''' <summary>Splits a CSV line on pSep outside double quotes; quotes are removed and "" gives ".</summary>
    Public Function StrSplitWithDblQuote(ByVal pLine As String, ByVal pSep As String) As String()
        Dim res As New List(Of String), cur As New StringBuilder, inQuotes As Boolean = False
        Dim i As Integer = 0
        pLine = GetStr(pLine)
        While i < pLine.Length
            Dim c As Char = pLine(i)
            If c = """"c Then
                If inQuotes AndAlso i + 1 < pLine.Length AndAlso pLine(i + 1) = """"c Then
                    cur.Append(""""c) : i += 1
                Else
                    inQuotes = Not inQuotes
                End If
            ElseIf Not inQuotes AndAlso String.CompareOrdinal(pLine, i, pSep, 0, pSep.Length) = 0 Then
                res.Add(cur.ToString) : cur.Clear() : i += pSep.Length - 1
            Else
                cur.Append(c)
            End If
            i += 1
        End While
        res.Add(cur.ToString)
        Return res.ToArray
    End Function

    ''' <summary>Date written the French way (dd/MM/yyyy, with or without the time).</summary>
    Public Function Str2DateFr(ByVal pStr As String) As Date
        Return Date.Parse(pStr, CultureInfo.GetCultureInfo("fr-FR"))
    End Function

    ''' <summary>True when pNewVersion (dotted numbers) is above pCurrentVersion.</summary>
    Public Function IsUpperVersion(ByVal pCurrentVersion As String, ByVal pNewVersion As String) As Boolean
        Dim a() As String = GetStr(pCurrentVersion).Trim.Split("."c), b() As String = GetStr(pNewVersion).Trim.Split("."c)
        For i As Integer = 0 To Math.Max(a.Length, b.Length) - 1
            Dim x As Long = If(i < a.Length, CLng(Val(a(i))), 0), y As Long = If(i < b.Length, CLng(Val(b(i))), 0)
            If y <> x Then Return y > x
        Next
        Return False
    End Function
#End Region

#Region "XML"
    ''' <summary>Text or attribute value escaped for XML.</summary>
    Public Function StrCleanXML(ByVal pStr As Object) As String
        Return System.Security.SecurityElement.Escape(RemoveInvalidXmlChars(GetStr(pStr)))
    End Function

    ''' <summary>XML text made loadable: characters that XML 1.0 forbids are removed and, unless
    ''' pKeepDeclaration, the leading &lt;?xml ...?&gt; declaration (its encoding names the
    ''' bytes of a file, not of a string).</summary>
    Public Function StrCleanInnerXML(ByVal pXML As String, Optional ByVal pKeepDeclaration As Boolean = False) As String
        Dim s As String = RemoveInvalidXmlChars(GetStr(pXML)).TrimStart(ChrW(&HFEFF), " "c, vbCr(0), vbLf(0), vbTab(0))
        If Not pKeepDeclaration AndAlso s.StartsWith("<?xml") Then s = s.Substring(s.IndexOf("?>") + 2).TrimStart
        Return s
    End Function

    ''' <summary>XML text for the DI API readers: cleaned as above, with a UTF-16 declaration.</summary>
    Public Function StrCleanInnerXMLForDIAPI(ByVal pXML As String) As String
        Return "<?xml version=""1.0"" encoding=""UTF-16""?>" & StrCleanInnerXML(pXML, False)
    End Function

    Private Function RemoveInvalidXmlChars(ByVal pStr As String) As String
        Dim sb As New StringBuilder(pStr.Length)
        For Each c As Char In pStr
            Dim n As Integer = Convert.ToInt32(c)
            If n = 9 OrElse n = 10 OrElse n = 13 OrElse (n >= 32 AndAlso n < &HFFFE) Then sb.Append(c)
        Next
        Return sb.ToString
    End Function
#End Region

#Region "Chiffrement"
    ''' <summary>MD5 of the UTF-8 text: as hexadecimal when pHex, otherwise the 16 raw bytes as
    ''' 16 characters (Latin-1), the shape the callers turn back into key bytes.</summary>
    Public Function MD5(ByVal pStr As String, Optional ByVal pHex As Boolean = False) As String
        Dim h() As Byte
        Using m = System.Security.Cryptography.MD5.Create()
            h = m.ComputeHash(Encoding.UTF8.GetBytes(GetStr(pStr)))
        End Using
        If pHex Then Return BitConverter.ToString(h).Replace("-", "").ToLowerInvariant
        Return Encoding.GetEncoding("ISO-8859-1").GetString(h)
    End Function

    ''' <summary>AES-256 (key = SHA-256 of pKey), random IV in front, Base64 text.</summary>
    Public Function StrCrypt(ByVal pStr As String, ByVal pKey As String) As String
        Using a = Aes.Create()
            a.Key = CryptKey(pKey) : a.GenerateIV()
            Dim data() As Byte = Encoding.UTF8.GetBytes(GetStr(pStr))
            Using t = a.CreateEncryptor
                Dim c() As Byte = t.TransformFinalBlock(data, 0, data.Length)
                Dim res(a.IV.Length + c.Length - 1) As Byte
                a.IV.CopyTo(res, 0) : c.CopyTo(res, a.IV.Length)
                Return Convert.ToBase64String(res)
            End Using
        End Using
    End Function

    ''' <summary>Reverse of StrCrypt with the same key. Bad input or key throws, unless
    ''' pEmptyOnError, which gives "" instead.</summary>
    Public Function StrDecrypt(ByVal pStr As String, ByVal pKey As String, Optional ByVal pEmptyOnError As Boolean = False) As String
        Try
            Dim data() As Byte = Convert.FromBase64String(GetStr(pStr))
            If data.Length < 32 Then Throw New CryptographicException("Texte chiffré invalide")
            Using a = Aes.Create()
                a.Key = CryptKey(pKey)
                a.IV = data.Take(16).ToArray
                Using t = a.CreateDecryptor
                    Return Encoding.UTF8.GetString(t.TransformFinalBlock(data, 16, data.Length - 16))
                End Using
            End Using
        Catch ex As Exception When pEmptyOnError
            Return ""
        End Try
    End Function

    Private Function CryptKey(ByVal pKey As String) As Byte()
        Using s = SHA256.Create()
            Return s.ComputeHash(Encoding.UTF8.GetBytes(GetStr(pKey)))
        End Using
    End Function
#End Region

#Region "Fichiers et système"
    ''' <summary>Folder of the running program, with a trailing separator when pWithSeparator.</summary>
    Public Function AppPath(Optional ByVal pWithSeparator As Boolean = True) As String
        Dim p As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        Return If(pWithSeparator, p & Path.DirectorySeparatorChar, p)
    End Function

    ''' <summary>Writes (or appends) text; pCreateFolder makes the folder first. UTF-8 by default.</summary>
    Public Sub FileWrite(ByVal pFile As String, ByVal pText As String, Optional ByVal pAppend As Boolean = False, Optional ByVal pCreateFolder As Boolean = False, Optional ByVal pEncoding As Encoding = Nothing)
        If pCreateFolder AndAlso Path.GetDirectoryName(pFile) <> "" Then Directory.CreateDirectory(Path.GetDirectoryName(pFile))
        Using w As New StreamWriter(pFile, pAppend, If(pEncoding, New UTF8Encoding(False)))
            w.Write(pText)
        End Using
    End Sub

    ''' <summary>Whole text of a file. A missing file throws when pThrowIfMissing, else gives "".
    ''' pEncoding (UTF-8 by default) unless pDetectEncoding finds a byte order mark.</summary>
    Public Function FileRead(ByVal pFile As String, Optional ByVal pTrim As Boolean = False, Optional ByVal pThrowIfMissing As Boolean = True, Optional ByVal pEncoding As Encoding = Nothing, Optional ByVal pDetectEncoding As Boolean = True) As String
        If Not File.Exists(pFile) AndAlso Not pThrowIfMissing Then Return ""
        Using r As New StreamReader(pFile, If(pEncoding, Encoding.UTF8), pDetectEncoding)
            Return If(pTrim, r.ReadToEnd.Trim, r.ReadToEnd)
        End Using
    End Function

    ''' <summary>Writes a DataTable as delimited text (fields holding the separator, quotes or
    ''' line breaks are quoted).</summary>
    Public Sub WriteDataTableInFile(ByVal pTable As DataTable, ByVal pFile As String, Optional ByVal pSeparator As String = ";", Optional ByVal pIncludeFieldName As Boolean = False, Optional ByVal pEncoding As Encoding = Nothing, Optional ByVal pAppend As Boolean = False)
        Dim sb As New StringBuilder
        Dim quote = Function(v As Object) As String
                        Dim s As String = GetStr(v)
                        If s.Contains(pSeparator) OrElse s.Contains("""") OrElse s.Contains(vbCr) OrElse s.Contains(vbLf) Then s = """" & s.Replace("""", """""") & """"
                        Return s
                    End Function
        If pIncludeFieldName Then sb.AppendLine(String.Join(pSeparator, pTable.Columns.Cast(Of DataColumn).Select(Function(c) quote(c.ColumnName))))
        For Each r As DataRow In pTable.Rows
            sb.AppendLine(String.Join(pSeparator, r.ItemArray.Select(quote)))
        Next
        FileWrite(pFile, sb.ToString, pAppend, False, pEncoding)
    End Sub

    ''' <summary>Text block about the machine, the system and the process.</summary>
    Public Function GetSystemInfos() As String
        Dim p As Process = Process.GetCurrentProcess
        Return "Machine : " & Environment.MachineName & vbNewLine &
               "Utilisateur : " & Environment.UserDomainName & "\" & Environment.UserName & vbNewLine &
               "Système : " & Environment.OSVersion.ToString & If(Environment.Is64BitOperatingSystem, " (64 bits)", " (32 bits)") & vbNewLine &
               "CLR : " & Environment.Version.ToString & vbNewLine &
               "Processus : " & p.ProcessName & " (" & p.Id & "), " & If(Environment.Is64BitProcess, "64", "32") & " bits, " & (p.WorkingSet64 \ 1048576).ToString & " Mo" & vbNewLine &
               "Programme : " & AppPath(True) & vbNewLine &
               "Culture : " & CultureInfo.CurrentCulture.Name
    End Function

    ''' <summary>There is no Windows event log here: entries go to the file EventLog.txt beside the
    ''' program (date, type, program, message on one line).</summary>
    Public Sub AddEventLog(ByVal pMessage As String, Optional ByVal pType As EventLogEntryType = EventLogEntryType.Information)
        SyncLock EventLogLock
            FileWrite(AppPath(True) & "EventLog.txt", Format(Now, "yyyy-MM-dd HH:mm:ss") & vbTab & pType.ToString & vbTab & AppDomain.CurrentDomain.FriendlyName & vbTab & pMessage & vbNewLine, True)
        End SyncLock
    End Sub
    Private ReadOnly EventLogLock As New Object

    ''' <summary>Copies the items of pSrc, with their keys and in their order, into a new
    ''' collection pDest.</summary>
    Public Sub CopyCol(ByVal pSrc As Collection, ByRef pDest As Collection)
        pDest = New Collection
        If pSrc Is Nothing Then Return
        ' Collection does not list its keys; they are read from its nodes.
        Const bf As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim list As Object = GetType(Collection).GetField("m_ItemsList", bf).GetValue(pSrc)
        Dim node As Object = list.GetType.GetField("m_StartOfList", bf).GetValue(list)
        While node IsNot Nothing
            Dim key As String = CStr(node.GetType.GetField("m_Key", bf).GetValue(node))
            Dim value As Object = node.GetType.GetField("m_Value", bf).GetValue(node)
            If key Is Nothing Then pDest.Add(value) Else pDest.Add(value, key)
            node = node.GetType.GetField("m_Next", bf).GetValue(node)
        End While
    End Sub
#End Region

#Region "Paramètres (base de registre)"
    ' Global settings: HKEY_LOCAL_MACHINE\Software\<application>\<section>, one value per key.
    ' Local settings: HKEY_CURRENT_USER\Software\<application>\<section>. A section may name a
    ' sub-section with "\". Values are stored as text. The last argument of the Global* calls is
    ' always Nothing in the callers and is not used.

    Private Function SettingKey(ByVal pLocal As Boolean, ByVal pApp As String, ByVal pSection As String, ByVal pWrite As Boolean) As RegistryKey
        Dim root As RegistryKey = If(pLocal, Registry.CurrentUser, Registry.LocalMachine)
        Dim p As String = "Software\" & pApp & If(String.IsNullOrEmpty(pSection), "", "\" & pSection)
        Return If(pWrite, root.CreateSubKey(p), root.OpenSubKey(p))
    End Function

    Private Function GetSetting(ByVal pLocal As Boolean, ByVal pApp As String, ByVal pSection As String, ByVal pKey As String, ByVal pDefault As Object) As String
        Using k As RegistryKey = SettingKey(pLocal, pApp, pSection, False)
            Dim v As Object = If(k Is Nothing, Nothing, k.GetValue(pKey))
            ' A default given as an enumeration reads as its number, as Visual Basic's CStr gives it.
            If TypeOf pDefault Is [Enum] Then pDefault = Convert.ToInt64(pDefault)
            Return If(v Is Nothing, GetStr(pDefault), v.ToString)
        End Using
    End Function

    Private Sub SaveSetting(ByVal pLocal As Boolean, ByVal pApp As String, ByVal pSection As String, ByVal pKey As String, ByVal pValue As Object)
        Using k As RegistryKey = SettingKey(pLocal, pApp, pSection, True)
            k.SetValue(pKey, GetStr(pValue))
            ' Mono keeps key names in lower case: the section's name as written is kept beside it.
            If k.GetValue("") Is Nothing Then k.SetValue("", GetStr(pSection).Substring(GetStr(pSection).LastIndexOf("\"c) + 1))
        End Using
    End Sub

    Public Function GlobalGetSetting(ByVal pApp As String, ByVal pSection As String, ByVal pKey As String, Optional ByVal pDefault As Object = "", Optional ByVal pOptions As Object = Nothing) As String
        Return GetSetting(False, pApp, pSection, pKey, pDefault)
    End Function

    Public Sub GlobalSaveSetting(ByVal pApp As String, ByVal pSection As String, ByVal pKey As String, ByVal pValue As Object, Optional ByVal pOptions As Object = Nothing)
        SaveSetting(False, pApp, pSection, pKey, pValue)
    End Sub

    ''' <summary>Names of the sub-sections of a global section; Nothing when the section is absent.</summary>
    Public Function GlobalGetSettingsList(ByVal pApp As String, ByVal pSection As String, Optional ByVal pOptions As Object = Nothing) As String()
        Using k As RegistryKey = SettingKey(False, pApp, pSection, False)
            If k Is Nothing Then Return Nothing
            Return k.GetSubKeyNames.Select(Function(n)
                                               Using sk As RegistryKey = k.OpenSubKey(n)
                                                   Return CStr(sk.GetValue("", n))
                                               End Using
                                           End Function).ToArray
        End Using
    End Function

    ''' <summary>Removes the sub-section pKey of a global section, with all it holds, or else the
    ''' value pKey. A missing one throws only when pThrowIfMissing.</summary>
    Public Sub GlobalDropSetting(ByVal pApp As String, ByVal pSection As String, ByVal pKey As String, Optional ByVal pThrowIfMissing As Boolean = False, Optional ByVal pOptions As Object = Nothing)
        Using k As RegistryKey = SettingKey(False, pApp, pSection, True)
            Dim sk As RegistryKey = k.OpenSubKey(pKey)
            If sk IsNot Nothing Then
                sk.Close()
                k.DeleteSubKeyTree(pKey)
            Else
                k.DeleteValue(pKey, pThrowIfMissing)
            End If
        End Using
    End Sub

    Public Function LocalGetSetting(ByVal pApp As String, ByVal pSection As String, ByVal pKey As String, Optional ByVal pDefault As Object = "") As String
        Return GetSetting(True, pApp, pSection, pKey, pDefault)
    End Function

    Public Sub LocalSaveSetting(ByVal pApp As String, ByVal pSection As String, ByVal pKey As String, ByVal pValue As Object)
        SaveSetting(True, pApp, pSection, pKey, pValue)
    End Sub
#End Region

End Module

' Builds an address text from its parts using a format string. Literal characters are copied as
' they are. Each $ introduces a field code, either one character or a name in braces such as {FN},
' optionally followed by style letters in square brackets. The parameterless ToString first
' resolves the country and state against OCRY and OCST, then reads the country's format from OADF
' and passes it to ToString(format). Position and output are kept in fields, so one instance must
' not format two strings at once.
Imports System.Runtime.InteropServices
Imports IXVINOR_ClassLib.Objets

Partial Public Class SBOTools
    Class clsAddressFormater
        'Eléments de l'adresse 
        Public Rue As String = ""
        Public Ville As String = ""
        Public CP As String = ""
        Public District As String = ""
        Public CodeEtatFederal As String = ""
        Public EtatFederal As String = ""
        Public CodePays As String = ""
        Public Pays As String = ""
        Public Batiments As String = ""
        Public BatimentsEtagePorte As String = ""
        Public TypeAdresse As String = ""
        Public NRue As String = ""
        Public IdAdresse2 As String = ""
        Public IdAdresse3 As String = ""
        Public Prenom As String = ""
        Public DeuxiemePrenom As String = ""
        Public Nom As String = ""
        Public Titre As String = ""
        Public Poste As String = ""
        Public CodeLieuFonction As String = ""
        ''' <summary>
        ''' Parser state: iC is the read position and nC the format length. LengthNextField is -1
        ''' unless an L code has set a limit for the next field.
        ''' </summary>
        Private StringFormat As String = ""
        Private ResultString As String = ""
        Private iC As Integer = 0
        Private nC As Integer = 0
        Private LengthNextField As Int32 = -1

        ''' <summary>
        ''' P capitalises the first character, U uppercases and O lowercases, applied in that order,
        ''' so O wins when both U and O are given.
        ''' </summary>
        Private Function DoStyle(ByVal pStr As String, ByVal pStyle As String) As String
            Dim sRes As String = pStr
            If pStyle.Contains("P") AndAlso sRes.Length > 0 Then sRes = sRes.Substring(0, 1).ToUpper & sRes.Substring(1)
            If pStyle.Contains("U") Then sRes = sRes.ToUpper
            If pStyle.Contains("O") Then sRes = sRes.ToLower
            Return sRes
        End Function

        ''' <summary>
        ''' An unknown code is output as itself, and N gives a line break. For codes 5 and 6 the
        ''' code is used unless the style has D or the code is empty, in which case the full name is
        ''' used.
        ''' </summary>
        Private Function GetFieldValueByCode(ByVal pFieldCode As String, Optional ByVal pStyle As String = "") As String
            Dim StrResult As String = ""
            Select Case pFieldCode
                Case "1"
                    StrResult = Rue
                Case "2"
                    StrResult = Ville
                Case "3"
                    StrResult = CP
                Case "4"
                    StrResult = District
                Case "5"
                    If pStyle.Contains("D") OrElse CodeEtatFederal = "" Then
                        StrResult = EtatFederal
                    Else
                        StrResult = CodeEtatFederal
                    End If
                Case "6"
                    If pStyle.Contains("D") OrElse CodePays = "" Then
                        StrResult = Pays
                    Else
                        StrResult = CodePays
                    End If
                Case "7"
                    StrResult = Batiments
                Case "B"
                    StrResult = BatimentsEtagePorte
                Case "A"
                    StrResult = TypeAdresse
                Case "T"
                    StrResult = NRue
                Case "N"
                    StrResult = vbCrLf
                Case "8"
                    StrResult = IdAdresse2
                Case "9"
                    StrResult = IdAdresse3
                Case "{FN}"
                    StrResult = Prenom
                Case "{MN}"
                    StrResult = DeuxiemePrenom
                Case "{LN}"
                    StrResult = Nom
                Case "{TITLE}"
                    StrResult = Titre
                Case "{POSITION}"
                    StrResult = Poste
                Case "{GLN}"
                    StrResult = CodeLieuFonction
                Case "L"
                    ' L outputs nothing and gets no styling. Its style text, passed through xVal,
                    ' becomes the maximum length of the next field only, since the limit is reset
                    ' after one use.
                    LengthNextField = xVal(pStyle)
                    Return ""
                Case Else
                    StrResult = pFieldCode
            End Select

            If LengthNextField > -1 Then
                StrResult = Left(StrResult, LengthNextField)
                LengthNextField = -1
            End If

            Return DoStyle(StrResult, pStyle)
        End Function

        Private Sub ReadToNextField()
            Do While iC < StringFormat.Length AndAlso StringFormat.Chars(iC) <> "$"
                ResultString &= StringFormat.Chars(iC)
                iC += 1
            Loop
        End Sub

        ''' <summary>
        ''' Called with iC on a $. A $ at the end of the format yields an empty code, which adds
        ''' nothing. A { without a closing } takes the rest of the format as the name and still ends
        ''' it with }.
        ''' </summary>
        Private Sub ReadField()
            Dim sCaractere As String = ""
            iC += 1 'On termine la lecture du '$'
            If iC < nC Then
                sCaractere = StringFormat.Chars(iC)
            End If
            iC += 1 'On passe au caractère suivant
            If sCaractere = "{" Then
                Do While iC < nC AndAlso StringFormat.Chars(iC) <> "}"
                    sCaractere &= StringFormat.Chars(iC)
                    iC += 1 'On passe au caractère suivant
                Loop
                sCaractere &= "}"
                iC += 1 'On passe au caractère suivant
            End If
            Dim sStyle = ""
            If iC < nC AndAlso StringFormat.Chars(iC) = "[" Then
                iC += 1 'On passe au caractère suivant
                Do While iC < nC AndAlso StringFormat.Chars(iC) <> "]"
                    sStyle &= StringFormat.Chars(iC)
                    iC += 1 'On passe au caractère suivant
                Loop
                iC += 1 'On passe au caractère suivant
            End If
            ResultString &= GetFieldValueByCode(sCaractere, sStyle)
        End Sub

        ''' <summary>
        ''' Alternates copying literal text and reading one field until the format is used up. For
        ''' example "$1$N$3 $2[U]" with Rue "1 rue X", CP "75001" and Ville "Paris" gives "1 rue X",
        ''' a line break, then "75001 PARIS".
        ''' </summary>
        Public Overloads Function ToString(ByVal pStringFormat As String) As String
            StringFormat = pStringFormat
            ResultString = ""
            iC = 0
            nC = StringFormat.Length
            LengthNextField = -1
            Do While iC < nC
                ReadToNextField()
                ReadField()
            Loop
            Return ResultString
        End Function

        ''' <summary>
        ''' Tries CodePays and Pays each as code and as name, and throws when no country matches.
        ''' CodePays and Pays, and the state fields when a state is found, are overwritten with the
        ''' stored code and name, so calling this changes the object. Each value passes through
        ''' StrClean before going into the quoted SQL literal.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim RstAdrFormat As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            RstAdrFormat.DoQuery("SELECT ""Code"", ""Name"", ""AddrFormat"" FROM OCRY WHERE ""Code""='" & StrClean(CodePays, False) & "'")
            If RstAdrFormat.EoF Then RstAdrFormat.DoQuery("SELECT ""Code"", ""Name"", ""AddrFormat"" FROM OCRY WHERE ""Name""='" & StrClean(Pays, False) & "'")
            If RstAdrFormat.EoF Then RstAdrFormat.DoQuery("SELECT ""Code"", ""Name"", ""AddrFormat"" FROM OCRY WHERE ""Code""='" & StrClean(Pays, False) & "'")
            If RstAdrFormat.EoF Then RstAdrFormat.DoQuery("SELECT ""Code"", ""Name"", ""AddrFormat"" FROM OCRY WHERE ""Name""='" & StrClean(CodePays, False) & "'")
            If RstAdrFormat.EoF Then SBOTools.ReleaseComObject(RstAdrFormat) : Throw New Exception("Country not found.")
            ' The format is read before the recordset is reused for the state queries, which
            ' replace the country row.
            Dim sFormat As String = GetSelect("SELECT ""Format"" FROM OADF WHERE ""Code""=" & RstAdrFormat.Fields.Item("AddrFormat").Value.ToString)
            CodePays = RstAdrFormat.Fields.Item("Code").Value
            Pays = RstAdrFormat.Fields.Item("Name").Value
            RstAdrFormat.DoQuery("SELECT ""Code"", ""Name"" FROM OCST WHERE ""Code""='" & StrClean(CodeEtatFederal, False) & "'")
            If RstAdrFormat.EoF Then RstAdrFormat.DoQuery("SELECT ""Code"", ""Name"" FROM OCST WHERE ""Name""='" & StrClean(EtatFederal, False) & "'")
            If RstAdrFormat.EoF Then RstAdrFormat.DoQuery("SELECT ""Code"", ""Name"" FROM OCST WHERE ""Code""='" & StrClean(EtatFederal, False) & "'")
            If RstAdrFormat.EoF Then RstAdrFormat.DoQuery("SELECT ""Code"", ""Name"" FROM OCST WHERE ""Name""='" & StrClean(CodeEtatFederal, False) & "'")
            ' When no state matches, the state fields keep their input values.
            If Not RstAdrFormat.EoF Then
                CodeEtatFederal = RstAdrFormat.Fields.Item("Code").Value
                EtatFederal = RstAdrFormat.Fields.Item("Name").Value
            End If
            SBOTools.ReleaseComObject(RstAdrFormat)
            RstAdrFormat = Nothing
            Return ToString(sFormat)
        End Function
    End Class


End Class

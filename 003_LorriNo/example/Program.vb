' The one short example of the LorriNo library: it connects to the demo company SBODEMO through the
' DI API stand-in (its argument is the folder that holds SBODEMO.sqlite), installs the user table
' that Exemple.o1umd defines, writes a line to the library's log file and reads it back.
Module Program
    Function Main(ByVal args() As String) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("Usage : LorriNo.Example.exe <dossier de la société SBODEMO>")
            Return 2
        End If
        Dim company As New SAPbobsCOM.Company With {.Server = args(0), .CompanyDB = "SBODEMO", .UserName = "manager"}
        If company.Connect() <> 0 Then
            Console.WriteLine("Connexion impossible : " & company.GetLastErrorDescription())
            Return 1
        End If
        SBOTools.SBOcomp = company
        Console.WriteLine("Connecté à la société " & company.CompanyDB & " (" & company.Server & ") en tant que " & company.UserName)

        If SBOTools.CheckInstall(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Exemple.o1umd"), False, False, False, False) Then
            Console.WriteLine("Exemple.o1umd installé : table @EXEMPLE, champ U_Texte")
        Else
            Console.WriteLine("Exemple.o1umd déjà installé")
        End If

        SBOTools.LogFile = Path.Combine(args(0), "Exemple.log")
        SBOTools.LogInFile = True
        SBOTools.AddLog("Exemple : table @EXEMPLE vérifiée", SAPbouiCOM.BoStatusBarMessageType.smt_Success)
        Console.WriteLine("Relu dans " & SBOTools.LogFile & " : " & File.ReadAllLines(SBOTools.LogFile).Last())
        company.Disconnect()
        Return 0
    End Function
End Module

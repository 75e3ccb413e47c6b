' Stand-in for the maker's constant B1AutoPrixAchatKey (imported by the program from
' B1AutoPrixAchat.Base). Its value is not in the project's code: the value below is this stand-in's
' own. It serves only as clsGeneralSetting.Key, the key of the stored passwords.
Namespace Global.B1AutoPrixAchat
    Public Module Base
        Public Const B1AutoPrixAchatKey As String = "stand-in:B1AutoPriceLists/ConnectionSettings"
    End Module
End Namespace

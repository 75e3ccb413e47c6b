''' <summary>
''' Base des extensions que SBOTools.LoadExtension charge dans leur propre domaine d'application.
''' AppName et DefaultDirectory sont renseignés avant l'appel de init.
''' </summary>
Public MustInherit Class clsExtensionBase
    Inherits MarshalByRefObject

    Public Property AppName As String
    Public Property DefaultDirectory As String

    Public MustOverride Sub init(ByVal pSBOapp As SAPbouiCOM.Application, ByVal pSBOcomp As SAPbobsCOM.Company)
End Class

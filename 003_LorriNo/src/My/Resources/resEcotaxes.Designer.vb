Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Une classe de ressource fortement typée destinée, entre autres, à la consultation des chaînes localisées.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class resEcotaxes
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LorriNo.resEcotaxes", GetType(resEcotaxes).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Remplace la propriété CurrentUICulture du thread actuel pour toutes
        '''  les recherches de ressources à l'aide de cette classe de ressource fortement typée.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property FMS_CardIsExclusion() As String
            Get
                Return ResourceManager.GetString("FMS_CardIsExclusion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FMS_CountryList() As String
            Get
                Return ResourceManager.GetString("FMS_CountryList", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FMS_GetExpnsCode() As String
            Get
                Return ResourceManager.GetString("FMS_GetExpnsCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FMS_GetUnitPrice() As String
            Get
                Return ResourceManager.GetString("FMS_GetUnitPrice", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FMS_GetVATCode_HANA() As String
            Get
                Return ResourceManager.GetString("FMS_GetVATCode_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FMS_GetVATCode_MSSQL() As String
            Get
                Return ResourceManager.GetString("FMS_GetVATCode_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FMS_UDOExpnsCode() As String
            Get
                Return ResourceManager.GetString("FMS_UDOExpnsCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FMS_UDOExpnsName() As String
            Get
                Return ResourceManager.GetString("FMS_UDOExpnsName", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnDeclaration_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnDeclaration_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnDeclaration_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnDeclaration_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetExpnsCode_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetExpnsCode_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetExpnsCode_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetExpnsCode_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetExpnsCode_Val_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetExpnsCode_Val_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetExpnsCode_Val_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetExpnsCode_Val_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetUnitPrice_CapStockage_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_CapStockage_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetUnitPrice_CapStockage_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_CapStockage_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetUnitPrice_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetUnitPrice_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetUnitPrice_Val_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_Val_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetUnitPrice_Val_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_Val_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetUnitPrice_Weight_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_Weight_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_fnGetUnitPrice_Weight_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_Weight_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_spCheckDocument_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_spCheckDocument_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_spCheckDocument_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_spCheckDocument_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_spCheckItem_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_spCheckItem_HANA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SQL_spCheckItem_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_spCheckItem_MSSQL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property XML_UDO_v9_0() As String
            Get
                Return ResourceManager.GetString("XML_UDO_v9_0", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property XML_UDO_v9_1() As String
            Get
                Return ResourceManager.GetString("XML_UDO_v9_1", resourceCulture)
            End Get
        End Property
    End Class
End Namespace

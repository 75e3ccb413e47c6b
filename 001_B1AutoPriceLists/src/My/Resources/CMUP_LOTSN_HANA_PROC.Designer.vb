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
    Friend Class CMUP_LOTSN_HANA_PROC
        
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("B1_AutoPriceLists.CMUP_LOTSN_HANA_PROC", GetType(CMUP_LOTSN_HANA_PROC).Assembly)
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
        
        Friend Shared ReadOnly Property _A_SYMETIX_vwPDNOpenFreight() As String
            Get
                Return ResourceManager.GetString("_A_SYMETIX_vwPDNOpenFreight", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property A_SYMETIX_vwDocLinesFreight() As String
            Get
                Return ResourceManager.GetString("A_SYMETIX_vwDocLinesFreight", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property B_SYMETIX_fnDetailValoStock_Part1() As String
            Get
                Return ResourceManager.GetString("B_SYMETIX_fnDetailValoStock_Part1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property C_SYMETIX_fnDetailValoStock_Part2() As String
            Get
                Return ResourceManager.GetString("C_SYMETIX_fnDetailValoStock_Part2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property D_IDX_Item() As String
            Get
                Return ResourceManager.GetString("D_IDX_Item", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property D_IDX_Methode() As String
            Get
                Return ResourceManager.GetString("D_IDX_Methode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property D_IDX_Row() As String
            Get
                Return ResourceManager.GetString("D_IDX_Row", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property D_IDX_SysNumber() As String
            Get
                Return ResourceManager.GetString("D_IDX_SysNumber", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property D_SYMETIX_STORE_CMUP() As String
            Get
                Return ResourceManager.GetString("D_SYMETIX_STORE_CMUP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property E_IDX_ItemTmp() As String
            Get
                Return ResourceManager.GetString("E_IDX_ItemTmp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property E_IDX_MethTmp() As String
            Get
                Return ResourceManager.GetString("E_IDX_MethTmp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property E_IDX_RowTmp() As String
            Get
                Return ResourceManager.GetString("E_IDX_RowTmp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property E_TMP_GLOBAL_CMUP() As String
            Get
                Return ResourceManager.GetString("E_TMP_GLOBAL_CMUP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property F_IDX_SNItemTmp() As String
            Get
                Return ResourceManager.GetString("F_IDX_SNItemTmp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property F_IDX_SNMethTmp() As String
            Get
                Return ResourceManager.GetString("F_IDX_SNMethTmp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property F_IDX_SNRowTmp() As String
            Get
                Return ResourceManager.GetString("F_IDX_SNRowTmp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property F_IDX_SNSysTmp() As String
            Get
                Return ResourceManager.GetString("F_IDX_SNSysTmp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property F_TMP_SNBATCH_CMUP() As String
            Get
                Return ResourceManager.GetString("F_TMP_SNBATCH_CMUP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property G_SYMETIX_vwSNOpenQty() As String
            Get
                Return ResourceManager.GetString("G_SYMETIX_vwSNOpenQty", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property H_SYMETIX_vwStockEffectLines() As String
            Get
                Return ResourceManager.GetString("H_SYMETIX_vwStockEffectLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property I_SYMETIX_APL_spDetectedStockMvt() As String
            Get
                Return ResourceManager.GetString("I_SYMETIX_APL_spDetectedStockMvt", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property I_SYMETIX_vwTauxCharge() As String
            Get
                Return ResourceManager.GetString("I_SYMETIX_vwTauxCharge", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property J_SYMETIX_vwDocExhangesDiff() As String
            Get
                Return ResourceManager.GetString("J_SYMETIX_vwDocExhangesDiff", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property V_SYMETIX_fnGetItemCMUPDetail_BySN() As String
            Get
                Return ResourceManager.GetString("V_SYMETIX_fnGetItemCMUPDetail_BySN", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property W_SYMETIX_spCalcul_CMUP_BySN() As String
            Get
                Return ResourceManager.GetString("W_SYMETIX_spCalcul_CMUP_BySN", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property X_SYMETIX_fnGetItemCMUPDate_BySN() As String
            Get
                Return ResourceManager.GetString("X_SYMETIX_fnGetItemCMUPDate_BySN", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property X_SYMETIX_fnGetItemsCMUPDate_BySN() As String
            Get
                Return ResourceManager.GetString("X_SYMETIX_fnGetItemsCMUPDate_BySN", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Y_SYMETIX_spCalcAndGetItemCMUPDate_BySN() As String
            Get
                Return ResourceManager.GetString("Y_SYMETIX_spCalcAndGetItemCMUPDate_BySN", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z_SYMETIX_spPrepareItemCMUPDate_BySN() As String
            Get
                Return ResourceManager.GetString("Z_SYMETIX_spPrepareItemCMUPDate_BySN", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z_SYMETIX_spPrepareItemCMUPDate_BySN_B1A() As String
            Get
                Return ResourceManager.GetString("Z_SYMETIX_spPrepareItemCMUPDate_BySN_B1A", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z_UserQuerie_Detail() As String
            Get
                Return ResourceManager.GetString("Z_UserQuerie_Detail", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z_UserQuerie_Globale() As String
            Get
                Return ResourceManager.GetString("Z_UserQuerie_Globale", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z_UserQuerie_Globale_BySN() As String
            Get
                Return ResourceManager.GetString("Z_UserQuerie_Globale_BySN", resourceCulture)
            End Get
        End Property
    End Class
End Namespace

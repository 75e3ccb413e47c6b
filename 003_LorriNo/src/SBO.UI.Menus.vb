' Enables or disables one menu under a parent menu. It does nothing if the parent is Nothing, and
' unless the check is skipped, it acts only when Exists finds the menu UID.
Partial Public Class SBOTools
    Partial Public Class UI
        Partial Public Class Menus
            Public Shared Sub Enable(ByVal pParentMenu As SAPbouiCOM.Menus, ByVal pMenuUID As String, ByVal pEnabledFlag As Boolean, Optional ByVal pNoCheckIfExists As Boolean = False)
                If pParentMenu Is Nothing Then Exit Sub
                If pNoCheckIfExists = True OrElse Exists(pParentMenu, pMenuUID) = True Then
                    pParentMenu.Item(pMenuUID).Enabled = pEnabledFlag
                End If
            End Sub
        End Class
    End Class
End Class

' Copies one SAP Business One business partner onto another through the DI API, saving the
' destination after each step rather than in one go. The card type is saved first. Each sub-object
' collection found by reflection on the IBusinessPartners interface is then copied and saved,
' followed by each bank account and finally the header fields. After every successful Update the
' destination is re-read by its CardCode, so the next step starts from the stored state. Failures
' are reported through the shared LastErrorNum, LastErrorString and LastErrorSource fields instead
' of exceptions.
Imports SAPbobsCOM
Imports System.Data.SqlClient
Imports System.Reflection


Partial Public Class SBOTools




#Region "Gestion de pièces commerciales non sérialisées"


#Region "Mise à jour des données"


    ''' <summary>
    ''' pBP1 is the source and pBP2 the destination, which must already be loaded because its
    ''' CardCode is read first and used for every reload. Callers must check LastErrorNum
    ''' afterwards, since a failed step returns without throwing.
    ''' </summary>
    Public Shared Sub UpdateBusinessPartner_Sequential(ByRef pBP1 As SAPbobsCOM.BusinessPartners, ByRef pBP2 As SAPbobsCOM.BusinessPartners, Optional ByRef exclusions As ArrayList = Nothing, Optional ByRef ofileLog As System.IO.StreamWriter = Nothing, _
                                                   Optional ByVal linkedObjectListSource As Hashtable = Nothing, Optional ByVal linkedObjectListDest As Hashtable = Nothing)
        Try

            Dim oDestCardCode As String
            Dim oStructureName As String = "BusinessPartners"
            oDestCardCode = pBP2.CardCode

            ' The caller's exclusions are copied so that the sub-object names added later don't
            ' change the caller's list.
            Dim olistExcludedprops As New ArrayList
            If exclusions IsNot Nothing Then
                olistExcludedprops = New ArrayList(exclusions)
            End If
            LastErrorSource = "UpdateBusinessPartner_Sequential"
            'Mise à jour du type de partenaire
            If Not pBP1.CardType = pBP2.CardType Then
                ' The card type is saved on its own, and the partner is reloaded, before any other
                ' field is copied.
                pBP2.CardType = pBP1.CardType
                If Not pBP2.Update() = 0 Then
                    LastErrorNum = -1
                    LastErrorString = "Echec de la mise à jour du type du partenaire"
                    Exit Sub
                Else
                    If Not pBP2.GetByKey(oDestCardCode) Then
                        LastErrorNum = -1
                        LastErrorString = "Echec de la recherche du partenaire " & oDestCardCode
                        Exit Sub
                    End If
                End If
            End If


            'DEBUT COPIE
            Dim oTypeObjet1 As System.Type = System.Type.GetType("SAPbobsCOM." & oStructureName & ",Interop.SAPbobsCOM", False, True)
            Dim oProp1 As PropertyInfo
            Dim oListProperties1() As PropertyInfo
            ' The properties are read from the IBusinessPartners interface because the COM interop
            ' class exposes its members through that interface.
            oListProperties1 = oTypeObjet1.GetInterface("I" & oStructureName).GetProperties()


            ' Only sub-object properties are handled here: those typed in the SAPbobsCOM
            ' namespace, not Bo* types or *Enum types, and not excluded, Browser, BPBankAccounts
            ' or UserFields.
            For Each oProp1 In oListProperties1
                'SubObject
                If oProp1.PropertyType.ToString.StartsWith("SAPbobsCOM") AndAlso Not oProp1.PropertyType.ToString.StartsWith("SAPbobsCOM.Bo") AndAlso Not oProp1.PropertyType.ToString.EndsWith("Enum") AndAlso Not (exclusions IsNot Nothing AndAlso exclusions.Contains(oProp1.Name)) And Not oProp1.Name = "Browser" And Not oProp1.Name = "BPBankAccounts" And Not oProp1.Name = "UserFields" Then
                    ' An exception inside the copy is caught and sets LastErrorNum like a failed
                    ' copy. A nonzero LastErrorNum after the copy skips the save and leaves the method.
                    LastErrorNum = 0
                    Try
                        ' Recording the name here keeps the final header copy from copying this
                        ' sub-object a second time.
                        olistExcludedprops.Add(oProp1.Name)
                        Dim oValue1 As Object = oTypeObjet1.GetInterface("I" & oStructureName).GetProperty(oProp1.Name).GetValue(pBP1, Nothing)
                        Dim oValue2 As Object = oTypeObjet1.GetInterface("I" & oStructureName).GetProperty(oProp1.Name).GetValue(pBP2, Nothing)

                        ' The substring strips the "SAPbobsCOM." prefix, so a property typed
                        ' SAPbobsCOM.ContactEmployees passes "ContactEmployees" as the structure
                        ' name.
                        UpdateSboObjectFromAnother(oValue1, oValue2, oProp1.PropertyType.ToString.Substring("SAPbobsCOM.".Length), exclusions, ofileLog, False, linkedObjectListSource, linkedObjectListDest)
                        Select Case oProp1.Name
                            Case "ContactEmployees"
                                'Contacts Employés
                                pBP2.ContactPerson = pBP1.ContactPerson
                                pBP1.ContactEmployees.SetCurrentLine(0)
                                ' When the source has fewer contacts, or its first contact has no
                                ' name, and the company version is above 800200, surplus
                                ' destination lines are deleted from the end.
                                If (pBP1.ContactEmployees.Count < pBP2.ContactEmployees.Count Or pBP1.ContactEmployees.Name = "") And SBOcomp.Version > 800200 Then
                                    Dim iContact As Integer = pBP1.ContactEmployees.Count - 1
                                    While iContact <> (pBP2.ContactEmployees.Count - 1)
                                        pBP2.ContactEmployees.SetCurrentLine(pBP2.ContactEmployees.Count - 1)
                                        pBP2.ContactEmployees.Delete()
                                    End While
                                    pBP1.ContactEmployees.SetCurrentLine(0)
                                    ' An unnamed first source line counts as an empty list, so the
                                    ' destination's first line is removed as well.
                                    If pBP1.ContactEmployees.Name = "" Then
                                        pBP2.ContactEmployees.SetCurrentLine(0)
                                        pBP2.ContactEmployees.Delete()
                                    End If
                                End If
                            Case "Addresses" 'Adresses
                                pBP2.ShipToDefault = pBP1.ShipToDefault
                                pBP2.BilltoDefault = pBP1.BilltoDefault
                                pBP1.Addresses.SetCurrentLine(0)
                                ' Same trimming as for contacts, applied to addresses and keyed on
                                ' AddressName.
                                If (pBP1.Addresses.Count < pBP2.Addresses.Count Or pBP1.Addresses.AddressName = "") And SBOcomp.Version > 800200 Then
                                    Dim iAdr As Integer = pBP1.Addresses.Count - 1
                                    While iAdr <> (pBP2.Addresses.Count - 1)
                                        pBP2.Addresses.SetCurrentLine(pBP2.Addresses.Count - 1)
                                        pBP2.Addresses.Delete()
                                    End While
                                    pBP1.Addresses.SetCurrentLine(0)
                                    If pBP1.Addresses.AddressName = "" Then
                                        pBP2.Addresses.SetCurrentLine(0)
                                        pBP2.Addresses.Delete()
                                    End If
                                End If
                            Case "BPPaymentMethods"
                                ' These header fields depend on the payment-method lines, so they
                                ' are set here to be saved in the same update.
                                pBP2.PeymentMethodCode = pBP1.PeymentMethodCode
                                pBP2.PaymentBlock = pBP1.PaymentBlock
                                pBP2.PaymentBlockDescription = pBP1.PaymentBlockDescription
                            Case Else

                        End Select
                    Catch ex As Exception
                        LastErrorNum = -1
                        LastErrorString = "Echec de la copie du sous objet " & oProp1.PropertyType.ToString.Substring("SAPbobsCOM.".Length) & " : " & ex.Message
                    End Try
                    ' Each sub-object gets its own save and reload, and the method stops at the
                    ' first sub-object that fails.
                    If LastErrorNum = 0 Then
                        CleanBP(pBP2)
                        If Not pBP2.Update() = 0 Then
                            LastErrorNum = -1
                            LastErrorString = "Echec de la mise à jour du sous objet " & oProp1.PropertyType.ToString.Substring("SAPbobsCOM.".Length)
                            Exit Sub
                        Else
                            If Not pBP2.GetByKey(oDestCardCode) Then
                                LastErrorNum = -1
                                LastErrorString = "Echec de la recherche du partenaire " & oDestCardCode
                                Exit Sub
                            End If
                        End If
                    Else
                        Exit Sub
                    End If
                End If
            Next
            If Not (exclusions IsNot Nothing AndAlso exclusions.Contains("BPBankAccounts")) Then
                ' The body runs once for each source bank account, and each pass ends with its own
                ' save and reload.
                For i As Integer = 1 To pBP1.BPBankAccounts.Count
                    UpdateSboObjectFromAnother(pBP1.BPBankAccounts, pBP2.BPBankAccounts, "BPBankAccounts", exclusions, ofileLog, True, linkedObjectListSource, linkedObjectListDest)
                    ' The default bank fields on the header come from whichever bank line is
                    ' current in pBP2 after the copy.
                    pBP2.DefaultBankCode = pBP2.BPBankAccounts.BankCode
                    pBP2.BPBankAccounts.BPCode = pBP2.CardCode
                    pBP2.DefaultBranch = pBP2.BPBankAccounts.Branch
                    pBP2.BankCountry = pBP2.BPBankAccounts.Country
                    pBP2.DefaultAccount = pBP2.BPBankAccounts.AccountNo
                    CleanBP(pBP2)

                    If Not pBP2.Update() = 0 Then
                        LastErrorNum = -1
                        LastErrorString = "Echec de la mise à jour du sous objet BPBankAccounts"
                        Exit Sub
                    Else
                        If Not pBP2.GetByKey(oDestCardCode) Then
                            LastErrorNum = -1
                            LastErrorString = "Echec de la recherche du partenaire " & oDestCardCode
                            Exit Sub
                        End If
                    End If

                Next
            End If
            ' Bank accounts and every sub-object processed above are excluded, so this final pass
            ' copies only header fields.
            olistExcludedprops.Insert(0, "BPBankAccounts")
            UpdateSboObjectFromAnother(pBP1, pBP2, oStructureName, olistExcludedprops, ofileLog, False, linkedObjectListSource, linkedObjectListDest)
            'FIN COPIE
            CleanBP(pBP2)


            ' The final save is not followed by a reload, so pBP2 keeps the values that were just
            ' written.
            If Not pBP2.Update() = 0 Then
                LastErrorNum = -1
                LastErrorString = "Echec de la mise à jour des membres de " & pBP2.CardCode
                Exit Sub
            End If
        Catch ex As Exception
            ' Any unexpected exception ends the copy, and the stack trace replaces the method name
            ' in LastErrorSource.
            LastErrorNum = -1
            LastErrorString = "Une exception s'est produite lors de la copie : " & ex.Message
            LastErrorSource = ex.StackTrace
        End Try
    End Sub


#End Region

#End Region


End Class

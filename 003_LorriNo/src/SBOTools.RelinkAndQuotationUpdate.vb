' Restores service contracts and their links to customer equipment cards from backups kept in
' shared collections, and moves sales quotations to another customer or series.
' UnLinkCustomerEquipmentCard finds the contracts that reference a card, calls
' UnLinkServiceContract on each, and records their IDs in colBackupLinkCustomerEquipmentCard under
' the card ID. ReLinkCustomerEquipmentCard reads that record and calls ReLinkServiceContract for
' each contract, which rebuilds the contract lines from colBackupLinkServiceContract. Unlinking
' must come first; without a backup entry, both relink functions do nothing and return True. Every
' function reports failure through the shared LastErrorNum, LastErrorString and LastErrorSource,
' and frees its SAP objects with ReleaseComObject.
Imports System.Xml

Partial Public Class SBOTools

#Region "Variables globales"

#End Region




#Region "Variables Statiques"

#End Region

#Region "Common"


    ''' <summary>
    ''' Rebuilds the serial-number lines of a contract from its backup entry. Returns True when
    ''' there is nothing to restore, and False only when the contract cannot be loaded, the update
    ''' fails or an exception occurs.
    ''' </summary>
    Public Shared Function ReLinkServiceContract(ByVal pContractID As String) As Boolean
        Dim rs As SAPbobsCOM.Recordset = Nothing
        Dim contract As SAPbobsCOM.ServiceContracts = Nothing
        LastErrorSource = "ReLinkServiceContract"
        Try
            ' A missing backup counts as success, so callers can relink any contract without first
            ' checking whether it was unlinked.
            If colBackupLinkServiceContract.Contains(pContractID.ToString()) = False Then
                AddLog("SBOTools:ReLinkServiceContract(" & pContractID.ToString & ") : Ce contrat n'a pas été précédemment délinké, ou les information de délinkage ne sont plus disponibles", 5)
                Return True
            End If
            rs = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            AddLog("SBOTools:ReLinkServiceContract(" & pContractID.ToString & ")", 5)
            contract = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oServiceContracts)
            ' GetByKey positions the object on the contract. The error values are set by hand
            ' because no DI API error is raised in this case.
            If contract.GetByKey(pContractID) = False Then
                LastErrorNum = -1
                LastErrorString = "Contrat N°" & pContractID.ToString & " introuvable ou inaccessible"
                SBOTools.ReleaseComObject(rs)
                SBOTools.ReleaseComObject(contract)
                Return False
            End If
            ' Restoring only proceeds while the contract is still of the item-group type that
            ' unlinking left. Otherwise the call returns True and the backup entry is kept.
            If contract.ContractType <> SAPbobsCOM.BoContractTypes.ct_ItemGroup Then
                SBOTools.ReleaseComObject(rs)
                SBOTools.ReleaseComObject(contract)
                Return True 'C'est pas vraiment une erreur, souvent le contrat est en service by contract, donc on ne peut pas relinké
            End If
            ' The backup is read only after the contract passes both checks, so an early return
            ' leaves it in the collection for a later call.
            Dim s As structBackupLinkServiceContract = colBackupLinkServiceContract.Item(pContractID.ToString)
            contract.ContractType = s.ContractType
            For Each l As structBackupLinkServiceContract_Line In s.ContractLines
                AddLog("SBOTools:ReLinkServiceContract(" & pContractID.ToString & ") : ItemCode=" & l.ItemCode & ", Serial=" & l.InternalSerialNum, 5)
                ' The Lines cursor starts on the contract's first line. A new line is added only
                ' when the current one already holds a serial, so an empty first line is filled
                ' instead of being left blank.
                If contract.Lines.InternalSerialNum <> "" OrElse contract.Lines.ManufacturerSerialNum <> "" Then
                    contract.Lines.Add()
                End If
                ' Backup lines with neither serial number are skipped, and no contract line is
                ' written for them.
                If l.InternalSerialNum <> "" OrElse l.ManufacturerSerialNum <> "" Then
                    contract.Lines.InternalSerialNum = l.InternalSerialNum
                    contract.Lines.ManufacturerSerialNum = l.ManufacturerSerialNum
                    contract.Lines.ItemCode = l.ItemCode
                    contract.Lines.StartDate = l.StartDate
                    ' Line dates are clamped to the contract's own dates. For example, a backed-up
                    ' line that terminates after the contract gets the contract's termination
                    ' date, while an earlier date is kept as is.
                    If l.TerminationDate <= contract.TerminationDate Then
                        contract.Lines.TerminationDate = l.TerminationDate
                    Else
                        contract.Lines.TerminationDate = contract.TerminationDate
                    End If
                    If l.EndDate <= contract.EndDate Then
                        contract.Lines.EndDate = l.EndDate
                    Else
                        contract.Lines.EndDate = contract.EndDate
                    End If
                    contract.Lines.ItemGroup = 0
                    If l.Userfields IsNot Nothing Then
                        ' Only user fields present in the backup dictionary with a non-null value
                        ' are copied. Any other field on the line keeps the value it already had.
                        For Each UDF As SAPbobsCOM.Field In contract.Lines.UserFields.Fields
                            If l.Userfields.ContainsKey(UDF.Name) AndAlso l.Userfields.Item(UDF.Name) IsNot Nothing Then
                                contract.Lines.UserFields.Fields.Item(UDF.Name).Value = l.Userfields.Item(UDF.Name)
                            End If
                        Next
                    End If
                End If
            Next
            AddLog("SBOTools:ReLinkServiceContract(" & pContractID.ToString & ") : Updating", 5)
            ' The return value of Update is not checked. Success is decided by GetLastErrorCode on
            ' the company object.
            contract.Update()
            If SBOcomp.GetLastErrorCode <> 0 Then
                SBOcomp.GetLastError(LastErrorNum, LastErrorString)
                LastErrorSource = "ReLinkServiceContract"
                SBOTools.ReleaseComObject(rs)
                SBOTools.ReleaseComObject(contract)
                Return False
            End If
            ' The backup is dropped only after a successful update, so a failed relink can be
            ' retried with the same data.
            colBackupLinkServiceContract.Remove(pContractID)
            AddLog("SBOTools:ReLinkServiceContract(" & pContractID.ToString & ") Ok", 4)
            SBOTools.ReleaseComObject(rs)
            SBOTools.ReleaseComObject(contract)
            Return True
        Catch ex As Exception
            LastErrorNum = Err.Number : LastErrorString = ex.Message : LastErrorSource = ex.StackTrace
            AddLog("SBOTools:ReLinkServiceContract(" & pContractID.ToString & ") FAILED : " & ex.Message, 0)
            If rs IsNot Nothing Then SBOTools.ReleaseComObject(rs)
            If contract IsNot Nothing Then SBOTools.ReleaseComObject(contract)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlinks every service contract that references the given equipment card and records their
    ''' IDs as one backup entry keyed by the card ID. ReLinkCustomerEquipmentCard later uses this
    ''' entry to restore them.
    ''' </summary>
    Public Shared Function UnLinkCustomerEquipmentCard(ByVal pInsID As Integer) As Boolean
        Dim rs As SAPbobsCOM.Recordset = Nothing
        Dim contract As SAPbobsCOM.ServiceContracts = Nothing
        LastErrorSource = "UnLinkCustomerEquipmentCard"
        Try
            AddLog("SBOTools:UnLinkCustomerEquipmentCard(" & pInsID.ToString & ")", 5)
            rs = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            contract = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oServiceContracts)
            Dim s As structBackupLinkCustomerEquipmentCard
            s.InsID = pInsID
            s.colContractID = New Collection
            ' Each CTR1 row referencing the card yields one ContractID. If the same contract
            ' appears on two rows, the second Add into colContractID reuses an existing key.
            ' Collection.Add then throws, and the method ends in the Catch returning False.
            rs.DoQuery("SELECT ""ContractID"" FROM ""CTR1"" WHERE ""InsID""=" & pInsID.ToString())
            Do While Not rs.EoF
                ' A contract that cannot be loaded is skipped and left out of the backup. Its
                ' error text stays in LastErrorString while the loop continues.
                If contract.GetByKey(rs.Fields.Item(0).Value()) = False Then
                    LastErrorNum = -1
                    LastErrorString = "Contrat N°" & rs.Fields.Item(0).Value.ToString & " introuvable ou inaccessible"
                    'Meme puisque le contrat n'existe plus, donc on consider que c'est OK
                    'On n'ajoute donc pas l'ID du contract à l'objet de backup
                Else
                    ' The ID is recorded before unlinking, so the contract whose unlink fails is
                    ' also in the saved backup.
                    s.colContractID.Add(rs.Fields.Item(0).Value(), rs.Fields.Item(0).Value.ToString())
                    If UnLinkServiceContract(rs.Fields.Item(0).Value()) = False Then
                        ' The contracts unlinked so far are recorded so that relinking the card
                        ' restores them.
                        colBackupLinkCustomerEquipmentCard.Add(s, pInsID.ToString())
                        SBOTools.ReleaseComObject(rs)
                        SBOTools.ReleaseComObject(contract)
                        Return False
                    End If
                End If
                rs.MoveNext()
            Loop
            ' The card ID is the collection key. If the card already has a backup entry, Add
            ' throws, and the method returns False after its contracts have already been unlinked.
            colBackupLinkCustomerEquipmentCard.Add(s, pInsID.ToString())
            AddLog("SBOTools:UnLinkCustomerEquipmentCard(" & pInsID.ToString & ") Ok", 5)
            SBOTools.ReleaseComObject(rs)
            SBOTools.ReleaseComObject(contract)
            Return True
        Catch ex As Exception
            LastErrorNum = Err.Number : LastErrorString = ex.Message : LastErrorSource = ex.StackTrace
            AddLog("SBOTools:UnLinkCustomerEquipmentCard(" & pInsID.ToString & ") FAILED : " & ex.Message, 0)
            If rs IsNot Nothing Then SBOTools.ReleaseComObject(rs)
            If contract IsNot Nothing Then SBOTools.ReleaseComObject(contract)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Relinks every contract saved for the card and drops the card's backup entry. One failed
    ''' contract does not stop the others, but it makes the result False.
    ''' </summary>
    Public Shared Function ReLinkCustomerEquipmentCard(ByVal pInsID As Integer) As Boolean
        Dim lResult As Boolean = True
        Try
            AddLog("SBOTools:ReLinkCustomerEquipmentCard(" & pInsID.ToString & ")", 5)
            Dim s As structBackupLinkCustomerEquipmentCard
            ' The loop walks backwards because Remove(i) shifts later indices down. Going from
            ' Count to 1 keeps every entry not yet visited at its index.
            For i As Integer = colBackupLinkCustomerEquipmentCard.Count To 1 Step -1
                s = colBackupLinkCustomerEquipmentCard.Item(i)
                If s.InsID = pInsID Then
                    Dim contractID As Integer
                    ' Each saved ID goes through ReLinkServiceContract. Its error details are
                    ' shown in the status bar, and the loop moves on to the next contract.
                    For Each contractID In s.colContractID
                        If ReLinkServiceContract(contractID) = False Then
                            SetStatusBarMessage("IXVINOR_SBOTools : " & LastErrorSource & " : " & LastErrorString, SAPbouiCOM.BoMessageTime.bmt_Short, True)
                            lResult = False
                        End If
                    Next
                    ' The card entry is removed even when some contracts failed. Those contracts
                    ' keep their own entries in colBackupLinkServiceContract, because
                    ' ReLinkServiceContract removes them only on success.
                    colBackupLinkCustomerEquipmentCard.Remove(i)
                End If
            Next
            ' With no matching backup entry, lResult stays True and the call reports success.
            If lResult Then
                AddLog("SBOTools:ReLinkCustomerEquipmentCard(" & pInsID.ToString & ") Ok", 5)
                Return True
            Else
                AddLog("SBOTools:ReLinkCustomerEquipmentCard(" & pInsID.ToString & ") : au moins un contrat n'a pas pu être relinké", 5)
                Return False
            End If
        Catch ex As Exception
            LastErrorNum = Err.Number : LastErrorString = ex.Message : LastErrorSource = ex.StackTrace
            AddLog("SBOTools:ReLinkCustomerEquipmentCard(" & pInsID.ToString & ") FAILED : " & LastErrorString, 0)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Puts a quotation under pNewCardCode and/or series pNewSouche. It returns the DocEntry of the
    ''' quotation that holds the result, or "" on failure with the error fields set. The quotation
    ''' is updated in place when possible; otherwise a new one is created from an XML copy. This
    ''' body has no Try, so XML or DI API exceptions propagate to the caller.
    ''' </summary>
    Public Shared Function QuotationSuperUpdate_ByDocEntry(ByVal pDocEntry As String, _
                                                   ByVal pNewCardCode As String, _
                                                   ByVal pKeepSalesPerson As Boolean, _
                                                   ByVal pKeepPaymentMethod As Boolean, _
                                                   Optional ByVal pShipTo As String = "<N/A>", _
                                                   Optional ByVal pUDFname As String = "", _
                                                   Optional ByVal pUDFvalue As String = "", _
                                                   Optional ByVal pNewSouche As Integer = -1, _
                                                   Optional ByVal pInitDate As Boolean = False, _
                                                   Optional ByVal pForceNouveauDevis As Boolean = False, _
                                                   Optional ByVal pUDF2name As String = "", _
                                                   Optional ByVal pUDF2value As String = "") As String
        '2010.09.22 : Ajout de pUDF2name & pUDF2value
        Dim lSameCml As Boolean
        Dim lXdoc As New XmlDocument
        Dim lNewDocument As SAPbobsCOM.Documents
        Dim lDocument As SAPbobsCOM.Documents
        Dim lNode1 As XmlNode

        LastErrorSource = "QuotationSuperUpdate_ByDocEntry(" & pDocEntry & "," & pNewCardCode & "," & pShipTo & "," & pUDFname & "," & pUDFvalue & "," & pNewSouche.ToString & ")"

        lDocument = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQuotations)
        lNewDocument = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQuotations)
        ' An unknown DocEntry returns "" with LastErrorNum set to 0 rather than a negative code.
        If lDocument.GetByKey(pDocEntry) = False Then
            LastErrorNum = 0
            LastErrorString = "Devis " & pDocEntry & " inaccessible."
            SBOTools.ReleaseComObject(lDocument)
            SBOTools.ReleaseComObject(lNewDocument)
            Return ""
        End If
        lSameCml = (lDocument.CardCode = pNewCardCode)
        If pForceNouveauDevis = False Then
            'Nouvelle souche specifique au nouveau CML, si le nouv CML est identique à celui du Dev d'origine, alors même si  pNewSouche <> -1 on force pNewSouche = -1
            If lSameCml = True Then
                ' The quotation is updated in place only when all of these hold: no new quotation
                ' is forced, the customer is the same, and the series is unchanged. For example,
                ' same customer with pNewSouche = -1 gives an update and returns pDocEntry. Same
                ' customer with a different series falls through to creating a copy.
                If pNewSouche = -1 OrElse pNewSouche = lDocument.Series Then
                    'Aucune modif du devis a part peut etre le responsable et la date
                    If pInitDate Then
                        lDocument.DocDate = Now() : lDocument.DocDueDate = Now() : lDocument.TaxDate = Now()
                    End If
                    If pShipTo <> "<N/A>" Then lDocument.ShipToCode = pShipTo
                    If pUDFname <> "" Then lDocument.UserFields.Fields.Item(pUDFname).Value = pUDFvalue
                    If pUDF2name <> "" Then lDocument.UserFields.Fields.Item(pUDF2name).Value = pUDF2value
                    ' Update returns non-zero on failure, and the DI API error is then copied into
                    ' the shared error fields.
                    If lDocument.Update() <> 0 Then
                        SBOcomp.GetLastError(LastErrorNum, LastErrorString)
                        SBOTools.ReleaseComObject(lDocument)
                        SBOTools.ReleaseComObject(lNewDocument)
                        Return ""
                    End If
                    SBOTools.ReleaseComObject(lDocument)
                    SBOTools.ReleaseComObject(lNewDocument)
                    Return pDocEntry
                End If
            End If
        End If
        'Vu que le CML change alors forcement on change la souche si pNewSouche=-1 
        '(puisque les numero de devis sont dependant de la souche et non du CML, pour 1 seul client, il ne peut y avoir qu'1 type de devis (produit x?)) donc on force les numéros de devis à différer par client=même souche)
        SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
        SBOcomp.XMLAsString = True
        lXdoc.InnerXml = IXVINOR_ClassLib.Objets.StrCleanInnerXML(lDocument.GetAsXML, False)
        '2011.10.20 Lock suppression de Quantity & Price
        'source: http://msdn.microsoft.com/en-us/library/ms256063.aspx
        XMLRemoveReadOnly(lXdoc, "Documents", "/BOM/BO", Nothing)

        ' "//row" selects the first row element in document order, which this code treats as the
        ' document header. Each "//Name" path also returns the first match anywhere in the XML.
        lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//DocumentSubType"))
        lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//WareHouseUpdateType"))
        lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//NumberOfInstallments"))
        ' A path starting with "//" searches the whole document even when called on the row node.
        ' It therefore finds the first Series element anywhere, not only inside that row.
        If pNewSouche <> -1 Then lXdoc.SelectSingleNode("//row").SelectSingleNode("//Series").InnerText = pNewSouche.ToString
        If lSameCml = False Then
            ' When the customer changes, the names, addresses, pay-to code and contact person of
            ' the old customer are stripped so they are not carried over. The sales person and
            ' payment method are stripped only when the caller does not ask to keep them.
            lXdoc.SelectSingleNode("//row").SelectSingleNode("//CardCode").InnerText = pNewCardCode
            If lXdoc.SelectSingleNode("//CardName") IsNot Nothing Then _
                lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//CardName"))
            If lXdoc.SelectSingleNode("//Address") IsNot Nothing Then _
                lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//Address"))
            If lXdoc.SelectSingleNode("//Address2") IsNot Nothing Then _
                lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//Address2"))
            If lXdoc.SelectSingleNode("//PayToCode") IsNot Nothing Then _
                lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//PayToCode"))
            If lXdoc.SelectSingleNode("//ContactPersonCode") IsNot Nothing Then _
                lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//ContactPersonCode"))
            If pKeepSalesPerson = False AndAlso lXdoc.SelectSingleNode("//SalesPersonCode") IsNot Nothing Then _
                lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//SalesPersonCode"))
            If pKeepPaymentMethod = False AndAlso lXdoc.SelectSingleNode("//PaymentMethod") IsNot Nothing Then _
                lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//PaymentMethod"))
        End If
        ' For a quotation that is not handwritten, DocNum is removed so the number is assigned
        ' from the series when the copy is added.
        If lXdoc.SelectSingleNode("//row").SelectSingleNode("//HandWritten").InnerText = "tNO" Then lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//DocNum"))
        ' "<N/A>" means no ship-to was given. The ship-to codes are then cleared only if the
        ' customer changed; for the same customer they are kept as exported.
        If pShipTo = "<N/A>" Then
            If lSameCml = False Then
                lXdoc.SelectSingleNode("//row").RemoveChild(lXdoc.SelectSingleNode("//ShipToCode"))
                ' Although called on the first line row, "//ShipToCode" returns every ShipToCode
                ' still in the document. The header one was removed just before, so the remaining
                ' ones are blanked.
                For Each lNode1 In lXdoc.SelectSingleNode("/BOM/BO/Document_Lines/row").SelectNodes("//ShipToCode")
                    lNode1.InnerText = ""
                Next
            End If
        Else
            lXdoc.SelectSingleNode("//row").SelectSingleNode("//ShipToCode").InnerText = pShipTo
            For Each lNode1 In lXdoc.SelectSingleNode("/BOM/BO/Document_Lines/row").SelectNodes("//ShipToCode")
                lNode1.InnerText = pShipTo
            Next
            ' When the customer changed, Address2 was already removed above, so only an
            ' unchanged-customer copy gets its address rebuilt here. The text is Street, Block,
            ' then ZipCode and City separated by a space, with CR LF between the three parts.
            If lXdoc.SelectSingleNode("//Address2") IsNot Nothing Then
                lXdoc.SelectSingleNode("//Address2").InnerText = _
                    SBOTools.GetSelect("select isnull(Street,'')+char(13)+char(10)+isnull(Block,'')+char(13)+char(10)+isnull(ZipCode,'')+' '+isnull(city,'')" & _
                                        "from crd1 where cardcode='" & IXVINOR_ClassLib.Objets.StrClean(pNewCardCode, False) & "' and AdresType='S'" & _
                                        " and Address='" & IXVINOR_ClassLib.Objets.StrClean(pShipTo, False) & "'")
            End If
        End If
        If lXdoc.SelectSingleNode("//TaxExtension") IsNot Nothing Then lXdoc.SelectSingleNode("/BOM/BO").RemoveChild(lXdoc.SelectSingleNode("//TaxExtension"))
        If lXdoc.SelectSingleNode("//AddressExtension") IsNot Nothing Then lXdoc.SelectSingleNode("/BOM/BO").RemoveChild(lXdoc.SelectSingleNode("//AddressExtension"))
        ' LineNum and LineStatus are dropped from each line, so the added quotation gets its own
        ' line numbering and status.
        For Each lNode1 In lXdoc.SelectNodes("/BOM/BO/Document_Lines/row")
            If lNode1.SelectSingleNode("LineNum") IsNot Nothing Then lNode1.RemoveChild(lNode1.SelectSingleNode("LineNum"))
            If lNode1.SelectSingleNode("LineStatus") IsNot Nothing Then lNode1.RemoveChild(lNode1.SelectSingleNode("LineStatus"))
        Next
        ' The XML settings are set again right before ReadXml so the import uses the same mode and
        ' string format as the export.
        SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
        SBOcomp.XMLAsString = True
        'pour etre certains que pas d'appel au WS (on ne sait jamais. oui bon, c'est lourd, mais avant tt ca marchait c'est tt)
        lNewDocument.Browser.ReadXml(IXVINOR_ClassLib.Objets.StrCleanInnerXMLForDIAPI(lXdoc.OuterXml), 0)
        ' User fields and dates are set after ReadXml, so they override any values carried in the
        ' copied XML.
        If pUDFname <> "" Then lNewDocument.UserFields.Fields.Item(pUDFname).Value = pUDFvalue
        If pUDF2name <> "" Then lNewDocument.UserFields.Fields.Item(pUDF2name).Value = pUDF2value
        If pInitDate Then
            lNewDocument.DocDate = Now() : lNewDocument.DocDueDate = Now() : lNewDocument.TaxDate = Now()
        End If
        ' Add returns 0 on success, and GetNewObjectKey then gives the DocEntry of the new
        ' quotation.
        If lNewDocument.Add = 0 Then
            SBOTools.ReleaseComObject(lDocument)
            SBOTools.ReleaseComObject(lNewDocument)
            Return SBOcomp.GetNewObjectKey()
        End If
        SBOcomp.GetLastError(LastErrorNum, LastErrorString)
        ' On failure, the prepared XML is written to a fixed file in the temp folder, overwriting
        ' the file from any earlier failure, so the rejected content can be inspected.
        lXdoc.Save(My.Computer.FileSystem.SpecialDirectories.Temp & "\dbg_qut_xml.xml")
        SBOTools.ReleaseComObject(lDocument)
        SBOTools.ReleaseComObject(lNewDocument)
        Return ""
    End Function

    ''' <summary>
    ''' Same operation keyed by DocNum. It maps DocNum to DocEntry, delegates to
    ''' QuotationSuperUpdate_ByDocEntry, then maps the resulting DocEntry back to its DocNum. It
    ''' returns "" on any failure.
    ''' </summary>
    Public Shared Function QuotationSuperUpdate_ByDocNum(ByVal pDocNum As Integer, _
                                               ByVal pNewCardCode As String, _
                                               ByVal pKeepSalesPerson As Boolean, _
                                               ByVal pKeepPaymentMethod As Boolean, _
                                               Optional ByVal pShipTo As String = "<N/A>", _
                                               Optional ByVal pUDFname As String = "", _
                                               Optional ByVal pUDFvalue As String = "", _
                                               Optional ByVal pNewSouche As Integer = -1, _
                                               Optional ByVal pInitDate As Boolean = False, _
                                               Optional ByVal pForceNouveauDevis As Boolean = False, _
                                               Optional ByVal pUDF2name As String = "", _
                                               Optional ByVal pUDF2value As String = "") As String
        Dim lResult As String
        Dim lRs As SAPbobsCOM.Recordset
        LastErrorSource = "QuotationSuperUpdate(pDocNum=" & pDocNum.ToString & ", " & pNewCardCode & ", " & pShipTo & ")"
        lRs = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        ' If several quotations share this DocNum, for example in different series, the first row
        ' returned is used.
        lRs.DoQuery("SELECT ""DocEntry"" FROM ""OQUT"" WHERE ""DocNum""=" & IXVINOR_ClassLib.Objets.StrClean(pDocNum, False))
        If lRs.EoF Then
            LastErrorString = "Devis N°" & pDocNum & " introuvable."
            LastErrorNum = -1
            SBOTools.ReleaseComObject(lRs)
            Return ""
        End If
        ' An in-place update returns the same DocEntry, so the caller gets back the original
        ' DocNum. Otherwise it gets the number of the new quotation.
        lResult = QuotationSuperUpdate_ByDocEntry(lRs.Fields.Item("DocEntry").Value.ToString, pNewCardCode, pKeepSalesPerson, pKeepPaymentMethod, pShipTo, pUDFname, pUDFvalue, pNewSouche, pInitDate, pForceNouveauDevis, pUDF2name, pUDF2value)
        If lResult = "" Then
            SBOTools.ReleaseComObject(lRs)
            Return ""
        End If
        ' The new DocNum is read from the database because it is assigned when the quotation is
        ' added and is not returned by the DocEntry call.
        lRs.DoQuery("SELECT ""DocNum"" FROM ""OQUT"" WHERE ""DocEntry""=" & lResult)
        If lRs.EoF Then
            LastErrorString = "Nouvau devis DocEntry=" & lResult & " introuvable."
            LastErrorNum = -1
            SBOTools.ReleaseComObject(lRs)
            Return ""
        End If
        Dim lNewDocNum As String = lRs.Fields.Item("DocNum").Value
        SBOTools.ReleaseComObject(lRs)
        Return lNewDocNum
    End Function
#End Region

End Class

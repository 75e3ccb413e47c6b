' Copies SAP Business One DI API objects and prepares service contracts for unlinking, through
' shared members that report failure in the shared LastError fields. Business partners, equipment
' cards and service contracts are copied the same way: the source is exported to XML, nodes the
' target should not receive are removed, and the result is loaded into a new object. None of the
' copies is saved here. checkAllLines uses reflection on the SAPbobsCOM interface to find a
' destination line that matches the source's current line. UnLinkServiceContract backs up the
' contract's lines in colBackupLinkServiceContract, turns the contract into an item-group contract
' using the shared oItemGroupsDeLink, then clears the equipment columns of its lines with direct
' SQL.
Imports IXVINOR_ClassLib

Partial Public Class SBOTools

#Region "Methodes Backup avant délinkage"

    ''' <summary>
    ''' Compare deux lignes d'un tableaux (ligne dest avec ligne source) et retourne l'index de la premiere ligne ou tout correspond (Propriétités standards de SAPbobsCOM seulement !!!!)
    ''' </summary>
    ''' <param name="pObjectSource">Document ou collection source (DIAPI ou C#)</param>
    ''' <param name="pObjectDest">Document ou collection dest  (DIAPI ou C#)</param>
    ''' <param name="pTypeObjSBO">Type d'objet EN STRING</param>
    ''' <returns>Index de la premiere ligne ou toutes les propriétés SBOBObsCOM sont identiques, -1 en cas dom introuvable</returns>
    ''' <remarks></remarks>
    Public Shared Function checkAllLines(ByRef pObjectSource As Object, ByRef pObjectDest As Object, ByVal pTypeObjSBO As String, ByVal exlusions As ArrayList) As Integer
        Dim i As Integer
        Dim lUnMatch As Boolean
        Dim oType As System.Type
        ' One-element argument array reused for every SetCurrentLine call; its only slot is
        ' overwritten with each zero-based line index.
        Dim oParam As Object = New Object(0) {}

        ' Resolves the COM class by name inside the Interop.SAPbobsCOM assembly, ignoring case.
        ' pTypeObjSBO must name a SAPbobsCOM class whose interface is the same name prefixed with
        ' I.
        oType = System.Type.GetType("SAPbobsCOM." & pTypeObjSBO & ",Interop.SAPbobsCOM", False, True)

        ' Objects without a Count property have no lines to scan, so -1 is returned before any
        ' comparison.
        If oType.GetInterface("I" & pTypeObjSBO).GetProperty("Count") Is Nothing Then Return -1

        For i = 1 To oType.GetInterface("I" & pTypeObjSBO).GetProperty("Count").GetValue(pObjectDest, Nothing)
            oParam(0) = i - 1
            lUnMatch = False
            oType.GetInterface("I" & pTypeObjSBO).GetMethod("SetCurrentLine").Invoke(pObjectDest, oParam)
            For Each z As System.Reflection.PropertyInfo In oType.GetInterface("I" & pTypeObjSBO).GetProperties
                ' Compares only writable properties not named in exlusions. It skips any property
                ' whose type name starts with SAPbobsCOM but not SAPbobsCOM.Bo, which leaves out
                ' nested sub-objects while keeping Bo-prefixed types.
                If Not (z.PropertyType.ToString.StartsWith("SAPbobsCOM") AndAlso Not (z.PropertyType.ToString.StartsWith("SAPbobsCOM.Bo"))) And z.CanWrite = True And Not (exlusions.Contains(z.Name)) Then
                    ' A property that throws while being read is ignored, so an unreadable
                    ' property never marks the line as different.
                    Try
                        'Comparaison des propriétés entre la conserve courante et la source
                        If oType.GetInterface("I" & pTypeObjSBO).GetProperty(z.Name).GetValue(pObjectDest, Nothing) <> oType.GetInterface("I" & pTypeObjSBO).GetProperty(z.Name).GetValue(pObjectSource, Nothing) Then
                            ' One differing property is enough to reject the line, though the
                            ' remaining properties are still read.
                            lUnMatch = True
                        End If
                    Catch
                        'On ignore les propriétés illisibles
                    End Try
                End If
            Next

            ' The first fully matching line wins, and later identical lines are never reached.
            If lUnMatch = False Then
                Return i - 1
            End If
        Next

        Return -1

    End Function


    ''' <summary>
    ''' Crée une copie du partenaire
    ''' </summary>
    ''' <param name="pBusinessPartner">Partenaire à répliquer</param>
    ''' <returns>Partenaire répliqué</returns>
    ''' <remarks></remarks>
    Public Shared Function CopyBusinessPartner(ByVal pBusinessPartner As SAPbobsCOM.BusinessPartners, Optional ByRef pSBOCompSource As SAPbobsCOM.Company = Nothing, Optional ByRef pSBOCompDestination As SAPbobsCOM.Company = Nothing) As SAPbobsCOM.BusinessPartners
        Dim oBP As SAPbobsCOM.BusinessPartners
        Dim lXML As New Xml.XmlDocument

        Try
            ' Without companies, the shared SBOcomp is both source and destination. Because the
            ' parameters are ByRef, a caller passing a variable that holds Nothing gets back the
            ' company actually used.
            If pSBOCompSource Is Nothing Then pSBOCompSource = SBOcomp
            If pSBOCompDestination Is Nothing Then pSBOCompDestination = pSBOCompSource
            ' The empty target comes from the destination company, so the copy can be created in
            ' another database.
            oBP = pSBOCompDestination.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)

            ' Export settings go on the source company before GetAsXML, so the XML comes back as a
            ' string in import/export form.
            pSBOCompSource.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
            pSBOCompSource.XMLAsString = True

            lXML.InnerXml = Objets.StrCleanInnerXML(pBusinessPartner.GetAsXML, False)
            XMLRemoveReadOnly(lXML, "BusinessPartners", "/BOM/BO", Nothing)

            ' For destinations whose Version is above 882000, the Series element is removed from
            ' the row. Older destinations keep it.
            If pSBOCompDestination.Version > 882000 Then lXML.SelectSingleNode("//BOM/BO/BusinessPartners/row").RemoveChild(lXML.SelectSingleNode("//BOM/BO/BusinessPartners/row/Series"))

            ' XMLRemoveReadOnly above sets LastErrorNum to 0 once the XML is cleaned, so a value
            ' left by an earlier call does not skip the import.
            If LastErrorNum = 0 Then
                ' The cleaned XML is written to the temp folder on every import, but only the
                ' branch for Version 881000 and below reads it back from disk.
                lXML.Save(My.Computer.FileSystem.SpecialDirectories.Temp & "\tmp_import.xml")
                If pSBOCompDestination.Version > 881000 Then
                    pSBOCompDestination.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
                    pSBOCompDestination.XMLAsString = True
                    ' Newer destinations load the XML string directly into the existing oBP
                    ' through its Browser, reading the object at index 0.
                    oBP.Browser.ReadXml(Objets.StrCleanInnerXMLForDIAPI(lXML.OuterXml), 0)

                Else
                    ' Older destinations get a new object built from the saved file, which
                    ' replaces the one from GetBusinessObject.
                    oBP = pSBOCompDestination.GetBusinessObjectFromXML(My.Computer.FileSystem.SpecialDirectories.Temp & "\tmp_import.xml", Nothing)

                End If
            End If

            ' If LastErrorNum was not zero, the empty object from GetBusinessObject is returned
            ' unfilled rather than Nothing.
            Return oBP

        Catch ex As Exception
            ' The XML as it stood when the exception happened is kept as CopyFailed.xml in the
            ' temp folder. It is empty if the failure came before the export.
            lXML.Save(My.Computer.FileSystem.SpecialDirectories.Temp & "\CopyFailed.xml")
            LastErrorNum = -1
            LastErrorString = ex.Message
            LastErrorSource = ex.StackTrace
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Crée une copie de la fiche d'équipement client
    ''' </summary>
    ''' <param name="pCustomerEquipmentCards">Fiche d'équipement à répliquer</param>
    ''' <returns>Fiche d'équipement répliquée</returns>
    ''' <remarks></remarks>
    Public Shared Function CopyCustomerEquipmentCards(ByVal pCustomerEquipmentCards As SAPbobsCOM.CustomerEquipmentCards) As SAPbobsCOM.CustomerEquipmentCards
        Dim oCard As SAPbobsCOM.CustomerEquipmentCards
        Dim z As System.Reflection.PropertyInfo
        Dim oType As System.Type
        Dim lXML As New Xml.XmlDocument

        Try
            ' Always uses the shared SBOcomp, both for the export settings and for the new object.
            oCard = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oCustomerEquipmentCards)

            SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
            SBOcomp.XMLAsString = True

            lXML.InnerXml = IXVINOR_ClassLib.Objets.StrCleanInnerXML(pCustomerEquipmentCards.GetAsXML, False)
            oType = System.Type.GetType("SAPbobsCOM.CustomerEquipmentCards,Interop.SAPbobsCOM", False, True)

            ' Every read-only property of ICustomerEquipmentCards that appears as an element is
            ' taken out of the XML before it is loaded into the new card.
            For Each z In oType.GetInterface("ICustomerEquipmentCards").GetProperties
                If z.CanWrite = False Then
                    If Not lXML.SelectSingleNode("/BOM/BO/CustomerEquipmentCards/row").SelectSingleNode("//" & z.Name) Is Nothing Then
                        lXML.SelectSingleNode("/BOM/BO/CustomerEquipmentCards/row").RemoveChild(lXML.SelectSingleNode("//" & z.Name))
                    End If
                End If
            Next

            ' The card is only loaded in memory; no Add is called, so saving it is left to the
            ' caller.
            oCard.Browser.ReadXml(IXVINOR_ClassLib.Objets.StrCleanInnerXMLForDIAPI(lXML.OuterXml), 0)
            Return oCard
        Catch ex As Exception
            ' LastErrorNum is not set here, so a failure shows only as a Nothing result plus the
            ' message and stack trace.
            LastErrorString = ex.Message
            LastErrorSource = ex.StackTrace
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Crée une copie du contrat de service
    ''' </summary>
    ''' <param name="pServiceContracts">Contrat à répliquer</param>
    ''' <returns>Contrat répliqué</returns>
    ''' <remarks></remarks>
    Public Shared Function CopyServiceContracts(ByVal pServiceContracts As SAPbobsCOM.ServiceContracts) As SAPbobsCOM.ServiceContracts
        Dim oContract As SAPbobsCOM.ServiceContracts
        Dim z As System.Reflection.PropertyInfo
        Dim oType As System.Type
        Dim lXML As New Xml.XmlDocument

        Try
            ' Follows the same steps as the equipment card copy, always against the shared
            ' SBOcomp.
            oContract = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oServiceContracts)

            SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
            SBOcomp.XMLAsString = True

            lXML.InnerXml = IXVINOR_ClassLib.Objets.StrCleanInnerXML(pServiceContracts.GetAsXML, False)
            oType = System.Type.GetType("SAPbobsCOM.ServiceContracts,Interop.SAPbobsCOM", False, True)

            ' Read-only properties are found through IServiceContracts, and their elements are
            ' removed before ReadXml.
            For Each z In oType.GetInterface("IServiceContracts").GetProperties
                If z.CanWrite = False Then
                    If Not lXML.SelectSingleNode("/BOM/BO/ServiceContracts/row").SelectSingleNode("//" & z.Name) Is Nothing Then
                        lXML.SelectSingleNode("/BOM/BO/ServiceContracts/row").RemoveChild(lXML.SelectSingleNode("//" & z.Name))
                    End If
                End If
            Next

            oContract.Browser.ReadXml(IXVINOR_ClassLib.Objets.StrCleanInnerXMLForDIAPI(lXML.OuterXml), 0)
            Return oContract
        Catch ex As Exception
            ' As with the equipment card copy, LastErrorNum is left unchanged, so callers should
            ' test for Nothing.
            LastErrorString = ex.Message
            LastErrorSource = ex.StackTrace
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reccopie les propriétés d'un CS dans une autre
    ''' </summary>
    ''' <param name="CSSource">Le CS de départ</param>
    ''' <param name="CSDestination">Le CS d'arrivée</param>
    ''' <remarks></remarks>
    Public Shared Sub CopyInfosOfCS(ByRef CSSource As SAPbobsCOM.ServiceContracts, ByRef CSDestination As SAPbobsCOM.ServiceContracts)
        ' Copies header settings only: description, type, dates, status, coverage flags, reminder,
        ' response and resolution times with their units, and each weekday's enabled flag with its
        ' start and end times. Lines, user fields and customer data stay as they are in the
        ' destination.
        CSDestination.Description = CSSource.Description
        CSDestination.ContractType = CSSource.ContractType
        CSDestination.EndDate = CSSource.EndDate
        CSDestination.FridayEnabled = CSSource.FridayEnabled
        CSDestination.FridayEnd = CSSource.FridayEnd
        CSDestination.FridayStart = CSSource.FridayStart
        CSDestination.IncludeHolidays = CSSource.IncludeHolidays
        CSDestination.IncludeLabor = CSSource.IncludeLabor
        CSDestination.IncludeParts = CSSource.IncludeParts
        CSDestination.IncludeTravel = CSSource.IncludeTravel
        CSDestination.MondayEnabled = CSSource.MondayEnabled
        CSDestination.MondayEnd = CSSource.MondayEnd
        CSDestination.MondayStart = CSSource.MondayStart
        CSDestination.ReminderTime = CSSource.ReminderTime
        CSDestination.RemindUnit = CSSource.RemindUnit
        CSDestination.Renewal = CSSource.Renewal
        CSDestination.ResolutionTime = CSSource.ResolutionTime
        CSDestination.ResolutionUnit = CSSource.ResolutionUnit
        CSDestination.ResponseTime = CSSource.ResponseTime
        CSDestination.ResponseUnit = CSSource.ResponseUnit
        CSDestination.SaturdayEnabled = CSSource.SaturdayEnabled
        CSDestination.SaturdayEnd = CSSource.SaturdayEnd
        CSDestination.SaturdayStart = CSSource.SaturdayStart
        CSDestination.ServiceType = CSSource.ServiceType
        CSDestination.Status = CSSource.Status
        CSDestination.StartDate = CSSource.StartDate
        CSDestination.SundayEnabled = CSSource.SundayEnabled
        CSDestination.SundayEnd = CSSource.SundayEnd
        CSDestination.SundayStart = CSSource.SundayStart
        CSDestination.TerminationDate = CSSource.TerminationDate
        CSDestination.ThursdayEnabled = CSSource.ThursdayEnabled
        CSDestination.ThursdayEnd = CSSource.ThursdayEnd
        CSDestination.ThursdayStart = CSSource.ThursdayStart
        CSDestination.TuesdayEnabled = CSSource.TuesdayEnabled
        CSDestination.TuesdayEnd = CSSource.TuesdayEnd
        CSDestination.TuesdayStart = CSSource.TuesdayStart
        CSDestination.WednesdayEnabled = CSSource.WednesdayEnabled
        CSDestination.WednesdayEnd = CSSource.WednesdayEnd
        CSDestination.WednesdayStart = CSSource.WednesdayStart

    End Sub

    ''' <summary>
    ''' Item group given to every line when a contract is unlinked. It is 0 unless set before
    ''' UnLinkServiceContract runs.
    ''' </summary>
    Public Shared oItemGroupsDeLink As Integer

    ''' <summary>
    ''' Délinkage des dossiers de SAV
    ''' </summary>
    ''' <param name="pContractID">Le contrat à délinker</param>
    ''' <returns>Vrai si succès, false sinon</returns>
    ''' <remarks></remarks>
    Public Shared Function UnLinkServiceContract(ByVal pContractID As String) As Boolean
        ' Set on entry so that early returns still point to this method.
        LastErrorSource = "UnLinkServiceContract"
        Dim rssCS As SAPbobsCOM.Recordset
        Dim oCS As SAPbobsCOM.ServiceContracts
        Dim lBackupCS As structBackupLinkServiceContract
        Dim lBackupCSL As structBackupLinkServiceContract_Line
        Dim oUserfields As SAPbobsCOM.Field
        Dim i As Integer

        rssCS = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        AddLog("SBOTools:UnLinkServiceContract(" & pContractID.ToString & ")", IXVINOR_LogType.EXECUTE)
        oCS = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oServiceContracts)

        ' A contract that cannot be loaded sets LastErrorNum to -1 and a message, and both COM
        ' objects are released before returning False.
        If oCS.GetByKey(pContractID) = False Then
            LastErrorNum = -1
            LastErrorString = "Contrat N°" & pContractID.ToString & " introuvable ou inaccessible"
            SBOTools.ReleaseComObject(rssCS)
            SBOTools.ReleaseComObject(oCS)
            Return False
        End If

        ' Item-group and customer contracts are left untouched and count as success. A second call
        ' after a successful unlink therefore returns True before any backup is stored.
        If oCS.ContractType = SAPbobsCOM.BoContractTypes.ct_ItemGroup Or oCS.ContractType = SAPbobsCOM.BoContractTypes.ct_Customer Then
            AddLog("SBOTools:UnLinkServiceContract(" & pContractID.ToString & ") : Contrat déjà de type groupe d'article ou client ; délinkage inutile", IXVINOR_LogType.EXECUTE)
            SBOTools.ReleaseComObject(rssCS)
            SBOTools.ReleaseComObject(oCS)
            Return True
        End If

        ' The backup records the original contract type and, for each line, the serial numbers,
        ' item code, dates and all user field values.
        lBackupCS.ContractID = pContractID
        lBackupCS.ContractType = oCS.ContractType
        lBackupCS.ContractLines = New Collection

        If oCS.Lines.Count > 0 Then
            For i = 0 To oCS.Lines.Count - 1
                lBackupCSL = New structBackupLinkServiceContract_Line
                oCS.Lines.SetCurrentLine(i)
                lBackupCSL.InternalSerialNum = oCS.Lines.InternalSerialNum
                lBackupCSL.ManufacturerSerialNum = oCS.Lines.ManufacturerSerialNum
                lBackupCSL.ItemCode = oCS.Lines.ItemCode
                lBackupCSL.StartDate = oCS.Lines.StartDate
                lBackupCSL.TerminationDate = oCS.Lines.TerminationDate
                lBackupCSL.EndDate = oCS.Lines.EndDate
                For Each oUserfields In oCS.Lines.UserFields.Fields
                    ' The Hashtable is created only when the first user field is met, so a line
                    ' without user fields keeps Userfields as Nothing.
                    If lBackupCSL.Userfields Is Nothing Then lBackupCSL.Userfields = New Hashtable
                    lBackupCSL.Userfields.Add(oUserfields.Name, oUserfields.Value)
                Next
                lBackupCS.ContractLines.Add(lBackupCSL)
            Next
        Else
            AddLog("SBOTools:UnLinkServiceContract(" & pContractID.ToString & ") : Infos : Aucune FE à délinker, le contrat sera simplement passé en type ""groupe d'articles""", IXVINOR_LogType.EXECUTE)
        End If

        ' The backup is stored before Update and dropped again if the update fails, so a failed
        ' unlink can be retried.
        colBackupLinkServiceContract.Add(lBackupCS, pContractID.ToString)

        ' The type and each line's ItemGroup change together before one Update. With no lines,
        ' only the type changes.
        oCS.ContractType = SAPbobsCOM.BoContractTypes.ct_ItemGroup

        For i = 0 To oCS.Lines.Count - 1
            oCS.Lines.SetCurrentLine(i)
            oCS.Lines.ItemGroup = oItemGroupsDeLink
        Next

        ' The return value of Update is not used; success is judged by GetLastErrorCode right
        ' after.
        oCS.Update()

        If SBOcomp.GetLastErrorCode = 0 Then
            ' Runs only after a successful Update. It clears serial numbers, item and InsID in
            ' CTR1 for every line, then deletes the rows whose Line is above 1. CInt makes the ID
            ' numeric in the SQL text, so "00042" becomes 42, and a non-numeric ID throws here.
            rssCS.DoQuery("Update ""CTR1"" set ""ManufSN""=null, ""InternalSN""=null, ""ItemCode""=Null,""ItemName""=null,""InsID""=null WHERE ""ContractID""=" & CInt(pContractID).ToString)
            rssCS.DoQuery("DELETE FROM ""CTR1"" WHERE ""ContractID""=" & CInt(pContractID).ToString & " and Line>1")
            AddLog("SBOTools:UnLinkServiceContract(" & pContractID.ToString & ") Ok", IXVINOR_LogType.EXECUTE)

            SBOTools.ReleaseComObject(rssCS)
            SBOTools.ReleaseComObject(oCS)
            Return True
        Else
            ' GetLastError fills LastErrorNum and LastErrorString by reference with the DI API
            ' failure.
            SBOcomp.GetLastError(LastErrorNum, LastErrorString)
            LastErrorSource = "UnLinkServiceContract"
            colBackupLinkServiceContract.Remove(pContractID.ToString)
            AddLog("SBOTools:UnLinkServiceContract(" & pContractID.ToString & ") FAILED : " & LastErrorString, IXVINOR_LogType.CRITICAL_ERROR)

            SBOTools.ReleaseComObject(rssCS)
            SBOTools.ReleaseComObject(oCS)
            Return False
        End If

    End Function
#End Region

End Class

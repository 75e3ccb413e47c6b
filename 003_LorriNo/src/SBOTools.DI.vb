Imports System.Xml

Partial Public Class SBOTools
    Partial Public Class DI
        Partial Public Class Documents

            ''' <summary>
            ''' Saves pDoc with Add or Update inside a transaction, reloads the saved document
            ''' and restores the entered line values where they differ. Returns 0 on success,
            ''' otherwise the DI error code.
            ''' </summary>
            Private Shared Function AddOrUpdate(ByVal pDoc As SAPbobsCOM.Documents, ByVal pAddOrUpdate As enumAddOrUpdateMethode, Optional ByVal pDoNotUpdateSalesTree As Boolean = False) As Integer
                Dim iRetCode As Integer
                Dim iDocEntry As Integer = 0
                Dim bStartedTransaction As Boolean = False

                Dim oDocTreated As SAPbobsCOM.Documents = Nothing
                Dim oDocOriginal As SAPbobsCOM.Documents = Nothing

                Dim sTempFile As String = Environment.GetEnvironmentVariable("TEMP") & "\" & My.Application.Info.AssemblyName & "_doctmp.xml"

                Try
                    If My.Computer.FileSystem.FileExists(sTempFile) Then
                        My.Computer.FileSystem.DeleteFile(sTempFile)
                    End If
                    SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode

                    '----------------------------------------------
                    ' Copy document to original 
                    ' (work on copy of object, to avoid source objet modification
                    '----------------------------------------------
                    Dim w_XMLAsString As Boolean = SBOcomp.XMLAsString
                    ' With XMLAsString set, GetAsXML returns the XML text and
                    ' GetBusinessObjectFromXML reads that text instead of a file path. The
                    ' previous setting is restored right after.
                    SBOcomp.XMLAsString = True

                    ' Both copies are taken from pDoc before Add or Update, so oDocTreated
                    ' keeps the values as entered. oDocOriginal is only a shell here; GetByKey
                    ' later reloads it with the document as saved.
                    oDocTreated = SBOcomp.GetBusinessObjectFromXML(IXVINOR_ClassLib.Objets.StrCleanInnerXMLForDIAPI(pDoc.GetAsXML), 0)
                    oDocOriginal = SBOcomp.GetBusinessObjectFromXML(IXVINOR_ClassLib.Objets.StrCleanInnerXMLForDIAPI(pDoc.GetAsXML), 0)
                    SBOcomp.XMLAsString = w_XMLAsString

                    ' Start transaction
                    If Not SBOcomp.InTransaction Then
                        AddLog(My.Application.Info.ProductName & " : AddOrUpdate : Start Transaction", 5)
                        SBOcomp.StartTransaction()
                        bStartedTransaction = True
                    Else
                        AddLog(My.Application.Info.ProductName & " : AddOrUpdate : Already in transaction", 5)
                    End If

                    ' Add Document
                    If pAddOrUpdate = enumAddOrUpdateMethode.Add Then
                        iRetCode = pDoc.Add()
                        If iRetCode = 0 Then
                            ' GetNewObjectKey is read right after a successful Add, before any
                            ' other DI call can replace the key.
                            iDocEntry = SBOcomp.GetNewObjectKey
                        End If
                        AddLog(My.Application.Info.ProductName & " : AddOrUpdate : Add : ret=" & iRetCode.ToString & ", DocEntry=" & iDocEntry.ToString, 5)
                    Else ' Document.Update
                        iDocEntry = pDoc.DocEntry()
                        iRetCode = pDoc.Update()
                        AddLog(My.Application.Info.ProductName & " : AddOrUpdate : Update : ret=" & iRetCode.ToString, 5)
                    End If

                    ' A nonzero DI error code from Add or Update is returned as is, after the
                    ' transaction started here is rolled back and the copies are released, and
                    ' no check runs.
                    If iRetCode <> 0 Then
                        If bStartedTransaction Then SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                        SBOTools.ReleaseComObject(oDocTreated)
                        SBOTools.ReleaseComObject(oDocOriginal)
                        Return iRetCode
                    End If

                    ' Check if document is complete in DB
                    oDocOriginal.GetByKey(iDocEntry)
                    Dim bNewDocHasBeeCorrected As Boolean = False

                    ' A different line count means lines cannot be paired by index, so
                    ' CorrigeDocFromSource realigns them by item code.
                    If oDocOriginal.Lines.Count <> oDocTreated.Lines.Count Then
                        AddLog(My.Application.Info.ProductName & " : AddOrUpdate : CorrigeDocFromSource", 5)
                        bNewDocHasBeeCorrected = CorrigeDocFromSource(oDocTreated, oDocOriginal, pDoNotUpdateSalesTree)
                    Else
                        AddLog(My.Application.Info.ProductName & " : AddOrUpdate : Not CorrigeDocFromSource", 5)
                        ' With equal counts, lines are paired by index. A value is restored
                        ' only when the entered value is nonzero and differs from the saved
                        ' one. A zero in the entered line means the saved value is kept.
                        For i As Integer = 0 To oDocTreated.Lines.Count - 1
                            Dim _curPrice As Double
                            Dim _curLineTotal As Double
                            Dim _curNetPrice As Double
                            Dim _curDiscP As Double
                            Dim _curWeight1 As Double
                            With oDocTreated.Lines
                                .SetCurrentLine(i)
                                _curPrice = .UnitPrice
                                _curLineTotal = .LineTotal
                                _curNetPrice = .Price
                                _curDiscP = .DiscountPercent
                                _curWeight1 = .Weight1
                            End With

                            With oDocOriginal.Lines
                                .SetCurrentLine(i)
                                If _curPrice <> 0 Then
                                    If _curPrice <> .UnitPrice Then
                                        bNewDocHasBeeCorrected = True
                                        .UnitPrice = _curPrice
                                    End If
                                End If
                                If _curLineTotal <> 0 Then
                                    If _curLineTotal <> .LineTotal Then
                                        bNewDocHasBeeCorrected = True
                                        .LineTotal = _curLineTotal
                                    End If
                                End If
                                If _curNetPrice <> 0 Then
                                    If _curNetPrice <> .Price Then
                                        bNewDocHasBeeCorrected = True
                                        .Price = _curNetPrice
                                    End If
                                End If
                                If _curDiscP <> 0 Then
                                    If _curDiscP <> .DiscountPercent Then
                                        bNewDocHasBeeCorrected = True
                                        .DiscountPercent = _curDiscP
                                    End If
                                End If
                                If _curWeight1 <> 0 Then
                                    If _curWeight1 <> .Weight1 Then
                                        bNewDocHasBeeCorrected = True
                                        .Weight1 = _curWeight1
                                    End If
                                End If
                            End With
                        Next
                    End If

                    AddLog(My.Application.Info.ProductName & " : AddOrUpdate : HasBeenCorrected : " & bNewDocHasBeeCorrected.ToString, 5)
                    ' Update runs only when some value differed, which saves a write when the
                    ' saved document already matches. On failure, the document XML is written
                    ' to errdoc.xml in the temp folder and the DI error code is returned.
                    If bNewDocHasBeeCorrected Then
                        iRetCode = oDocOriginal.Update()
                        If (iRetCode <> 0) Then
                            oDocOriginal.SaveXML(My.Computer.FileSystem.SpecialDirectories.Temp & "\errdoc.xml")
                            If bStartedTransaction Then SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                            SBOTools.ReleaseComObject(oDocTreated)
                            SBOTools.ReleaseComObject(oDocOriginal)
                            Return iRetCode
                        End If
                    End If

                    If bStartedTransaction Then
                        SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
                    End If
                    If Not oDocTreated Is Nothing Then
                        SBOTools.ReleaseComObject(oDocTreated)
                    End If
                    If Not oDocOriginal Is Nothing Then
                        SBOTools.ReleaseComObject(oDocOriginal)
                    End If

                    Return iRetCode

                Catch ex As Exception
                    ' Any exception rolls back the transaction started here and is rethrown to
                    ' the caller.
                    If bStartedTransaction Then SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                    Throw
                End Try
            End Function

            ''' <summary>
            ''' Vérifie que le document dest ([pDocDest]) contient bien autant de lignes que le document source ([pDocSource]) que ces lignes possèdent bien le même produit et qu'elles sont dans le même ordre.
            ''' </summary>
            ''' <param name="pDocSource">Document de référence</param>
            ''' <param name="pDocDest">Document à corriger</param>
            ''' <param name="pDoNotUpdateSalesTree">Si vrai ne synchronise pas les arbres de vente entre les deux documents</param>
            ''' <returns>Renvoi vrai si une ligne de [pDocDest] a été modifiée ou supprimée</returns>
            ''' <remarks>
            ''' Utilisée pour corriger un document après mise à jour, en comparant aux lignes saisies dans le document originel.
            ''' Pour les lignes présentes dans pDocDest dont le code produit ne correspond pas à la ligne de pDocSource :
            ''' les lignes de pDocDest sont supprimées jusqu'à retrouver le code produit de la ligne source
            ''' (les composants de nomenclature ne peuvent pas être supprimés et sont sautés).
            ''' Les lignes en trop à la fin de pDocDest sont supprimées.
            ''' </remarks>
            Public Shared Function CorrigeDocFromSource(ByVal pDocSource As SAPbobsCOM.Documents, ByRef pDocDest As SAPbobsCOM.Documents, Optional ByVal pDoNotUpdateSalesTree As Boolean = False) As Boolean
                Dim oLinesSource As SAPbobsCOM.Document_Lines = pDocSource.Lines
                Dim oLinesDest As SAPbobsCOM.Document_Lines = pDocDest.Lines
                Dim i As Integer = 0
                ' The loop runs once per source line; the dest line count is read live from
                ' oLinesDest.Count.
                Dim iSourceLineCount As Integer = oLinesSource.Count
                Dim j As Integer = 0
                Dim bChanged As Boolean = False
                ' These are the default exclusions, used when the parameter query fails.
                Dim sFieldsToIgnore As String = "LineVendor;ReturnCost;EnableReturnCost"
                Dim bIsSalesTreeModif As Boolean

                Dim Aux_Document_Lines As Type = Type.GetType("SAPbobsCOM.Document_Lines,Interop.SAPbobsCOM", True, True)
                Dim objPropInfo As Reflection.PropertyInfo
                Dim ret As Object
                Dim sPropLines As String
                Dim sPropLinesDest As String

                AddLog("CorrigeDoc : DocSource.Lines.Count=" & oLinesSource.Count.ToString & ", DocDest.Lines.Count=" & oLinesDest.Count.ToString, 6)

                ' On récupère la configuration IXVINOR_SBOTPARAMS.U_CORRDOC_EXCL qui indique la liste des champs qui doivent être exclus du corrigeDoc
                ' Par défaut (en cas d'erreur sur la requete sql ci-dessous) on prend sFieldToIgnore
                Dim aCorrDoc() As String = {}
                Try
                    ' U_CORRDOC_EXCL holds a semicolon-separated list of property names.
                    aCorrDoc = SBOTools.GetSelect("Select ""U_CORRDOC_EXCL"" from ""@IXVINOR_SBOTPARAMS""").Split(";"c)
                Catch ex As Exception
                    AddLog("Impossible de récupérer les champs à exclure du CorrigeDocFromSource ([@IXVINOR_SBOTPARAMS].U_CorrDoc_Excl). Exclusion automatique de " & sFieldsToIgnore & ". : " & ex.Message, 2)
                    aCorrDoc = sFieldsToIgnore.Split(";"c)
                End Try

                '########################
                ' Création d'un arraylist des champs à exclure avec mise en oeuvre pour performances...
                Dim alCorrDoc As New ArrayList
                ' Entries are trimmed and upper-cased so that the Contains checks below
                ' compare names without regard to case.
                For Each sCorrDocCol As String In aCorrDoc
                    alCorrDoc.Add(sCorrDocCol.Trim.ToUpper)
                Next

                bIsSalesTreeModif = False


                For i = 0 To iSourceLineCount - 1
                    Dim chrono As New IXVINOR_ClassLib.clsChrono(True, True)
                    Dim chrongetval As New IXVINOR_ClassLib.clsChrono(True, True)
                    AddLog("CorrigeDoc : Ligne #" & i.ToString & " : DocSource.SetCurrentLine", 6)
                    oLinesSource.SetCurrentLine(i)
                    ' A source line whose item code no dest line from j on holds is skipped, so
                    ' that no dest line is deleted for it.
                    Dim k As Integer = j
                    While k < oLinesDest.Count
                        oLinesDest.SetCurrentLine(k)
                        If oLinesDest.ItemCode.ToUpper = oLinesSource.ItemCode.ToUpper Then Exit While
                        k = k + 1
                    End While
                    If k >= oLinesDest.Count Then Continue For
                    AddLog("CorrigeDoc : Ligne #" & i.ToString & " : DocDest.SetCurrentLine", 6)
                    oLinesDest.SetCurrentLine(j)

                    ' The dest cursor j is separate from the source index i. Dest lines whose
                    ' item code differs from the source line, ignoring case, are deleted until
                    ' the codes match. Deleting moves the next line up to index j, so j only
                    ' advances when an iIngredient line is skipped, because those cannot be
                    ' deleted.
                    While oLinesDest.ItemCode.ToUpper <> oLinesSource.ItemCode.ToUpper AndAlso j < oLinesDest.Count
                        AddLog("Suppr ligne " & oLinesDest.LineNum.ToString & " (VisOrder=" & oLinesDest.VisualOrder.ToString & ") ItemCodeSource=" & oLinesSource.ItemCode & ", ItemCodeDest=" & oLinesDest.ItemCode & _
                               ", Qte=" & oLinesDest.Quantity.ToString & ", TreeType=" & oLinesDest.TreeType.ToString, 6)
                        If oLinesDest.TreeType = SAPbobsCOM.BoItemTreeTypes.iIngredient Then
                            ' Ligne composant de nomenclature
                            AddLog("Impossible de supprimer une ligne avec un TreeType=iIngredient ; on saute la ligne (#" & oLinesDest.LineNum.ToString & ", ItemCode=" & oLinesDest.ItemCode & ")", 2)
                            j = j + 1
                        Else
                            oLinesDest.Delete()
                        End If

                        ' After a Delete, line j is the line that moved up. It is reselected
                        ' so that the next comparison reads it and not the deleted entry.
                        If j < oLinesDest.Count Then
                            '  - si oui, on positionne oLinesDest sur cette ligne pour faire une nouvelle comparaison
                            '    des lignes de même position dans les deux documents
                            oLinesDest.SetCurrentLine(j)
                        End If

                        ' MAJ le témoin de modif
                        bChanged = True

                    End While

                    ' A sales-tree parent sets the flag when the company has TreePricOn = 'N'
                    ' and the tree does not hide its components. An iIngredient line leaves
                    ' the flag unchanged, so components keep the value set by their parent
                    ' line. Any other line type clears it.
                    If oLinesDest.TreeType = SAPbobsCOM.BoItemTreeTypes.iSalesTree AndAlso SBOTools.GetSelect("Select 1 from oadm where ""TreePricOn""= 'N' and Not exists(Select 1 from OITT where ""HideComp""='Y' and ""Code""= '" & IXVINOR_ClassLib.Objets.StrClean(oLinesDest.ItemCode, False) & "')") = "1" Then
                        bIsSalesTreeModif = True
                    ElseIf oLinesDest.TreeType <> SAPbobsCOM.BoItemTreeTypes.iIngredient Then
                        ' L'arbre de vente a été cassé dans oDocOriginal !
                        bIsSalesTreeModif = False
                    End If

                    ' Ici the control line type is the same than original one Or Not <> iIngredient
                    Dim dGetDuration As Double = 0
                    Dim dSetDuration As Double = 0
                    ' When pDoNotUpdateSalesTree is true, sales-tree parent and component
                    ' lines skip the property copy. Their user fields are still copied below.
                    If Not pDoNotUpdateSalesTree OrElse (oLinesDest.TreeType <> SAPbobsCOM.BoItemTreeTypes.iSalesTree AndAlso oLinesDest.TreeType <> SAPbobsCOM.BoItemTreeTypes.iIngredient) Then


                        If Aux_Document_Lines Is Nothing Then
                            Throw New Exception("w_T is nothing !")
                        End If
                        If Aux_Document_Lines.GetInterface("IDocument_Lines") Is Nothing Then
                            Throw New Exception("w_T.GetInterface(""IDocument_Lines"") is nothing !")
                        End If
                        If Aux_Document_Lines.GetInterface("IDocument_Lines").GetProperties Is Nothing Then
                            Throw New Exception("w_T.GetInterface(""IDocument_Lines"").GetProperties is nothing !")
                        End If

                        For Each objPropInfo In Aux_Document_Lines.GetInterface("IDocument_Lines").GetProperties
                            Dim n As String = objPropInfo.Name
                            ' Properties whose names start with Base are never copied, so the
                            ' base-document links of the saved line stay as they are.
                            If Not n.StartsWith("Base") Then
                                Dim bOk As Boolean = True
                                ' This is a text Contains on the joined default list, not a
                                ' list lookup. A property is skipped whenever its name appears
                                ' anywhere inside that string, and this applies whatever the
                                ' U_CORRDOC_EXCL setting holds.
                                If sFieldsToIgnore.ToUpper.Contains(n.ToUpper) Then
                                    bOk = False
                                End If

                                ' The configured exclusions apply to sales-tree parent lines
                                ' only when the flag is set, and to component lines only when
                                ' it is not.
                                If bOk AndAlso oLinesDest.TreeType = SAPbobsCOM.BoItemTreeTypes.iSalesTree Then
                                    If bIsSalesTreeModif Then
                                        If alCorrDoc.Contains(n.ToUpper) Then
                                            ' Exclu de la gestion automatique si composant de l'arbre de vente et si le document original à son arbre de vente intact
                                            bOk = False
                                        End If
                                    End If
                                End If

                                If bOk AndAlso oLinesDest.TreeType = SAPbobsCOM.BoItemTreeTypes.iIngredient Then
                                    If Not bIsSalesTreeModif Then
                                        If alCorrDoc.Contains(n.ToUpper) Then
                                            ' Exclu de la gestion automatique si composant d'une nomenclature et si le document original à son arbre de vente cassé
                                            bOk = False
                                        End If
                                    End If
                                End If

                                If bOk Then
                                    ' Only properties that can be both read and written are
                                    ' copied. Of the SAPbobsCOM types, only Bo* enums and
                                    ' *Enum types pass. Other COM object properties, such as
                                    ' sub-collections, are skipped.
                                    If objPropInfo.CanRead AndAlso objPropInfo.CanWrite Then
                                        If objPropInfo.PropertyType.ToString.StartsWith("SAPbobsCOM") Then
                                            If objPropInfo.PropertyType.ToString.StartsWith("SAPbobsCOM.Bo") Then
                                            Else
                                                If objPropInfo.PropertyType.ToString.EndsWith("Enum") Then
                                                Else
                                                    Continue For
                                                End If
                                            End If
                                        End If

                                        Try
                                            Dim cLocalChrono As New IXVINOR_ClassLib.clsChrono(True, True)

                                            Dim o As Object = Aux_Document_Lines.GetInterface("IDocument_Lines").GetProperty(objPropInfo.Name)
                                            ret = o.GetValue(oLinesSource, Nothing)
                                            dGetDuration += cLocalChrono.ValueSeconds

                                            sPropLines = CStr(ret)

                                            Try
                                                cLocalChrono.ToString()
                                                sPropLinesDest = CStr(o.GetValue(oLinesDest, Nothing))
                                                dGetDuration += cLocalChrono.ValueSeconds

                                                ' bChanged is set from a string comparison even when
                                                ' the value below is not copied. Once true, it stays
                                                ' true.
                                                If Not bChanged Then
                                                    bChanged = (sPropLinesDest <> sPropLines)
                                                End If

                                                Try
                                                    ' A null, empty or "0" source value never overwrites
                                                    ' dest, so a field left blank or zero in the entered
                                                    ' line keeps the value saved by the system.
                                                    If Not ret Is Nothing AndAlso ret.ToString <> "" AndAlso ret.ToString <> "0" Then
                                                        o.SetValue(oLinesDest, ret, Nothing)
                                                        dSetDuration += cLocalChrono.ValueSeconds
                                                    End If
                                                Catch ex As Exception
                                                    AddLog("CorrigeDocFromSource : Impossible d'affecter la valeur " & ret.ToString & " à la propriété " & n & " : " & ex.Message, 5)
                                                End Try
                                            Catch ex As Exception
                                                AddLog("CorrigeDocFromSource : Impossible de lire le champ Document_Lines." & n & " du document destination : " & ex.Message, 5)
                                            End Try

                                        Catch ex As Exception
                                            AddLog("CorrigeDocFromSource : Impossible de lire le champ Document_Lines." & n & " du document source : " & ex.Message, 5)
                                        End Try
                                    End If
                                End If
                            End If

                        Next

                    End If

                    ' On corrige les UDFs
                    Dim oFieldsLineSrc As SAPbobsCOM.Fields = oLinesSource.UserFields.Fields
                    Dim oFieldsLineDest As SAPbobsCOM.Fields = oLinesDest.UserFields.Fields
                    ' User fields are matched by index, not by name, so dest must have at
                    ' least as many fields as source. They are copied unconditionally, empty
                    ' values included, and do not set bChanged.
                    For iField As Integer = 0 To oFieldsLineSrc.Count - 1
                        oFieldsLineDest.Item(iField).Value = oFieldsLineSrc.Item(iField).Value
                    Next

                    ' On acte la ligne source dans le document dest
                    j = j + 1

                    ' On se positionne a la prochaine ligne du document destination
                    If j < oLinesDest.Count Then
                        oLinesDest.SetCurrentLine(j)
                    End If

                Next

                ' Il reste des lignes en trop à supprimer
                While j < oLinesDest.Count
                    AddLog("CorrigeDoc : Suppr ligne en trop #" & j.ToString, 6)
                    oLinesDest.SetCurrentLine(j)
                    If oLinesDest.TreeType = SAPbobsCOM.BoItemTreeTypes.iIngredient Then
                        ' Ligne composant de nomenclature
                        AddLog("CorrigeDoc : Suppr ligne en trop #" & j.ToString & ", ItemCode=" & oLinesDest.ItemCode & " : Impossible ; composant de nomenclature", 2)
                        j = j + 1
                    Else
                        AddLog("CorrigeDoc : Suppr ligne en trop #" & j.ToString & ", ItemCode=" & oLinesDest.ItemCode, 6)
                        oLinesDest.Delete()
                        ' MAJ le témoin de modif
                        bChanged = True
                    End If
                End While

                ' Control Special Lines
                Dim oSpeLinesDest As SAPbobsCOM.IDocument_SpecialLines
                Dim oSpeLinesSource As SAPbobsCOM.IDocument_SpecialLines
                oSpeLinesDest = pDocDest.SpecialLines
                oSpeLinesSource = pDocSource.SpecialLines
                ' Special lines are matched by position, and only AfterLineNumber is
                ' realigned. Source special lines beyond the dest ones have no line to realign.
                Dim iMax As Integer = IXVINOR_ClassLib.Objets.Max(oSpeLinesDest.Count, oSpeLinesSource.Count)
                For i = 0 To iMax - 1
                    If i >= oSpeLinesDest.Count Then Exit For
                    oSpeLinesDest.SetCurrentLine(i)
                    If i < oSpeLinesSource.Count Then
                        oSpeLinesSource.SetCurrentLine(i)
                    End If
                    If oSpeLinesDest.AfterLineNumber <> oSpeLinesSource.AfterLineNumber Then
                        oSpeLinesDest.AfterLineNumber = oSpeLinesSource.AfterLineNumber
                        bChanged = True
                    End If
                Next

                ' Retourne true si des modif ont été apportée au doc destination, false sinon
                Return bChanged

            End Function

            Public Shared Sub ClearLines(ByRef pDoc As SAPbobsCOM.Documents)
                While pDoc.Lines.Count > 1
                    pDoc.Lines.SetCurrentLine(0)
                    pDoc.Lines.Delete()
                End While
                If pDoc.Lines.Count > 0 Then
                    pDoc.Lines.SetCurrentLine(0)
                    pDoc.Lines.Delete()
                End If
            End Sub

            ''' <summary>
            ''' Supprimer les pCount premieres lignes du document pDoc
            ''' </summary>
            ''' <param name="pDoc">ByRef SAPbobsCOM.Documents : Document à traiter</param>
            ''' <param name="pCount">Int32 : Nombre de lignes à supprimer</param>
            ''' <remarks>
            ''' Quand 0 >= pDoc.Lines.Count ou pCount &lt;= 0, aucun traitement n'est activé
            ''' </remarks>
            Public Shared Sub RemoveFisrtLines(ByRef pDoc As SAPbobsCOM.Documents, ByVal pCount As Integer)
                ' The target is the current count minus pCount. For example, 5 lines with
                ' pCount = 2 gives 3, so the first two lines are deleted. When pCount <= 0 the
                ' target is not below the count and nothing is deleted.
                Dim iDestLineCount As Integer = pDoc.Lines.Count - pCount
                While pDoc.Lines.Count > iDestLineCount
                    pDoc.Lines.SetCurrentLine(0)
                    pDoc.Lines.Delete()
                End While
            End Sub

        End Class
    End Class
End Class

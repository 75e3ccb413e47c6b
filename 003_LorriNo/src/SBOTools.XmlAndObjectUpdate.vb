' Converts SAP Business One objects into forms that .NET and XML code can use, and copies them. A
' UI grid's data becomes a System.Data.DataTable. Form-definition XML loses a few layout
' attributes. A user-metadata check is handed to a manager object. The two reflection routines
' find the SAPbobsCOM interop type from its name and walk the properties of its I-prefixed
' interface, recursing into any property whose type is another SDK object rather than an enum or a
' Bo-prefixed type. XMLRemoveReadOnly prunes fields from an object's XML,
' UpdateSboObjectFromAnother copies values between two live objects, and both report failure
' through LastErrorNum, LastErrorString and LastErrorSource instead of throwing.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml
Imports System.Reflection

Partial Public Class SBOTools

    ''' <summary>
    ''' Génère un "datatable" du type de l'objet passé en paramètre
    ''' </summary>
    ''' <param name="pGrid">Le "grid" à mettre en forme</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GridToDataTable(ByRef pGrid As SAPbouiCOM.Grid) As System.Data.DataTable

        ' The grid's bound UI DataTable supplies both the column definitions and the cell values,
        ' and its column order drives both loops below.
        Dim oData As SAPbouiCOM.DataTable = pGrid.DataTable
        Dim oDataTable As Data.DataTable = New Data.DataTable
        Dim oDataColumn As Data.DataColumn
        Dim oDataRow As Data.DataRow

        ' These are inclusive upper bounds, so an empty source gives -1, both loops are skipped
        ' and the result has no columns or rows.
        Dim nbColumns As Integer = (oData.Columns.Count - 1)
        Dim nbRows As Integer = (oData.Rows.Count - 1)

        For i As Integer = 0 To nbColumns
            oDataColumn = New Data.DataColumn(oData.Columns.Item(i).Name)
            ' The UI field type picks the .NET column type, for example ft_Sum gives Double and
            ' ft_ShortNumber gives Integer; a type not listed keeps the DataColumn default,
            ' String.
            Select Case oData.Columns.Item(i).Type
                Case SAPbouiCOM.BoFieldsType.ft_AlphaNumeric, SAPbouiCOM.BoFieldsType.ft_Text
                    oDataColumn.DataType = GetType(String)

                Case SAPbouiCOM.BoFieldsType.ft_Percent, SAPbouiCOM.BoFieldsType.ft_Price, _
                SAPbouiCOM.BoFieldsType.ft_Quantity, SAPbouiCOM.BoFieldsType.ft_Rate, _
                SAPbouiCOM.BoFieldsType.ft_Sum, SAPbouiCOM.BoFieldsType.ft_Float, _
                SAPbouiCOM.BoFieldsType.ft_Measure
                    oDataColumn.DataType = GetType(Double)

                Case SAPbouiCOM.BoFieldsType.ft_Integer, SAPbouiCOM.BoFieldsType.ft_ShortNumber
                    oDataColumn.DataType = GetType(Integer)

                Case SAPbouiCOM.BoFieldsType.ft_Date
                    oDataColumn.DataType = GetType(DateTime)

            End Select
            ' Columns are added in source order, so each source column index and its name point to
            ' the same target column.
            oDataTable.Columns.Add(oDataColumn)
        Next


        'Construct new row for each data in columns of source data
        For i As Integer = 0 To nbRows
            ' GetValue takes the column index first and the row index second; the row is filled by
            ' column name, and ADO.NET converts each value to the column type, throwing if it
            ' cannot.
            oDataRow = oDataTable.NewRow
            For i2 As Integer = 0 To nbColumns
                oDataRow(oData.Columns.Item(i2).Name) = oData.GetValue(i2, i)
            Next

            ' Rows are appended in order, so target row i holds grid data row i.
            oDataTable.Rows.Add(oDataRow)
        Next

        ' Nothing here is caught, so any COM or conversion error reaches the caller.
        GridToDataTable = oDataTable
    End Function


    ''' <summary>
    ''' Epure un squelette d'écran du maximum de paramètre afin de le libérer des contraintes n'étant pas des attributs "obligatoires" ou utiles pour la gestion des fenêtres.
    ''' </summary>
    ''' <param name="pXmlSRF">Le squelette d'écran à nettoyer</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CleanSRF(ByVal pXmlSRF As Xml.XmlDocument) As XmlDocument

        ' Only the reference is assigned, so the caller's document is edited in place and the same
        ' instance is returned.
        Dim oXmlSRF As XmlDocument = pXmlSRF
        ' The XPath selects the first form of the first action; if the path is absent,
        ' SelectSingleNode returns Nothing and reading Attributes throws a NullReferenceException
        ' to the caller.
        With oXmlSRF.SelectSingleNode("/Application/forms/action/form").Attributes
            ' RemoveNamedItem returns Nothing for a missing attribute rather than failing, so each
            ' removal is harmless when the attribute is not there.
            .RemoveNamedItem("color")
            'Si la fenetre est parametrée pour s'adapter en taille, on supprime les balises de taille
            If .ItemOf("client_height") IsNot Nothing AndAlso .ItemOf("client_height").Value <> "" _
            AndAlso .ItemOf("client_width") IsNot Nothing AndAlso .ItemOf("client_width").Value <> "" Then
                ' Fixed height and width go only when both client dimensions exist and are
                ' non-empty; with client_height="400" and client_width="" they are kept.
                .RemoveNamedItem("height")
                .RemoveNamedItem("width")
            End If

        End With

        CleanSRF = oXmlSRF
    End Function

    ''' <summary>
    ''' Charge et epure un squelette d'écran du maximum de paramètre afin de le libérer des contraintes n'étant pas des attributs "obligatoires" ou utiles pour la gestion des fenêtres.
    ''' </summary>
    ''' <param name="pfileName">Le nom du fichier SRF à charger...</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LoadAndCleanSRF(ByVal pfileName As String) As XmlDocument
        ' Load throws on a missing file or malformed XML, and the exception goes straight to the
        ' caller.
        Dim oXmlSRF As XmlDocument = New XmlDocument
        oXmlSRF.Load(pfileName)
        ' CleanSRF returns the instance it was given, so this reassignment keeps the same
        ' document.
        oXmlSRF = CleanSRF(oXmlSRF)

        LoadAndCleanSRF = oXmlSRF
    End Function


    ''' <summary>
    ''' Vérifie si l'instance actuelle du Business One a été mise à jour avec les ajouts prévus par le développeur
    ''' </summary>
    ''' <param name="pFichierO1UMD">Le fichier contenant les ajouts des UDF&amp;UDT</param>
    ''' <param name="pAskUserConfirmation">TRUE pour demander une validation avant d'apporter les modifications - FALSE sinon</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CheckInstall(ByVal pFichierO1UMD As String, Optional ByVal pAskUserConfirmation As Boolean = True, Optional ByVal pWaitForB1Notif As Boolean = True, Optional ByVal pUseB1ProgressBar As Boolean = True, Optional ByVal pUseB1StatusBar As Boolean = True, Optional ByVal pWinFormProgressBar As System.Windows.Forms.ProgressBar = Nothing, Optional ByVal pWinFormLabel As System.Windows.Forms.Label = Nothing) As Boolean

        ' The False default is always replaced by the next call's result, so the function returns
        ' exactly what DoCheckInstall returns, and an exception from it propagates.
        CheckInstall = False
        Dim oUserTables As New DI.UserMetaDataDefinitionsManager()

        ' Every option is passed through unchanged, in the same order as this method's parameters.
        CheckInstall = oUserTables.DoCheckInstall(pFichierO1UMD, pAskUserConfirmation, pWaitForB1Notif, pUseB1ProgressBar, pUseB1StatusBar, pWinFormProgressBar, pWinFormLabel)

    End Function

    ''' <summary>
    ''' Removes from pXMLDoc, under the first row element of the named object, each child named
    ''' after a property that cannot be written or is listed in exclusions, then applies the same
    ''' rule to nested SDK objects under the same root; the exclusion names apply at every depth.
    ''' </summary>
    Public Shared Sub XMLRemoveReadOnly(ByRef pXMLDoc As Xml.XmlDocument, ByVal pTypeObjSBO As String, Optional ByVal pRacineXML As String = "/BOM/BO", Optional ByRef exclusions As ArrayList = Nothing)
        Try
            ' p.ex.  BOM/BO/Items_Prices/row - XPath de la racine de l'objet
            Dim optXpathRacine As String = pRacineXML & "/" & pTypeObjSBO & "/row"

            ' récupération du type de l'objet
            Dim myType As Type
            ' The lookup ignores case and returns Nothing instead of throwing for an unknown name;
            ' the next use then throws into the outer handler, which sets LastErrorNum to -1.
            myType = Type.GetType("SAPbobsCOM." & pTypeObjSBO & ",Interop.SAPbobsCOM", False, True)

            Dim objProperties As PropertyInfo()
            Dim objPropInfo As PropertyInfo

            ' Recherche sur les propriétés de l'objet SAPbobsCOM
            objProperties = myType.GetInterface("I" & pTypeObjSBO).GetProperties()

            For Each objPropInfo In objProperties

                ' A property counts as a nested SDK object when its type name starts with
                ' SAPbobsCOM, is not Bo-prefixed and does not end in Enum; a SAPbobsCOM.UserFields
                ' property recurses with the name "UserFields", and any other type is treated as a
                ' plain field.
                If objPropInfo.PropertyType.ToString.StartsWith("SAPbobsCOM") AndAlso _
                    Not objPropInfo.PropertyType.ToString.StartsWith("SAPbobsCOM.Bo") AndAlso _
                    Not objPropInfo.PropertyType.ToString.EndsWith("Enum") Then
                    ' L'objet est un objet de la SDK : on le traite récursivement...
                    XMLRemoveReadOnly(pXMLDoc, _
                                        objPropInfo.PropertyType.ToString.Substring(("SAPbobsCOM.").Length), _
                                        pRacineXML, _
                                        exclusions)
                    ' A failed nested call leaves LastErrorNum at -1; leaving at once stops the
                    ' reset below from hiding that error and stops work on the remaining
                    ' properties.
                    If LastErrorNum <> 0 Then
                        Exit Sub
                    End If
                Else
                    'S'il est en ecriture, pas question de le retirer.
                    If Not objPropInfo.CanWrite OrElse (exclusions IsNot Nothing AndAlso exclusions.Contains(objPropInfo.Name)) Then
                        Try
                            ' The search looks only among the children of the first row, so a
                            ' field of the same name elsewhere in the document stays. A missing
                            ' row throws, that error is swallowed and nothing is removed.
                            If pXMLDoc.SelectSingleNode(optXpathRacine).SelectSingleNode(objPropInfo.Name) IsNot Nothing Then
                                ' The row node is selected again for each call, and the element
                                ' found by the test is the one removed.
                                pXMLDoc.SelectSingleNode(optXpathRacine).RemoveChild(pXMLDoc.SelectSingleNode(optXpathRacine).SelectSingleNode(objPropInfo.Name))
                            End If
                        Catch exRemove As Exception

                        End Try
                    End If
                End If
            Next

            ' Reaching this line means every nested call succeeded, so the shared error state is
            ' cleared.
            LastErrorNum = 0

        Catch ex As Exception
            ' Any unexpected failure, including an unknown type name, is recorded here and not
            ' rethrown.
            LastErrorNum = -1
            LastErrorString = "Une exception s'est produite lors du nettoyage du XML pour l'objet " & pTypeObjSBO & " cherché à la racine " & pRacineXML & " : " & ex.Message
            LastErrorSource = ex.StackTrace
        End Try
    End Sub

    ''' <summary>
    ''' Copies the named SDK object from pObjectSource onto pObjectDest by reflection. A plain
    ''' object is copied property by property; an object with a Count property is walked line by
    ''' line. For each property name, pConcordanceSrc maps a source code to a label and
    ''' pConcordanceDst maps that label to a destination code. ModifOnlyOne applies only to this
    ''' level, because nested calls do not pass it and so use False.
    ''' </summary>
    Public Shared Sub UpdateSboObjectFromAnother(ByRef pObjectSource As Object, _
                                                 ByRef pObjectDest As Object, _
                                                 ByVal pTypeObjSBO As String, _
                                                 Optional ByVal exclusions As ArrayList = Nothing, _
                                                 Optional ByRef ofileLog As StreamWriter = Nothing, _
                                                 Optional ByVal ModifOnlyOne As Boolean = False, _
                                                 Optional ByVal pConcordanceSrc As Hashtable = Nothing, _
                                                 Optional ByVal pConcordanceDst As Hashtable = Nothing)

        ' These live outside the loops so that the error message built in the catch below can
        ' report the last code and label looked up.
        Dim StockValue As Object
        Dim valRestitue As String = ""
        Dim valCode As String = ""
        Dim isMod As Boolean
        Try
            Dim oCOMObject As New Object

            ' isMod records whether this call added a destination line or changed a field on one;
            ' it is what ModifOnlyOne tests.
            isMod = False

            ' Missing arguments become empty collections, so later Contains and indexer calls need
            ' no null checks; an empty Hashtable returns Nothing for any key, which sends every
            ' property down the direct-copy path.
            If exclusions Is Nothing Then
                exclusions = New ArrayList
            End If
            If pConcordanceSrc Is Nothing Then
                pConcordanceSrc = New Hashtable
            End If
            If pConcordanceDst Is Nothing Then
                pConcordanceDst = New Hashtable
            End If
            ' As in XMLRemoveReadOnly, an unknown type name gives Nothing, and the next line's
            ' failure goes to the outer handler.
            Dim myType As Type = Type.GetType("SAPbobsCOM." & pTypeObjSBO & ",Interop.SAPbobsCOM", False, True)
            Dim IType As Type = myType.GetInterface("I" & pTypeObjSBO)

            If ofileLog IsNot Nothing Then
                ofileLog.WriteLine("Début de la copie de l'objet de type " & pTypeObjSBO)
            End If

            ' Whether the interface has a Count property decides between copying a single object
            ' and copying a collection of lines.
            If IType.GetProperty("Count") Is Nothing Then
                'si l'objet n'est pas indexé
                'p.ex. OITT n'est pas indexé, sa ligne est un champ objet OITM_Rows 
                For Each objPropInfo As PropertyInfo In IType.GetProperties

                    ' Properties is read and written with an index argument; the loop copies
                    ' indexes 1 to 64, so at indice = 3 the array holds {3} and dest.Properties(3)
                    ' receives source.Properties(3).
                    If objPropInfo.Name = "Properties" AndAlso Not exclusions.Contains(objPropInfo.Name) Then
                        'Dans le cas Properties... C'est plus compliqué... tout juste impossible d'accéder à la modification
                        Dim indice As Integer = 1
                        Do
                            oCOMObject = New Object(0) {}
                            oCOMObject(0) = indice
                            objPropInfo.SetValue(pObjectDest, objPropInfo.GetValue(pObjectSource, oCOMObject), oCOMObject)
                            If ofileLog IsNot Nothing Then
                                ofileLog.WriteLine("Copie de " & objPropInfo.Name & "(" & indice.ToString & ")")
                            End If
                            indice += 1
                        Loop While indice <= 64
                    ElseIf objPropInfo.PropertyType.ToString.StartsWith("SAPbobsCOM") AndAlso _
                            Not objPropInfo.PropertyType.ToString.StartsWith("SAPbobsCOM.Bo") AndAlso _
                            Not objPropInfo.PropertyType.ToString.EndsWith("Enum") Then
                        'L'objet est un objet de la SDK : on le traite récursivement...
                        If objPropInfo.Name <> "Browser" AndAlso Not exclusions.Contains(objPropInfo.Name) Then
                            If ofileLog IsNot Nothing Then
                                ofileLog.WriteLine("Copie du SousObjet " & objPropInfo.Name & " de l'objet " & pTypeObjSBO)
                            End If
                            ' Browser and excluded names are skipped. A nested call catches its
                            ' own errors and sets LastErrorNum, so this loop keeps going after a
                            ' nested failure; only an error while fetching the sub-objects is
                            ' caught and logged here.
                            Try
                                ' Both sub-objects come from the same property, so the recursive
                                ' call receives two objects of the same SDK type.
                                Dim osource As Object = objPropInfo.GetValue(pObjectSource, Nothing)
                                Dim odest As Object = objPropInfo.GetValue(pObjectDest, Nothing)
                                UpdateSboObjectFromAnother(osource, _
                                                            odest, _
                                                            objPropInfo.PropertyType.ToString.Substring(("SAPbobsCOM.").Length), _
                                                            exclusions, _
                                                            ofileLog, _
                                                            pConcordanceSrc:=pConcordanceSrc, _
                                                            pConcordanceDst:=pConcordanceDst)
                            Catch exSousObj As Exception
                                If ofileLog IsNot Nothing Then
                                    ofileLog.WriteLine("Copie du SousObjet " & objPropInfo.Name & " de l'objet " & pTypeObjSBO & " : L'objet est inaccessible.")
                                End If
                            End Try
                        End If
                    ElseIf objPropInfo.CanWrite AndAlso Not exclusions.Contains(objPropInfo.Name) Then
                        'la recopie de la propriété peut avoir lieu
                        Try
                            If ofileLog IsNot Nothing Then
                                ofileLog.WriteLine("Copie du membre " & objPropInfo.Name & " de l'objet " & pTypeObjSBO)
                            End If
                            ' Values are translated only when both tables have an entry for this
                            ' property name; otherwise the source value is copied as it is.
                            If pConcordanceSrc(objPropInfo.Name) Is Nothing OrElse pConcordanceDst(objPropInfo.Name) Is Nothing Then
                                ' The late-bound comparison skips the write when the values are
                                ' already equal, so unchanged fields are not set again.
                                If objPropInfo.GetValue(pObjectDest, Nothing) <> objPropInfo.GetValue(pObjectSource, Nothing) Then
                                    objPropInfo.SetValue(pObjectDest, objPropInfo.GetValue(pObjectSource, Nothing), Nothing)
                                End If
                            Else
                                ' Example: a source value "3" with the source table mapping "3" to
                                ' "Retail" and the destination table mapping "Retail" to "7"
                                ' writes 7, parsed to an Integer when the property is Int32.
                                Dim pHashSource As Hashtable = pConcordanceSrc(objPropInfo.Name)
                                Dim pHashDest As Hashtable = pConcordanceDst(objPropInfo.Name)

                                ' An empty source value leaves an Int32 property as it is and sets
                                ' any other type to an empty string.
                                If objPropInfo.GetValue(pObjectSource, Nothing).ToString <> "" Then
                                    valCode = objPropInfo.GetValue(pObjectSource, Nothing).ToString
                                    valRestitue = pHashSource(valCode)
                                    ' A code missing from the source table has no label, so no value.
                                    StockValue = If(valRestitue Is Nothing, Nothing, pHashDest(valRestitue))
                                    ' A missing translation raises the "Index" marker, which the
                                    ' catch below turns into a detailed message.
                                    If StockValue Is Nothing Then
                                        Throw New Exception("Index")
                                    End If
                                    If objPropInfo.GetValue(pObjectDest, Nothing) <> StockValue Then
                                        ' The destination table may hold strings, so an Int32
                                        ' property is given a parsed Integer.
                                        Select Case objPropInfo.PropertyType.Name.ToUpper
                                            Case "INT32"
                                                objPropInfo.SetValue(pObjectDest, Integer.Parse(CStr(StockValue)), Nothing)
                                            Case Else
                                                objPropInfo.SetValue(pObjectDest, StockValue, Nothing)
                                        End Select
                                    End If
                                Else
                                    Select Case objPropInfo.PropertyType.Name.ToUpper
                                        Case "INT32"
                                        Case Else
                                            objPropInfo.SetValue(pObjectDest, "", Nothing)
                                    End Select
                                End If
                            End If
                        Catch exIndex As Exception
                            ' Any other error on a single property is swallowed, so one failing
                            ' member does not stop the rest; the rethrown "Index" error reaches
                            ' the outer handler and ends the copy of this object.
                            If exIndex.Message = "Index" Then
                                Throw New Exception("La valeur n'existe pas (" & objPropInfo.Name & ") (IdxSrc=" & valCode & ", LibSrc=" & valRestitue & ") " & exIndex.StackTrace)
                            End If
                        End Try
                    End If
                Next
            Else
                'l'objet est un objet indexé
                For idx As Integer = 1 To IType.GetProperty("Count").GetValue(pObjectSource, Nothing)
                    ' Count is read from the source once, when the loop starts, and idx is 1-based
                    ' while SDK positions are 0-based, hence idx - 1; type names ending in Fields
                    ' are treated as field collections.
                    If pTypeObjSBO.EndsWith("Fields") Then
                        'on commence avec oUserFields contient WmsLogs

                        'Recuperation des champs UF (WmsLogs en UI pour UTL en DI) _
                        'l'écran graphique utilisé dans Business One manipule "directement" _
                        'le conteneur Wmslogs 
                        oCOMObject = New Object(0) {}
                        oCOMObject(0) = idx - 1
                        Dim oUfSource As SAPbobsCOM.Field = Nothing
                        Dim oUfDest As SAPbobsCOM.Field = Nothing

                        ' The source field is taken by position, but the destination field is
                        ' looked up by the source field's name, so collections in a different
                        ' order still match.
                        oUfSource = CType(IType.GetMethod("Item").Invoke(pObjectSource, oCOMObject), SAPbobsCOM.Field)

                        'Appel de la méthode Item sur l'objet pObjectDest
                        oCOMObject = New Object(0) {}
                        oCOMObject(0) = oUfSource.Name
                        If ofileLog IsNot Nothing Then
                            ofileLog.WriteLine("Copie du UserFields " & oUfSource.Name)
                        End If
                        ' A name that is missing from the destination throws, and that field is
                        ' skipped; excluded names are checked here by field name, and this path
                        ' never sets isMod.
                        Try
                            oUfDest = CType(IType.GetMethod("Item").Invoke(pObjectDest, oCOMObject), SAPbobsCOM.Field)
                            If oUfDest.Value <> oUfSource.Value AndAlso _
                                Not exclusions.Contains(oUfSource.Name) Then
                                oUfDest.Value = oUfSource.Value
                            End If
                        Catch ex As Exception
                            'le champ n'existe pas dans la destination... on l'ignore....
                        End Try
                        ' Both Field wrappers are released on every pass, whether or not the copy
                        ' succeeded.
                        If Not oUfSource Is Nothing Then
                            SBOTools.ReleaseComObject(oUfSource)
                        End If
                        If Not oUfDest Is Nothing Then
                            SBOTools.ReleaseComObject(oUfDest)
                        End If
                    Else
                        If isMod And ModifOnlyOne Then
                            Exit Sub
                        End If
                        If ofileLog IsNot Nothing Then
                            ofileLog.WriteLine("Copie du SousObjet indéxé " & pTypeObjSBO & " (" & idx.ToString & ")")
                        End If
                        oCOMObject = New Object(0) {}
                        oCOMObject(0) = idx - 1
                        ' The source is moved to line idx - 1, and the property reads below use
                        ' that current line.
                        IType.GetMethod("SetCurrentLine").Invoke(pObjectSource, oCOMObject)

                        ' For item prices with PriceList translation tables, the destination line
                        ' is chosen by matching price list rather than by position, so an existing
                        ' line is updated instead of a new one being added.
                        If pTypeObjSBO.EndsWith("Items_Prices") AndAlso pConcordanceSrc("PriceList") IsNot Nothing AndAlso pConcordanceDst("PriceList") IsNot Nothing Then
                            'Si on a précisé une correspondance pour la liste de prix, on se sert de cette dernière pour déterminer l'index de la ligne de destination qui nous intéresse.
                            'Dans la majorité des cas, il ne faudra donc pas ajouter une ligne mais en modifier une existante
                            Dim pHashSource As Hashtable = pConcordanceSrc("PriceList")
                            Dim pHashDest As Hashtable = pConcordanceDst("PriceList")

                            ' The source price list goes to a label and then to a destination list
                            ' number; a list with no label leaves valRestitue as Nothing, and the
                            ' ToString call throws into the outer handler.
                            valRestitue = pHashSource(IType.GetProperty("PriceList").GetValue(pObjectSource, Nothing).ToString)
                            Dim valDest As Integer = pHashDest(valRestitue.ToString)

                            Dim idxDest As Object = New Object(0) {}

                            ' The scan stops on the first destination line whose PriceList
                            ' matches, leaving the destination on that line; if the last line does
                            ' not match, the source line is skipped through NextLine and no line
                            ' is added.
                            For idx2 As Integer = 1 To IType.GetProperty("Count").GetValue(pObjectDest, Nothing)
                                idxDest(0) = idx2 - 1
                                IType.GetMethod("SetCurrentLine").Invoke(pObjectDest, idxDest)
                                If valDest = IType.GetProperty("PriceList").GetValue(pObjectDest, Nothing) Then
                                    Exit For
                                ElseIf idx2 = IType.GetProperty("Count").GetValue(pObjectDest, Nothing) Then
                                    GoTo NextLine
                                End If
                            Next

                        ElseIf IType.GetProperty("Count").GetValue(pObjectDest, Nothing) >= idx Then
                            'la line existe dans la destination on se place dessus
                            'Appel de la méthode SetCurrentLine sur l'objet pObjectDest
                            IType.GetMethod("SetCurrentLine").Invoke(pObjectDest, oCOMObject)

                        Else
                            IType.GetMethod("Add").Invoke(pObjectDest, Nothing)
                            isMod = True

                        End If
                        ' Each property of the positioned lines follows the same rules as a plain
                        ' object, except that there is no special case for Properties or Browser,
                        ' and each change sets isMod.
                        For Each objPropInfo As PropertyInfo In IType.GetProperties


                            'à présenet chaque objet indexé
                            If objPropInfo.PropertyType.ToString.StartsWith("SAPbobsCOM") AndAlso _
                               Not objPropInfo.PropertyType.ToString.StartsWith("SAPbobsCOM.Bo") AndAlso _
                                Not objPropInfo.PropertyType.ToString.EndsWith("Enum") Then
                                If ofileLog IsNot Nothing Then
                                    ofileLog.WriteLine("Copie du SousObjet indéxé " & pTypeObjSBO & " (" & idx.ToString & ") : Copie du Sous Objet " & objPropInfo.Name)
                                End If
                                ' A sub-object inside a line, such as a nested collection, is
                                ' copied by a recursive call that gets the same exclusions and
                                ' tables but not ModifOnlyOne.
                                If Not exclusions.Contains(objPropInfo.Name) Then
                                    'on rentre dans un SousObjet lui aussi indexé
                                    'p.ex. IppObj.Items_Prices.Item(idx)
                                    ' Pour ce, on va extraire le SousObjet de l'objet Parent source et dest
                                    Try
                                        Dim osource As Object = objPropInfo.GetValue(pObjectSource, Nothing)
                                        Dim odest As Object = objPropInfo.GetValue(pObjectDest, Nothing)
                                        UpdateSboObjectFromAnother(osource, _
                                                                  odest, _
                                                                  objPropInfo.PropertyType.ToString.Substring(("SAPbobsCOM.").Length), _
                                                                  exclusions, _
                                                                  ofileLog, _
                                                                 pConcordanceSrc:=pConcordanceSrc, _
                                                                 pConcordanceDst:=pConcordanceDst)
                                    Catch exSousObj As Exception
                                        If ofileLog IsNot Nothing Then
                                            ofileLog.WriteLine("Copie du SousObjet indéxé " & pTypeObjSBO & " (" & idx.ToString & ") : Copie du Sous Objet " & objPropInfo.Name & "  : L'objet est inaccessible.")
                                        End If
                                    End Try
                                End If
                            ElseIf objPropInfo.CanWrite AndAlso Not exclusions.Contains(objPropInfo.Name) Then
                                'la recopie de la propriété peut avoir lieu
                                Try
                                    If ofileLog IsNot Nothing Then
                                        ofileLog.WriteLine("Copie du SousObjet indéxé " & pTypeObjSBO & " (" & idx.ToString & ") : membre " & objPropInfo.Name)
                                    End If

                                    ' The choice between direct copy and translation follows the
                                    ' same rule as in the plain-object branch.
                                    If pConcordanceSrc(objPropInfo.Name) Is Nothing OrElse pConcordanceDst(objPropInfo.Name) Is Nothing Then
                                        If objPropInfo.GetValue(pObjectDest, Nothing) <> objPropInfo.GetValue(pObjectSource, Nothing) Then
                                            objPropInfo.SetValue(pObjectDest, objPropInfo.GetValue(pObjectSource, Nothing), Nothing)
                                            isMod = True
                                        End If
                                    Else
                                        Dim pHashSource As Hashtable = pConcordanceSrc(objPropInfo.Name)
                                        Dim pHashDest As Hashtable = pConcordanceDst(objPropInfo.Name)

                                        If objPropInfo.GetValue(pObjectSource, Nothing).ToString <> "" Then
                                            valRestitue = pHashSource(objPropInfo.GetValue(pObjectSource, Nothing).ToString)
                                            ' A code missing from the source table has no label,
                                            ' so it gives no destination value and raises the
                                            ' marker below.
                                            StockValue = If(valRestitue Is Nothing, Nothing, pHashDest(valRestitue))
                                            If StockValue Is Nothing Then
                                                Throw New Exception("Index")
                                            End If
                                            If objPropInfo.GetValue(pObjectDest, Nothing) <> StockValue Then
                                                Select Case objPropInfo.PropertyType.Name.ToUpper
                                                    Case "INT32"
                                                        objPropInfo.SetValue(pObjectDest, Integer.Parse(CStr(StockValue)), Nothing)
                                                    Case Else
                                                        objPropInfo.SetValue(pObjectDest, StockValue, Nothing)
                                                End Select
                                                isMod = True
                                            End If
                                        Else
                                            Select Case objPropInfo.PropertyType.Name.ToUpper
                                                Case "INT32"
                                                Case Else
                                                    objPropInfo.SetValue(pObjectDest, "", Nothing)
                                            End Select
                                            ' An empty source value sets isMod even when an Int32
                                            ' property was left unchanged.
                                            isMod = True
                                        End If

                                    End If
                                Catch exIndex As Exception
                                    ' The message raised for an untranslatable value here names
                                    ' only the property, not the code or label.
                                    If exIndex.Message = "Index" Then
                                        Throw New Exception("La valeur n'existe pas (" & objPropInfo.Name & ")")
                                    End If
                                End Try
                            End If
                        Next
                    End If
' A source line with no matching destination price list jumps here and moves on to the next source
' line.
NextLine:
                Next
            End If


            ' Reached only on a normal finish; an early ModifOnlyOne exit or an exception skips
            ' this log line.
            If ofileLog IsNot Nothing Then
                ofileLog.WriteLine("Fin de la copie de l'objet de type " & pTypeObjSBO)
            End If
        Catch ex As Exception
            ' Every failure that escapes the property-level catches ends here, including the
            ' rethrown translation errors; this method sets LastErrorNum only on failure, so a
            ' successful run leaves whatever value it held.
            LastErrorNum = -1
            LastErrorString = "Une exception s'est produite lors de la copie de l'objet " & pTypeObjSBO & " : " & ex.Message
            LastErrorSource = ex.StackTrace
            If ofileLog IsNot Nothing Then
                ofileLog.WriteLine("Une exception s'est produite lors de la copie de l'objet " & pTypeObjSBO & " : " & ex.Message & ex.StackTrace)
            End If
        End Try
    End Sub

End Class

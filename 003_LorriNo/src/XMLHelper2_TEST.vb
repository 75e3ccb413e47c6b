' Keeps a DI API business document as an XmlDocument shaped BOM/BO, with a header row under
' Documents and containers for lines, special lines, expenses, tax and address extensions, batch
' and serial numbers, so values can be set as text before the whole XML is sent. clsDocument owns
' the tree, and the row collections derive from clsObjectWithRows, each walking the row elements
' of its own container through a current-row pointer. Each SetProp tags its element with
' OPT1_VALUE_RELEVANT="TRUE"; the tag is stripped before sending, and CorrigeDoc reads it to tell
' caller-set values from loaded ones. Every load must end in InitObjetsFromXML, which rebuilds all
' wrappers on the new tree.
Imports System.Xml
Imports System.Xml.XPath
Imports System.Reflection
Imports System.Exception
Imports IXVINOR_ClassLib.Objets
Imports LorriNo.SBOTools
Imports System.Runtime.InteropServices
Imports SAPbobsCOM

''' <summary>
''' Only nests the types below and declares no members of its own, so each type is reached as
''' XMLHelper2_TEST.clsDocument, XMLHelper2_TEST.clsFields and so on.
''' </summary>
Public Class XMLHelper2_TEST

#Region "Classes abstraites"
    ''' <summary>
    ''' Base for objects whose values live as named XML elements; subclasses choose the element that
    ''' holds them, either the header row or the current row of a container. The typed Set and Get
    ''' helpers below convert to and from text and all pass through the subclass's SetProp and
    ''' GetProp, so in the shown subclasses a typed write also marks the element as relevant.
    ''' </summary>
    Public MustInherit Class clsObjectWithProps

        ''' <summary>
        ''' pTranslateEnum asks the subclass to turn a database value into an enum member name, and
        ''' pReformatDate asks it to rewrite date text; the shown subclasses apply both only to
        ''' values that are not blank.
        ''' </summary>
        Public MustOverride Sub SetProp(pProperty As String, pVal As String, Optional pTranslateEnum As Boolean = True, Optional pReformatDate As Boolean = True)
        ''' <summary>
        ''' Tells whether the stored value was written through SetProp rather than loaded;
        ''' CorrigeDoc relies on this to pick caller-set values.
        ''' </summary>
        Public MustOverride Function PropValueIsRelevant(pProperty As String) As Boolean
        Public MustOverride Function GetProp(pProperty As String, Optional pTranslateEnum As Boolean = True) As String
        Public MustOverride Function PropExists(pProperty As String) As Boolean
        Public MustOverride Sub RemoveProp(pProperty As String)

        ''' <summary>
        ''' Removes each name in turn. Every item must be a String because the loop variable is
        ''' typed String, and names that are absent are skipped by the subclasses' RemoveProp.
        ''' </summary>
        Public Overridable Sub RemoveProps(pProperties As ArrayList)
            For Each lProp As String In pProperties
                RemoveProp(lProp)
            Next
        End Sub

        ' ------------------------------------------------------------------------------------------------------------------------------
        'YES/NO
        '   VERSIONS AVEC Boolean SUPPRIMÉES, POUR ASSURER LA CORRECTE INITIALISATION DES CHAMPS YES/NO
        Public Overridable Sub SetPropYESNO(pProperty As String, pVal As BoYesNoEnum)
            ' Anything other than tYES is written as tNO. Translation is off because the member
            ' name itself is the stored text.
            If pVal = BoYesNoEnum.tYES Then
                SetProp(pProperty, "tYES", False)
            Else
                SetProp(pProperty, "tNO", False)
            End If
        End Sub
        Public Function GetPropYESNO(pProperty As String) As BoYesNoEnum
            ' Only the exact text tYES gives tYES; every other text gives tNO.
            If GetProp(pProperty, True) = "tYES" Then
                Return BoYesNoEnum.tYES
            Else
                Return BoYesNoEnum.tNO
            End If
        End Function

        ' ------------------------------------------------------------------------------------------------------------------------------
        'INTEGER
        Public Overridable Sub SetPropINTEGER(pProperty As String, pVal As Integer)
            ' Str adds a leading space to non-negative numbers and Trim removes it: Str(42) gives
            ' " 42", which is stored as "42".
            SetProp(pProperty, Str(pVal).Trim)
        End Sub
        Public Function GetPropINTEGER(pProperty As String) As Integer
            ' The text goes through xVal and the result is narrowed to Integer on return.
            Return xVal(GetProp(pProperty, True))
        End Function
        ' ------------------------------------------------------------------------------------------------------------------------------
        'DOUBLE
        Public Overridable Sub SetPropDOUBLE(pProperty As String, pVal As Double)
            ' Not trimmed: Str(2.5) gives " 2.5", and that leading space is stored. Str always
            ' writes a period as the decimal separator, whatever the culture.
            SetProp(pProperty, Str(pVal))
        End Sub
        Public Function GetPropDOUBLE(pProperty As String) As Double
            Return xVal(GetProp(pProperty, True))
        End Function
        ' ------------------------------------------------------------------------------------------------------------------------------
        'DATE
        Public Overridable Sub SetPropDATE(pProperty As String, pVal As Date)
            ' Date2Str has already produced the final text, so reformatting is switched off;
            ' otherwise SetProp would parse the text again with CDate.
            SetProp(pProperty, Date2Str(pVal), pReformatDate:=False)
        End Sub
        Public Function GetPropDATE(pProperty As String) As Date
            Return DStr2Date(GetProp(pProperty, True))
        End Function
        ' ------------------------------------------------------------------------------------------------------------------------------

    End Class
#End Region

#Region "Classe Document"
    ''' <summary>
    ''' Owns the XmlDocument shared by all its wrappers, and the DI API object fetched by GetByKey,
    ''' which Dispose releases. Header values live under /BOM/BO/Documents/row. Each wrapper created
    ''' by InitSousObjets holds this instance as Doc and works on the same tree.
    ''' </summary>
    Public Class clsDocument
        Inherits clsObjectWithProps
        Implements IDisposable

        ' --------------------------------------------------------------------------------------------------------------
        'CONSTRUCTOR / DISPOSE
        Public Sub New(ByVal pDocType As BoObjectTypes)
            ' Builds a skeleton with the numeric object code in AdmInfo/Object, an empty header
            ' row and an empty Document_Lines container. LoadFromXMLString then runs
            ' InitObjetsFromXML, so every wrapper exists before the constructor ends.
            MyBase.New()
            LoadFromXMLString("<BOM><BO><AdmInfo><Object>" & CInt(pDocType).ToString & "</Object><Version>2</Version></AdmInfo><Documents><row></row></Documents><Document_Lines></Document_Lines></BO></BOM>")
            ' Travail sur les correspondances TaxExtension <=> AddressExtension
            Dim strCorresp() As String
            ' This runs after LoadFromXMLString has built the tax and address extensions. Those
            ' keep references to these same Hashtable objects, so the pairs added here still reach
            ' them. Each item such as "StreetS=ShipToStreet" is split on "=" and trimmed. That
            ' gives StreetS mapped to ShipToStreet in htCorrespTaxAdr, and ShipToStreet mapped to
            ' StreetS in htCorrespAdrTax.
            For Each lstrCorrespTaxAdr As String In _strCorrespTaxAdr.Split(",")
                strCorresp = lstrCorrespTaxAdr.Split("=")
                ' With these ContainsKey guards a repeated name keeps its first pair instead of
                ' making Hashtable.Add throw.
                If Not htCorrespTaxAdr.ContainsKey(strCorresp(0).Trim) Then htCorrespTaxAdr.Add(strCorresp(0).Trim, strCorresp(1).Trim)
                If Not htCorrespAdrTax.ContainsKey(strCorresp(1).Trim) Then htCorrespAdrTax.Add(strCorresp(1).Trim, strCorresp(0).Trim)
            Next
        End Sub

        ''' <summary>
        ''' Normal_En1_Passe sends the XML once. The second mode first sends a copy from which Clean
        ''' has removed the empty leaf elements, then sends the full XML again to the same document.
        ''' </summary>
        Public Enum enXmlSaveMode
            Normal_En1_Passe
            En2_Passe_CorrectionBugSAP_NULL_VIDE
        End Enum
        Public Property SaveMode As enXmlSaveMode = enXmlSaveMode.Normal_En1_Passe
        ''' <summary>
        ''' Shared with every wrapper through Doc.XMLDoc. Replacing its content requires
        ''' InitObjetsFromXML, since the wrappers cache nodes of the old content.
        ''' </summary>
        Protected Friend XMLDoc As New XmlDocument
        ''' <summary>
        ''' Marker attribute set by every SetProp. clsObjectWithRows writes the same name as a
        ''' literal. ToString, Add and Update remove the exact text OPT1_VALUE_RELEVANT="TRUE" from
        ''' the serialised XML, so this name and the value TRUE must stay in step with those
        ''' literals.
        ''' </summary>
        Protected Friend Const RelevantAttributeName As String = "OPT1_VALUE_RELEVANT"

        ' --------------------------------------------------------------------------------------------------------------

        ' --------------------------------------------------------------------------------------------------------------
        'DOCNODES
        Public _DocNodes As XmlNode = Nothing

        ' --------------------------------------------------------------------------------------------------------------
        'USERFIELDS

        Public Property UserFields As clsUserFields
        ' --------------------------------------------------------------------------------------------------------------
        'LINES

        Public Property Lines As clsDocumentLines
        ' --------------------------------------------------------------------------------------------------------------
        'SPECIALLINES

        Public Property SpecialLines As clsDocumentSpecialLines
        ' --------------------------------------------------------------------------------------------------------------
        'EXPENSES

        Public Property Expenses As clsAdditionalExpenses
        ' --------------------------------------------------------------------------------------------------------------
        'TAXEXTENSION

        Public Property TaxExtension As clsTaxExtension
        ' --------------------------------------------------------------------------------------------------------------
        'ADDRESS_EXTENSION

        Public Property AddressExtension As clsAddressExtension
        ' --------------------------------------------------------------------------------------------------------------

        ' --------------------------------------------------------------------------------------------------------------
        'LINES_BATCHNUMBERS et LINES_SERIALNUMBERS
        Friend Lines_BatchNumbers As clsGlobalBatchNumbers
        ''' <summary>
        ''' Created by InitSousObjets before Lines, whose constructor copies these references. Each
        ''' line's batch and serial views then write into these shared collections.
        ''' </summary>
        Friend Lines_SerialNumbers As clsGlobalSerialNumbers
        ' --------------------------------------------------------------------------------------------------------------

        ' --------------------------------------------------------------------------------------------------------------
        'INITIALISATION DES OBJETS

        Private oDoc As Documents = Nothing
        ''' <summary>
        ''' Interface that the header SetProp and GetProp reflect on to find a property's type. Any
        ''' name that reaches those reflection branches must be a property of IDocuments.
        ''' </summary>
        Private IDoc As Type = GetType(IDocuments)

        ''' <summary>
        ''' Must follow every change of XMLDoc's content. It repoints _DocNodes at the header row
        ''' and builds new wrappers, dropping the old ones together with their current-row state.
        ''' </summary>
        Sub InitObjetsFromXML()
            _DocNodes = XMLDoc.SelectSingleNode("/BOM/BO/Documents/row")
            InitSousObjets()

            '# Problème :
            'Sur le XML d'une 300, on dirait que l'élément "Document_Lines" n'apparait pas tant qu'on n'a pas lu une ligne.
            'Donc, si la première action est de rajouter une ligne, l'élément Document_Lines n'est pas créé, et plus tard
            '   quand un tempplate est chargé, l'insertion des lignes bidons échoue
            'Ducoup, forçage de ces éléments XML vides
            'ET on ne peut donc pas utiliser un élément d'un objet pour remplir un XML plus tard, il faut remplir le XML dès à présent, avant de créer le doc dans SAP,
            'donc impossible de récupérer un UDO pour récupérer ses CardCode, etc etc
        End Sub
        ''' <summary>
        ''' Each container element is appended under /BOM/BO when missing, before its wrapper is
        ''' built, because clsObjectWithRows looks up its container only once, in its constructor.
        ''' UserFields, by contrast, writes straight into the header row.
        ''' </summary>
        Private Sub InitSousObjets()
            UserFields = New clsUserFields(Me)

            If XMLDoc.SelectSingleNode("/BOM/BO/DocumentsAdditionalExpenses") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "DocumentsAdditionalExpenses", ""))
            Expenses = New clsAdditionalExpenses(Me)

            ' Only the container is ensured here; its wrapper is created in the clsDocumentLines
            ' constructor.
            If XMLDoc.SelectSingleNode("/BOM/BO/Document_LinesAdditionalExpenses") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "Document_LinesAdditionalExpenses", ""))

            If XMLDoc.SelectSingleNode("/BOM/BO/Document_SpecialLines") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "Document_SpecialLines", ""))
            SpecialLines = New clsDocumentSpecialLines(Me)

            ' Both containers are needed before clsTaxExtension is built, because its constructor
            ' also builds the address extension.
            If XMLDoc.SelectSingleNode("/BOM/BO/TaxExtension") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "TaxExtension", ""))
            If XMLDoc.SelectSingleNode("/BOM/BO/AddressExtension") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "AddressExtension", ""))
            TaxExtension = New clsTaxExtension(Me)

            ' Batch and serial containers must exist before their global collections, which Lines
            ' copies in its constructor.
            If XMLDoc.SelectSingleNode("/BOM/BO/BatchNumbers") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "BatchNumbers", ""))
            Lines_BatchNumbers = New clsGlobalBatchNumbers(Me)

            If XMLDoc.SelectSingleNode("/BOM/BO/SerialNumbers") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "SerialNumbers", ""))
            Lines_SerialNumbers = New clsGlobalSerialNumbers(Me)

            ' Last, because its constructor also takes Lines_BatchNumbers and Lines_SerialNumbers.
            Lines = New clsDocumentLines(Me)
        End Sub

        ''' <summary>
        ''' Releases only oDoc, the object set by GetByKey. A second call does nothing because oDoc
        ''' is cleared.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If oDoc IsNot Nothing Then
                SBOTools.ReleaseComObject(oDoc)
                oDoc = Nothing
            End If
        End Sub
        ' --------------------------------------------------------------------------------------------------------------

        ' --------------------------------------------------------------------------------------------------------------
        'PROPRIETES DE HEADER
        Public Overrides Sub SetProp(pProperty As String, pVal As String, Optional pTranslateEnum As Boolean = True, Optional pReformatDate As Boolean = True)
            ' Blank or whitespace-only values are stored as given. Other values are converted
            ' first: a U_ field with pReformatDate gets its database type looked up once, and a
            ' date one is rewritten by Date2Str. Otherwise enum properties become member names and
            ' DateTime properties go through Date2Str. The element is then created or overwritten,
            ' and left with the relevant marker as its only attribute.
            Dim lpVal As String
            ' Indexing an XmlNode by name gives its first child element of that name, or Nothing.
            Dim lPropNode As XmlNode = _DocNodes(pProperty)
            Dim lPropType As Type
            ' Static locals here live per clsDocument instance. The field-type cache and the
            ' recordset are built on first need and reused by later calls, and the SBObob bridge
            ' is created on the first call.
            Static rstFields As Recordset = Nothing
            Static oSBObob As SBObob = SBOcomp.GetBusinessObject(BoObjectTypes.BoBridge)
            Static htTypeChamp As Hashtable = Nothing

            lpVal = pVal
            ' A value that is blank after Trim skips every conversion and is stored untrimmed, for
            ' example "  " stays as two spaces.
            Select Case lpVal.Trim
                Case ""
                Case Else

                    ' With pReformatDate False, U_ names fall through to the reflection branch
                    ' below.
                    If pReformatDate AndAlso pProperty.StartsWith("U_") Then
                        ' - Variable contenant la correspondance "Champ"=>"Type", exemple : "U_DateFacture"=>"BoFieldTypes.db_Date"
                        If htTypeChamp Is Nothing Then htTypeChamp = New Hashtable
                        ' The type is cached per field name, for example U_X to db_Date, and the
                        ' zero-row query below runs at most once per instance.
                        If Not htTypeChamp.ContainsKey(pProperty) Then
                            If rstFields Is Nothing Then
                                rstFields = SBOcomp.GetBusinessObject(BoObjectTypes.BoRecordset)
                                ' WHERE 1=2 returns no rows but still exposes the column list with
                                ' its field types.
                                rstFields.DoQuery("SELECT * FROM OQUT WHERE 1=2")
                            End If
                            htTypeChamp.Add(pProperty, rstFields.Fields.Item(pProperty).Type)
                        End If
                        ' - Pour tout ce qui est UDF de type Date
                        If pReformatDate AndAlso CType(htTypeChamp(pProperty), BoFieldTypes) = BoFieldTypes.db_Date Then
                            ' CDate needs text it can parse. Either of the two empty-date values
                            ' compared here becomes an empty string; any other date is rewritten
                            ' through Date2Str.
                            If CDate(lpVal) = #12/30/1899# OrElse CDate(lpVal) = #12:00:00 AM# Then
                                lpVal = ""
                            Else
                                lpVal = Date2Str(CDate(lpVal))
                            End If
                        End If
                    Else

                        ' 14/08/2012 - Contrôle et traduction des valeurs de type EnumValue
                        'Exemple d'erreur qui ne devrait jamais apparaître : Unable to set the value: "botFactoringInve" (EnumValues not hanadled)
                        If pTranslateEnum AndAlso IDoc.GetProperty(pProperty).PropertyType.Name.EndsWith("Enum") Then
                            ' The interop enum type is looked up by name in the Interop.SAPbobsCOM
                            ' assembly, ignoring case. The lookup returns Nothing rather than
                            ' throwing when the type is absent.
                            lPropType = System.Type.GetType("SAPbobsCOM." & IDoc.GetProperty(pProperty).PropertyType.Name & ",Interop.SAPbobsCOM", False, True)
                            Try
                                ' ConvertValidValueToEnumValue maps the database value to the enum
                                ' number, and Enum.GetName turns that number into the member name
                                ' that goes into the XML.
                                lpVal = [Enum].GetName(lPropType, oSBObob.ConvertValidValueToEnumValue(IDoc.GetProperty(pProperty).PropertyType.Name, lpVal))
                            Catch ex As System.Exception
                                AddLog("XMLHelper.clsDocument.SetProp(" & pProperty & "," & pVal & ") : ConvertValidValueToEnumValue a échoué, on considère que c'est une EnumValue qui a été transmise ; pour de meilleurs performance, systématiquement envoyer la valeur présente en base et non la valeur de la EnumValue. (" & ex.Message & ")", BIS.MES_ERROR)
                                ' In this fallback the text is taken as the enum's number, so "1"
                                ' becomes the member whose value is 1. Non-numeric text makes CInt
                                ' throw, and SetProp then leaves the element untouched.
                                lpVal = [Enum].GetName(lPropType, CInt(lpVal))
                            End Try

                        ElseIf pReformatDate AndAlso IDoc.GetProperty(pProperty).PropertyType.Name = "DateTime" Then
                            Dim lsVal As String = lpVal
                            ' Text that IsDate rejects is tried once more enclosed in # signs
                            ' before giving up.
                            If Not IsDate(lsVal) Then lsVal = "#" & lsVal & "#"

                            If IsDate(lsVal) Then
                                If CDate(lsVal) = #12/30/1899# OrElse CDate(lsVal) = #12:00:00 AM# Then
                                    lpVal = ""
                                Else
                                    lpVal = Date2Str(CDate(lsVal))
                                End If
                            Else
                                ' Text that fails both checks is stored as an empty string.
                                lpVal = "" ' Devrait jamais arriver, mais ça ne tue pas
                            End If
                        End If
                    End If
            End Select

            ' A new element is appended at the end of the header row, so new properties appear in
            ' the order they were first written.
            If lPropNode Is Nothing Then
                lPropNode = XMLDoc.CreateNode(XmlNodeType.Element, pProperty, "")
                lPropNode.InnerText = lpVal
                _DocNodes.AppendChild(lPropNode)
            Else
                lPropNode.InnerText = lpVal
            End If

            ' RemoveAll also drops any attribute that came with loaded XML, leaving the marker as
            ' the only one.
            lPropNode.Attributes.RemoveAll()
            lPropNode.Attributes.Append(XMLDoc.CreateAttribute(RelevantAttributeName))
            lPropNode.Attributes(RelevantAttributeName).Value = "TRUE"
        End Sub
        ''' <summary>
        ''' True only when the element exists and carries the marker with the value TRUE. Values
        ''' loaded by GetByKey or the LoadFromXML methods stay unmarked until written through
        ''' SetProp.
        ''' </summary>
        Public Overrides Function PropValueIsRelevant(pProperty As String) As Boolean
            Dim lPropNode As XmlNode = _DocNodes(pProperty)
            If lPropNode Is Nothing Then Return False
            If lPropNode.Attributes(RelevantAttributeName) Is Nothing OrElse lPropNode.Attributes(RelevantAttributeName).Value <> "TRUE" Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' U_ names skip translation; other names are reflected on IDocuments. When the property's
        ''' type name ends in Enum, the stored text is parsed as a member name, so an absent or
        ''' empty value there makes Enum.Parse throw.
        ''' </summary>
        Public Overrides Function GetProp(pProperty As String, Optional pTranslateEnum As Boolean = True) As String
            Dim lPropNode As XmlNode = _DocNodes(pProperty)
            Dim lGetProp As String
            ' HtmlDecode runs on top of the normal XML unescaping. Text that itself contains an
            ' entity changes on read: a stored "a &amp; b" comes back as "a & b".
            If lPropNode Is Nothing Then
                lGetProp = ""
            Else
                ' - Décodage automatique de la valeur lue, pour ne pas retourner codé. On encode toujours depuis cette classe, on peut faire le contraire sans perte de temps
                lGetProp = System.Web.HttpUtility.HtmlDecode( _
                                                            lPropNode.InnerText _
                                                            )
            End If
            ' - Contrôle et traduction des valeurs de type EnumValue
            If pTranslateEnum AndAlso Not pProperty.StartsWith("U_") AndAlso IDoc.GetProperty(pProperty).PropertyType.Name.EndsWith("Enum") Then
                ' The enum type is looked up by name, as in SetProp.
                Dim lPropType As Type = System.Type.GetType("SAPbobsCOM." & IDoc.GetProperty(pProperty).PropertyType.Name & ",Interop.SAPbobsCOM", False, True)
                lGetProp = [Enum].Parse(lPropType, lGetProp)
            End If
            Return lGetProp
        End Function
        ''' <summary>
        ''' Checks presence only: an element counts even when it is empty or unmarked.
        ''' </summary>
        Public Overrides Function PropExists(pProperty As String) As Boolean
            If _DocNodes(pProperty) Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function
        Public Overrides Sub RemoveProp(pProperty As String)
            ' Does nothing when the element is absent.
            If PropExists(pProperty) Then _DocNodes.RemoveChild(_DocNodes(pProperty))
        End Sub
        ''' <summary>
        ''' Deletes the header's U_ elements except those whose exact, case-sensitive name is in the
        ''' list; with no list, every U_ element goes.
        ''' </summary>
        Public Sub RemoveUserFields(Optional pSaufSiPresentDansCetteListe() As String = Nothing)
            Dim lNode As XmlNode
            For Each lNode In _DocNodes.SelectNodes("node()[starts-with(name(),'U_')]")
                If pSaufSiPresentDansCetteListe Is Nothing OrElse Array.IndexOf(pSaufSiPresentDansCetteListe, lNode.Name) < 0 Then
                    RemoveProp(lNode.Name)
                End If
            Next
        End Sub
        ''' <summary>
        ''' The marker attributes are cut from the text, not from the tree, so XMLDoc keeps them.
        ''' This text is what GetAsXML returns, what Add's retry sends, and what the second pass of
        ''' Add and Update sends.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return StrCleanInnerXML(XMLDoc.InnerXml.Replace("OPT1_VALUE_RELEVANT=""TRUE""", ""), False)
        End Function
        ''' <summary>
        ''' True as soon as one of the fourteen listed tax-extension address elements exists on the
        ''' current tax row, even if empty. With no tax row yet, the first PropExists goes through
        ''' SetCurrentLine(0), which adds an empty row to both the tax and the address containers.
        ''' </summary>
        Private Function UseRDR12() As Boolean
            Dim lUseRDR12 As Boolean = False
            ' Spaces are removed before splitting, so each name matches exactly.
            For Each lField As String In "StreetS, BlockS, BuildingS, CityS, ZipCodeS, StateS, CountryS, StreetB, BlockB, BuildingB, CityB, ZipCodeB, StateB, CountryB".Replace(" ", "").Split(",")
                If TaxExtension.PropExists(lField) Then
                    lUseRDR12 = True
                    Exit For
                End If
            Next
            Return lUseRDR12
        End Function
        ''' <summary>
        ''' When a COM property is passed ByRef, VB copies the argument back after the call, so the
        ''' assignment here reaches the DI API object. Returns True only when the value differed and
        ''' was replaced. The comparison is late bound between the property value and the text.
        ''' </summary>
        Private Function CheckAndUpdateTaxExtensionField(ByRef DocTaxProp As Object, Val As String) As Boolean
            If DocTaxProp <> Val Then
                DocTaxProp = Val
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Reads the saved document back through the DI API and compares it with XMLDoc. It checks
        ''' the tax-extension addresses when UseRDR12 holds, then each line's quantity, then
        ''' CorrigeDoc's prices and weights. All corrections are gathered on one object and sent by
        ''' a single Update, and a failed Update throws.
        ''' </summary>
        Private Sub VerifUpdate()
            ' Si verif en écart avec la base => correction automatique si possible via API (RDR12 + Doc180/200)
            ' Car avec ByPass=BoYesNoEnum.tYES en update, les adresses et quantités ne sont pas mises à jour
            Dim lDoc As Documents
            Dim lUpdateNeeded As Boolean = False
            Dim lDocEntry As String = GetProp("DocEntry")
            ' DocEntry comes from the header when present, else from _DocEntry as set by GetByKey;
            ' a header DocEntry of "125", for example, gives 125.
            Dim DocEntry As Integer = IIf(lDocEntry.Trim <> "", xVal(lDocEntry), _DocEntry)

            lDoc = SBOcomp.GetBusinessObject(DocType)
            lDoc.GetByKey(DocEntry)

            ' ---------------------ADRESSES / RDR12 (propriétés U_)
            ' On peut vérifier, falcultatif
            If UseRDR12() Then
                ' Uses Or, not OrElse, so every field is still compared and copied after a first
                ' difference. A short-circuit would leave the later fields uncorrected.
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.StreetS, TaxExtension.GetProp("StreetS"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.BlockS, TaxExtension.GetProp("BlockS"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.CityS, TaxExtension.GetProp("CityS"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.ZipCodeS, TaxExtension.GetProp("ZipCodeS"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.StateS, TaxExtension.GetProp("StateS"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.CountryS, TaxExtension.GetProp("CountryS"))

                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.StreetB, TaxExtension.GetProp("StreetB"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.BlockB, TaxExtension.GetProp("BlockB"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.CityB, TaxExtension.GetProp("CityB"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.ZipCodeB, TaxExtension.GetProp("ZipCodeB"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.StateB, TaxExtension.GetProp("StateB"))
                lUpdateNeeded = lUpdateNeeded Or CheckAndUpdateTaxExtensionField(lDoc.TaxExtension.CountryB, TaxExtension.GetProp("CountryB"))
            End If

            ' ---------------------------------------------------------
            ' ---------------------QUANTITES (ITC sans les NAB/NON ITC)
            With lDoc.Lines
                ' Line i of the DI API object is paired with row i of XMLDoc, so both must list
                ' the lines in the same order.
                For lIndex As Integer = 0 To .Count - 1
                    .SetCurrentLine(lIndex)
                    Lines.SetCurrentLine(lIndex)
                    If .Quantity <> xVal(Lines.GetProp("Quantity")) Then
                        .Quantity = xVal(Lines.GetProp("Quantity"))
                        lUpdateNeeded = True
                    End If
                Next
            End With
            ' ------------------------------------------------------------------------------------------------------------------------------

            ' ------------------------------------------------------------------------------------------------------------------------------
            ' Vérification du document pour corriger les erreurs possibles du DI-API (avec byPass Design)
            If CorrigeDoc(lDoc) Then lUpdateNeeded = True ' On force l'update si CorrigeDoc à touché au doc

            ' Update Design si erreurs
            If lUpdateNeeded Then
                AddLog(My.Application.Info.ProductName & " : SBOTools : XMLHelper.clsDocument : VerifUpdate : Adresses ou quantités incorrectes. Correction automatique.", BIS.MES_WARNING)
                ' A failed Update raises an exception carrying the DI API error description. On
                ' success the object is released below.
                If lDoc.Update() <> 0 Then
                    Throw New System.Exception("Document enregistré, mais adresses ou quantités incorrectes et la correction automatique a échouée !" & vbCrLf & _
                    "Veuillez corriger manuellement l'adresse dans SAP Business One." & vbCrLf & vbCrLf & _
                    "Détail=" & SBOcomp.GetLastErrorDescription)
                End If
            End If
            SBOTools.ReleaseComObject(lDoc)
        End Sub
        ''' <summary>
        ''' Aligns prices, discounts and weights of the saved document with the values the caller
        ''' set in the XML, for lines whose U_IXVINOR_BDT_TYPE is std or alt. Only fields flagged as
        ''' relevant are used, so values merely read back from SAP never override SAP's own figures.
        ''' Returns True when pDoc was changed and needs an Update.
        ''' </summary>
        Private Function CorrigeDoc(ByRef pDoc As Documents)
            'Correction ou non du document ; en sortie de fonction
            Dim lReturnCode As Boolean = False
            ' This flag carries over from one line to the next. A sales tree parent sets it and
            ' the ingredient lines after it read it, so the loop must walk the lines in document
            ' order. Lines whose U_IXVINOR_BDT_TYPE is neither std nor alt leave it unchanged.
            Dim lComposantAvecPrix As Boolean = False
            Dim lCount As Integer

            'Champs UDF utilisés par cette fonction (à remettre au propre pour les utiliser dans l'UI originelle, sans rien de spécifique)
            Const ChampUDF_BDTType As String = "U_IXVINOR_BDT_TYPE"

            ' The DI API lines are walked in their stored order, and Lines.SetCurrentLine below
            ' pairs each one with the XMLDoc row at the same position.
            With pDoc.Lines
                For lCount = 0 To .Count - 1
                    .SetCurrentLine(lCount)

                    ' --------------------------------------------------------------------------------------------------------------
                    ' Récupération selon UDF IXVINOR_BDT_TYPE
                    Dim strTypeSAPLigneNomenclature As String = .UserFields.Fields.Item(ChampUDF_BDTType).Value
                    Dim TreeType As BoItemTreeTypes = .TreeType
                    If strTypeSAPLigneNomenclature = "std" OrElse strTypeSAPLigneNomenclature = "alt" Then
                        ' A sales tree parent sets the flag when the query returns "1": the OADM
                        ' row has TreePricOn = 'N', and no OITT row with HideComp = 'Y' has this
                        ' item's code. Any std or alt line that is neither such a parent nor an
                        ' ingredient clears the flag.
                        If TreeType = BoItemTreeTypes.iSalesTree AndAlso _
                             GetSelect("SELECT 1 FROM OADM WHERE ""TreePricOn""= 'N' " & _
                                       "AND NOT EXISTS(SELECT 1 FROM OITT WHERE ""HideComp"" = 'Y' AND ""Code"" = '" & StrClean(.ItemCode) & "')") = "1" Then
                            lComposantAvecPrix = True
                        ElseIf TreeType <> BoItemTreeTypes.iIngredient Then
                            lComposantAvecPrix = False
                        End If
                        ' So either the parent or its ingredients are corrected, never both. With
                        ' the flag set, the parent is skipped and its ingredients are checked.
                        ' With it clear, the parent is checked and its ingredients are skipped.
                        ' Lines that are not trees are always checked.
                        If TreeType = BoItemTreeTypes.iSalesTree AndAlso lComposantAvecPrix = True Then Continue For
                        If TreeType = BoItemTreeTypes.iIngredient AndAlso lComposantAvecPrix = False Then Continue For
                        ' --------------------------------------------------------------------------------------------------------------

                        Lines.SetCurrentLine(lCount)
                        'Différents cas complètement différents, ordre de priorité :
                        'SI l'utilisateur remplit le montant HT               : Calcul prix unitaire
                        'SINON                                                : Calcul montant HT
                        'SINON                                                : Calcul montant UHT dépendant d'SAP

                        'Vérification cohérence montant HT / remise / prix U
                        'En cas de montant HT modifié : calcul prix unitaire
                        Dim lLineTotal As String = ""
                        Dim lDiscountPercent As String = ""
                        Dim lUnitPrice As String = ""
                        Dim lPrice As String = ""
                        Dim lWeight As String = ""

                        ' Each variable stays "" when its value is unmarked, and every test below
                        ' reads "" as not given.
                        If Lines.PropValueIsRelevant("LineTotal") Then lLineTotal = Lines.GetProp("LineTotal")
                        If Lines.PropValueIsRelevant("DiscountPercent") Then lDiscountPercent = Lines.GetProp("DiscountPercent")
                        If Lines.PropValueIsRelevant("UnitPrice") Then lUnitPrice = Lines.GetProp("UnitPrice")
                        If Lines.PropValueIsRelevant("Price") Then lPrice = Lines.GetProp("Price")
                        ' Any marked value that differs from the DI API line triggers the
                        ' recalculation below; the empty branches only stop the chain. When none
                        ' differs, control jumps to VerifPoids, prices stay as they are, and this
                        ' block does not set lReturnCode.
                        If lLineTotal <> "" AndAlso xVal(lLineTotal) <> .LineTotal Then
                        ElseIf lDiscountPercent <> "" AndAlso xVal(lDiscountPercent) <> .DiscountPercent Then
                        ElseIf lUnitPrice <> "" AndAlso xVal(lUnitPrice) <> .UnitPrice Then
                        ElseIf lPrice <> "" AndAlso xVal(lPrice) <> .Price Then
                        Else
                            GoTo VerifPoids
                        End If
                        'Si les 3 données du calcul du montant HT ne sont pas cohérentes :
                        If lDiscountPercent = "0" Then
                            ' When a total is given, the unit price is derived from it: LineTotal
                            ' 100 and Quantity 4 give UnitPrice and Price of 25. Quantity must be
                            ' non-zero for this division.
                            If lLineTotal <> "" Then
                                .LineTotal = xVal(lLineTotal)
                                .DiscountPercent = 0
                                .UnitPrice = .LineTotal / .Quantity
                                .Price = .UnitPrice
                            Else
                                ' With no total, UnitPrice wins over Price, both get the same
                                ' figure, and the total follows: 12.5 times a quantity of 8 gives
                                ' 100.
                                If lUnitPrice <> "" Then
                                    .UnitPrice = xVal(lUnitPrice)
                                    .Price = xVal(lUnitPrice)
                                ElseIf lPrice <> "" Then
                                    .Price = xVal(lPrice)
                                    .UnitPrice = xVal(lPrice)
                                End If
                                .DiscountPercent = 0
                                .LineTotal = .UnitPrice * .Quantity
                            End If
                        Else
                            'Montant HT : O'K : Calcul de la remise et du prix unitaire
                            If lLineTotal <> "" Then
                                .LineTotal = xVal(lLineTotal)
                                ' An unmarked discount keeps the DI API line's current value.
                                If lDiscountPercent <> "" Then .DiscountPercent = xVal(lDiscountPercent)
                                .Price = .LineTotal / .Quantity
                                If lUnitPrice = "" Then
                                    .UnitPrice = .LineTotal / .Quantity / (1 - .DiscountPercent / 100)
                                Else
                                    .UnitPrice = xVal(lUnitPrice)
                                    .DiscountPercent = (1 - .LineTotal / .Quantity / .UnitPrice) * 100
                                End If
                            Else
                                ' Pas de Montant HT = Pas de remise : calcul direct du montant HT
                                'DiscountPercent = 0 dans XMLDoc obligatoirement, sinon on serait part à saisie sur le montant HT
                                '   et pas en saisie calcul sur l'onglet prix unitaire
                                If lDiscountPercent <> "" Then .DiscountPercent = xVal(lDiscountPercent)
                                ' With no total, the net price is derived from the gross unit
                                ' price and the discount, or the reverse. The total then follows:
                                ' UnitPrice 50 and discount 20 give Price 40, and Quantity 2 gives
                                ' LineTotal 80.
                                If lUnitPrice <> "" Then
                                    .UnitPrice = xVal(lUnitPrice)
                                    .Price = .UnitPrice * (1 - .DiscountPercent / 100)
                                ElseIf lPrice <> "" Then
                                    .Price = xVal(lPrice)
                                    .UnitPrice = .Price / (1 - .DiscountPercent / 100)
                                End If
                                .LineTotal = .Price * .Quantity
                            End If
                        End If
                        ' Reached only after a recalculation, because the GoTo above skips it.
                        lReturnCode = True

' The weight check runs for every line not skipped above, whether or not its prices were
' recalculated.
VerifPoids:
                        If Lines.PropValueIsRelevant("Weight1") Then
                            lWeight = Lines.GetProp("Weight1")
                            If lWeight <> "" AndAlso .Weight1 <> xVal(lWeight) Then
                                .Weight1 = xVal(lWeight)
                                lReturnCode = True
                            End If
                        End If
                    End If '/// TypeLigneNomenclature = std ou alt
                Next
            End With

            ' The header discount is checked once, after the lines, against the header value
            ' marked in XMLDoc.
            If PropValueIsRelevant("DiscountPercent") AndAlso pDoc.DiscountPercent <> xVal(GetProp("DiscountPercent")) Then
                pDoc.DiscountPercent = xVal(GetProp("DiscountPercent"))
                lReturnCode = True
            End If

            Return lReturnCode
        End Function
        ' ------------------------------------------------------------------------------------------------------

        ' ------------------------------------------------------------------------------------------------------
        'PROPRIETES DE HEADER/DOCUMENTS
        Public ReadOnly Property DocEntry As Integer
            Get
                Return GetPropINTEGER("DocEntry")
            End Get
        End Property
        Public Property DocNum As Integer
            Get
                Return GetPropINTEGER("DocNum")
            End Get
            Set(value As Integer)
                SetPropINTEGER("DocNum", value)
            End Set
        End Property
        Public Property SalesPersonCode As String
            Get
                Return GetProp("SalesPersonCode")
            End Get
            Set(value As String)
                SetProp("SalesPersonCode", value)
            End Set
        End Property
        Public Property NumAtCard As String
            Get
                Return GetProp("NumAtCard")
            End Get
            Set(value As String)
                SetProp("NumAtCard", value)
            End Set
        End Property
        Public Property CardCode As String
            Get
                Return GetProp("CardCode")
            End Get
            Set(value As String)
                SetProp("CardCode", value)
            End Set
        End Property
        Public Property DocDate As Date
            Get
                Return GetPropDATE("DocDate")
            End Get
            Set(value As Date)
                SetPropDATE("DocDate", value)
            End Set
        End Property
        Public Property Comments As String
            Get
                Return GetProp("Comments")
            End Get
            Set(value As String)
                SetProp("Comments", value)
            End Set
        End Property
        Public Property Series As Integer
            Get
                Return xVal(GetProp("Series"))
            End Get
            Set(value As Integer)
                ' Str is used without Trim, so a Series of 3 is stored as " 3". SetProp passes
                ' that text through unchanged because the property is neither an enum nor a date.
                SetProp("Series", Str(value))
            End Set
        End Property
        Public Property SeriesString As String
            Get
                Return GetProp("SeriesString")
            End Get
            Set(value As String)
                SetProp("SeriesString", value)
            End Set
        End Property
        Public Property AttachmentEntry As Integer
            Get
                Return xVal(GetProp("AttachmentEntry"))
            End Get
            Set(value As Integer)
                SetProp("AttachmentEntry", Str(value))
            End Set
        End Property
        ' -------------------

        ' -------------------
        'PROPRIETES ADMIN_INFO
        Public Property DocType As BoObjectTypes
            Get
                ' The stored numeric text is converted to the enum on return, so the element must
                ' hold the code as written by the constructor or by this setter.
                Return XMLDoc.SelectSingleNode("/BOM/BO/AdmInfo/Object").InnerText
            End Get
            Set(value As BoObjectTypes)
                XMLDoc.SelectSingleNode("/BOM/BO/AdmInfo/Object").InnerText = CInt(value).ToString
            End Set
        End Property
        Public Property DocObjectCode As Integer
            Get
                Return GetPropINTEGER("DocObjectCode")
            End Get
            Set(value As Integer)
                SetPropINTEGER("DocObjectCode", value)
            End Set
        End Property
        Public Property Confirmed As BoYesNoEnum
            Get
                ' Read without translation, because BoYesNoEnum ends in Enum and a translated read
                ' of an absent or empty value would hand "" to Enum.Parse. An empty value counts
                ' as tYES.
                Dim lConfirmed As String = GetProp("Confirmed", False)
                If lConfirmed = "" Then
                    'Pour supporter les docs sans Confirmed=NO entre autres (pas bien, mais possible)
                    Return BoYesNoEnum.tYES
                Else
                    Return GetPropYESNO("Confirmed")
                End If

            End Get
            Set(value As BoYesNoEnum)
                SetPropYESNO("Confirmed", value)
            End Set
        End Property
        Public Property DiscountPercent As Double
            Get
                Return GetPropDOUBLE("DiscountPercent")
            End Get
            Set(value As Double)
                SetPropDOUBLE("DiscountPercent", value)
            End Set
        End Property
        Public Property DocTotal As Double
            Get
                Return GetPropDOUBLE("DocTotal")
            End Get
            Set(value As Double)
                SetPropDOUBLE("DocTotal", value)
            End Set
        End Property
        Public Property PaymentMethod As String
            Get
                Return GetProp("PaymentMethod")
            End Get
            Set(value As String)
                SetProp("PaymentMethod", value)
            End Set
        End Property
        Public Property PaymentGroupCode As String
            Get
                Return GetProp("PaymentGroupCode")
            End Get
            Set(value As String)
                SetProp("PaymentGroupCode", value)
            End Set
        End Property
        ' ------------------------------------------------------------------------------------------------------

        ' ------------------------------------------------------------------------------------------------------
        'GET DOC / XMLDATA
        Private _DocEntry As Integer = -1
        ''' <summary>
        ''' Fourteen tax-extension=address-extension name pairs. The constructor splits them into
        ''' htCorrespTaxAdr and htCorrespAdrTax, and the tax and address wrappers use those maps to
        ''' mirror each write to the other side.
        ''' </summary>
        Private Const _strCorrespTaxAdr As String = "StreetS=ShipToStreet, BlockS=ShipToBlock, BuildingS=ShipToBuilding, CityS=ShipToCity, ZipCodeS=ShipToZipCode, StateS=ShipToState, CountryS=ShipToCountry, StreetB=BillToStreet, BlockB=BillToBlock, BuildingB=BillToBuilding, CityB=BillToCity, ZipCodeB=BillToZipCode, StateB=BillToState, CountryB=BillToCountry"
        Public htCorrespTaxAdr As New Hashtable
        Public htCorrespAdrTax As New Hashtable
        ''' <summary>
        ''' On success the document is exported as a string in export-import mode, loaded into
        ''' XMLDoc, and all wrappers are rebuilt; _DocEntry keeps the key for VerifUpdate. The
        ''' previous XmlExportType is restored, while XMLAsString stays True. On failure oDoc is
        ''' cleared and XMLDoc keeps its former content.
        ''' </summary>
        Public Function GetByKey(pDocEntry As Integer) As Boolean
            oDoc = SBOcomp.GetBusinessObject(DocType)
            Dim lReturnValue As Boolean = oDoc.GetByKey(pDocEntry)
            If lReturnValue Then
                Dim lXmlExportType As BoXmlExportTypes = SBOcomp.XmlExportType
                SBOcomp.XmlExportType = BoXmlExportTypes.xet_ExportImportMode
                SBOcomp.XMLAsString = True
                XMLDoc.LoadXml(StrCleanInnerXML(oDoc.GetAsXML))
                SBOcomp.XmlExportType = lXmlExportType
                _DocEntry = pDocEntry
                InitObjetsFromXML()
            Else
                oDoc = Nothing
            End If
            Return lReturnValue
        End Function
        ' ------------------------------------------------------------------------------------------------------

        ' ------------------------------------------------------------------------------------------------------
        'Méthodes  (Cancel, Add, Update, Get ByKey, Get By XMLData)
        Public Function Cancel() As Integer
            ' Returns -1 when no document was loaded through GetByKey; otherwise returns the DI
            ' API's return code.
            If oDoc Is Nothing Then Return -1
            Return oDoc.Cancel
        End Function
        ''' <summary>
        ''' Unless bypassed, PreCheck's messages raise an exception before anything is sent. A
        ''' return of 0 means success. In the two-pass mode, after a successful first pass, the
        ''' result is that of the second pass.
        ''' </summary>
        Public Function Add(Optional pByPassPrecheck As Boolean = False) As Integer
            If pByPassPrecheck = False Then
                Dim lPreCheck As String = PreCheck()
                If lPreCheck <> "" Then Throw New System.Exception(lPreCheck)
            End If
            ' The export type is set without restoring the previous one, unlike in GetByKey.
            SBOcomp.XmlExportType = BoXmlExportTypes.xet_ExportImportMode
            Dim newDoc As Documents = SBOcomp.GetBusinessObject(DocType)

            ' 04/12/2012 : J'ai cru remarquer que pour les factures en aout 2012, il avait finalement été nécessaire d'être en XML en chaine...
            '   Pour un souci SAP pour mettre les quantités ITC à 0. Voir avec l'avenant.
            SBOcomp.XMLAsString = True

            ' 23/11/2012 : Car XMLDoc est une propriété mise en cache, et est chargée au premier user, quel qu'il soit.
            'Ducoup, on le clone.
            ' On lui applique ainsi des corrections BugSAP et on le met à jour si besoin.
            Dim docToSend As XmlDocument = XMLDoc.Clone
            ' Clean works on the clone, so XMLDoc keeps its empty elements for the second pass.
            If SaveMode = enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE Then Clean(docToSend.DocumentElement)

            ' 21/07/2014 Retrait du ".Replace("""", """""")" sur lHeaderWithItems car semble cause de bug
            newDoc.Browser.ReadXml(StrCleanInnerXMLForDIAPI(docToSend.InnerXml.Replace("OPT1_VALUE_RELEVANT=""TRUE""", "")), 0)
            Add = newDoc.Add

            ' A retry runs only when the failure came without a description, or with one
            ' containing "Erreur interne". It builds the object from ToString, the full XML with
            ' markers stripped, never from the cleaned clone.
            If Add <> 0 AndAlso _
                (SBOcomp.GetLastErrorDescription = "" OrElse SBOcomp.GetLastErrorDescription.Contains("Erreur interne")) Then
                AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Add : Echec d'enregistrement avec NewDoc.Browser.ReadXml+Add sans message d'erreur en retour. -> Tentative avec GetBusinessObjectFromXML", BIS.MES_WARNING)
                SBOcomp.XMLAsString = True
                newDoc = SBOcomp.GetBusinessObjectFromXML(StrCleanInnerXMLForDIAPI(ToString), 0) ' - Teste le 18/02/2013
                Add = newDoc.Add
            End If
            If Add <> 0 Then AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Add failed : " & SBOcomp.GetLastErrorDescription, BIS.MES_ERROR)
            ' In the second pass the new key is read back, and the full XML, empty elements
            ' included, is applied to that document with Update; Update's code becomes the return
            ' value.
            If SaveMode = enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE AndAlso Add = 0 AndAlso newDoc.GetByKey(SBOcomp.GetNewObjectKey) Then
                ' 23/11/2012 - Passe 2 = UPDATE
                newDoc.Browser.ReadXml(StrCleanInnerXMLForDIAPI(ToString), 0)
                Add = newDoc.Update

                If Add <> 0 Then AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update failed : " & SBOcomp.GetLastErrorDescription, BIS.MES_ERROR)
            End If
            Return Add
        End Function
        ''' <summary>
        ''' Filled with ShipToCode on first use. Clean keeps an element whose name is a key here,
        ''' even when it is empty. VB Collection keys compare without regard to case.
        ''' </summary>
        Private ReadOnly Property colCleanException As Collection
            Get
                If _colCleanException.Count = 0 Then
                    _colCleanException.Add("ShipToCode", "ShipToCode")
                End If
                Return _colCleanException
            End Get
        End Property
        Private _colCleanException As New Collection
        ''' <summary>
        ''' A leaf is an element whose only child is a text node; it is removed when that text is
        ''' empty and its name is not excepted. Any other element, including one with no child at
        ''' all, is searched recursively.
        ''' </summary>
        Private Sub Clean(ByRef Node As XmlNode)
clean_loop:
            For Each lChildNode As XmlNode In Node.ChildNodes
                If lChildNode.ChildNodes.Count = 1 AndAlso lChildNode.FirstChild.NodeType = XmlNodeType.Text Then
                    If colCleanException.Contains(lChildNode.Name) OrElse lChildNode.InnerText <> "" Then Continue For
                    Node.RemoveChild(lChildNode)
                    ' Removing a child during For Each would disturb the enumeration, so the scan
                    ' restarts from the first child. Kept leaves and already-cleaned subtrees are
                    ' then visited again without further change.
                    GoTo clean_loop
                Else
                    Clean(lChildNode)
                End If
            Next
        End Sub
        ''' <summary>
        ''' An empty string means no problem was found. Otherwise the text holds one message per
        ''' offending line, each ending in a line break.
        ''' </summary>
        Public Function PreCheck() As String
            Return PreCheckBom()
        End Function
        Private Function PreCheckBom() As String
            Dim lReturnCode As String = ""

            ' => Lecture de tous les articles présents dans le document s'il existe, dont la structure de nomenclature
            Dim lDocTableName As String = DI.Documents.ObjectTypeToTableName(XMLDoc.SelectSingleNode("/BOM/BO/AdmInfo/Object").InnerText)
            Dim lDocEntry As String = ""
            If XMLDoc.SelectSingleNode("/BOM/BO/Documents/row/DocEntry") IsNot Nothing Then lDocEntry = XMLDoc.SelectSingleNode("/BOM/BO/Documents/row/DocEntry").InnerText
            ' - Pas de document = pas de lignes
            ' - Stockage dans une collection (LineNum -> ItemCode)
            Dim htLines As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
            ' Only a saved document, one whose header holds a DocEntry, has stored lines. A
            ' duplicate LineNum in that table would make Dictionary.Add throw.
            If lDocEntry <> "" Then
                Using lDI As New DI.BusinessObjectManager(Nothing)
                    Dim lrst As Recordset = lDI.GetBusinessObject(BoObjectTypes.BoRecordset)
                    lrst.DoQuery("SELECT ""LineNum"", ""ItemCode"" from " & lDocTableName & "1 where ""DocEntry""=" & CLng(xVal(lDocEntry)))
                    Do While Not lrst.EoF
                        htLines.Add(lrst.Fields.Item(0).Value, lrst.Fields.Item(1).Value)
                        lrst.MoveNext()
                    Loop
                End Using
            End If
            ' - Contrôle de chaque ligne du document par rapport à la nomenclature
            Dim lNodeDocRow As XmlNode
            Dim lNodeItemCode As XmlNode
            Dim lNodeLineNum As XmlNode
            Dim lNodeTreeType As XmlNode
            Dim lItemCode As String
            Dim lLineNum As Integer
            Dim lDocTreeType As String
            Dim lReduceDocTreeType As String
            ' Each row of Document_Lines is compared with OITT by item code. Rows without a
            ' TreeType element, or with an empty one, are skipped.
            For Each lNodeDocRow In XMLDoc.SelectNodes("/BOM/BO/Document_Lines/row")
                lNodeItemCode = lNodeDocRow.SelectSingleNode("./ItemCode")
                lNodeTreeType = lNodeDocRow.SelectSingleNode("./TreeType")
                lNodeLineNum = lNodeDocRow.SelectSingleNode("./LineNum")
                lItemCode = ""
                lLineNum = -1
                lDocTreeType = ""
                If lNodeItemCode IsNot Nothing Then lItemCode = lNodeItemCode.InnerText
                If lNodeTreeType IsNot Nothing Then lDocTreeType = lNodeTreeType.InnerText
                ' Without a LineNum the line keeps -1, which matches no stored line, so it counts
                ' as new.
                If lNodeLineNum IsNot Nothing Then lLineNum = CInt(lNodeLineNum.InnerText)
                If lDocTreeType <> "" Then
                    ' Letter codes and enum member names are reduced to one letter; any other text
                    ' becomes N.
                    Select Case lDocTreeType
                        Case "T", "iTemplateTree"
                            lDocTreeType = "T"
                        Case "S", "iSalesTree"
                            lDocTreeType = "S"
                        Case "I", "iIngredient"
                            lDocTreeType = "I"
                        Case Else
                            lDocTreeType = "N"
                    End Select
                    ' Contrôle uniquement des lignes nouvelles ou dont l'article a changé
                    If Not htLines.ContainsKey(lLineNum) OrElse htLines(lLineNum) <> lItemCode Then
                        ' Modifier le TreeType de la nomenclature pour retrouver les possibilités côté doc
                        If lItemCode <> "" AndAlso lDocTreeType <> "I" AndAlso lDocTreeType <> "T" Then
                            ' An "N" is prefixed and the last character kept, so an empty query
                            ' result reads as N, while a one-letter result such as S stays S.
                            lReduceDocTreeType = Right("N" & GetSelect("SELECT ""TreeType"" from OITT where ""Code""='" & StrClean(lItemCode) & "'"), 1)
                            ' P and A are treated as N, and an OITT type of T is accepted on a
                            ' document row typed N.
                            If lReduceDocTreeType = "P" OrElse lReduceDocTreeType = "A" Then lReduceDocTreeType = "N"
                            If lReduceDocTreeType = "T" AndAlso lDocTreeType = "N" Then lReduceDocTreeType = "N"
                            ' Any remaining difference adds a message. For example, a row typed
                            ' iSalesTree whose item has OITT type P gives N against S.
                            If lReduceDocTreeType <> lDocTreeType Then
                                lReturnCode = lReturnCode & "Catégorie de nomenclature invalide pour l'article " & lNodeItemCode.InnerText & " dans le document (OITT : " & lReduceDocTreeType & ";Document : " & lDocTreeType & ")." & vbCrLf
                            End If
                        End If
                    End If
                End If
            Next

            Return lReturnCode
        End Function
        ''' <summary>
        ''' Same shape as Add, but it sends through UpdateFromXML first and falls back to ReadXml
        ''' plus Update. In the two-pass mode the full XML is then sent again, with the same
        ''' fallback. After a result of 0 and with pAutoVerif, VerifUpdate reads the document back
        ''' and can throw.
        ''' </summary>
        Public Function Update(Optional pAutoVerif As Boolean = True, Optional pByPassPrecheck As Boolean = False) As Integer
            If pByPassPrecheck = False Then
                Dim lPreCheck As String = PreCheck()
                If lPreCheck <> "" Then Throw New System.Exception(lPreCheck)
            End If
            SBOcomp.XmlExportType = BoXmlExportTypes.xet_ExportImportMode
            Dim lNewDoc As Documents = SBOcomp.GetBusinessObject(DocType)

            ' 04/12/2012 : J'ai cru remarquer que pour les factures en aout 2012, il avait finalement été nécessaire d'être en XML en chaine...
            '   Pour un souci SAP pour mettre les quantités ITC à 0. Voir avec l'avenant.
            SBOcomp.XMLAsString = True

            ' 23/11/2012 : Car XMLDoc est une propriété mise en cache, et est chargée au premier user, quel qu'il soit.
            'Ducoup, on le clone.
            ' On lui applique ainsi des corrections BugSAP et on le met à jour si besoin.
            Dim lCleanXMLDoc As XmlDocument = XMLDoc.Clone
            ' Cleaned on the clone, as in Add, so XMLDoc keeps its empty elements for the second
            ' pass.
            If SaveMode = enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE Then Clean(lCleanXMLDoc.DocumentElement)

            ' /!\ Les équivalents AVEC REPLACE ET UTF-8 Ne fonctionne pas ; pourquoi ? (add sans Update, alors que Add avec Update fonctionne, ... , bref..
            Update = lNewDoc.UpdateFromXML(StrCleanInnerXMLForDIAPI(lCleanXMLDoc.InnerXml.Replace("OPT1_VALUE_RELEVANT=""TRUE""", "")))
            ' 21/07/2014 Retrait du ".Replace("""", """""")" sur lHeaderWithItems car semble cause de bug

            ' Pour les UDF en Date :
            'C'est le XML géneré par SAP (via GetAsXML) qui convertit les chaines de caractères du type "30/12/1899 00:00:00" à "1899-12-30",
            'c'est la lib SAP de geston des XML qui doit convertir cette valeur.
            If Update <> 0 AndAlso _
                (SBOcomp.GetLastErrorDescription = "" OrElse SBOcomp.GetLastErrorDescription.Contains("Erreur interne")) Then
                AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update : Echec d'enregistrement avec NewDoc.UpdateFromXML sans message d'erreur en retour. -> Tentative avec NewDoc.Browser.ReadXML+Update", BIS.MES_WARNING)
                ' The fallback uses a fresh object that reads the same cleaned text.
                lNewDoc = SBOcomp.GetBusinessObject(DocType)
                SBOcomp.XMLAsString = True
                ' /!\ Les équivalents AVEC REPLACE ET UTF-8 Ne fonctionne pas ; pourquoi ? (add sans Update, alors que Add avec Update fonctionne, ... , bref..
                lNewDoc.Browser.ReadXml(StrCleanInnerXMLForDIAPI(lCleanXMLDoc.InnerXml.Replace("OPT1_VALUE_RELEVANT=""TRUE""", "")), 0) ' Teste le 15/02/2013 : OK pour devis ajout ligne
                Update = lNewDoc.Update
            End If
            If Update <> 0 Then
                AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update failed : " & SBOcomp.GetLastErrorDescription, BIS.MES_ERROR)
            Else
                If SaveMode = enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE Then
                    ' The second pass runs on the object that has just succeeded, with the full
                    ' XML from ToString.
                    Update = lNewDoc.UpdateFromXML(StrCleanInnerXMLForDIAPI(ToString))
                    If Update <> 0 AndAlso _
                        (SBOcomp.GetLastErrorDescription = "" OrElse SBOcomp.GetLastErrorDescription.Contains("Erreur interne")) Then
                        AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update : Echec d'enregistrement avec NewDoc.UpdateFromXML sans message d'erreur en retour. -> Tentative avec NewDoc.Browser.ReadXML+Update", BIS.MES_WARNING)
                        lNewDoc = SBOcomp.GetBusinessObject(DocType)
                        SBOcomp.XMLAsString = True
                        lNewDoc.Browser.ReadXml(StrCleanInnerXMLForDIAPI(ToString), 0) ' Teste en aout 2013 (facture, ajout ligne de commentaire)
                        Update = lNewDoc.Update
                    End If
                    If Update <> 0 Then
                        AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update failed : " & SBOcomp.GetLastErrorDescription, BIS.MES_ERROR)
                    End If
                End If
                ' Runs only when the final result, after any second pass, is 0.
                If pAutoVerif AndAlso Update = 0 Then VerifUpdate()
            End If
            Return Update
        End Function
        Public Function GetAsXML() As String
            Return Me.ToString
        End Function
        ' ------------------------------------------------------------------------------------------------------

        ' ------------------------------------------------------------------------------------------------------
        'LOAD DATA
        ' ------------------------------------------------------------------------------------------------------
        Public Sub LoadFromXML(pXML As String)
            ' The current SBOcomp.XMLAsString setting decides how pXML is read: True means XML
            ' text, False means a file path.
            If SBOcomp.XMLAsString Then
                LoadFromXMLString(pXML)
            Else
                LoadFromXMLFile(pXML)
            End If
        End Sub
        Public Sub LoadFromXMLString(pXMLString As String)
            ' Unlike in LoadFromXMLFile, the text goes through StrCleanInnerXML first.
            XMLDoc.LoadXml(StrCleanInnerXML(pXMLString, False))
            InitObjetsFromXML()
        End Sub
        Public Sub LoadFromXMLFile(pFile As String)
            XMLDoc.Load(pFile)
            InitObjetsFromXML()
        End Sub
        ' ------------------------------------------------------------------------------------------------------

        ' -----------------
        'OUTILS LIGNES
        ' -----------------
        Public Sub RenumLigne(pAncienNum As Integer, pNouveauNum As Integer)
            ' Throws when no line carries pAncienNum, since the search is asked to raise an
            ' exception on failure.
            If pNouveauNum = pAncienNum Then Exit Sub
            Lines.SetCurrentLineByNum(pAncienNum, True)
            RenumCurrentLigne(pNouveauNum)
        End Sub
        ''' <summary>
        ''' Also repoints each special line anchored after the old number. The early exit is needed:
        ''' with equal numbers, the While below would find the same special line again forever.
        ''' </summary>
        Public Sub RenumCurrentLigne(pNouveauNum As Integer)
            Dim lAncienNum As Integer = Lines.LineNum
            If lAncienNum = pNouveauNum Then Exit Sub
            Lines.LineNum = pNouveauNum
            ' Each pass finds the first special line still anchored to the old number and moves
            ' it, so the loop ends when none is left.
            While SpecialLines.SetCurrentLineByField("AfterLineNumber", lAncienNum)
                SpecialLines.AfterLineNumber = pNouveauNum
            End While
        End Sub
        ''' <summary>
        ''' Sets every LineNum to its 0-based position, with the special lines following their
        ''' anchor. First each line takes -2 minus its old number, recorded with its position: a
        ''' number that no position and no special line placed before the first line (-1) holds.
        ''' Then each is renumbered to that position, e.g. 0, 3, 7 become -2, -5, -9, then 0, 1, 2.
        ''' A duplicate LineNum makes Hashtable.Add throw.
        ''' </summary>
        Public Sub RenumLignes()
            ' Keys are the temporary numbers and values are the target positions.
            Dim htLignes As New Hashtable
            Dim lNumOld As Integer
            Dim lCount As Integer
            Dim lNumTemp As Integer

            For lCount = 0 To Lines.Count - 1
                Lines.SetCurrentLine(lCount)
                lNumOld = Lines.LineNum
                htLignes.Add(-2 - lNumOld, lCount)
                RenumCurrentLigne(-2 - lNumOld)
            Next
            ' Hashtable key order is arbitrary, which works here because temporary and target
            ' numbers never overlap: -5 goes to 1 whatever order the pairs come in.
            For Each lNumTemp In htLignes.Keys
                RenumLigne(lNumTemp, htLignes(lNumTemp))
            Next
        End Sub
        ' ------------------------------------------------------------------------------------------------------
    End Class
#End Region

#Region "Classe UserFields"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsUserFields
        ''' <summary>
        ''' UDFs are stored through the parent's SetProp and GetProp. For a row collection they
        ''' therefore land on whatever row is current at call time, and they follow the same
        ''' conversion rules.
        ''' </summary>
        Private ReadOnly Parent As clsObjectWithProps

        Public Sub SetField(pUserFieldName As String, pVal As String)
            Parent.SetProp(pUserFieldName, pVal)
        End Sub
        Public Function GetField(pUserFieldName As String) As String
            Return Parent.GetProp(pUserFieldName)
        End Function

        ''' <summary>
        ''' Holds the per-name field objects, which clsFields creates on first access.
        ''' </summary>
        Public Fields As New clsFields(Me)

        Public Sub New(pParent As clsObjectWithProps)
            Parent = pParent
        End Sub
    End Class
#End Region

#Region "Classe Field"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsField
        Public _P As clsFields
        Public Name As String
        Public Property Value As String
            Get
                ' Nothing is cached: every read and write goes through clsFields and clsUserFields
                ' to the parent, so Value reflects the parent's current row at that moment.
                Return _P._P.GetField(Name)
            End Get
            Set(value As String)
                _P._P.SetField(Name, value)
            End Set
        End Property
        Public Sub New(pParent As clsFields, pFieldName As String)
            _P = pParent
            Name = pFieldName
        End Sub
    End Class
#End Region

#Region "Classe Fields"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsFields
        Public _P As clsUserFields

        Public htFields As New Hashtable
        ''' <summary>
        ''' Creates and caches one clsField per name. Hashtable keys compare case-sensitively, so
        ''' U_A and u_a are two separate entries.
        ''' </summary>
        Public Default ReadOnly Property Item(pUserFieldName As String) As clsField
            Get
                If Not htFields.ContainsKey(pUserFieldName) Then htFields.Add(pUserFieldName, New clsField(Me, pUserFieldName))
                Return htFields(pUserFieldName)
            End Get
        End Property

        Public Sub New(pParent As clsUserFields)
            _P = pParent
        End Sub
    End Class
#End Region

#Region "Classes abstraites"
    ''' <summary>
    ''' Base of the collections of row elements under one container, with a current row that all
    ''' property reads and writes use. With no current row, a read or write first moves to row 0 and
    ''' adds an empty row when the container has none, so even a read can add a row.
    ''' </summary>
    Public MustInherit Class clsObjectWithRows
        Inherits clsObjectWithProps

#Region "Constructeur"
        ''' <summary>
        ''' The owning document; its XMLDoc creates every node this class adds.
        ''' </summary>
        Protected ReadOnly Doc As clsDocument
        ''' <summary>
        ''' Absolute path of the container, which Add uses to find or create the container again.
        ''' </summary>
        Protected _XPath As String
        ''' <summary>
        ''' Found once in the constructor. It is Nothing when the container was absent then, until
        ''' Add looks it up again.
        ''' </summary>
        Protected _Rows As XmlNode

        Protected _Row As XmlNode = Nothing

        ''' <summary>
        ''' The table queried, with no rows, for the types of U_ fields.
        ''' </summary>
        Protected _Table As String
        ''' <summary>
        ''' Interface reflected on for enum and date conversion; property names that reach those
        ''' branches must exist on it.
        ''' </summary>
        Protected _Type As Type

        ''' <summary>
        ''' Writes UDFs into the current row through this object's own SetProp.
        ''' </summary>
        Public UserFields As New clsUserFields(Me)

        Public Sub New(pDoc As clsDocument, pXPath As String, pTable As String, pType As Type)
            Doc = pDoc
            _XPath = pXPath
            _Rows = pDoc.XMLDoc.SelectSingleNode(pXPath)
            _Table = pTable
            _Type = pType
        End Sub
#End Region

#Region "Propriétés génériques"
        Public Overrides Sub SetProp(pProperty As String, pVal As String, Optional pTranslateEnum As Boolean = True, Optional pReformatDate As Boolean = True)
            Dim lpVal As String
            Dim lPropNode As XmlNode
            Dim lPropType As Type
            ' Per-instance caches, as in clsDocument.SetProp; the new wrappers created on each
            ' load start with empty caches.
            Static rstFields As Recordset = Nothing
            Static oSBObob As SBObob = SBOcomp.GetBusinessObject(BoObjectTypes.BoBridge)
            Static htTypeChamp As Hashtable = Nothing

            lpVal = pVal
            Select Case lpVal.Trim
                Case ""
                Case Else

                    If pReformatDate AndAlso pProperty.StartsWith("U_") Then
                        ' - Variable contenant la correspondance "Champ"=>"Type", exemple : "U_DateFacture"=>"BoFieldTypes.db_Date"
                        If htTypeChamp Is Nothing Then htTypeChamp = New Hashtable
                        If Not htTypeChamp.ContainsKey(pProperty) Then
                            If rstFields Is Nothing Then
                                rstFields = SBOcomp.GetBusinessObject(BoObjectTypes.BoRecordset)
                                ' The table name is quoted, so it must match the stored name
                                ' exactly.
                                rstFields.DoQuery("SELECT * FROM """ & _Table & """ WHERE 1=2")
                            End If
                            htTypeChamp.Add(pProperty, rstFields.Fields.Item(pProperty).Type)
                        End If
                        ' - Pour tout ce qui est UDF de type Date
                        If pReformatDate AndAlso CType(htTypeChamp(pProperty), BoFieldTypes) = BoFieldTypes.db_Date Then
                            If CDate(lpVal) = #12/30/1899# OrElse CDate(lpVal) = #12:00:00 AM# Then
                                lpVal = ""
                            Else
                                lpVal = Date2Str(CDate(lpVal))
                            End If
                        End If
                    Else

                        ' 14/08/2012 - Contrôle et traduction des valeurs de type EnumValue
                        'Soit le type MAJ dans SAP est BoSBOString, soit le nom du type dans SAP est identique à celui du Bo***Enum dans SAP. Voir thread sur le sujet
                        Dim lTypeSBONameAsBo As String() = {"BoTaxTypes", "BoCorInvItemStatus"}
                        If pTranslateEnum AndAlso (_Type.GetProperty(pProperty).PropertyType.Name.EndsWith("Enum") OrElse Array.IndexOf(lTypeSBONameAsBo, _Type.GetProperty(pProperty).PropertyType.Name) > -1) Then
                            lPropType = System.Type.GetType("SAPbobsCOM." & _Type.GetProperty(pProperty).PropertyType.Name & ",Interop.SAPbobsCOM", False, True)
                            Try
                                lpVal = [Enum].GetName(lPropType, oSBObob.ConvertValidValueToEnumValue(_Type.GetProperty(pProperty).PropertyType.Name, lpVal))
                            Catch ex As System.Exception
                                AddLog("XMLHelper.clsDocument.SetProp(" & pProperty & "," & pVal & ") : ConvertValidValueToEnumValue a échoué, on considère que c'est une EnumValue qui a été transmise ; pour de meilleurs performance, systématiquement envoyer la valeur présente en base et non la valeur de la EnumValue. (" & ex.Message & ")", BIS.MES_ERROR)
                                lpVal = [Enum].GetName(lPropType, CInt(lpVal))
                            End Try

                        ElseIf pReformatDate AndAlso _Type.GetProperty(pProperty).PropertyType.Name = "DateTime" Then
                            'Préférer GetTypeName pour le type simple? => NON car ne supporte pas les chaines au format 1 Janvier 2013
                            If CDate(lpVal) = #12/30/1899# OrElse CDate(lpVal) = #12:00:00 AM# Then
                                ' Unlike the header SetProp, CDate is applied here with no IsDate
                                ' check and no # retry, so the text must already parse as a date.
                                lpVal = ""
                            Else
                                lpVal = Date2Str(CDate(lpVal))
                            End If
                        End If
                    End If
            End Select

            ' Writing with no current row moves to row 0, adding a row when the container is
            ' empty.
            If _Row Is Nothing Then SetCurrentLine(0)
            lPropNode = _Row(pProperty)

            If lPropNode Is Nothing Then
                lPropNode = Doc.XMLDoc.CreateNode(XmlNodeType.Element, pProperty, "")
                lPropNode.InnerText = lpVal
                _Row.AppendChild(lPropNode)
            Else
                lPropNode.InnerText = lpVal
            End If

            lPropNode.Attributes.RemoveAll()
            lPropNode.Attributes.Append(Doc.XMLDoc.CreateAttribute("OPT1_VALUE_RELEVANT"))
            lPropNode.Attributes("OPT1_VALUE_RELEVANT").Value = "TRUE"
        End Sub
        ''' <summary>
        ''' Same test as the header PropValueIsRelevant, applied to the current row.
        ''' </summary>
        Public Overrides Function PropValueIsRelevant(pProperty As String) As Boolean
            Dim lPropNode As XmlNode
            With Doc
                If _Row Is Nothing Then Me.SetCurrentLine(0)
                lPropNode = _Row(pProperty)
                If lPropNode Is Nothing Then
                    Return False
                Else
                    If lPropNode.Attributes("OPT1_VALUE_RELEVANT") Is Nothing OrElse lPropNode.Attributes("OPT1_VALUE_RELEVANT").Value <> "TRUE" Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End With
        End Function
        Public Overrides Function GetProp(pProperty As String, Optional pTranslateEnum As Boolean = True) As String
            Dim lPropNode As XmlNode
            Dim lGetProp As String
            With Doc
                If _Row Is Nothing Then Me.SetCurrentLine(0)
                lPropNode = _Row(pProperty)
                If lPropNode Is Nothing Then
                    lGetProp = ""
                Else
                    ' - Décodage automatique de la valeur lue, pour ne pas retourner codé. On encode toujours depuis cette classe, on peut faire le contraire sans perte de temps
                    lGetProp = System.Web.HttpUtility.HtmlDecode( _
                                                                lPropNode.InnerText _
                                                                )
                End If

                If pTranslateEnum AndAlso Not pProperty.StartsWith("U_") AndAlso _Type.GetProperty(pProperty).PropertyType.Name.EndsWith("Enum") Then
                    ' Unlike in SetProp, only names ending in Enum are parsed here; the extra
                    ' types listed in SetProp come back as stored.
                    Dim lPropType As Type = System.Type.GetType("SAPbobsCOM." & _Type.GetProperty(pProperty).PropertyType.Name & ",Interop.SAPbobsCOM", False, True)
                    lGetProp = [Enum].Parse(lPropType, lGetProp)
                End If

                Return lGetProp
            End With
        End Function
        Public Overrides Function PropExists(pProperty As String) As Boolean
            If _Row Is Nothing Then Me.SetCurrentLine(0)
            If _Row(pProperty) Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function
        Public Overrides Sub RemoveProp(pProperty As String)
            If _Row Is Nothing Then Me.SetCurrentLine(0)
            If PropExists(pProperty) Then _Row.RemoveChild(_Row(pProperty))
        End Sub
        Public Sub RemoveUserFields(Optional pSaufSiPresentDansCetteListe() As String = Nothing)
            Dim lNode As XmlNode
            If _Row Is Nothing Then Me.SetCurrentLine(0)
            For Each lNode In _Row.SelectNodes("node()[starts-with(name(),'U_')]")
                If pSaufSiPresentDansCetteListe Is Nothing OrElse Array.IndexOf(pSaufSiPresentDansCetteListe, lNode.Name) < 0 Then
                    RemoveProp(lNode.Name)
                End If
            Next
        End Sub
#End Region

        ' --------------------------------------------------------------------------------------------------------------
        'COMMED - DOC/HEADER
        Public AddWithoutCheckingNode As Boolean = False

        ' --------------------------------------------------------------------------------------------------------------
        'COMMED - CURRENTLINE
        Private _CurrentLine As Integer = -1
        ''' <summary>
        ''' Every assignment, even to the same index, calls CurrentLine_Changed, where
        ''' clsDocumentLines rebuilds its batch and serial views.
        ''' </summary>
        Public Property CurrentLine As Integer
            Get
                Return _CurrentLine
            End Get
            Private Set(value As Integer)
                _CurrentLine = value
                CurrentLine_Changed()
            End Set
        End Property
        ''' <summary>
        ''' Hook for subclasses, called after CurrentLine changes; it is empty here.
        ''' </summary>
        Public Overridable Sub CurrentLine_Changed()

        End Sub
        ''' <summary>
        ''' Unless AddWithoutCheckingNode is set, the container is looked up again and created when
        ''' missing. The path is split at its last slash: /BOM/BO/TaxExtension gives parent /BOM/BO
        ''' and element TaxExtension. With the flag set, the cached container must already exist.
        ''' The new row goes last and becomes current.
        ''' </summary>
        Public Overridable Sub Add()
            If Not AddWithoutCheckingNode Then
                _Rows = Doc.XMLDoc.SelectSingleNode(_XPath)
                If _Rows Is Nothing Then
                    Dim lBeginXPath As String = _XPath.Substring(0, _XPath.LastIndexOf("/"))
                    Dim lEndXPath As String = _XPath.Substring(_XPath.LastIndexOf("/") + 1) ' "row"
                    Doc.XMLDoc.SelectSingleNode(lBeginXPath).AppendChild(Doc.XMLDoc.CreateNode(XmlNodeType.Element, lEndXPath, ""))
                    _Rows = Doc.XMLDoc.SelectSingleNode(_XPath)
                End If
            End If
            _Row = Doc.XMLDoc.CreateNode(XmlNodeType.Element, "row", "")
            _Rows.AppendChild(_Row)
            ' _Row is set before CurrentLine, so the change hook already sees the new row.
            CurrentLine = Count - 1
        End Sub
        Public Overridable Sub Delete()
            ' The row now at the same index becomes current, or the last row, or none (-1) when
            ' none is left. _Row follows before CurrentLine is set, so the batch and serial views
            ' are built on that row; with no row left it is cleared, and the next write adds one.
            _Rows.RemoveChild(_Row)
            ' With five rows and row 4 current, four rows remain after deletion and row 3 becomes
            ' current. With row 2 current, the former row 3 takes index 2.
            If Count > 0 Then _Row = _Rows.SelectNodes("row").Item(Min(_CurrentLine, Count - 1))
            CurrentLine = Min(_CurrentLine, Count - 1)
            If Count = 0 Then _Row = Nothing
        End Sub
        Public Overridable ReadOnly Property Count As Integer
            Get
                ' 05/03/2014 Pour les sous-DI-API-objets comme SpecialLines, l'info SBO est intégrée dans un nœud standard
                ' on part du principe que si le nœud standard est présent, les DI-API-objets sont au moins censés exister
                '      => Analyse : si le doc initial ne contenait AUCUNE special line, il y a un souci au niveau de la lib SBO qui est donc contournée ici
                If _Rows Is Nothing Then Return 0
                ' Counts only row elements, not other children.
                Return _Rows.SelectNodes("row").Count
            End Get
        End Property
        ''' <summary>
        ''' Asking for index 0 on an empty container adds a row first. An index past the end leaves
        ''' _Row as Nothing, since XmlNodeList.Item returns Nothing there, while CurrentLine still
        ''' takes the index.
        ''' </summary>
        Public Overridable Sub SetCurrentLine(pIndex As Integer)
            If pIndex = 0 AndAlso Count = 0 Then Add()
            _Row = _Rows.SelectNodes("row").Item(pIndex)
            CurrentLine = pIndex
        End Sub
        ''' <summary>
        ''' Scans the rows from the first and stops at the first whose field text equals pFieldValue
        ''' exactly; rows without the field are passed over. Not found gives False, or an exception
        ''' when asked for. Any exception, the not-found one included, is wrapped with the field
        ''' name, value and stack text. A match goes through the overridable SetCurrentLine, so
        ''' subclasses can move a partner too.
        ''' </summary>
        Public Overridable Function SetCurrentLineByField(pFieldName As String, pFieldValue As String, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            Dim lNumLigne As Integer = 0
            Dim lLigneFound As Boolean = False
            Dim lNode As XmlNode

            Try
                While lNumLigne < Count AndAlso Not lLigneFound
                    lNode = _Rows.SelectNodes("row").Item(lNumLigne)(pFieldName)
                    If lNode IsNot Nothing Then lLigneFound = lNode.InnerText = pFieldValue
                    If Not lLigneFound Then lNumLigne += 1
                End While
                If lLigneFound Then
                    SetCurrentLine(lNumLigne)
                    Return True
                Else
                    If pExceptionIfNotFound Then Throw New System.Exception("Not found")
                End If
            Catch ex As System.Exception
                Throw New System.Exception(pFieldName & " " & pFieldValue & " not found : " & ex.Message & ex.StackTrace, ex)
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Same scan, but both fields must match on the same row.
        ''' </summary>
        Public Overridable Function SetCurrentLineBy2Fields(pField1Name As String, pField1Value As String, pField2Name As String, pField2Value As String, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            Dim lNumLigne As Integer = 0
            Dim lLigneFound As Boolean = False
            Dim lNode As XmlNode

            Try
                While lNumLigne < Count AndAlso Not lLigneFound
                    lNode = _Rows.SelectNodes("row").Item(lNumLigne)(pField1Name)
                    If lNode IsNot Nothing Then lLigneFound = lNode.InnerText = pField1Value
                    If lLigneFound Then
                        lNode = _Rows.SelectNodes("row").Item(lNumLigne)(pField2Name)
                        If lNode Is Nothing Then
                            lLigneFound = False
                        Else
                            lLigneFound = lNode.InnerText = pField2Value
                        End If
                    End If
                    If Not lLigneFound Then lNumLigne += 1
                End While
                If lLigneFound Then
                    SetCurrentLine(lNumLigne)
                    Return True
                Else
                    If pExceptionIfNotFound Then Throw New System.Exception("Not found")
                End If
            Catch ex As System.Exception
                Throw New System.Exception(pField1Name & "=" & pField1Value & " + " & pField2Name & "=" & pField2Value & "  not found : " & ex.Message & ex.StackTrace, ex)
            End Try
            Return False
        End Function
        Public Overridable Sub MoveCurrentLineToIndex(pIndex As Integer)
            ' Works on ChildNodes, while Count uses row elements only, so the container must hold
            ' nothing but row elements. The current row is inserted before the node now at pIndex,
            ' or before the one after it when moving forward, so that it ends at pIndex; past the
            ' end, InsertBefore with Nothing appends it.
            _Rows.InsertBefore(_Rows.ChildNodes.Item(_CurrentLine), _Rows.ChildNodes.Item(If(pIndex > _CurrentLine, pIndex + 1, pIndex)))
            CurrentLine = pIndex
        End Sub
        ''' <summary>
        ''' Inserts an empty row before the child at pIndex and makes it current; past the end,
        ''' InsertBefore with Nothing appends the row. Like MoveCurrentLineToIndex, it counts
        ''' ChildNodes rather than row elements.
        ''' </summary>
        Public Overridable Sub InsertToIndex(pIndex As Integer)
            _Row = Doc.XMLDoc.CreateNode(XmlNodeType.Element, "row", "")
            _Rows.InsertBefore(_Row, _Rows.ChildNodes.Item(pIndex))
            CurrentLine = pIndex
        End Sub
        ''' <summary>
        ''' Open rows lose LineNum, while closed rows (bost_Close) keep it. LineStatus is read as
        ''' stored, since the tax and address extensions have no such property; a row without it
        ''' counts as open.
        ''' </summary>
        Public Overridable Sub RemoveAllLineNum()
            'On délie le substituant de la ligne d'OA
            For lCount As Integer = 0 To Count - 1
                SetCurrentLine(lCount)
                If GetProp("LineStatus", False) <> "bost_Close" Then RemoveProp("LineNum")
            Next
        End Sub
    End Class
#End Region

#Region "Classe Document - Lignes"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsDocumentLines
        Inherits clsObjectWithRows

        ''' <summary>
        ''' UDF types come from QUT1, and reflection uses IDocument_Lines. The per-line expenses
        ''' wrapper works on the container that InitSousObjets has ensured. The global batch and
        ''' serial collections must already exist on pDoc, since their references are copied here.
        ''' </summary>
        Public Sub New(pDoc As clsDocument)
            MyBase.New(pDoc, "/BOM/BO/Document_Lines", "QUT1", GetType(IDocument_Lines))
            Expenses = New clsLinesAdditionalExpenses(pDoc)
            GlobalBatchNumbers = pDoc.Lines_BatchNumbers
            GlobalSerialNumbers = pDoc.Lines_SerialNumbers
        End Sub
        ' ------------------------------------------------------------------------------------------------------------------------------

        ' ------------------------------------------------------------------------------------------------------------------------------
        'COMMED - CURRENTLINE
        Public Overloads Function SetCurrentLineByNum(LineNum As Integer, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            ' LineNum is matched as Integer.ToString text, so 5 matches "5", which is what
            ' SetPropINTEGER stores.
            Return SetCurrentLineByField("LineNum", LineNum.ToString, pExceptionIfNotFound)
        End Function
        ''' <summary>
        ''' New views are built on each change of current line. Each view captures its
        ''' BaseLineNumber when built and starts with nothing written, so writing again after
        ''' returning to a line adds another global row.
        ''' </summary>
        Public Overrides Sub CurrentLine_Changed()
            MyBase.CurrentLine_Changed()
            ' --------------------------------------------------
            'BATCH_NUMBERS ET SERIAL_NUMBERS
            BatchNumbers = New clsLineBatchNumbers(Me)
            SerialNumbers = New clsLineSerialNumbers(Me)
            ' ------------------------------------------------------------------------------------------------------------------------------
        End Sub
        ' ------------------------------------------------------------------------------------------------------------------------------

        ' ------------------------------------------------------------------------------------------------------------------------------
        'PROPRIETES
        Public Property LineNum As Integer
            Get
                Return GetPropINTEGER("LineNum")
            End Get
            Set(value As Integer)
                SetPropINTEGER("LineNum", value)
            End Set
        End Property
        Public Property VisualOrder As Integer
            Get
                Return GetPropINTEGER("VisualOrder")
            End Get
            Set(value As Integer)
                SetPropINTEGER("VisualOrder", value)
            End Set
        End Property
        Public Property ItemCode As String
            Get
                Return GetProp("ItemCode")
            End Get
            Set(value As String)
                SetProp("ItemCode", value)
            End Set
        End Property
        Public Property DiscountPercent As Double
            Get
                Return GetPropDOUBLE("DiscountPercent")
            End Get
            Set(value As Double)
                SetPropDOUBLE("DiscountPercent", value)
            End Set
        End Property
        Public Property UnitPrice As Double
            Get
                Return GetPropDOUBLE("UnitPrice")
            End Get
            Set(value As Double)
                SetPropDOUBLE("UnitPrice", value)
            End Set
        End Property
        Public Property Price As Double
            Get
                Return GetPropDOUBLE("Price")
            End Get
            Set(value As Double)
                SetPropDOUBLE("Price", value)
            End Set
        End Property
        Public Property Quantity As Double
            Get
                Return GetPropDOUBLE("Quantity")
            End Get
            Set(value As Double)
                SetPropDOUBLE("Quantity", value)
            End Set
        End Property
        Public Property LineTotal As Double
            Get
                Return GetPropDOUBLE("LineTotal")
            End Get
            Set(value As Double)
                SetPropDOUBLE("LineTotal", value)
            End Set
        End Property
        Public Property VatGroup As String
            Get
                Return GetProp("VatGroup")
            End Get
            Set(value As String)
                SetProp("VatGroup", value)
            End Set
        End Property
        Public Property WarehouseCode As String
            Get
                Return GetProp("WarehouseCode")
            End Get
            Set(value As String)
                SetProp("WarehouseCode", value)
            End Set
        End Property
        Public Property SalesPersonCode As String
            Get
                Return GetProp("SalesPersonCode")
            End Get
            Set(value As String)
                SetProp("SalesPersonCode", value)
            End Set
        End Property
        Public Property TreeType As BoItemTreeTypes
            Get
                Dim lTreeType As String = GetProp("TreeType")
                Dim lPropType As Type
                ' An absent or empty TreeType reads as iNotATree. GetProp does not parse the value
                ' first, because BoItemTreeTypes does not end in Enum.
                If lTreeType = "" Then
                    Return BoItemTreeTypes.iNotATree
                Else
                    lPropType = System.Type.GetType("SAPbobsCOM.BoItemTreeTypes,Interop.SAPbobsCOM", False, True)
                    Return [Enum].Parse(lPropType, lTreeType)
                End If
            End Get
            Set(value As BoItemTreeTypes)
                Dim lPropType As Type = System.Type.GetType("SAPbobsCOM.BoItemTreeTypes,Interop.SAPbobsCOM", False, True)
                ' Stores the member name, for example iSalesTree. SetProp passes it through
                ' unchanged, since this type name is not treated as an enum there.
                SetProp("TreeType", [Enum].GetName(lPropType, value))
            End Set
        End Property
        Public Property LineType As Integer
            Get
                Dim lPropType As Type = System.Type.GetType("SAPbobsCOM.BoDocLineType,Interop.SAPbobsCOM", False, True)
                ' The stored text is parsed as a BoDocLineType member name.
                Return [Enum].Parse(lPropType, GetProp("LineType"))
            End Get
            Set(value As Integer)
                Dim lPropType As Type = System.Type.GetType("SAPbobsCOM.BoDocLineType,Interop.SAPbobsCOM", False, True)
                SetProp("LineType", [Enum].GetName(lPropType, value))
            End Set
        End Property
        ' ------------------------------------------------------------------------------------------------------------------------------

        ' ------------------------------------------------------------------------------------------------------------------------------
        'EXPENSES
        Public Expenses As clsLinesAdditionalExpenses
        ' ------------------------------------------------------------------------------------------------------------------------------

        ' ------------------------------------------------------------------------------------------------------------------------------
        'BATCH_NUMBERS ET SERIAL_NUMBERS
        Public GlobalBatchNumbers As clsGlobalBatchNumbers
        Public GlobalSerialNumbers As clsGlobalSerialNumbers

        ''' <summary>
        ''' Views for the current line only, rebuilt by CurrentLine_Changed.
        ''' </summary>
        Public BatchNumbers As clsLineBatchNumbers
        Public SerialNumbers As clsLineSerialNumbers
        ' --------

        Public Class clsLineBatchNumbers
            Private _GlobalBatchNumbers As clsGlobalBatchNumbers
            ''' <summary>
            ''' Line number written into each global row that this view adds.
            ''' </summary>
            Private _BaseLineNumber As Object = -1
            Friend ReadOnly Property BaseLineNumber As Integer
                Get
                    Return _BaseLineNumber
                End Get
            End Property

            Private _Line As clsDocumentLines
            Protected ReadOnly Property Line As clsDocumentLines
                Get
                    Return _Line
                End Get
            End Property

            ''' <summary>
            ''' BaseLineNumber is the line's LineNum when it reads as non-zero, else the current
            ''' position. A line with LineNum 7 gives 7; a line at position 2 whose LineNum reads as
            ''' 0, or cannot be read, gives 2.
            ''' </summary>
            Public Sub New(pLine As clsDocumentLines)
                _Line = pLine
                _GlobalBatchNumbers = _Line.Doc.Lines_BatchNumbers

                ' Valeur du numéro de ligne avant Ajout (du réel=>demodif dans obj), pour Add
                Dim lAncienNumeroLigne As Integer = 0
                Try
                    lAncienNumeroLigne = _Line.LineNum
                Catch
                End Try
                If lAncienNumeroLigne <> 0 Then
                    _BaseLineNumber = lAncienNumeroLigne
                Else
                    _BaseLineNumber = _Line.CurrentLine
                End If
            End Sub
            ' ------------------------------------------------------------------------------------------------------------------------------

            ' --------------------------------------------------------------------------------------------------------------
            'PROPRIETES GENERIQUES
            Private _Initialized As Boolean = False
            ''' <summary>
            ''' The first write through this view adds a global row tagged with BaseLineNumber.
            ''' Every write then goes to whichever global row is current, which is that row only
            ''' while nothing else has moved the shared collection.
            ''' </summary>
            Public Sub SetProp(pProperty As String, pVal As String, Optional pTranslateEnum As Boolean = True, Optional pReformatDate As Boolean = True)
                If Not _Initialized Then Add()
                _GlobalBatchNumbers.SetProp(pProperty, pVal, pTranslateEnum, pReformatDate)
            End Sub
            Public Function PropValueIsRelevant(pProperty As String) As Boolean
                ' Before this view has written anything, reads give False and "" even when global
                ' rows for this line exist.
                If Not _Initialized Then Return False
                Return _GlobalBatchNumbers.PropValueIsRelevant(pProperty)
            End Function
            Public Function GetProp(pProperty As String) As String
                If Not _Initialized Then Return ""
                Return _GlobalBatchNumbers.GetProp(pProperty)
            End Function
            ' --------------------------------------------------------------------------------------------------------------

            ' --------------------------------------------------------------------------------------------------------------
            'ADD
            Public Sub Add()
                ' Add makes the new global row current before BaseLineNumber is written to it.
                _GlobalBatchNumbers.Add()
                _GlobalBatchNumbers.SetProp("BaseLineNumber", BaseLineNumber.ToString)
                _Initialized = True
            End Sub
            ' ------------------------------------------------------------------------------------------------------------------------------

            ' --------------------------------------------------------------------------------------------------------------
            'PROPRIETES
            Public Property BatchNumber As String
                Get
                    Return GetProp("BatchNumber")
                End Get
                Set(value As String)
                    SetProp("BatchNumber", value)
                End Set
            End Property
            Public Property Quantity As String
                Get
                    Return GetProp("Quantity")
                End Get
                Set(value As String)
                    SetProp("Quantity", value)
                End Set
            End Property
            ' ------------------------------------------------------------------------------------------------------------------------------

        End Class
        ''' <summary>
        ''' Same design as clsLineBatchNumbers, over the document's global serial-number rows.
        ''' </summary>
        Public Class clsLineSerialNumbers
            Private _GlobalSerialNumbers As clsGlobalSerialNumbers
            Private _BaseLineNumber As Object = -1
            Friend ReadOnly Property BaseLineNumber As Integer
                Get
                    Return _BaseLineNumber
                End Get
            End Property

            Private _Line As clsDocumentLines
            Protected ReadOnly Property Line As clsDocumentLines
                Get
                    Return _Line
                End Get
            End Property

            ''' <summary>
            ''' Same BaseLineNumber rule as in the batch view.
            ''' </summary>
            Public Sub New(pLine As clsDocumentLines)
                _Line = pLine
                _GlobalSerialNumbers = _Line.Doc.Lines_SerialNumbers

                ' Valeur du numéro de ligne avant Ajout (du réel=>demodif dans obj), pour Add
                Dim lAncienNumeroLigne As Integer = 0
                Try
                    lAncienNumeroLigne = _Line.LineNum
                Catch
                End Try
                If lAncienNumeroLigne <> 0 Then
                    _BaseLineNumber = lAncienNumeroLigne
                Else
                    _BaseLineNumber = _Line.CurrentLine
                End If
            End Sub
            ' ------------------------------------------------------------------------------------------------------------------------------

            ' --------------------------------------------------------------------------------------------------------------
            'PROPRIETES GENERIQUES
            Private _Initialized As Boolean = False
            Public Sub SetProp(pProperty As String, pVal As String, Optional pTranslateEnum As Boolean = True, Optional pReformatDate As Boolean = True)
                ' Same lazy add as in the batch view: the first write creates the tagged global
                ' row.
                If Not _Initialized Then Add()
                _GlobalSerialNumbers.SetProp(pProperty, pVal, pTranslateEnum, pReformatDate)
            End Sub
            Public Function PropValueIsRelevant(pProperty As String) As Boolean
                If Not _Initialized Then Return False
                Return _GlobalSerialNumbers.PropValueIsRelevant(pProperty)
            End Function
            Public Function GetProp(pProperty As String) As String
                If Not _Initialized Then Return ""
                Return _GlobalSerialNumbers.GetProp(pProperty)
            End Function
            ' --------------------------------------------------------------------------------------------------------------

            ' --------------------------------------------------------------------------------------------------------------
            'ADD
            Public Sub Add()
                _GlobalSerialNumbers.Add()
                _GlobalSerialNumbers.SetProp("BaseLineNumber", BaseLineNumber.ToString)
                _Initialized = True
            End Sub
            ' ------------------------------------------------------------------------------------------------------------------------------

            ' --------------------------------------------------------------------------------------------------------------
            'PROPRIETES
            Public Property InternalSerialNumber As String
                Get
                    Return GetProp("InternalSerialNumber")
                End Get
                Set(value As String)
                    SetProp("InternalSerialNumber", value)
                End Set
            End Property
            Public Property SystemSerialNumber As String
                Get
                    Return GetProp("SystemSerialNumber")
                End Get
                Set(value As String)
                    SetProp("SystemSerialNumber", value)
                End Set
            End Property
            Public Property ManufacturerSerialNumber As String
                Get
                    Return GetProp("ManufacturerSerialNumber")
                End Get
                Set(value As String)
                    SetProp("ManufacturerSerialNumber", value)
                End Set
            End Property
            Public Property SerialNumber As String
                Get
                    Return GetProp("SerialNumber")
                End Get
                Set(value As String)
                    SetProp("SerialNumber", value)
                End Set
            End Property
            Public Property Quantity As String
                Get
                    Return GetProp("Quantity")
                End Get
                Set(value As String)
                    SetProp("Quantity", value)
                End Set
            End Property
            ' ------------------------------------------------------------------------------------------------------------------------------

            ' ------------------------------------------------------------------------------------------------------------------------------
            'REMOVE USERFIELDS
            Public Sub RemoveUserFields(Optional pSaufSiPresentDansCetteListe() As String = Nothing)
                ' Acts on every global serial row, not only on those of this line.
                _GlobalSerialNumbers.RemoveUserFields(pSaufSiPresentDansCetteListe)
            End Sub
            ' ------------------------------------------------------------------------------------------------------------------------------

        End Class
    End Class
#End Region

#Region "Classe Document - Lignes spéciales"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsDocumentSpecialLines
        Inherits clsObjectWithRows

        Public Sub New(pDoc As clsDocument)
            ' UDF types come from QUT10, and reflection uses IDocument_SpecialLines.
            ' RenumCurrentLigne relies on AfterLineNumber here to keep special lines on their
            ' anchor.
            MyBase.New(pDoc, "/BOM/BO/Document_SpecialLines", "QUT10", GetType(IDocument_SpecialLines))
        End Sub

        ' ------------------------------------------------------------------------------------------------------------------------------
        'COMMED - CURRENTLINE
        Public Overloads Function SetCurrentLineByNum(LineNum As Integer, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            ' Matched as text, as in the lines' SetCurrentLineByNum.
            Return SetCurrentLineByField("LineNum", LineNum.ToString, pExceptionIfNotFound)
        End Function
        Public Overrides Sub CurrentLine_Changed()
            ' Adds nothing to the base hook.
            MyBase.CurrentLine_Changed()
        End Sub
        ' ------------------------------------------------------------------------------------------------------------------------------

        ' ------------------------------------------------------------------------------------------------------------------------------
        'PROPRIETES
        Public Property LineType As BoDocSpecialLineType
            Get
                Dim lPropType As Type = System.Type.GetType("SAPbobsCOM.BoDocSpecialLineType,Interop.SAPbobsCOM", False, True)
                Return [Enum].Parse(lPropType, GetProp("LineType"))
            End Get
            Set(value As BoDocSpecialLineType)
                Dim lPropType As Type = System.Type.GetType("SAPbobsCOM.BoDocSpecialLineType,Interop.SAPbobsCOM", False, True)
                SetProp("LineType", [Enum].GetName(lPropType, value))
            End Set
        End Property
        Public Property LineNum As Integer
            Get
                Return GetPropINTEGER("LineNum")
            End Get
            Set(value As Integer)
                SetPropINTEGER("LineNum", value)
            End Set
        End Property
        Public Property AfterLineNumber As Integer
            Get
                Return GetPropINTEGER("AfterLineNumber")
            End Get
            Set(value As Integer)
                ' Written through SetPropINTEGER, so the stored text matches the number text that
                ' RenumCurrentLigne searches for.
                SetPropINTEGER("AfterLineNumber", value)
            End Set
        End Property
        Public Property LineText As String
            Get
                Return GetProp("LineText")
            End Get
            Set(value As String)
                SetProp("LineText", value)
            End Set
        End Property
        ' ------------------------------------------------------------------------------------------------------------------------------
    End Class
#End Region

#Region "Classe Document - Lignes et documents - Frais supplémentaires"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsAdditionalExpenses
        Inherits clsObjectWithRows

        Public Sub New(pDoc As clsDocument)
            ' Header expenses under DocumentsAdditionalExpenses, with UDF types from QUT3.
            MyBase.New(pDoc, "/BOM/BO/DocumentsAdditionalExpenses", "QUT3", GetType(IDocumentsAdditionalExpenses))
        End Sub

        ' ------------------------------------------------------------------------------------------------------------------------------
        Public Overloads Function SetCurrentLineByExpenseCode(ExpenseCode As Integer, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            Return SetCurrentLineByField("ExpenseCode", ExpenseCode.ToString, pExceptionIfNotFound)
        End Function
        Public Property ExpenseCode As Integer
            Get
                Return xVal(GetProp("ExpenseCode"))
            End Get
            Set(value As Integer)
                ' The Integer reaches the String parameter by implicit conversion, so 12 becomes
                ' "12" with no leading space, unlike the Str used by LineTotal.
                SetProp("ExpenseCode", value)
            End Set
        End Property
        Public Property LineTotal As Double
            Get
                Return xVal(GetProp("LineTotal"))
            End Get
            Set(value As Double)
                SetProp("LineTotal", Str(value))
            End Set
        End Property
        ' ------------------------------------------------------------------------------------------------------------------------------
    End Class
#End Region

#Region "Classe Lignes de Document - Lignes et documents - Frais supplémentaires"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsLinesAdditionalExpenses
        Inherits clsObjectWithRows

        Public Sub New(pDoc As clsDocument)
            ' Line expenses under Document_LinesAdditionalExpenses, with UDF types from QUT2.
            MyBase.New(pDoc, "/BOM/BO/Document_LinesAdditionalExpenses", "QUT2", GetType(IDocument_LinesAdditionalExpenses))
        End Sub

        ' ------------------------------------------------------------------------------------------------------------------------------
        Public Overloads Function SetCurrentLineByExpenseCode(ExpenseCode As Integer, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            Return SetCurrentLineByField("ExpenseCode", ExpenseCode.ToString, pExceptionIfNotFound)
        End Function
        Public Property ExpenseCode As Integer
            Get
                Return xVal(GetProp("ExpenseCode"))
            End Get
            Set(value As Integer)
                SetProp("ExpenseCode", value)
            End Set
        End Property
        Public Property LineTotal As Double
            Get
                Return xVal(GetProp("LineTotal"))
            End Get
            Set(value As Double)
                SetProp("LineTotal", Str(value))
            End Set
        End Property
        ' ------------------------------------------------------------------------------------------------------------------------------
    End Class
#End Region

#Region "Classe TaxExtension - TRIGGER sur AddressExtension"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsTaxExtension
        Inherits clsObjectWithRows

        ''' <summary>
        ''' Partner wrapper and the tax-to-address name map, both set by the constructor.
        ''' </summary>
        Private _AddressExtension As clsAddressExtension = Nothing
        Private _htCorresp As Hashtable = Nothing

        ''' <summary>
        ''' Builds its address partner, passing itself so the partner does not build another tax
        ''' extension, and stores the partner in pDoc.AddressExtension. Both sides use table QUT12
        ''' for UDF types.
        ''' </summary>
        Public Sub New(pDoc As clsDocument)
            MyBase.New(pDoc, "/BOM/BO/TaxExtension", "QUT12", GetType(ITaxExtension))
            pDoc.AddressExtension = New clsAddressExtension(pDoc, Me)
            _AddressExtension = pDoc.AddressExtension
            _htCorresp = pDoc.htCorrespTaxAdr
        End Sub
        ''' <summary>
        ''' StreetNo names go only to the address side: a name ending in B becomes BillToStreetNo,
        ''' any other becomes ShipToStreetNo. Other names are stored here, then copied to the mapped
        ''' address name when that value differs.
        ''' </summary>
        Public Overrides Sub SetProp(pProperty As String, pVal As String, Optional pTranslateEnum As Boolean = True, Optional pReformatDate As Boolean = True)
            ' Nothing becomes an empty string, so the later Trim in SetProp has a value to work
            ' on.
            If pVal Is Nothing Then pVal = ""
            If pProperty.StartsWith("StreetNo", StringComparison.CurrentCultureIgnoreCase) Then
                If pProperty.EndsWith("B", StringComparison.CurrentCultureIgnoreCase) Then
                    _AddressExtension.SetProp("BillToStreetNo", pVal, pTranslateEnum, pReformatDate)
                Else
                    _AddressExtension.SetProp("ShipToStreetNo", pVal, pTranslateEnum, pReformatDate)
                End If
            Else
                MyBase.SetProp(pProperty, pVal, pTranslateEnum, pReformatDate)
                If _htCorresp.ContainsKey(pProperty) Then
                    Dim lPropAE As String = _htCorresp(pProperty)
                    ' This comparison stops the back-and-forth. When CityS is set to Lyon, the
                    ' address side stores ShipToCity, maps back to CityS, finds Lyon already there
                    ' and stops. The raw pVal is what gets copied.
                    If _AddressExtension.GetProp(lPropAE) <> MyBase.GetProp(pProperty) Then
                        _AddressExtension.SetProp(_htCorresp(pProperty), pVal, pTranslateEnum, pReformatDate)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Keeps both containers at the same row count; the partner's True overload only adds
        ''' there, without calling back.
        ''' </summary>
        Public Overrides Sub Add()
            MyBase.Add()
            _AddressExtension.Add(True)
        End Sub
        ''' <summary>
        ''' Flag pattern used by every paired method here: True means the call comes from the
        ''' partner and only this side acts, while False behaves like the synchronised override.
        ''' </summary>
        Public Overloads Sub Add(pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.Add()
            Else
                Add()
            End If
        End Sub
        Public Overrides Sub Delete()
            ' Both sides delete their current row, so they end on the same index only if they were
            ' on the same one before.
            MyBase.Delete()
            _AddressExtension.Delete(True)
        End Sub
        Public Overloads Sub Delete(pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.Delete()
            Else
                Delete()
            End If
        End Sub
        Public Overrides Sub SetCurrentLine(pIndex As Integer)
            ' MyBase.SetCurrentLine may call the overridden Add when the container is empty, which
            ' adds to both sides before the partner moves to the same index.
            MyBase.SetCurrentLine(pIndex)
            _AddressExtension.SetCurrentLine(pIndex, True)
        End Sub
        Public Overloads Sub SetCurrentLine(pIndex As Integer, pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.SetCurrentLine(pIndex)
            Else
                SetCurrentLine(pIndex)
            End If
        End Sub
        Public Overrides Sub InsertToIndex(pIndex As Integer)
            MyBase.InsertToIndex(pIndex)
            _AddressExtension.InsertToIndex(pIndex, True)
        End Sub
        Public Overloads Sub InsertToIndex(pIndex As Integer, pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.InsertToIndex(pIndex)
            Else
                InsertToIndex(pIndex)
            End If
        End Sub

        Public Overrides Sub MoveCurrentLineToIndex(pIndex As Integer)
            ' Both sides move the same index, so their rows stay paired only while both containers
            ' were already in matching order.
            MyBase.MoveCurrentLineToIndex(pIndex)
            _AddressExtension.MoveCurrentLineToIndex(pIndex, True)
        End Sub
        Public Overloads Sub MoveCurrentLineToIndex(pIndex As Integer, pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.MoveCurrentLineToIndex(pIndex)
            Else
                MoveCurrentLineToIndex(pIndex)
            End If
        End Sub
        Public Overrides Sub RemoveAllLineNum()
            MyBase.RemoveAllLineNum()
            _AddressExtension.RemoveAllLineNum(True)
        End Sub
        Public Overloads Sub RemoveAllLineNum(pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.RemoveAllLineNum()
            Else
                RemoveAllLineNum()
            End If
        End Sub

        Public Overrides Function SetCurrentLineByField(pFieldName As String, pFieldValue As String, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            ' The partner is moved to this side's CurrentLine whether or not a row was found; on a
            ' miss, CurrentLine is unchanged.
            Dim lResultat As Boolean = MyBase.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            _AddressExtension.SetCurrentLine(Me.CurrentLine, True)
            Return lResultat
        End Function
        Public Overloads Function SetCurrentLineByField(pFieldName As String, pFieldValue As String, pExceptionIfNotFound As Boolean, pFromAddressExtension As Boolean) As Boolean
            If pFromAddressExtension Then
                Return MyBase.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            Else
                Return SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            End If
        End Function
        Public Overrides Function SetCurrentLineBy2Fields(pField1Name As String, pField1Value As String, pField2Name As String, pField2Value As String, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            ' Unlike SetCurrentLineByField, this leaves the partner's current row where it is.
            Return MyBase.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
        End Function
        Public Overloads Function SetCurrentLineBy2Fields(pField1Name As String, pField1Value As String, pField2Name As String, pField2Value As String, pExceptionIfNotFound As Boolean, pFromAddressExtension As Boolean) As Boolean
            If pFromAddressExtension Then
                Return MyBase.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
            Else
                Return SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
            End If
        End Function
    End Class
#End Region

#Region "Classe AdressExtension - TRIGGER sur TaxExtension"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsAddressExtension
        Inherits clsObjectWithRows

        Private _TaxExtension As clsTaxExtension = Nothing
        Private _htCorresp As Hashtable = Nothing

        Public Sub New(pDoc As clsDocument, Optional pTaxExtension As clsTaxExtension = Nothing)
            ' With no partner given, the document's tax extension is used, and created when
            ' missing. That new tax extension builds its own address partner and stores it in
            ' pDoc.AddressExtension.
            MyBase.New(pDoc, "/BOM/BO/AddressExtension", "QUT12", GetType(IAddressExtension))
            If pTaxExtension Is Nothing Then
                If pDoc.TaxExtension Is Nothing Then pDoc.TaxExtension = New clsTaxExtension(pDoc)
                _TaxExtension = pDoc.TaxExtension
            Else
                _TaxExtension = pTaxExtension
            End If
            _htCorresp = pDoc.htCorrespAdrTax
        End Sub

        Public Overrides Sub SetProp(pProperty As String, pVal As String, Optional pTranslateEnum As Boolean = True, Optional pReformatDate As Boolean = True)
            ' Mirror of the tax side: the value is stored here, then copied to the mapped tax name
            ' when that value differs. This side has no StreetNo redirection and no Nothing check.
            MyBase.SetProp(pProperty, pVal, pTranslateEnum, pReformatDate)
            If _htCorresp.ContainsKey(pProperty) Then
                Dim lPropTE As String = _htCorresp(pProperty)
                If _TaxExtension.GetProp(lPropTE) <> MyBase.GetProp(pProperty) Then
                    _TaxExtension.SetProp(_htCorresp(pProperty), pVal, pTranslateEnum, pReformatDate)
                End If
            End If
        End Sub
        Public Overrides Sub Add()
            ' Adding on this side adds the tax row too, through the partner's True overload.
            MyBase.Add()
            _TaxExtension.Add(True)
        End Sub
        Public Overloads Sub Add(pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.Add()
            Else
                Add()
            End If
        End Sub
        Public Overrides Sub Delete()
            MyBase.Delete()
            _TaxExtension.Delete(True)
        End Sub
        Public Overloads Sub Delete(pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.Delete()
            Else
                Delete()
            End If
        End Sub
        Public Overrides Sub SetCurrentLine(pIndex As Integer)
            MyBase.SetCurrentLine(pIndex)
            _TaxExtension.SetCurrentLine(pIndex, True)
        End Sub
        Public Overloads Sub SetCurrentLine(pIndex As Integer, pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.SetCurrentLine(pIndex)
            Else
                SetCurrentLine(pIndex)
            End If
        End Sub
        Public Overrides Sub InsertToIndex(pIndex As Integer)
            MyBase.InsertToIndex(pIndex)
            _TaxExtension.InsertToIndex(pIndex, True)
        End Sub
        Public Overloads Sub InsertToIndex(pIndex As Integer, pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.InsertToIndex(pIndex)
            Else
                InsertToIndex(pIndex)
            End If
        End Sub
        Public Overrides Sub MoveCurrentLineToIndex(pIndex As Integer)
            MyBase.MoveCurrentLineToIndex(pIndex)
            _TaxExtension.MoveCurrentLineToIndex(pIndex, True)
        End Sub
        Public Overloads Sub MoveCurrentLineToIndex(pIndex As Integer, pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.MoveCurrentLineToIndex(pIndex)
            Else
                MoveCurrentLineToIndex(pIndex)
            End If
        End Sub
        Public Overrides Sub RemoveAllLineNum()
            MyBase.RemoveAllLineNum()
            _TaxExtension.RemoveAllLineNum(True)
        End Sub
        Public Overloads Sub RemoveAllLineNum(pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.RemoveAllLineNum()
            Else
                RemoveAllLineNum()
            End If
        End Sub
        Public Overrides Function SetCurrentLineByField(pFieldName As String, pFieldValue As String, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            Dim lResultat As Boolean = MyBase.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            _TaxExtension.SetCurrentLine(Me.CurrentLine, True)
            Return lResultat
        End Function
        Public Overloads Function SetCurrentLineByField(pFieldName As String, pFieldValue As String, pExceptionIfNotFound As Boolean, pFromTaxExtension As Boolean) As Boolean
            If pFromTaxExtension Then
                Return MyBase.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            Else
                Return SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            End If
        End Function
        Public Overrides Function SetCurrentLineBy2Fields(pField1Name As String, pField1Value As String, pField2Name As String, pField2Value As String, Optional pExceptionIfNotFound As Boolean = False) As Boolean
            Return MyBase.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
        End Function
        Public Overloads Function SetCurrentLineBy2Fields(pField1Name As String, pField1Value As String, pField2Name As String, pField2Value As String, pExceptionIfNotFound As Boolean, pFromTaxExtension As Boolean) As Boolean
            If pFromTaxExtension Then
                Return MyBase.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
            Else
                Return SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
            End If
        End Function
    End Class
#End Region

#Region "CLasse GlobalBatchNumbers"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsGlobalBatchNumbers
        Inherits clsObjectWithRows
        Public Sub New(pDoc As clsDocument)
            ' Document-wide batch rows under /BOM/BO/BatchNumbers; each line view adds rows here
            ' tagged with its BaseLineNumber.
            MyBase.New(pDoc, "/BOM/BO/BatchNumbers", "OBTN", GetType(IBatchNumbers))
        End Sub
    End Class
#End Region

#Region "CLasse GlobalSerialNumbers"
    ' --------------------------------------------------------------------------------------------------------------
    Public Class clsGlobalSerialNumbers
        Inherits clsObjectWithRows
        Public Sub New(pDoc As clsDocument)
            ' Document-wide serial rows under /BOM/BO/SerialNumbers, filled the same way by the
            ' line views.
            MyBase.New(pDoc, "/BOM/BO/SerialNumbers", "OSRN", GetType(ISerialNumbers))
        End Sub
        ''' <summary>
        ''' Works directly on the nodes of every row, not through the current row, and needs the
        ''' container to exist, which InitSousObjets ensures.
        ''' </summary>
        Public Sub RemoveUserFields(Optional pSaufSiPresentDansCetteListe() As String = Nothing)
            For Each lNodeRow As XmlNode In _Rows.SelectNodes("row")
                For Each lNode As XmlNode In lNodeRow.SelectNodes("node()[starts-with(name(),'U_')]")
                    If pSaufSiPresentDansCetteListe Is Nothing OrElse Array.IndexOf(pSaufSiPresentDansCetteListe, lNode.Name) < 0 Then
                        lNodeRow.RemoveChild(lNode)
                    End If
                Next
            Next
        End Sub
    End Class
#End Region

End Class

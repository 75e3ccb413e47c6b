' Copies an existing sales quotation into a new one through the DI API's XML export and import,
' and saves and restores SAP Business One form state, position and size as settings grouped under
' an application name. DuplicateClosedQuotations_ByDocNum turns a DocNum into a DocEntry, hands it
' to the DocEntry version, then turns the new DocEntry back into a DocNum. FormSaveSettings writes
' FormsStates and FormsSettings keys that FormLoadSettings applies to a live form and
' FormXMLLoadSettings applies to form XML before creation, so all three must use the same
' application name, key name and storage choice. The quotation and contract methods report
' failures through the shared LastErrorNum, LastErrorString and LastErrorSource fields, with an
' empty or False result.
Imports System.Data.SqlClient
Imports System.Xml

Imports IXVINOR_ClassLib.Objets
Imports IXVINOR_ClassLib.MySQL

Partial Public Class SBOTools

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Duplique un document devis clos ou géré par pré-devis visé et clos en nouveau
    ''' devis actif copie conforme.
    ''' </summary>
    ''' <param name="pDocEntry">DocEntry du devis source à dupliquer.</param>
    ''' <param name="pNewSouche">Souche de numérotation du devis à créer</param>
    ''' <param name="pInitDate">Renseigne à la date du jour les date de pièce, de comptabilité et d'échéance</param>
    ''' <returns>DocEntry du devis créé ou vide si création ratée.</returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Shared Function DuplicateClosedQuotations_ByDocEntry(ByVal pDocEntry As String, Optional ByVal pNewSouche As Integer = -1, Optional ByVal pInitDate As Boolean = False) As String
        ' vQut holds the source quotation and vNewQut the empty document that receives the edited
        ' XML; both COM objects are released before each return.
        Dim vQut As SAPbobsCOM.Documents
        Dim vNewQut As SAPbobsCOM.Documents

        Dim vXML As New XmlDocument
        Dim vNewNode As XmlNode

        ' Set first so any error recorded below is tagged with the source DocEntry and series;
        ' pNewSouche shows as -1 when the source series is kept.
        LastErrorSource = "DuplicateClosedQuotations(" & pDocEntry & ", " & pNewSouche.ToString & ")"
        vQut = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQuotations)
        vNewQut = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQuotations)

        ' A missing quotation returns an empty string with LastErrorNum 0, and a DocEntry that is
        ' not numeric makes CInt throw.
        If vQut.GetByKey(CInt(pDocEntry)) = False Then
            LastErrorNum = 0
            LastErrorString = "Devis " & pDocEntry & " inaccessible."
            SBOTools.ReleaseComObject(vQut)
            SBOTools.ReleaseComObject(vNewQut)
            Return ("")
        End If

        ' Export/import mode with XMLAsString makes GetAsXML return a string in the same shape
        ' that ReadXml accepts later, so it can be edited and fed back.
        SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
        SBOcomp.XMLAsString = True
        vXML.InnerXml = StrCleanInnerXML(vQut.GetAsXML, False)

        XMLRemoveReadOnly(vXML, "Documents", "/BOM/BO", Nothing)

        ' A path starting with // searches the whole document and returns the first match, and
        ' RemoveChild only takes a direct child of the first row, so each removal expects its
        ' element inside that first row.
        vXML.SelectSingleNode("//row").RemoveChild(vXML.SelectSingleNode("//DocumentSubType"))
        vXML.SelectSingleNode("//row").RemoveChild(vXML.SelectSingleNode("//WareHouseUpdateType"))
        vXML.SelectSingleNode("//row").RemoveChild(vXML.SelectSingleNode("//NumberOfInstallments"))
        ' -1 means keep the source series; any other value replaces the Series text, e.g. 12 gives
        ' <Series>12</Series>.
        If pNewSouche <> -1 Then
            vXML.SelectSingleNode("//row").SelectSingleNode("//Series").InnerText = pNewSouche.ToString
        End If
        vXML.SelectSingleNode("//row").RemoveChild(vXML.SelectSingleNode("//SalesPersonCode"))
        ' When the source number was not typed by hand (HandWritten is tNO), DocNum is dropped so
        ' the new quotation is numbered by its series; a hand-typed number is copied unchanged.
        If vXML.SelectSingleNode("//row").SelectSingleNode("//HandWritten").InnerText = "tNO" Then vXML.SelectSingleNode("//row").RemoveChild(vXML.SelectSingleNode("//DocNum"))

        ' LineNum and LineStatus are removed from every line so the imported lines are numbered
        ' and given a status as new lines rather than carrying the source values.
        For Each vNewNode In vXML.SelectNodes("/BOM/BO/Document_Lines/row")
            If vNewNode.SelectSingleNode("LineNum") IsNot Nothing Then vNewNode.RemoveChild(vNewNode.SelectSingleNode("LineNum"))
            If vNewNode.SelectSingleNode("LineStatus") IsNot Nothing Then vNewNode.RemoveChild(vNewNode.SelectSingleNode("LineStatus"))
        Next

        SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
        SBOcomp.XMLAsString = True
        ' The export settings are set again just before ReadXml; index 0 selects the first
        ' business object in the XML string.
        vNewQut.Browser.ReadXml(StrCleanInnerXMLForDIAPI(vXML.OuterXml), 0)

        ' Only when pInitDate is set do the document, due and tax dates become the current date
        ' and time; otherwise the source dates are kept.
        If pInitDate Then
            vNewQut.DocDate = Now
            vNewQut.DocDueDate = Now
            vNewQut.TaxDate = Now
        End If
        ' Add returns 0 on success, and GetNewObjectKey then gives the DocEntry of the created
        ' quotation as a string.
        If (vNewQut.Add = 0) Then
            DuplicateClosedQuotations_ByDocEntry = SBOcomp.GetNewObjectKey
        Else
            ' The DI API error goes into the shared error fields, and the edited XML is written to
            ' the temp folder as dbg_qut_xml.xml, overwriting any earlier copy, so the rejected
            ' payload can be inspected.
            SBOcomp.GetLastError(LastErrorNum, LastErrorString)
            vXML.Save(My.Computer.FileSystem.SpecialDirectories.Temp & "\dbg_qut_xml.xml")
            DuplicateClosedQuotations_ByDocEntry = ""
        End If

        SBOTools.ReleaseComObject(vQut)
        SBOTools.ReleaseComObject(vNewQut)
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Duplique un document devis clos ou géré par pré-devis visé et clos en nouveau
    ''' devis actif copie conforme.
    ''' </summary>
    ''' <param name="pDocNum">DocNum du devis source à dupliquer.</param>
    ''' <param name="pNewSouche">Souche de numérotation du devis à créer</param>
    ''' <param name="pInitDate">Renseigne à la date du jour les date de pièce, de comptabilité et d'échéance</param>
    ''' <returns>DocNum du devis créé ou vide si création ratée.</returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Shared Function DuplicateClosedQuotations_ByDocNum(ByVal pDocNum As Integer, Optional ByVal pNewSouche As Integer = -1, Optional ByVal pInitDate As Boolean = False) As String
        ' The DocEntry version sets its own LastErrorSource once called, so this label only tags
        ' the lookup failure below.
        LastErrorSource = "DuplicateClosedQuotations(pDocNum=" & pDocNum.ToString & ")"
        Dim vNewDocEntry As String
        Dim vRcs As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        ' EoF right after DoQuery means no quotation carries this DocNum; otherwise the first
        ' row's DocEntry is used.
        vRcs.DoQuery("SELECT ""DocEntry"" FROM ""OQUT"" WHERE ""DocNum""=" & StrClean(pDocNum, False))
        If vRcs.EoF Then
            LastErrorString = "Devis N°" & pDocNum & " introuvable."
            LastErrorNum = -1
            SBOTools.ReleaseComObject(vRcs)
            Return ("")
        End If
        ' An empty result means the copy failed; the error fields already hold the cause recorded
        ' by the DocEntry version.
        vNewDocEntry = DuplicateClosedQuotations_ByDocEntry(vRcs.Fields.Item("DocEntry").Value.ToString, pNewSouche, pInitDate)
        If vNewDocEntry = "" Then
            SBOTools.ReleaseComObject(vRcs)
            Return ("")
        End If
        ' The new DocEntry is read back so the caller gets the DocNum.
        vRcs.DoQuery("SELECT ""DocNum"" FROM ""OQUT"" WHERE ""DocEntry""=" & vNewDocEntry)
        If vRcs.EoF Then
            LastErrorString = "Nouvau devis DocEntry=" & vNewDocEntry & " introuvable."
            LastErrorNum = -1
            SBOTools.ReleaseComObject(vRcs)
            Return ("")
        End If
        ' The field value is converted to the String return type, so DocNum 1045 comes back as
        ' "1045".
        DuplicateClosedQuotations_ByDocNum = vRcs.Fields.Item("DocNum").Value
        SBOTools.ReleaseComObject(vRcs)
    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initialise le prochain code contrat à la valeur maxi existante
    ''' </summary>
    ''' <returns>Réussite ou non</returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Shared Function CorrectServiceContractNextKey() As Boolean
        Dim vRcs As SAPbobsCOM.Recordset = Nothing

        Try
            vRcs = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            ' AutoKey is the next number the system hands to object type 190, so it becomes
            ' highest ContractID + 1: with contracts up to 41, the next one gets 42. If OCTR has
            ' no rows, the next one gets 1.
            vRcs.DoQuery("UPDATE ""ONNM"" SET ""AutoKey""=(SELECT COALESCE(MAX(""ContractID""),0)+1 FROM ""OCTR"") WHERE ""ObjectCode""='190'")
            ' True is reached only after DoQuery completes without raising; a failing query or COM
            ' call goes to the handler below.
            CorrectServiceContractNextKey = True
            SBOTools.ReleaseComObject(vRcs)
        Catch ex As Exception
            LastErrorNum = -1
            LastErrorSource = ex.StackTrace
            LastErrorString = "Echec à la correction du prochain numéro de contrat : " & ex.Message
            ' vRcs starts as Nothing, so this release is skipped when GetBusinessObject itself
            ' failed.
            If vRcs IsNot Nothing Then SBOTools.ReleaseComObject(vRcs)
            Return (False)
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Enregistre les état et position d'un formulaire dans une clé de Registre, via
    ''' IXVINOR_ClassLib.Objets.LocalSaveSetting ou IXVINOR_ClassLib.Objets.GlobalSaveSetting,
    ''' pour les faire persister entre sessions.
    ''' </summary>
    ''' <param name="pFormUID">UID du formulaire à sauvegarder</param>
    ''' <param name="pAppName">Nom du groupe de paramètres (par exemple Mon_Add_On)</param>
    ''' <param name="pOnlyIfNotCentered">Si vrai, les coordonnées ne seront persistées 
    ''' que si le formulaire n'est pas parfaitement centré à l'écran. Ne concerne que 
    ''' les coordonnées X, Y, et non les dimensions W et H.</param>
    ''' <param name="pSaveInGlobal">S'il est vrai, utilise GlobalSaveSetting, sinon 
    ''' utilise LocalSaveSetting.</param>
    ''' <param name="pForceKeyName">Surcharger le nom de la clé de persistence. 
    ''' si "", la valeur par défaut sera le FormType du formulaire.</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Shared Sub FormSaveSettings(ByVal pAppName As String, ByVal pFormUID As String, Optional ByVal pOnlyIfNotCentered As Boolean = True, Optional ByVal pSaveInGlobal As Boolean = False, Optional ByVal pForceKeyName As String = "")
        Dim vWidth, vLeft As Integer
        Dim vHeight, vTop As Integer
        Dim vCWidth, vCHeight As Integer
        Dim vForm As SAPbouiCOM.Form

        Dim vInitX, vInitY As Integer
        Dim vApplicationWidth, vApplicationHeight As Integer
        Dim vForceKeyName, vTypeEx As String
        Dim vCentered As Boolean

        ' The desktop size is the reference for the centred position that the form's current size
        ' would give.
        vApplicationWidth = SBOapp.Desktop.Width
        vApplicationHeight = SBOapp.Desktop.Height
        vForm = SBOapp.Forms.Item(pFormUID)
        vTypeEx = vForm.TypeEx
        vForceKeyName = IIf(pForceKeyName = "", vTypeEx, pForceKeyName)

        vWidth = vForm.Width
        vHeight = vForm.Height
        vCWidth = vForm.ClientWidth
        vCHeight = vForm.ClientHeight
        vLeft = vForm.Left
        vTop = vForm.Top

        ' Assigning the Double quotient to an Integer rounds ties to the even number: a 1920-wide
        ' desktop and an 805-wide form give 557.5, stored as 558.
        vInitX = (vApplicationWidth - vWidth) / 2
        vInitY = (vApplicationHeight - vHeight) / 2
        ' The form counts as centred only when both Left and Top equal these values exactly; a
        ' one-pixel move makes it not centred.
        vCentered = vLeft = vInitX And vTop = vInitY

        ' Si minimzed ne retient rien (ça arrive quand la sauvegarde intervient
        ' alors qu'un formulaire "enfant" est en cours d'affichage.
        If vForm.State = SAPbouiCOM.BoFormStateEnum.fs_Minimized Then Exit Sub

        ' Both branches write the same keys: the state under FormsStates with the key name, and
        ' geometry under FormsSettings as key.X, .Y, .W, .H, .client_W and .client_H, e.g. 139.X
        ' for key name 139.
        If pSaveInGlobal = True Then
            ' Sauvegarde GLOBALE
            GlobalSaveSetting(pAppName, "FormsStates", vForceKeyName, CInt(vForm.State), Nothing)
            ' A maximized form records only its state, so the position and size saved while it was
            ' restored stay for the next restore.
            If vForm.State = SAPbouiCOM.BoFormStateEnum.fs_Maximized Then Exit Sub
            ' With pOnlyIfNotCentered True, a centred form writes no geometry at all, so W, H and
            ' the client sizes are skipped along with X and Y and any earlier stored values
            ' remain.
            If pOnlyIfNotCentered = False OrElse vCentered = False Then
                GlobalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vLeft, Nothing)
                GlobalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vTop, Nothing)
                GlobalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".W", vWidth, Nothing)
                GlobalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".H", vHeight, Nothing)
                GlobalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".client_W", vCWidth, Nothing)
                GlobalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".client_H", vCHeight, Nothing)
            End If
        Else
            ' Sauvegarde LOCALE
            LocalSaveSetting(pAppName, "FormsStates", vForceKeyName, CInt(vForm.State))
            If vForm.State = SAPbouiCOM.BoFormStateEnum.fs_Maximized Then Exit Sub
            If pOnlyIfNotCentered = False OrElse vCentered = False Then
                LocalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vLeft)
                LocalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vTop)
                LocalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".W", vWidth)
                LocalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".H", vHeight)
                LocalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".client_W", vCWidth)
                LocalSaveSetting(pAppName, "FormsSettings", vForceKeyName & ".client_H", vCHeight)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Applies what FormSaveSettings stored to a form that already exists; the key name defaults to
    ''' the form's TypeEx.
    ''' </summary>
    Public Shared Sub FormLoadSettings(ByVal pAppName As String, ByVal pFormUID As String, Optional ByVal pCenterByDefault As Boolean = True, Optional ByVal pLoadFromGlobal As Boolean = False, Optional ByVal pForceKeyName As String = "")
        Dim vInitX, vInitY As Integer
        Dim vApplicationWidth, vApplicationHeight As Integer
        Dim vWidth, vHeight As Integer
        Dim vForm As SAPbouiCOM.Form
        Dim vTypeEx, vForceKeyName As String
        ' vDefaultX and vDefaultY are never assigned, so they stay 0 and the non-centred fallback
        ' is the desktop's top-left corner.
        Dim vDefaultY, vDefaultX As Integer

        vApplicationWidth = SBOapp.Desktop.Width
        vApplicationHeight = SBOapp.Desktop.Height
        vForm = SBOapp.Forms.Item(pFormUID)

        vTypeEx = vForm.TypeEx
        vForceKeyName = IIf(pForceKeyName = "", vTypeEx, pForceKeyName)
        vWidth = vForm.Width
        vHeight = vForm.Height

        ' These centred coordinates are used only as defaults when no X or Y was saved, as on the
        ' first opening.
        vInitX = (vApplicationWidth - vWidth) / 2
        vInitY = (vApplicationHeight - vHeight) / 2

        If pLoadFromGlobal = True Then
            ' Any saved state other than fs_Restore maximizes the form and skips position and
            ' size; with no saved state the fs_Restore default leads to the restore branch.
            If GlobalGetSetting(pAppName, "FormsStates", vForceKeyName, SAPbouiCOM.BoFormStateEnum.fs_Restore, Nothing) _
              <> SAPbouiCOM.BoFormStateEnum.fs_Restore Then
                vForm.State = SAPbouiCOM.BoFormStateEnum.fs_Maximized
            Else
                ' Restaurer les settings globals.
                If pCenterByDefault Then
                    vForm.Left = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vInitX, Nothing)
                    vForm.Top = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vInitY, Nothing)
                Else
                    vForm.Left = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vDefaultX, Nothing)
                    vForm.Top = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vDefaultY, Nothing)
                End If
                ' Saved width and height are applied only to forms with a fixed border style, each
                ' falling back to the current size when missing.
                If vForm.BorderStyle = SAPbouiCOM.BoFormBorderStyle.fbs_Fixed Then
                    SBOTools.UI.Forms.Resize(vForm, GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".W", vWidth, Nothing), GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".H", vHeight, Nothing))
                End If
            End If
        ElseIf LocalGetSetting(pAppName, "FormsStates", vForceKeyName, SAPbouiCOM.BoFormStateEnum.fs_Restore) _
          <> SAPbouiCOM.BoFormStateEnum.fs_Restore Then
            vForm.State = SAPbouiCOM.BoFormStateEnum.fs_Maximized
        Else
            ' Restaurer les settings locaux.
            If pCenterByDefault Then
                vForm.Left = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vInitX)
                vForm.Top = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vInitY)
            Else
                vForm.Left = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vDefaultX)
                vForm.Top = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vDefaultY)
            End If
            If vForm.BorderStyle = SAPbouiCOM.BoFormBorderStyle.fbs_Fixed Then
                SBOTools.UI.Forms.Resize(vForm, LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".W", vWidth), LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".H", vHeight))
            End If
        End If
        SBOTools.UI.Forms.CorrigeFormSize(vForm)
    End Sub

    ''' <summary>
    ''' Writes the saved position and size into the form XML in place before the form is created;
    ''' unlike FormLoadSettings it never reads the saved state.
    ''' </summary>
    Public Shared Sub FormXMLLoadSettings(ByVal pAppName As String, ByRef pFormXML As XmlDocument, Optional ByVal pCenterByDefault As Boolean = True, Optional ByVal pLoadFromGlobal As Boolean = False, Optional ByVal pForceKeyName As String = "")
        Dim vInitX, vInitY As Integer
        Dim vApplicationWidth, vApplicationHeight As Integer
        Dim vWidth, vHeight As Integer
        Dim vTypeEx, vClientPrefix, vForceKeyName As String
        Dim vDefaultY, vDefaultX As Integer

        vApplicationWidth = SBOapp.Desktop.Width
        vApplicationHeight = SBOapp.Desktop.Height

        vTypeEx = pFormXML.SelectSingleNode("/Application/forms/action/form/@FormType").Value
        vForceKeyName = IIf(pForceKeyName = "", vTypeEx, pForceKeyName)
        vClientPrefix = ""
        ' Without a width attribute, client_width and client_height are used instead and the keys
        ' become key.client_W and key.client_H, the values FormSaveSettings stores from
        ' ClientWidth and ClientHeight.
        If pFormXML.SelectSingleNode("/Application/forms/action/form/@width") Is Nothing Then vClientPrefix = "client_"
        ' The form element must carry the chosen width and height attributes, as well as left, top
        ' and BorderStyle used below, since each is read through .Value directly.
        vWidth = pFormXML.SelectSingleNode("/Application/forms/action/form/@" & vClientPrefix & "width").Value
        vHeight = pFormXML.SelectSingleNode("/Application/forms/action/form/@" & vClientPrefix & "height").Value

        vInitX = (vApplicationWidth - vWidth) / 2
        vInitY = (vApplicationHeight - vHeight) / 2

        If pLoadFromGlobal = True Then
            ' Restaurer les settings globals.
            If pCenterByDefault Then
                pFormXML.SelectSingleNode("/Application/forms/action/form/@left").Value = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vInitX, Nothing)
                pFormXML.SelectSingleNode("/Application/forms/action/form/@top").Value = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vInitY, Nothing)
            Else
                pFormXML.SelectSingleNode("/Application/forms/action/form/@left").Value = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vDefaultX, Nothing)
                pFormXML.SelectSingleNode("/Application/forms/action/form/@top").Value = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vDefaultY, Nothing)
            End If
            ' The BorderStyle attribute text is compared with the enum's numeric value, so only
            ' XML declaring the fixed style gets its saved size.
            If pFormXML.SelectSingleNode("/Application/forms/action/form/@BorderStyle").Value = SAPbouiCOM.BoFormBorderStyle.fbs_Fixed Then
                pFormXML.SelectSingleNode("/Application/forms/action/form/@" & vClientPrefix & "width").Value = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & "." & vClientPrefix & "W", vWidth, Nothing)
                pFormXML.SelectSingleNode("/Application/forms/action/form/@" & vClientPrefix & "height").Value = GlobalGetSetting(pAppName, "FormsSettings", vForceKeyName & "." & vClientPrefix & "H", vHeight, Nothing)
            End If
        Else
            ' Restaurer les settings locaux.
            If pCenterByDefault Then
                pFormXML.SelectSingleNode("/Application/forms/action/form/@left").Value = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vInitX)
                pFormXML.SelectSingleNode("/Application/forms/action/form/@top").Value = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vInitY)
            Else
                pFormXML.SelectSingleNode("/Application/forms/action/form/@left").Value = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".X", vDefaultX)
                pFormXML.SelectSingleNode("/Application/forms/action/form/@top").Value = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & ".Y", vDefaultY)
            End If
            If pFormXML.SelectSingleNode("/Application/forms/action/form/@BorderStyle").Value = SAPbouiCOM.BoFormBorderStyle.fbs_Fixed Then
                pFormXML.SelectSingleNode("/Application/forms/action/form/@" & vClientPrefix & "width").Value = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & "." & vClientPrefix & "W", vWidth)
                pFormXML.SelectSingleNode("/Application/forms/action/form/@" & vClientPrefix & "height").Value = LocalGetSetting(pAppName, "FormsSettings", vForceKeyName & "." & vClientPrefix & "H", vHeight)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Writes "1" or "0" into the form element's visible attribute, which must already exist.
    ''' </summary>
    Public Shared Sub FormXMLSetVisible(ByRef pFormXML As XmlDocument, ByVal Visible As Boolean)
        If Visible Then
            pFormXML.SelectSingleNode("/Application/forms/action/form/@visible").Value = "1"
        Else
            pFormXML.SelectSingleNode("/Application/forms/action/form/@visible").Value = "0"
        End If
    End Sub


    ''' <summary>
    ''' Runs vLoad.Load on a separate thread, polls every 200 ms for at most 50 rounds, about 10
    ''' seconds, then returns whatever vLoad.Form holds; a thread still running is not stopped.
    ''' </summary>
    Public Shared Function LoadFormWithSettings(ByVal pAppName As String, ByRef pFormXML As XmlDocument, Optional ByVal pForceKeyName As String = "") As SAPbouiCOM.Form
        Dim vLoad As New FormLoader
        Dim vLimit As Integer = 50
        vLoad.AppName = pAppName
        vLoad.ForceKeyName = pForceKeyName
        vLoad.XML = pFormXML
        Dim vThread As New System.Threading.Thread(AddressOf vLoad.Load)
        vThread.Start()
        While vThread.IsAlive AndAlso vLimit > 0
            System.Threading.Thread.Sleep(200)
            vLimit -= 1
        End While
        LoadFormWithSettings = vLoad.Form
    End Function


    ''' <summary>
    ''' Deletes the partner's discount group lines whose referenced item group, item property or
    ''' manufacturer is not found, and clears a "-1" default bank code; Update is not called on oBP
    ''' here.
    ''' </summary>
    Public Shared Sub CleanBP(ByRef oBP As SAPbobsCOM.BusinessPartners)
        Dim vIDX As Integer
        Dim vSQL As String
        Dim vRcs As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        vSQL = ""
        ' Lines are visited from last to first so deleting the current line does not shift the
        ' index of a line still to be checked.
        For vIDX = oBP.DiscountGroups.Count - 1 To 0 Step -1
            oBP.DiscountGroups.SetCurrentLine(vIDX)
            Select Case oBP.DiscountGroups.BaseObjectType
                Case SAPbobsCOM.DiscountGroupBaseObjectEnum.dgboItemGroups
                    vSQL = "SELECT 1 FROM ""OITB"" WHERE ""ItmsGrpCod""=" & oBP.DiscountGroups.ObjectEntry.ToString
                Case SAPbobsCOM.DiscountGroupBaseObjectEnum.dgboItemProperties
                    vSQL = "SELECT 1 FROM ""OITG"" WHERE ""ItmsTypCod""=" & oBP.DiscountGroups.ObjectEntry.ToString
                Case SAPbobsCOM.DiscountGroupBaseObjectEnum.dgboManufacturer
                    vSQL = "SELECT 1 FROM ""OMRC"" WHERE ""FirmCode""=" & oBP.DiscountGroups.ObjectEntry.ToString
                ' Other base types run an unfiltered query on OADM, so their lines are kept
                ' whenever that table has a row.
                Case Else
                    vSQL = "SELECT 1 FROM ""OADM"""
            End Select
            vRcs.DoQuery(vSQL)
            If vRcs.EoF Then oBP.DiscountGroups.Delete()
        Next
        ' Trim lets " -1 " match too; the code is then set to Nothing.
        If oBP.DefaultBankCode.Trim = "-1" Then oBP.DefaultBankCode = Nothing
        SBOTools.ReleaseComObject(vRcs)
    End Sub

End Class

' Shared helpers that connect a SAP Business One company, reached through the shared SBOcomp and
' SBOapp objects, with SQL Server, WinForms controls and UI forms. One routine registers a HANA
' linked server on SQL Server from connection settings stored in a user table of the company.
' Other routines fill combo boxes and checked list boxes from company tables, and convert server
' type names to and from the DI enum. Three routines read the same embedded semicolon-separated
' resource to map object type codes, names, table suffixes and document flags; two of them build
' their Hashtable on the first call and keep it in a Static local. A private loader opens a form
' from XML, and an item-event handler passes license form events to LicenseLib.
Imports IXVINOR_ClassLib.Objets
Imports LicenseLib
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class SBOTools

#Region "Create HANA LinkedServer"

    ''' <summary>
    ''' Création d'un Linked Server HANA vers la base SAP
    ''' </summary>
    ''' <param name="pAppname">Nom de l'appli (clé de lecture du paramétrage dans la table [@IXVINOR_SBO_READPARAMS])</param>
    ''' <param name="Adocn">Connection</param>
    ''' <remarks>Nécessite une table de paramètres nommée "@IXVINOR_SBO_READPARAMS" créée sur la base</remarks>
    Public Shared Sub CreateHanaLinkedServer(ByVal pAppname As String, ByVal Adocn As ADODB.Connection, ByVal LinkedServerName As String)

        Dim rsLinkedSrv As ADODB.Recordset
        Dim rsHLink As SAPbobsCOM.Recordset
        Dim epass As Object
        Dim rs As ADODB.Recordset

        'Vérification si Linked Server déjà OK
        rsLinkedSrv = Adocn.Execute("SELECT * FROM master..sysservers where srvname = '" & StrClean(LinkedServerName, False) & "'")
        ' A row in sysservers with this name means the server already exists, so the method
        ' returns before changing its options or login, and edited parameters are never re-applied
        ' to an existing linked server.
        If Not rsLinkedSrv.EOF Then Exit Sub

        'Vérification de la Version de SQL Server
        rs = Adocn.Execute("SELECT SERVERPROPERTY('Edition')")
        ' The edition text read just above later picks the ODBC driver; rsHLink runs on the SAP
        ' company through the DI API, while Adocn runs on SQL Server.
        rsHLink = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)


        ' -- on cré le linked server si et seulement si les tables de 
        ' -- config sont présentes et remplies
        epass = MD5(pAppname & "K¨.", False)
        ' One parameter row per application name supplies login, encrypted password, server and
        ' port; epass, an MD5 of the application name plus a fixed suffix, is the key that
        ' decrypts U_Password here and again for the login mapping.
        rsHLink.DoQuery("Select * from [@IXVINOR_SBO_READPARAMS] where Name='" & StrClean(pAppname, False) & "'")
        If Not rsHLink.EoF Then
            ' A 64-bit SQL Server edition gets the HDBODBC driver; any other edition gets
            ' HDBODBC32.
            If rs.Fields(0).Value.ToString.Contains("64-bit") Then
                ' SERVERNODE joins server and port with a colon, e.g. U_Server "hanahost" and
                ' U_Port "30015" give "SERVERNODE= hanahost:30015", and DATABASE is the connected
                ' company's CompanyDB, so the linked server targets that company.
                Adocn.Execute("EXEC master.dbo.sp_addlinkedserver @server = N'" & StrClean(LinkedServerName, False) & "', @srvproduct=N'" & StrClean(LinkedServerName, False) & "', @provider=N'MSDASQL', @provstr=N'DRIVER={HDBODBC};UID=" & StrClean(rsHLink.Fields.Item("U_Login").Value.ToString, False) & ";PWD=" & StrClean(StrDecrypt(rsHLink.Fields.Item("U_Password").Value.ToString, epass, False), False) & ";SERVERNODE= " & StrClean(rsHLink.Fields.Item("U_Server").Value.ToString, False) & ":" & StrClean(rsHLink.Fields.Item("U_Port").Value.ToString, False) & ";DATABASE=" & StrClean(SBOcomp.CompanyDB, False) & "'")
            Else
                Adocn.Execute("EXEC master.dbo.sp_addlinkedserver @server = N'" & StrClean(LinkedServerName, False) & "', @srvproduct=N'" & StrClean(LinkedServerName, False) & "', @provider=N'MSDASQL', @provstr=N'DRIVER={HDBODBC32};UID=" & StrClean(rsHLink.Fields.Item("U_Login").Value.ToString, False) & ";PWD=" & StrClean(StrDecrypt(rsHLink.Fields.Item("U_Password").Value.ToString, epass, False), False) & ";SERVERNODE= " & StrClean(rsHLink.Fields.Item("U_Server").Value.ToString, False) & ":" & StrClean(rsHLink.Fields.Item("U_Port").Value.ToString, False) & ";DATABASE=" & StrClean(SBOcomp.CompanyDB, False) & "'")
            End If
            ' With useself False and locallogin NULL, every local login is mapped to the single
            ' HANA user and decrypted password from the parameter row.
            Adocn.Execute("EXEC master.dbo.sp_addlinkedsrvlogin @rmtsrvname=N'" & StrClean(LinkedServerName, False) & "',@useself=N'False',@locallogin=NULL,@rmtuser=N'" & StrClean(rsHLink.Fields.Item("U_Login").Value.ToString, False) & "',@rmtpassword='" & StrClean(StrDecrypt(rsHLink.Fields.Item("U_Password").Value.ToString, epass, False), False) & "'")
            ' These options must run after sp_addlinkedserver, because each call names the server
            ' just created; if a call fails the server stays registered with partial options, and
            ' later calls return early at the sysservers check.
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'collation compatible', @optvalue=N'false'")
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'data access', @optvalue=N'true'")
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'dist', @optvalue=N'false'")
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'pub', @optvalue=N'false'")
            ' With rpc and rpc out false, the linked server does not accept remote procedure
            ' calls; it is set up for data access queries.
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'rpc', @optvalue=N'false'")
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'rpc out', @optvalue=N'false'")
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'sub', @optvalue=N'false'")
            ' A timeout of 0 makes SQL Server fall back to its server-wide remote timeout
            ' settings, both here and for query timeout below.
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'connect timeout', @optvalue=N'0'")
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'collation name', @optvalue=null")
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'lazy schema validation', @optvalue=N'false'")
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'query timeout', @optvalue=N'0'")
            ' With use remote collation true and no collation name, character columns keep the
            ' collation reported by the HANA side.
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'use remote collation', @optvalue=N'true'")
            Adocn.Execute("EXEC master.dbo.sp_serveroption @server=N'" & StrClean(LinkedServerName, False) & "', @optname=N'remote proc transaction promotion', @optvalue=N'true'")
        Else
            ' This is reached only when no linked server exists yet and no parameter row matches
            ' pAppname; nothing has been created at that point.
            Throw New Exception("Paramètres insuffisants")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Entries are enum names with their first four characters removed, e.g. "dst_MSSQL2012" is
    ''' shown as "MSSQL2012", which is the form Str2ServerType expects back; pSuppServType keeps
    ''' names containing MSSQL, HANA or both.
    ''' </summary>
    Public Shared Sub CBLoadServerType(ByVal pCB As Windows.Forms.ComboBox, Optional ByVal pSuppServType As SupportedServerType = SupportedServerType.MSSQL)
        Dim ServType As String

        ' A combo box that already has items is left as it is, so repeated calls add no
        ' duplicates.
        If pCB.Items.Count = 0 Then
            For Each ServType In System.Enum.GetNames(GetType(SAPbobsCOM.BoDataServerTypes))
                If (ServType.Contains("MSSQL") AndAlso _
                    (pSuppServType = SupportedServerType.MSSQL OrElse _
                     pSuppServType = SupportedServerType.MSSQL_AND_HANA)) OrElse _
                  (ServType.Contains("HANA") AndAlso _
                   (pSuppServType = SupportedServerType.HANA OrElse _
                    pSuppServType = SupportedServerType.MSSQL_AND_HANA)) Then
                    pCB.Items.Add(ServType.Substring(4))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds every warehouse name, unchecked; codes are read but not stored, so callers can map
    ''' checked items back only by name or position.
    ''' </summary>
    Public Shared Sub CLBLoadStores(ByVal pCLB As Windows.Forms.CheckedListBox)
        Dim oRS As SAPbobsCOM.Recordset

        If pCLB.Items.Count = 0 Then
            oRS = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            oRS.DoQuery("SELECT ""WhsCode"", ""WhsName"" FROM ""OWHS""")
            While Not oRS.EoF
                pCLB.Items.Add(oRS.Fields.Item("WhsName").Value.ToString, False)
                oRS.MoveNext()
            End While
            SBOTools.ReleaseComObject(oRS)
        End If
    End Sub

    ''' <summary>
    ''' Lists the descriptions of the user-defined fields of the table idTable; errors are shown on
    ''' the SAP status bar rather than thrown to the caller.
    ''' </summary>
    Public Shared Sub CLBLoadZU(ByVal pCLB As Windows.Forms.CheckedListBox, ByVal idTable As String)
        Dim oRS As SAPbobsCOM.Recordset
        oRS = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        Try

            If pCLB.Items.Count = 0 Then
                ' Single quotes in idTable are doubled so the value stays inside its string
                ' literal.
                oRS.DoQuery("SELECT ""Descr"" FROM ""CUFD"" TZU WHERE TZU.""TableID"" = '" & Replace(idTable, "'", "''") & "'")
                While Not oRS.EoF
                    pCLB.Items.Add(oRS.Fields.Item("Descr").Value.ToString, False)
                    oRS.MoveNext()
                End While
            End If
            ' The recordset is released whether or not the list was filled, and the Catch releases
            ' it on the error path too.
            SBOTools.ReleaseComObject(oRS)

        Catch ex As Exception
            SBOTools.ReleaseComObject(oRS)
            SBOTools.SetStatusBarMessage("SBOTools : CLBLoadZU : " & ex.Message, CType(20, SAPbouiCOM.BoMessageTime), True)
        End Try
    End Sub


    ''' <summary>
    ''' Fills an empty combo box with every price list name and does nothing if it already has
    ''' items.
    ''' </summary>
    Public Shared Sub CBLoadListePrix(ByVal pCB As Windows.Forms.ComboBox)
        Dim oRS As SAPbobsCOM.Recordset

        If pCB.Items.Count = 0 Then
            oRS = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            oRS.DoQuery("SELECT ""ListName"" FROM ""OPLN""")
            While Not oRS.EoF
                pCB.Items.Add(oRS.Fields.Item("ListName").Value.ToString)
                oRS.MoveNext()
            End While
            SBOTools.ReleaseComObject(oRS)
        End If
    End Sub

    ''' <summary>
    ''' Adds back the "dst_" prefix that ServerType2Str and CBLoadServerType remove, e.g. "HANADB"
    ''' becomes dst_HANADB; a name outside the enum makes Enum.Parse throw.
    ''' </summary>
    Public Shared Function Str2ServerType(ByVal pStr As String) As SAPbobsCOM.BoDataServerTypes
        Return CType([Enum].Parse(GetType(SAPbobsCOM.BoDataServerTypes), "dst_" & pStr), SAPbobsCOM.BoDataServerTypes)
    End Function

    Public Shared Function ServerType2Str(ByVal pType As SAPbobsCOM.BoDataServerTypes) As String
        ' Drops the four-character prefix of the enum name, which is the text shown in
        ' CBLoadServerType.
        Return [Enum].GetName(GetType(SAPbobsCOM.BoDataServerTypes), pType).Substring(4)
    End Function

    ''' <summary>
    ''' Stream over a file embedded in this library (e.g. "resObjectTypesNames.txt"), Nothing if absent.
    ''' </summary>
    Public Shared Function GetEmbeddedFile(ByVal pFileName As String) As IO.Stream
        ' The overload that takes a Type resolves pFileName within that type's namespace.
        Return GetType(SBOTools).Assembly.GetManifestResourceStream(GetType(SBOTools), pFileName)
    End Function

    ''' <summary>
    ''' Builds a table from object type value to name: every value of the DI BoObjectTypes enum,
    ''' plus every row of the resource whose key is not already present.
    ''' </summary>
    Public Shared Function GetObjectTypeList() As Hashtable
        Dim hObjType As Hashtable = New Hashtable
        Dim hName As Hashtable
        Dim SRed As IO.StreamReader
        Dim i As Integer
        Dim line As String
        Dim objType As Type
        Dim objTypeValue As String = "-1"
        Dim objTypeName As String = ""
        Dim s As String
        Try
            hName = New Hashtable
            'lecture du fichier d'association des noms
            SRed = New IO.StreamReader(GetEmbeddedFile("resObjectTypesNames.txt"))
            line = SRed.ReadLine
            ' The first line read is discarded as a header; the loop ends at the first empty line
            ' or at end of stream, where ReadLine returns Nothing, which VB compares equal to "".
            line = SRed.ReadLine
            While line <> ""
                ' A repeated first field makes Hashtable.Add throw, and the outer Catch turns that
                ' into the wrapped exception.
                hName.Add(line.Split(";"c)(0), line.Split(";"c)(1))
                line = SRed.ReadLine
            End While
            SRed.Close()

            ' If the interop type cannot be resolved, objType is Nothing and GetValues throws,
            ' which the outer Catch reports.
            objType = Type.GetType("SAPbobsCOM.BoObjectTypes,Interop.SAPbobsCOM", False, True)
            'pour chaque objType on récupére dans le fichieer correspondant le nom DI
            For i = 0 To [Enum].GetValues(objType).Length - 1
                ' Lookups depend on the string form of the enum value matching the first field of
                ' the file rows.
                objTypeValue = [Enum].GetValues(objType)(i)
                Try
                    objTypeName = hName.Item(objTypeValue).ToString
                Catch ex As Exception
                    ' An enum value missing from the file is still added, with an empty name,
                    ' after a status bar warning.
                    objTypeName = ""
                    SetStatusBarMessage("ObjType " & objTypeValue & " est manquant dans le fichier resObjectTypesNames.txt", CType(5, SAPbouiCOM.BoMessageTime), False)
                End Try

                hObjType.Add(objTypeValue, objTypeName)
            Next

            For Each s In hName.Keys
                ' Hashtable.Item returns Nothing for an absent key, so only file rows not matched
                ' by an enum value are added here.
                If hObjType.Item(s) Is Nothing Then hObjType.Add(s, hName.Item(s).ToString)
            Next

        Catch ex As Exception
            Throw New Exception("GetObjectTypeListe : " & ex.Message & vbNewLine & "StackTrace : " & ex.StackTrace)
        End Try
        Return hObjType
    End Function

    ''' <summary>
    ''' Maps an object name (second field, any case) to its code (first field), e.g. a row "A;B;…"
    ''' turns "b" into "A"; input not found in the file is returned unchanged, so a code passes
    ''' straight through.
    ''' </summary>
    Public Shared Function GetObjectTypeFromStrings(ByVal pStrObjectString As String) As String
        Static hMap As Hashtable
        Dim SRed As IO.StreamReader
        Dim line As String
        Dim lines() As String

        ' The Static table is filled on the first call and reused by every later call for the life
        ' of the process.
        If hMap Is Nothing Then
            hMap = New Hashtable
            SRed = New IO.StreamReader(GetEmbeddedFile("resObjectTypesNames.txt"))
            line = SRed.ReadLine
            line = SRed.ReadLine
            While line <> ""
                lines = line.Split(";"c)
                ' Names are stored upper-cased, so two rows whose names differ only by case make
                ' Add throw here, outside the Try.
                hMap.Add(lines(1).ToUpper, lines(0))
                line = SRed.ReadLine
            End While
            SRed.Close()
        End If

        Try
            If hMap.ContainsKey(pStrObjectString.ToUpper) Then
                Return CStr(hMap.Item(pStrObjectString.ToUpper))
            Else
                Return pStrObjectString
            End If
        Catch ex As Exception
            Throw New Exception("GetObjectTypeFromStrings : L'objType " & pStrObjectString & " n'est pas définit dans le fichier")
        End Try
    End Function

    ''' <summary>
    ''' Turns a user-facing key into the key to use for the object type: when the fourth field is 1
    ''' the key is a DocNum resolved to DocEntry; when it is 0 the key is returned as it is.
    ''' </summary>
    Public Shared Function GetObjectKeyFromStrings(ByVal pStrObjectString As String, ByVal pStrObjectKey As String) As String
        Static hMapKey As Hashtable
        Dim SRed As IO.StreamReader
        Dim line As String
        Dim lines() As String

        If hMapKey Is Nothing Then
            hMapKey = New Hashtable
            SRed = New IO.StreamReader(GetEmbeddedFile("resObjectTypesNames.txt"))
            line = SRed.ReadLine
            line = SRed.ReadLine
            While line <> ""
                lines = line.Split(";"c)
                ' Each value is "third field|fourth field": the table suffix and the document flag
                ' read below.
                hMapKey.Add(lines(0), lines(2) & "|" & lines(3))
                line = SRed.ReadLine
            End While
            SRed.Close()
        End If

        Try
            ' The file's fourth field picks the case. Any failure in this block shows up as the
            ' message of the Catch below, including an unknown object type and the Case Else exception.
            Select Case hMapKey(pStrObjectString).ToString.Split("|"c)(1)
                Case 1
                    ' The table name is "O" plus the third field, e.g. a row "A;B;RDR;1" with key
                    ' "42" queries "ORDR" for DocNum 42; Long.Parse lets only an integer reach the
                    ' SQL text, and any other key throws and ends in the Catch.
                    Return GetSelect("SELECT ""DocEntry"" FROM ""O" & hMapKey(pStrObjectString).ToString.Split("|"c)(0) & """ WHERE ""DocNum"" = " & Long.Parse(pStrObjectKey, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
                Case 0
                    Return pStrObjectKey
                Case Else
                    Throw New Exception("GetObjectKeyFromStrings : L'objType " & pStrObjectString & " n'a pas de statut de document (0 ou 1) dans le fichier.")
            End Select
        Catch ex As Exception
            Throw New Exception("GetObjectKeyFromStrings : L'objType " & pStrObjectString & " n'est pas définit dans le fichier")
        End Try
    End Function

    ''' <summary>
    ''' Reads one business partner address row and returns it formatted by clsAddressFormater, or ""
    ''' when no row matches.
    ''' </summary>
    Public Shared Function GetAddressDescription(ByVal pCardCode As String, ByVal pAddressName As String, ByVal pAddressType As SAPbobsCOM.BoAddressType) As String
        Dim dataMgr As DI.BusinessObjectManager
        Dim rs As SAPbobsCOM.Recordset
        Dim qry As String
        Dim formatter As clsAddressFormater

        dataMgr = New DI.BusinessObjectManager(Nothing)
        Try
            rs = dataMgr.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            ' Any address type other than bo_ShipTo is searched as "B".
            qry = "SELECT * FROM ""CRD1"" WHERE ""CardCode"" = '" & StrClean(pCardCode, False) & "' AND ""Address"" = '" & StrClean(pAddressName, False) & "' AND ""AdresType"" = '" & IIf(pAddressType = SAPbobsCOM.BoAddressType.bo_ShipTo, "S", "B") & "'"
            rs.DoQuery(qry)
            If rs.EoF Then Return ""
            formatter = New clsAddressFormater
            formatter.Titre = pAddressName
            formatter.NRue = GetStr(rs.Fields.Item("StreetNo").Value, False)
            formatter.Rue = GetStr(rs.Fields.Item("Street").Value, False)
            formatter.Batiments = GetStr(rs.Fields.Item("Block").Value, False)
            formatter.Ville = GetStr(rs.Fields.Item("City").Value, False)
            formatter.CP = GetStr(rs.Fields.Item("ZipCode").Value, False)
            formatter.District = GetStr(rs.Fields.Item("County").Value, False)
            formatter.CodeEtatFederal = GetStr(rs.Fields.Item("State").Value, False)
            formatter.CodePays = GetStr(rs.Fields.Item("Country").Value, False)
            formatter.NRue = GetStr(rs.Fields.Item("StreetNo").Value, False)
            formatter.BatimentsEtagePorte = GetStr(rs.Fields.Item("Building").Value, False)
            formatter.CodeLieuFonction = GetStr(rs.Fields.Item("GlblLocNum").Value, False)
            Return formatter.ToString

        Finally
            ' The Finally disposes the manager on every exit, including the early return of "".
            If Not dataMgr Is Nothing Then dataMgr.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Holds the inputs for opening a form from XML; callers set AppName, XML and optionally
    ''' ForceKeyName before calling Load, which fills FormUID and Form.
    ''' </summary>
    Private Class FormLoader
        Friend AppName As String
        Friend XML As System.Xml.XmlDocument
        Friend FormUID As String
        Friend Form As SAPbouiCOM.Form
        Friend ForceKeyName As String = ""

        Friend Sub Load()

            ' The uid attribute must exist at this path; otherwise SelectSingleNode returns
            ' Nothing and reading Value throws.
            FormUID = XML.SelectSingleNode("/Application/forms/action/form/@uid").Value
            'Masque la forme
            FormXMLSetVisible(XML, False)
            'on charge la forme de config dans SBO
            SBOapp.LoadBatchActions(StrCleanInnerXML(XML.InnerXml, False))
            'On charge les données
            FormLoadSettings(AppName, FormUID, True, False, ForceKeyName)
            'affiche la fiche
            Form = SBOforms.Item(FormUID)
            ' The form is made visible only after the batch load and FormLoadSettings, so it is
            ' not shown before its data is loaded.
            Form.Visible = True
        End Sub
    End Class

    ''' <summary>
    ''' Receives every item event of the SAP application but forwards only those from forms of type
    ''' "IXVINOR_Licence"; exceptions are shown in a message box instead of reaching the UI API.
    ''' </summary>
    Private Shared Sub SBOapp_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean) Handles SBOapp.ItemEvent
        Try
            'Traitements interne SBOTOOLS
            If pVal.FormTypeEx = "IXVINOR_Licence" Then
                LicenseLib.FrmLicense_ItemEvent(FormUID, pVal, BubbleEvent)
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, "Exception SBOTOOLS")
        End Try
    End Sub

End Class

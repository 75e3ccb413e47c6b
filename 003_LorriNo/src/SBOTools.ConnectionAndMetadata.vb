Partial Public Class SBOTools

#Region "Champs Privés"
    ''' <summary>
    ''' This field is filled only by ConnectSboAlt and stays Nothing until that method succeeds.
    ''' </summary>
    Private Shared _SBOcomp_Alt As SAPbobsCOM.Company
#End Region

#Region "Champs publics"
    ''' <summary>
    ''' SBOforms is filled by Connect and ConnectOnlyUI along with SBOapp.
    ''' </summary>
    Public Shared SBOforms As SAPbouiCOM.Forms
    ''' <summary>
    ''' The methods in this class write the LastError fields only on failure and never clear them,
    ''' so check the return value first.
    ''' </summary>
    Public Shared LastErrorNum As Integer
    Public Shared LastErrorString As String
    Public Shared LastErrorSource As String
#End Region

#Region "Méthodes Publiques"
    ''' <summary>
    ''' Affiche le message passé en attribut dans la barre de status ainsi que dans la zone de message (ne bloque pas le processus)
    ''' Aucune condition requise
    ''' </summary>
    ''' <param name="pMessage">Message à afficher</param>
    ''' <param name="pTitre">Titre de la zone de message (peut etre omis)</param>
    Public Shared Sub SetMessageBox(ByVal pMessage As String, ByVal pTitre As String)
        ' The status bar is skipped while no UI connection exists, for example before Connect.
        If SBOapp IsNot Nothing Then
            SBOapp.StatusBar.SetText(pMessage, CType(5, SAPbouiCOM.BoMessageTime), SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        End If
        Dim fDialogue As New MessageBox(pMessage, pTitre)
    End Sub

    ''' <summary>
    ''' Connexion générale à l'application SBO
    ''' Conditions requises:
    '''     Exécutable Lancé depuis SBO en tant qu'addon 
    ''' </summary>
    ''' <param name="pConnectionString">Chaîne de connexion à la base pour les add-ons (Si vide -> Master Data Server) par défaut.</param>
    ''' <param name="pForceSBO2005CompatibilityMode">Forcer le mode de connexion SBO2005 => uniquement pour la connexion par UI</param>
    ''' <param name="pDebugLog">Activer le mode debug pour suivre la connexion</param>
    ''' <returns>False si la connexion a échouée</returns>
    Public Overloads Shared Function Connect(Optional ByVal pConnectionString As String = "0030002C0030002C00530041005000420044005F00440061007400650076002C0050004C006F006D0056004900490056", _
                                             Optional ByVal pForceSBO2005CompatibilityMode As Boolean = False, Optional ByVal pDebugLog As Boolean = False) As Boolean
        Try
            If pForceSBO2005CompatibilityMode Then
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : pForceSBO2005CompatibilityMode=True", EventLogEntryType.Information)

                Dim fSBOGui As New SAPbouiCOM.SboGuiApiClass
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : SboGuiApi.Connect", EventLogEntryType.Information)

                fSBOGui.Connect(pConnectionString)
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : SboGuiApi.GetApplication", EventLogEntryType.Information)

                SBOapp = fSBOGui.GetApplication(-1)
                ' UI keeps its own copy of the client (UI.SBOApp), whose events it handles: it follows the client joined here.
                UI.SBOApp = SBOapp
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : New Company", EventLogEntryType.Information)

                Dim fDiCompany As New SAPbobsCOM.CompanyClass
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : GetContextCookie", EventLogEntryType.Information)

                ' Order matters. The cookie comes from the new DI company, the UI client turns it
                ' into a connection context, and that context is passed to the same company before
                ' Connect.
                Dim fStrCookie As String = fDiCompany.GetContextCookie()
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : GetConnectionContext", EventLogEntryType.Information)

                Dim fStrConnectionContext As String = SBOapp.Company.GetConnectionContext(fStrCookie)

                ' Any existing DI connection is closed before the new login. SBOcomp is replaced
                ' only at the success branch below.
                If SBOcomp IsNot Nothing Then
                    If (SBOcomp.Connected) Then
                        If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : Disconnect", EventLogEntryType.Information)

                        SBOcomp.Disconnect()
                    End If
                End If

                Dim ErrCode As Integer
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : SetSboLoginContext", EventLogEntryType.Information)

                ErrCode = fDiCompany.SetSboLoginContext(fStrConnectionContext)
                ' Any nonzero code converts to True. This path returns False without filling the
                ' LastError fields.
                If ErrCode Then
                    Return False
                End If

                SBOforms = SBOapp.Forms()
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : Connect", EventLogEntryType.Information)

                ' Connect returns 0 on success. Any other value is an error code that GetLastError
                ' describes.
                Dim loginRes As Integer = fDiCompany.Connect 'debug
                If loginRes = 0 Then
                    SBOcomp = fDiCompany
                    Return True
                Else
                    LastErrorSource = "SBOTools.Connect"
                    fDiCompany.GetLastError(LastErrorNum, LastErrorString)
                    ' Exact match only. The hint is appended to this one message, not to other
                    ' resource messages.
                    If LastErrorString = "Resource error" Then
                        LastErrorString &= " (essayez de supprimer le répertoire %TEMP%\SM_OBS_DLL et relancez SAP Business One)"
                    End If
                    If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : LastErrorString", EventLogEntryType.Error)

                    Return (False)
                End If
            Else
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : pForceSBO2005CompatibilityMode=False", EventLogEntryType.Information)

                ' The default path reuses the DI connection already opened by the client instead
                ' of logging in separately.
                Dim SboGui As New SAPbouiCOM.SboGuiApi
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : SboGuiApi.Connect(" + pConnectionString + ")", EventLogEntryType.Information)

                SboGui.Connect(pConnectionString)
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : SboGuiApi.GetApplication()", EventLogEntryType.Information)

                SBOapp = SboGui.GetApplication(-1)
                UI.SBOApp = SBOapp
                SBOforms = SBOapp.Forms()
                If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : SboGuiApi.GetDICompany", EventLogEntryType.Information)

                SBOcomp = CType(SBOapp.Company.GetDICompany, SAPbobsCOM.Company)
                Return (True)
            End If
        Catch ex As Exception
            ' Inside the Catch, the Err object reflects the caught exception, so its number, text
            ' and source are copied.
            LastErrorNum = Err.Number
            LastErrorString = Err.Description
            If LastErrorString = "Resource error" Then
                LastErrorString &= " (essayez de supprimer le répertoire %TEMP%\SM_OBS_DLL et relancez SAP Business One)"
            End If
            LastErrorSource = Err.Source
            If (pDebugLog) Then IXVINOR_ClassLib.Objets.AddEventLog("Connect : " + LastErrorString, EventLogEntryType.Error)

            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Connexion à l'application SBO en UI uniquement
    ''' Conditions requises:
    '''     Exécutable Lancé depuis SBO en tant qu'addon
    ''' </summary>
    ''' <param name="pConnectionString">Chaîne de connexion à la base pour les add-ons</param>
    ''' <returns>False si la connexion a échouée</returns>
    Public Overloads Shared Function ConnectOnlyUI(Optional ByVal pConnectionString As String = "0030002C0030002C00530041005000420044005F00440061007400650076002C0050004C006F006D0056004900490056") As Boolean
        Try
            Dim SboGui As New SAPbouiCOM.SboGuiApi
            SboGui.Connect(pConnectionString)
            SBOapp = SboGui.GetApplication(-1)
            UI.SBOApp = SBOapp
            SBOforms = SBOapp.Forms()
            ' SBOcomp is cleared, so every member that uses SBOcomp will fail after a UI-only
            ' connection.
            SBOcomp = Nothing
            Return (True)
        Catch ex As Exception
            LastErrorNum = Err.Number
            LastErrorString = Err.Description
            LastErrorSource = Err.Source
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Se connecte à une base alternative définie en table utilisateur => la nôtre (IXVINOR_TalnCNXPRM)
    ''' </summary>
    ''' <param name="pAppName">Nom de l'application pour laquelle le login est demandé</param>
    ''' <remarks> pName application et TableID défini à partir de ApplicationOf de la DLL utilisée
    '''     Conditions requises:
    '''     - Activer la connexion DiApi pour les add-ons
    '''     - Utiliser IXVINOR_GestForms.StdForms.GestTLog.ConnectSboAlt pour d&#233;finir les logins alternatifs
    ''' </remarks>
    Public Shared Sub ConnectSboAlt(Optional ByVal pAppName As String = "")

        CheckSQLInfo()

        Dim fRSet As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        Dim fTableID As String = pAppName
        ' An empty pAppName falls back to the product name of the running assembly, so each add-on
        ' keeps its own stored login.
        If fTableID = "" Then fTableID = My.Application.Info.ProductName

        ' The key comes from the table ID plus a fixed suffix, so the password stored below can
        ' only be decrypted with the same fTableID. Changing the suffix, the application name or
        ' the product name makes existing stored passwords unreadable.
        Dim fIV As Object = IXVINOR_ClassLib.Objets.MD5(fTableID & "K¨.", False)

        If Not InitLoginTable("IXVINOR_SBOTALTCNXPRM", "Connexion alternative", "UserSAP", "PassSAP") Then Throw New Exception("Echec de la création de la table IXVINOR_SBOTALTCNXPRM : " & SBOcomp.GetLastErrorDescription)
        fRSet.DoQuery("Select * from ""@IXVINOR_SBOTALTCNXPRM"" where ""Code""='" & IXVINOR_ClassLib.Objets.StrClean(fTableID, False) & "'")

        If fRSet.EoF Then

            Dim fAlt As New AskSqlCon
            fAlt.Text = "Connexion alternative pour " & pAppName
            fAlt.LabLog.Text = "Code utilisateur SAP"
            fAlt.LabPass.Text = "Mots de passe"

            If fAlt.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                ' Deleting before inserting keeps a single row per Code, which is one row per
                ' application.
                fRSet.DoQuery("DELETE FROM ""@IXVINOR_SBOTALTCNXPRM"" where ""Code""='" & IXVINOR_ClassLib.Objets.StrClean(fTableID, False) & "'")
                fRSet.DoQuery("INSERT INTO ""@IXVINOR_SBOTALTCNXPRM"" (""Code"", ""Name"", ""U_UserSAP"", ""U_PassSAP"") " & _
                              "VALUES ('" & IXVINOR_ClassLib.Objets.StrClean(fTableID, False) & "','" & IXVINOR_ClassLib.Objets.StrClean(fTableID, False) & "','" & _
                              IXVINOR_ClassLib.Objets.StrClean(fAlt.tSQLLogin.Text, False) & "','" & IXVINOR_ClassLib.Objets.StrClean(IXVINOR_ClassLib.Objets.StrCrypt(fAlt.tSqlPass.Text, fIV), False) & "')")

                ' The row now exists, so the recursive call takes the connection branch.
                ConnectSboAlt(pAppName)

            Else
                Throw New Exception("Connexion alternative non définie")
            End If
        Else
            Dim fAltCompany As New SAPbobsCOM.Company

            With fAltCompany

                If (.Connected) Then .Disconnect()

                ' Server, database, license and language are copied from the main connection, so
                ' the second connection targets the same company database. Only the SAP user and
                ' password differ.
                .DbServerType = SBOcomp.DbServerType
                .Server = SBOcomp.Server
                .UseTrusted = SBOcomp.UseTrusted
                .LicenseServer = SBOcomp.LicenseServer
                .language = SBOcomp.language
                .CompanyDB = SBOcomp.CompanyDB

                ' Database credentials are needed only when trusted authentication is off.
                If Not .UseTrusted Then
                    .DbUserName = SQLLogin
                    .DbPassword = SQLPassword
                End If

                .UserName = fRSet.Fields.Item("U_UserSAP").Value.ToString()
                ' Decrypts with the same fIV used by StrCrypt when the row was inserted, so the
                ' row must have been written under this same fTableID.
                .Password = IXVINOR_ClassLib.Objets.StrDecrypt(fRSet.Fields.Item("U_PassSAP").Value.ToString(), fIV, False)

                Dim errCode As Integer = .Connect()
                If errCode = 0 Then
                    ' _SBOcomp_Alt is set only after a successful Connect and is reset to Nothing
                    ' on failure.
                    _SBOcomp_Alt = fAltCompany
                Else
                    _SBOcomp_Alt = Nothing
                    fAltCompany.GetLastError(LastErrorNum, LastErrorString)
                    If LastErrorString = "Resource error" Then
                        LastErrorString &= " (essayez de supprimer le répertoire %TEMP%\SM_OBS_DLL et relancez SAP Business One)"
                    End If
                    MsgBox("Une erreur est survenue à l'établissement de la connexion : " & LastErrorString)
                    fRSet.DoQuery("DELETE FROM ""@IXVINOR_SBOTALTCNXPRM"" where ""Code""='" & IXVINOR_ClassLib.Objets.StrClean(fTableID, False) & "'")
                    ' The failed row is deleted first, so the recursive call finds no row and asks
                    ' for credentials again. Retries continue until a connection succeeds or the
                    ' user cancels the dialog, which throws.
                    ConnectSboAlt(pAppName)
                End If

            End With
        End If
    End Sub

    ''' <summary>
    ''' Vérifie l'existence d'une table définie par l'utilisateur
    ''' Conditions requises:
    '''     Aucune
    ''' </summary>
    ''' <param name="pNomTable">Nom de la table e rechercher</param>
    ''' <returns>True si la table existe, sinon False</returns>
    Public Shared Function UDTExists(ByVal pNomTable As String) As Boolean
        Dim fc_TCours As Integer
        Dim fCount As Integer
        fCount = SBOcomp.UserTables.Count() 'debug !
        If fCount > 0 Then
            fc_TCours = 0
            ' The scan stops at the last index, so Item stays within 0 to fCount - 1 even though
            ' And evaluates both sides. The comparison ignores case.
            While fc_TCours < fCount - 1 And SBOcomp.UserTables.Item(fc_TCours).TableName.ToUpper <> pNomTable.ToUpper
                fc_TCours = fc_TCours + 1
            End While
            ' The scan ends either on a match or on the last table, so the match is checked again
            ' here.
            Return (SBOcomp.UserTables.Item(fc_TCours).TableName.ToUpper = pNomTable.ToUpper)
        Else
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' Teste l'existence d'une colonne dans une table (c'&#233;est appelable à partir d'un SAPbobsCOM.Document UDF !)
    ''' </summary>
    ''' <param name="pSBO_Objet">Table dans laquelle rechercher la colonne</param>
    ''' <param name="pNomUDF">Nom de la colonne &#224; rechercher</param>
    ''' <returns>True si elle existe sinon False</returns>
    ''' <remarks>pSBO_Objet : Cela peut aussi gérer par exemple lemodule Achat - Document (PurchaseInvoices.UserFields)</remarks>
    Public Overloads Shared Function UDFExists(ByVal pSBO_Objet As Object, ByVal pNomUDF As String) As Boolean
        Dim fc_TCours As Integer
        Dim fCount As Integer
        Dim fNUDF As String
        fNUDF = pNomUDF.ToUpper
        ' The name is upper-cased and prefixed, so "Price" and "u_price" both become "U_PRICE".
        If Not fNUDF.StartsWith("U_") Then fNUDF = "U_" & fNUDF
        fCount = pSBO_Objet.UserFields.Fields.Count
        If fCount > 0 Then
            fc_TCours = 0
            While fc_TCours < fCount - 1 And pSBO_Objet.UserFields.Fields.Item(fc_TCours).Name.ToString.ToUpper <> fNUDF
                fc_TCours = fc_TCours + 1
            End While
            Return (pSBO_Objet.UserFields.Fields.Item(fc_TCours).Name.ToString.ToUpper = fNUDF)
        Else
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' Teste l'existence d'une colonne dans une table de l'application
    ''' </summary>
    ''' <param name="pTable">Table dans laquelle rechercher la colonne</param>
    ''' <param name="pNomUDF">Nom de la colonne a rechercher</param>
    ''' <returns>True si elle existe sinon False</returns>
    ''' <remarks>
    '''     Conditions requises
    '''     # Doit &#234;tre appel&#233; o&#249; la DiCompany est définie avec une connexion valide !!!
    ''' </remarks>
    Public Overloads Shared Function UDFExists(ByVal pTable As String, ByVal pNomUDF As String) As Boolean
        Dim fTable As String = pTable.ToUpper
        ' User tables are stored with a leading @. For example, "IXVINOR_X" becomes "@IXVINOR_X".
        ' OPT1 gets the same prefix.
        If fTable.StartsWith("IXVINOR") OrElse fTable.StartsWith("OPT1") Then fTable = "@" & fTable
        Dim fUDF As String = pNomUDF.ToUpper.Trim
        ' CUFD stores the alias without the U_ prefix. For example, "U_Price" becomes "PRICE".
        If fUDF.StartsWith("U_") Then fUDF = fUDF.Substring(2)

        Dim fQue As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        ' Both table and alias are compared in upper case, so the caller's casing does not matter.
        fQue.DoQuery("SELECT 1 FROM ""CUFD"" WHERE UPPER(""TableID"") =UPPER('" & IXVINOR_ClassLib.Objets.StrClean(fTable, False) & "') AND UPPER(""AliasID"") =UPPER('" & IXVINOR_ClassLib.Objets.StrClean(fUDF, False) & "')")
        Dim fExists As Boolean = Not fQue.EoF
        ' The recordset is released right away rather than left for the garbage collector.
        SBOTools.ReleaseComObject(fQue)
        Return (fExists)
    End Function

    ''' <summary>
    ''' G&#232;re l'existence d'objets manipulables via la DLL ADO
    ''' </summary>
    ''' <param name="pName">Nom de l'objet &#224; rechercher</param>
    ''' <param name="pType">Type de l'objet &#224; rechercher (utiliser Sql_Object_Type)</param>
    ''' <returns>True si l'objet existe, sinon False</returns>
    Public Shared Function SQL_ObjectExist(ByVal pName As String, ByVal pType As Sql_Object_Type) As Boolean
        ' Static locals persist for the life of the process and are shared by all callers.
        Static fADOCnx As ADODB.Connection = Nothing
        Static fCompanyDB As String = ""
        ' A new ADO connection is made only on the first call or when the company database
        ' changes.
        If fCompanyDB = "" OrElse fCompanyDB <> SBOcomp.CompanyDB Then
            fADOCnx = GetADOcnx()
            fCompanyDB = SBOcomp.CompanyDB
        End If
        ' Any other pType reaches End Function and returns False, the default Boolean.
        Select Case pType
            Case Sql_Object_Type.Vue
                Return ADO.ViewExists(fCompanyDB, pName)
            Case Sql_Object_Type.Fonction
                Return ADO.FunctionExists(fCompanyDB, pName)
            Case Sql_Object_Type.Procedure
                Return ADO.ProcExists(fCompanyDB, pName)
            Case Sql_Object_Type.Table
                Return ADO.TableExists(fCompanyDB, pName)
            Case Sql_Object_Type.TableType
                Return ADO.TableTypeExists(fCompanyDB, pName)
        End Select
    End Function

    ''' <summary>
    ''' Teste si la valeur existe pour la table sp&#233;cifi&#233;e pour la colonne d&#233;crite (Pas en ENABLED, ni AUTO)
    ''' </summary>
    ''' <param name="pTable">Table dans laquelle rechercher la colonne</param>
    ''' <param name="pNomUDF">Nom de la colonne a rechercher</param>
    ''' <param name="pValue">Valeur &#224; tester</param>
    ''' <returns>True si elle existe sinon False</returns>
    ''' <remarks>
    '''     Conditions requises
    '''     # Doit &#234;tre appel&#233; o&#249; la DiCompany est définie avec une connexion valide !!!
    ''' </remarks>
    Public Shared Function ValidValueExists(ByVal pTable As String, ByVal pNomUDF As String, ByVal pValue As String) As Boolean
        'nous verifions que les UDTs ne comporte pas de nom forcé par l'utilisateur. Nous ne
        'testerons donc que par le nom de la table
        Dim fTable As String = pTable.ToUpper
        ' Unlike UDFExists, only IXVINOR names get the @ prefix here.
        If fTable.StartsWith("IXVINOR") Then fTable = "@" & fTable
        Dim fUDF As String = pNomUDF.ToUpper.Trim
        If fUDF.StartsWith("U_") Then fUDF = fUDF.Substring(2)

        Dim fQue As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        ' Valid values live in UFD1, keyed by the same TableID and FieldID as the field in CUFD.
        ' The value is compared ignoring case.
        fQue.DoQuery("SELECT 1 FROM ""CUFD"" INNER JOIN ""UFD1"" ON ""UFD1"".""TableID""=""CUFD"".""TableID"" AND ""UFD1"".""FieldID""=""CUFD"".""FieldID"" WHERE UPPER(""CUFD"".""TableID"")=UPPER('" & IXVINOR_ClassLib.Objets.StrClean(fTable, False) & "') AND UPPER(""CUFD"".""AliasID"")=UPPER('" & IXVINOR_ClassLib.Objets.StrClean(fUDF, False) & "')AND UPPER(""UFD1"".""FldValue"")=UPPER('" & IXVINOR_ClassLib.Objets.StrClean(pValue, False) & "')")
        Dim fExists As Boolean = Not fQue.EoF
        SBOTools.ReleaseComObject(fQue)
        Return (fExists)
    End Function

    ''' <summary>
    '''     V&#233;rification de l'existence d'un index sur un champ d'une table
    ''' </summary>
    ''' <param name="pTable">Nom de la table d'application</param>
    ''' <param name="pIndexName">Nom de l'index&#224; tester</param>
    ''' <returns>Recherche effectu&#233;e (Utiliser LastErrorNum et LastErrorString pour suivre l'erreur &#233;ventuelle)</returns>
    ''' <remarks>
    '''     Conditions requises
    '''     # Doit être appelé où la DiCompany est défini avec une connexion valide !!!
    ''' </remarks>
    Public Shared Function IndexExists(ByVal pTable As String, ByVal pIndexName As String) As Boolean
        'http://developerhelps.com/p5.html

        'http://scn.sap.com/thread/2048079

        Dim fQue As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        ' The name is first tried as given, then with a leading @, so both "IXVINOR_X" and
        ' "@IXVINOR_X" find a user table index.
        fQue.DoQuery("select * from ""OUKD""  where UPPER(""TableName"") = UPPER('" & IXVINOR_ClassLib.Objets.StrClean(pTable, False) & "') and UPPER(""KeyName"") =UPPER('" & IXVINOR_ClassLib.Objets.StrClean(pIndexName, False) & "')")
        If fQue.EoF Then
            fQue.DoQuery("select * from ""OUKD""  where UPPER(""TableName"") = UPPER('@" & IXVINOR_ClassLib.Objets.StrClean(pTable, False) & "') and UPPER(""KeyName"") =UPPER('" & IXVINOR_ClassLib.Objets.StrClean(pIndexName, False) & "')")
        End If
        Dim fExists As Boolean = Not fQue.EoF
        SBOTools.ReleaseComObject(fQue)
        Return (fExists)
    End Function

    ''' <summary>
    '''     Cr&#233;ation d'un index sur un (des) champs d'une table sans int&#233;gr&#233;t&#233; r&#233;f&#233;rentielle
    ''' </summary>
    ''' <param name="pTable">Nom de la table d'application</param>
    ''' <param name="pIndexName">Nom de l'index&#224; cr&#233;er</param>
    ''' <param name="pUserFields">Champs &#224; inclure dans l'index</param>
    ''' <param name="pUnique">Cl&#233; unique permettant de scinder des lignes identiques pr&#233;c&#233;demant cr&#233;&#233;es</param>
    ''' <returns>Création effectuée (Utiliser LastErrorNum et LastErrorString pour suivre l'erreur &#233;ventuelle)</returns>
    ''' <remarks>
    '''     Conditions requises
    '''     # Doit &#234;tre appel&#233; o&#249; la DiCompany est d&#233;finie avec une connexion valide !!!
    ''' </remarks>
    Public Shared Function CreateIndex(ByVal pTable As String, ByVal pIndexName As String, ByVal pUserFields As String, Optional ByVal pUnique As Boolean = False) As Integer
        Dim oIndex As SAPbobsCOM.UserKeysMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserKeys)
        Dim I As Integer
        Dim fChamps As String()
        oIndex.TableName = pTable.ToUpper  'ATTENTION - sans arobase sinon la DLL va crier
        oIndex.KeyName = pIndexName
        ' No comma (-1), or a comma in first position (0), makes the whole string a single column
        ' alias.
        If pUserFields.IndexOf(",") < 1 Then
            oIndex.Elements.ColumnAlias = pUserFields
        Else
            fChamps = pUserFields.Split(","c)
            ' Each alias except the last is followed by Add, which opens the next element. For
            ' example, "A, B ,C" gives elements A, B and C with two Add calls.
            For I = 0 To fChamps.Length - 2
                oIndex.Elements.ColumnAlias = fChamps(I).Trim
                oIndex.Elements.Add()
            Next
            oIndex.Elements.ColumnAlias = fChamps(fChamps.Length - 1).Trim
        End If
        If pUnique Then
            oIndex.Unique = SAPbobsCOM.BoYesNoEnum.tYES
        Else
            oIndex.Unique = SAPbobsCOM.BoYesNoEnum.tNO
        End If
        ' This is the DI result code, where 0 means created. Details are available through the
        ' company's GetLastError.
        CreateIndex = oIndex.Add
        SBOTools.ReleaseComObject(oIndex)
    End Function

    ''' <summary>
    '''     Renommer une table utilisateur
    ''' </summary>
    ''' <param name="pTable">Table Utilisateur &#224; renommer (avec @)</param>
    ''' <param name="pNewDesc">Nouveau nom</param>
    ''' <returns> sinon LastErrorNum et LastErrorString pour suivre l'erreur &#233;ventuelle.</returns>
    Public Shared Function RenameUDT(ByVal pTable As String, ByVal pNewDesc As String) As Integer
        Dim oTable As SAPbobsCOM.UserTablesMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
        ' A table that is not found returns 0, the same value as a successful update.
        If oTable.GetByKey(pTable) Then
            oTable.TableDescription = pNewDesc
            RenameUDT = oTable.Update
        Else
            RenameUDT = 0
        End If
        SBOTools.ReleaseComObject(oTable)
    End Function

    ''' <summary>
    '''     Supprimer une table utilisateur
    ''' </summary>
    ''' <param name="pTable">Table Utilisateur &#224; supprimer (avec @)</param>
    ''' <remarks> sinon LastErrorNum et LastErrorString pour suivre l'erreur &#233;ventuelle.</remarks>
    Public Shared Function RemoveUDT(ByVal pTable As String) As Integer
        Dim oTable As SAPbobsCOM.UserTablesMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
        ' A table that is not found returns 0, the same value as a successful removal.
        If oTable.GetByKey(pTable) Then
            RemoveUDT = oTable.Remove
        Else
            RemoveUDT = 0
        End If
        SBOTools.ReleaseComObject(oTable)
    End Function

    ''' <summary>
    '''     Renommer un champ utilis&#233;teur d'une table d'application
    ''' </summary>
    ''' <param name="pTable">Nom de la table d'application dans laquelle se situe le champ (sans arobase pour les UDT)</param>
    ''' <param name="pNomUDF">Nom du champs &#224; renommer</param>
    ''' <param name="pNewDesc">Nouvelle description</param>
    ''' <returns>LastErrorNum et LastErrorString pour suivre l'erreur &#233;ventuelle.</returns>
    ''' <remarks>
    '''     Conditions requises
    '''     # Doit &#234;tre appel&#233; o&#249; la DiCompany est d&#233;finie avec une connexion valide !!!
    ''' </remarks>
    Public Shared Function RenameUDF(ByVal pTable As String, ByVal pNomUDF As String, ByVal pNewDesc As String) As Integer
        Dim oColumn As SAPbobsCOM.UserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
        Dim fTable As String = pTable.ToUpper
        If fTable.StartsWith("IXVINOR") Then fTable = "@" & fTable

        ' The field is keyed by the table name and the numeric field ID returned by GetFieldID. A
        ' field that is not found returns 0.
        If oColumn.GetByKey(fTable, SBOTools.GetFieldID(fTable, pNomUDF)) Then
            oColumn.Description = pNewDesc
            RenameUDF = oColumn.Update
        Else
            RenameUDF = 0
        End If
        SBOTools.ReleaseComObject(oColumn)
    End Function

    ''' <summary>
    '''     Supprimer un champ utilis&#233;teur d'une table d'application
    ''' </summary>
    ''' <param name="pTable">Nom de la table d'application dans laquelle se situe le champ (sans arobase pour les UDT)</param>
    ''' <param name="pNomUDF">Nom du champs &#224; renommer</param>
    ''' <returns>LastErrorNum et LastErrorString pour suivre l'erreur &#233;ventuelle.</returns>
    ''' <remarks>
    '''     Conditions requises
    '''     # Doit &#234;tre appel&#233; o&#249; la DiCompany est d&#233;finie avec une connexion valide !!!
    ''' </remarks>
    Public Shared Function RemoveUDF(ByVal pTable As String, ByVal pNomUDF As String) As Integer
        Dim oColumn As SAPbobsCOM.UserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
        Dim fTable As String = pTable.ToUpper
        If fTable.StartsWith("IXVINOR") Then fTable = "@" & fTable

        ' A field that is not found returns 0, the same value as a successful removal.
        If oColumn.GetByKey(fTable, SBOTools.GetFieldID(fTable, pNomUDF)) Then
            RemoveUDF = oColumn.Remove
        Else
            RemoveUDF = 0
        End If
        SBOTools.ReleaseComObject(oColumn)
    End Function

    ''' <summary>
    ''' Red&#233;finit dimension d'un champ de table et r&#233;g&#233;n&#232;re sa structure
    ''' </summary>
    ''' <param name="pTable">Nom de la table contenant le champ &#224; red&#233;finir</param>
    ''' <param name="pNomUDF">Nom du champ &#224; red&#233;finir (peut contenir le pr&#233;fix "U_"</param>
    ''' <param name="pNewsize">Taille de caract&#232;re souhait&#233;e (doit &#234;tre Sup&#233;rieure &#224; la taille actuelle</param>
    ''' <returns>LastErrorNum et LastErrorString pour suivre l'erreur &#233;ventuelle.</returns>
    ''' <remarks>
    '''     Gestion de la modification uniquement pour des champ de type Alphanum&#233;rique
    '''     La case &#224; cocher "Ajouter" est d&#233;j&#224; valid&#233;e (-> RegeneratFields)
    '''     Ne pas oublier de relancer l'exploitant pour que la modif prenne effet imm&#233;diatement
    ''' </remarks>
    Public Shared Function ResizeUDF(ByVal pTable As String, ByVal pNomUDF As String, ByVal pNewsize As Integer) As Integer
        Dim oColumn As SAPbobsCOM.UserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
        Dim fTable As String = pTable.ToUpper
        If fTable.StartsWith("IXVINOR") Then fTable = "@" & fTable

        ' Only EditSize is changed. Every other property keeps the value loaded by GetByKey.
        If oColumn.GetByKey(fTable, SBOTools.GetFieldID(fTable, pNomUDF)) Then
            oColumn.EditSize = pNewsize
            ResizeUDF = oColumn.Update

        Else
            ResizeUDF = 0
        End If
        SBOTools.ReleaseComObject(oColumn)
    End Function

    ''' <summary>
    '''     Récupération le nom d'une table via le nom
    ''' </summary>
    ''' <param name="pTable">Table Utilisateur &#224; v&#233;rifier (avec @)</param>
    ''' <returns>Nom de la table, Nothing si la table n'existe pas</returns>
    Public Shared Function GetUDTDescription(ByVal pTable As String) As String
        Dim fQue As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        fQue.DoQuery("Select ""Descr"" from ""OUTB"" where UPPER(""TableName"")=UPPER('" & IXVINOR_ClassLib.Objets.StrClean(pTable, False) & "')")
        ' No matching row returns Nothing rather than an empty string.
        If fQue.EoF Then
            GetUDTDescription = Nothing
        Else
            GetUDTDescription = CStr(fQue.Fields.Item(0).Value)
        End If
        SBOTools.ReleaseComObject(fQue)
    End Function
#End Region

End Class

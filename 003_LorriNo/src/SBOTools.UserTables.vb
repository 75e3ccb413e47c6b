#Region "Imports"
Option Strict Off
Option Explicit On

Imports IXVINOR_ClassLib
Imports IXVINOR_ClassLib.WinTools
Imports IXVINOR_ClassLib.WinTools.ProgressBar
Imports IXVINOR_ClassLib.WinTools.MsgBox
Imports SAPbouiCOM
Imports SAPbobsCOM
Imports ADODB
Imports System.Text
Imports System.IO
Imports System.IO.Compression
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.CompilerServices

#End Region

Partial Public Class SBOTools
    Partial Public Class DI
        Partial Public Class UserTables

            Partial Public Class InsertManager
                Private TableName As String

                ''' <summary>
                ''' Remplace une Value par une autre dans tous les positions définies
                ''' </summary>
                Public Sub ReplaceInValues(ByVal pSearch As String, ByVal pReplace As String)
                    For i = 0 To Me.InsertValuesPart.Count - 1
                        Me.InsertValuesPart(i) = Me.InsertValuesPart(i).Replace(pSearch, pReplace)
                    Next
                End Sub

#Region "RunQuery"
                Private RunQuery_Tb As SAPbobsCOM.Recordset
                Private RunQuery_ADOcnSBO As ADODB.Connection

                Private Sub RunQuery(ByVal pReqSql As String)
                    SBOTools.AddLog("RunQuery : " & pReqSql, 5)
                    If RunQuery_ADOcnSBO Is Nothing Then
                        If RunQuery_Tb Is Nothing Then RunQuery_Tb = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                        RunQuery_Tb.DoQuery(pReqSql)
                    Else
                        RunQuery_ADOcnSBO.Execute(pReqSql)
                    End If
                End Sub

                Private Function GetSelect(ByVal pReqSql As String) As String
                    If RunQuery_ADOcnSBO Is Nothing Then
                        If RunQuery_Tb Is Nothing Then RunQuery_Tb = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                        RunQuery_Tb.DoQuery(pReqSql)
                        If RunQuery_Tb.EoF Then Return ""
                        Return RunQuery_Tb.Fields.Item(0).Value
                    Else
                        RunQuery_ADOTb.Open(pReqSql, RunQuery_ADOcnSBO, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
                        If RunQuery_ADOTb.EOF Then Return ""
                        Return RunQuery_ADOTb.Fields(0).Value
                    End If
                End Function

                Private Sub RunQueries()
                    If SBOTools.IsB1HVersion Then
                        Try
                            Me.RunQuery("LOCK TABLE ""@" & TableName & """ IN EXCLUSIVE MODE")
                            Dim strNextCode As String = GetSelect("SELECT MAX(cast(""Code"" as Integer)) FROM ""@" & TableName & """")
                            Dim iNextCode As Integer = CInt(Objets.xVal(strNextCode) + 1)
                            Dim strReqSql As String

                            For i = 0 To Me.InsertListColPart.Count - 1
                                Dim strCode As String = (iNextCode + i).ToString.PadLeft(CodeFixedSize, "0"c)
                                strReqSql = "INSERT INTO ""@" & TableName & """ (""Code"", ""Name"", " & InsertListColPart(i) & ")" & _
                                            "VALUES ('" & strCode & "', '" & strCode & "', " & InsertValuesPart(i) & ")"
                                Me.RunQuery(strReqSql)
                            Next
                        Catch ex As Exception
                            Throw
                        End Try
                    Else
                        Me.RunQuery(Me.FlushToReqSql)
                    End If
                End Sub
#End Region

                ''' <summary>
                ''' Vide l'objet InsertListColPart (nom des colonnes) et InsertValuesPart (valeurs des colonnes)
                ''' </summary>
                ''' <param name="pSboComp">Instance SBOComp</param>
                Public Sub Flush(Optional ByVal pSboComp As SAPbobsCOM.Company = Nothing)
                    Dim SboComp As SAPbobsCOM.Company = CType(IIf(pSboComp Is Nothing, SBOTools.SBOcomp, pSboComp), SAPbobsCOM.Company)
                    Me.RunQuery_Tb = SboComp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                    Me.RunQuery_ADOcnSBO = Nothing
                    Me.RunQueries()
                    Me.Clear()
                End Sub

                ''' <summary>
                ''' Vide l'objet InsertListColPart (nom des colonnes) et InsertValuesPart (valeurs des colonnes)
                ''' </summary>
                ''' <param name="pADOcnSBO">Objet ADO.Connection</param>
                Public Sub Flush(ByVal pADOcnSBO As ADODB.Connection)
                    Me.RunQuery_Tb = Nothing
                    Me.RunQuery_ADOcnSBO = pADOcnSBO
                    Me.RunQueries()
                    Me.Clear()
                End Sub

                ''' <summary>
                ''' Vide l'objet InsertListColPart (nom des colonnes) et InsertValuesPart (valeurs des colonnes)
                ''' </summary>
                ''' <param name="pUseADOcnSBO">True : Utiliser SBOtools.ADOcnSBO ; False : Utiliser SBOTools.SBOCOMP</param>
                Public Sub Flush(ByVal pUseADOcnSBO As Boolean)
                    If pUseADOcnSBO Then
                        SBOTools.ADO.VerifCnx()
                        Me.Flush(SBOTools.ADO.ADOcnSBO)
                    Else
                        Me.Flush(SBOTools.SBOcomp)
                    End If
                End Sub

                ''' <summary>
                ''' Retourne la requete SQL finale à passer pour faire l'insertion et vide les objets InsertListColPart et InsertValuesPart
                ''' </summary>
                Private Function FlushToReqSql() As String
                    Dim ReqSQL As New StringBuilder
                    If SBOTools.IsB1HVersion Then
                        Throw New Exception("B1H not supported by SBOTools.DI.UserTables.InsertManager.FlushToReqSql")
                    Else
                        ReqSQL.Append("Declare @NextCode as integer " & vbNewLine)

                        ReqSQL.Append("SELECT @NextCode = coalesce(max(cast(""Code"" as integer)+1),0) from ""@" & TableName & """ " & vbNewLine)

                        ' A fixed code size pads the code with zeros (FORMAT 'D<size>').
                        Dim strCode As String = If(CodeFixedSize > 0, "FORMAT(@NextCode, 'D" & CodeFixedSize & "')", "@NextCode")
                        For i = 0 To Me.InsertListColPart.Count - 1
                            ReqSQL.Append("Insert into ""@" & TableName & """ (""Code"", ""Name"", " & InsertListColPart(i) & ")")
                            ReqSQL.Append("Values (" & strCode & ", " & strCode & ", " & InsertValuesPart(i) & ")" & vbNewLine)
                            ReqSQL.Append("SELECT @NextCode = @NextCode + 1" & vbNewLine)
                        Next
                    End If
                    Me.Clear()
                    Return ReqSQL.ToString
                End Function

                ''' <summary>
                ''' Vide l'objet InsertListColPart (nom des colonnes) et InsertValuesPart (valeurs des colonnes)
                ''' </summary>
                Public Sub Clear()
                    Me.InsertListColPart.Clear()
                    Me.InsertValuesPart.Clear()
                End Sub
            End Class
        End Class

        ''' <summary>
        ''' Regroupe toutes les méthodes liées à la création / suppression de ZU 
        ''' </summary>
        Public Class UserFields

            ''' <summary>
            ''' Supprime une UserField (Consommateur de RAM)
            ''' </summary>
            ''' <param name="pTableID">Table de la ZU</param>
            ''' <param name="pZUName">Sans le préfixe U_. Renvoi une exception si la ZU n'est pas trouvée.</param>
            Public Shared Sub Remove(ByVal pTableID As String, ByVal pZUName As String)
                Dim oUserFields As SAPbobsCOM.UserFieldsMD
                oUserFields = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                If oUserFields.GetByKey(pTableID, CInt(SBOTools.GetSelect("SELECT ""FieldID"" FROM ""CUFD"" WHERE ""TableID"" = '" & Objets.StrClean(pTableID) & "' AND ""AliasID"" = '" & Objets.StrClean(pZUName) & "'"))) = False Then
                    Throw New Exception("La ZU " & pTableID & ".U_" & pZUName & " n'est pas accessible pour sa suppression")
                End If

                If oUserFields.Remove <> 0 Then
                    SBOTools.ReleaseComObject(oUserFields)
                    Throw New Exception("Erreur lors de la suppression de la ZU " & pTableID & ".U_" & pZUName & " avec le message suivant : " & SBOTools.SBOcomp.GetLastErrorDescription)
                End If
                SBOTools.ReleaseComObject(oUserFields)
            End Sub

            ''' <summary>
            ''' Ajoute une ValidValue de et à une ZU
            ''' </summary>
            ''' <param name="pTableID">Table de la ZU</param>
            ''' <param name="pZUName">Sans le préfixe U_. Renvoi une exception si la ZU n'est pas trouvée.</param>
            ''' <returns>True : ValidValue ajouté / False : ValidValue existante</returns>
            Public Shared Function AddValidValue(ByVal pTableID As String, ByVal pZUName As String, ByVal pValidValue As String, ByVal pDescription As String) As Boolean
                Dim oUserFields As SAPbobsCOM.UserFieldsMD = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                Dim oValidValue As SAPbobsCOM.ValidValuesMD

                If oUserFields.GetByKey(pTableID, CInt(SBOTools.GetSelect("SELECT ""FieldID"" FROM ""CUFD"" WHERE ""TableID"" = '" & Objets.StrClean(pTableID) & "' AND ""AliasID"" = '" & Objets.StrClean(pZUName) & "'"))) = False Then
                    Throw New Exception("La ZU " & pTableID & ".U_" & pZUName & " n'est pas accessible pour l'ajout d'une ValidValue")
                End If

                Dim bExistingValidValue As Boolean = False
                oValidValue = oUserFields.ValidValues
                For i = 0 To oValidValue.Count - 1
                    oValidValue.SetCurrentLine(i)
                    If oValidValue.Value = pValidValue Then bExistingValidValue = True : Exit For
                Next
                If bExistingValidValue = False Then
                    oValidValue.Add()
                    oValidValue.Value = pValidValue
                    oValidValue.Description = pDescription
                    If oUserFields.Update() <> 0 Then Throw New Exception("L'élément '" & pValidValue & "' n'a pas pu être ajouté dans la ZU " & pTableID & ".U_" & pZUName)
                    Interaction.MsgBox("Ajout dans la ZU " & pTableID & ".U_" & pZUName & " de l'élément '" & pValidValue & "'", MsgBoxStyle.Information)
                    SBOTools.ReleaseComObject(oUserFields)
                    Return True
                Else
                    oValidValue = Nothing
                    SBOTools.ReleaseComObject(oUserFields)
                    Return False
                End If
            End Function

            ''' <summary>
            ''' Renvoi un tableau de HastTable contenant les ValidValue d'une ZU
            ''' </summary>
            ''' <param name="pTableID">Table de la ZU</param>
            ''' <param name="pZUName">Sans le préfixe U_. Renvoi une exception si la ZU n'est pas trouvée.</param>
            Public Shared Function GetValidValues(ByVal pTableID As String, ByVal pZUName As String) As Hashtable
                Dim htValidValues As Hashtable
                Dim oDIOM As SBOTools.DI.BusinessObjectManager
                Dim oRecordSet As SAPbobsCOM.Recordset
                Dim oCompany As SAPbobsCOM.Company = Nothing
                oDIOM = New SBOTools.DI.BusinessObjectManager(oCompany)
                Try
                    'Récupération de la liste des ValidValue
                    oRecordSet = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

                    oRecordSet.DoQuery("SELECT T2.""FldValue"" ,T2.""Descr"" FROM CUFD T1 LEFT JOIN UFD1 T2 ON T1.""TableID""=T2.""TableID"" AND T1.""FieldID""=T2.""FieldID"" WHERE T1.""TableID""='" & Objets.StrClean(pTableID) & "' AND T1.""AliasID""='" & Objets.StrClean(pZUName) & "'")

                    htValidValues = New Hashtable
                    While oRecordSet.EoF = False
                        htValidValues.Add(oRecordSet.Fields.Item(0).Value, oRecordSet.Fields.Item(1).Value)
                        oRecordSet.MoveNext()
                    End While

                    Return htValidValues
                Finally
                    If Not oDIOM Is Nothing Then
                        oDIOM.Dispose()
                    End If
                End Try
            End Function

        End Class

        ''' <summary>
        ''' Class de gestion de la classe DIPropertyDBFieldNameMapping
        ''' </summary>
        Public Class DIPropertyDBFieldNameMapping

            Public htDIObject_TableName, _
            htTableName_DIObject, _
            htDIObjectProperty_FieldName, _
            htTableNameFieldName_DIProperty As Hashtable

            ''' <summary>
            ''' Instacie un objet DIPropertyDBFieldNameMapping
            ''' </summary>
            ''' <param name="pFileName">Chemin complet du fichier .demf, Si non précisé, les HashTable créées sont vides</param>
            Public Sub New(Optional ByVal pFileName As String = "")
                Me.htDIObject_TableName = New Hashtable
                Me.htTableName_DIObject = New Hashtable
                Me.htDIObjectProperty_FieldName = New Hashtable
                Me.htTableNameFieldName_DIProperty = New Hashtable
                If pFileName <> "" Then Me.LoadFile(pFileName)
            End Sub

            ''' <summary>
            ''' Charge un fichier de mapping et alimente les différents HashTable
            ''' </summary>
            ''' <param name="pFileName">Chemin complet du fichier .demf ou .ddimap</param>
            Public Sub LoadFile(ByVal pFileName As String)
                Dim IDIObject, IDIProperty, IAlias, ITables As String
                Dim xmlDoc As XmlDocument = New XmlDocument()
                If pFileName.EndsWith(".o1dimap") Then
                    xmlDoc.LoadXml(IXVINOR_ClassLib.Objets.StrCleanInnerXML(GzFileToStr(pFileName, _K)))
                Else
                    xmlDoc.Load(pFileName)
                End If
                For Each xNDIObject As XmlNode In xmlDoc.SelectSingleNode("/Objects").ChildNodes
                    IDIObject = xNDIObject.Name
                    ITables = xNDIObject.Attributes("Table").Value
                    If Not Me.htDIObject_TableName.ContainsKey(IDIObject) Then Me.htDIObject_TableName.Add(IDIObject, ITables)
                    If Not Me.htTableName_DIObject.ContainsKey(ITables) Then Me.htTableName_DIObject.Add(ITables, IDIObject)
                    For Each xNDIProperty As XmlNode In xNDIObject.SelectNodes("Property")
                        IDIProperty = xNDIProperty.Attributes("Name").Value
                        IAlias = xNDIProperty.SelectSingleNode("Alias").InnerText
                        If Not Me.htDIObjectProperty_FieldName.ContainsKey(IDIObject & "." & IDIProperty) Then Me.htDIObjectProperty_FieldName.Add(IDIObject & "." & IDIProperty, IAlias)
                        If Not Me.htTableNameFieldName_DIProperty.ContainsKey(ITables & "." & IAlias) Then Me.htTableNameFieldName_DIProperty.Add(ITables & "." & IAlias, IDIProperty)
                    Next
                Next
            End Sub

            ''' <summary>
            ''' Sauvegarde un fichier de mapping a partir des HashTables
            ''' </summary>
            ''' <param name="pFileName">Chemin complet du fichier .demf</param>
            ''' <remarks>Eviter de réenregistrer le même fichier utilisé pour alimenter l'objet car certains commentaires du fichier source seraient perdus</remarks>
            Public Sub SaveFile(ByVal pFileName As String)
                Dim xsAttribut As XmlAttribute
                Dim IDIProperty, IAlias As String
                Dim xmlDoc As XmlDocument = New XmlDocument
                Dim xNDIObject, xNDIProperty, xNAlias As XmlNode
                xmlDoc.LoadXml("<?xml version=""1.0"" encoding=""utf-16""?><Objects></Objects>")
                For Each IDIObject As String In Me.htDIObject_TableName.Keys
                    xNDIObject = xmlDoc.CreateNode(XmlNodeType.Element, IDIObject, "")
                    xsAttribut = xmlDoc.CreateAttribute("Table")
                    xsAttribut.Value = Me.htDIObject_TableName(IDIObject)
                    xNDIObject.Attributes.Append(xsAttribut)
                    For Each IDIObjectProperty As String In Me.htDIObjectProperty_FieldName.Keys
                        If IDIObjectProperty.StartsWith(IDIObject & ".") Then
                            IDIProperty = IDIObjectProperty.Substring(IDIObjectProperty.IndexOf(".") + 1)
                            IAlias = Me.htDIObjectProperty_FieldName(IDIObjectProperty)
                            xNDIProperty = xmlDoc.CreateNode(XmlNodeType.Element, "Property", "")
                            xsAttribut = xmlDoc.CreateAttribute("Name")
                            xsAttribut.Value = IDIProperty
                            xNDIProperty.Attributes.Append(xsAttribut)
                            xNAlias = xmlDoc.CreateNode(XmlNodeType.Element, "Alias", "")
                            xNAlias.InnerText = IAlias
                            xNDIProperty.AppendChild(xNAlias)
                            xNDIObject.AppendChild(xNDIProperty)
                        End If
                    Next
                    xmlDoc.SelectSingleNode("Objects").AppendChild(xNDIObject)
                Next
                If pFileName.EndsWith(".o1dimap") Then
                    Dim s As String = IXVINOR_ClassLib.Objets.StrCleanInnerXML(xmlDoc.InnerXml)
                    StrToGzFile(s, pFileName, _K)
                    xmlDoc.LoadXml(IXVINOR_ClassLib.Objets.StrCleanInnerXML(GzFileToStr(pFileName, _K)))
                Else
                    xmlDoc.Save(pFileName)
                End If
            End Sub

            ''' <summary>Renvoie le nom de la table associée à un DIObject (Ex : oDeliveryNotes => SALETHDL)</summary>
            Public Function GetTableName(ByVal pDIObjectName As String) As String
                Return Me.htDIObject_TableName(pDIObjectName)
            End Function

            ''' <summary>Renvoie le TableName associé à un ObjectID  (Ex : 15 => ODLN)</summary>
            Public Function GetTableNameFromObjectID(ByVal pObjectID As Integer) As String
                Return Me.htDIObject_TableName([Enum].GetName(GetType(SAPbobsCOM.BoObjectTypes), pObjectID))
            End Function

            ''' <summary>Renvoie le nom du DIObject à partir de la table (Ex : SALETHDL => oDeliveryNotes)</summary>
            Public Function GetDIObjectName(ByVal pTableName As String) As String
                Return Me.htTableName_DIObject(pTableName)
            End Function

            ''' <summary>Renvoie le nom du champ avec le préfixe U_ (Ex oPurchaseOrders, DocStatus => U_ASRDocStatus)</summary>
            Public Function GetDBFieldName(ByVal pDIObjectName As String, ByVal pDIPropertyName As String) As String
                Return Me.htDIObjectProperty_FieldName(pDIObjectName & "." & pDIPropertyName)
            End Function

            ''' <summary>Renvoie le nom de la property DI associé à une ZU (ou champ) (Ex : ODPO => U_ASRDocStatus ==> oPurchaseOrders.DocStatus)</summary>
            Public Function GetDIPropertyName(ByVal pTableName As String, ByVal pFieldName As String) As String
                Return Me.htTableNameFieldName_DIProperty(pTableName & "." & pFieldName)
            End Function

            Private Shared Function GzFileToBytes(ByVal pSourceFile As String, Optional ByVal DecryptPassword As String = "") As Byte()


                Dim oGzipStream2 As GZipStream = Nothing

                Dim oFileStream As FileStream = Nothing

                Dim oEncoding As Encoding = Encoding.GetEncoding("ISO-8859-1")

                Try

                    If DecryptPassword = "" Then
                        oFileStream = New FileStream(pSourceFile, FileMode.Open, FileAccess.Read, FileShare.Read)
                        oGzipStream2 = New GZipStream(oFileStream, CompressionMode.Decompress)
                        Dim oFileInfo As New FileInfo(pSourceFile)
                        Dim bytesToRead(Convert.ToInt32(oFileInfo.Length) * 20) As Byte
                        Dim BytesCount As Integer = ReadAllBytesFromStream(oGzipStream2, bytesToRead)
                        If oFileStream IsNot Nothing Then oFileStream.Close()
                        If oGzipStream2 IsNot Nothing Then oGzipStream2.Close()
                        Return bytesToRead

                    Else
                        Dim Key As String = IXVINOR_ClassLib.Objets.MD5("¨$" & DecryptPassword & "¤ ", False)

                        Dim desIV() As Byte = {4, 8, 45, 54, 27, 192, 99, 28}
                        Dim ByteIV() As Byte = oEncoding.GetBytes(Key)

                        'Ouverture du fichier chiffré
                        oFileStream = New FileStream(pSourceFile, FileMode.Open, FileAccess.Read, FileShare.Read)

                        'Lecture du fichier chiffré
                        Dim res() As Byte = New Byte(CInt(oFileStream.Length)) {}
                        oFileStream.Read(res, 0, CInt(oFileStream.Length))


                        'Déchiffrement du fichier dans un flux mémoire
                        Dim des As New Security.Cryptography.TripleDESCryptoServiceProvider()
                        Dim desDecrypt As Security.Cryptography.ICryptoTransform = des.CreateDecryptor(ByteIV, desIV)

                        Dim msEncrypt As New MemoryStream()
                        Dim cs As New Security.Cryptography.CryptoStream(msEncrypt, desDecrypt, Security.Cryptography.CryptoStreamMode.Write)

                        'On écrit les données du fichier chiffré sur le flux de déchiffrement mémoire
                        Dim FileBytes() As Byte = res
                        cs.Write(FileBytes, 0, FileBytes.Length - 1)

                        'On récupère les données "finales" en mémoire
                        cs.FlushFinalBlock()

                        'On replace le curseur au début du flux mémoire (sinon la dé-décompression n'est pas possible)
                        msEncrypt.Position = 0


                        'De-décompression du fichier dans un flux mémoire
                        oGzipStream2 = New GZipStream(msEncrypt, CompressionMode.Decompress)

                        Dim Bytes(1) As Byte
                        ReadAllBytesFromStream(oGzipStream2, Bytes)

                        'fermeture des flux (à faire dans le ordre)

                        cs.Close() ' Must close cs first!
                        oGzipStream2.Close()
                        If oFileStream IsNot Nothing Then oFileStream.Close()

                        Return Bytes

                    End If

                Catch ex As Exception

                    If oFileStream IsNot Nothing Then oFileStream.Close()
                    If oGzipStream2 IsNot Nothing Then oGzipStream2.Close()

                    Throw

                End Try

            End Function

            Private Shared Function GzFileToStr(ByVal pSourceFile As String, Optional ByVal DecryptPassword As String = "") As String
                Dim u As New System.Text.UnicodeEncoding()
                Return u.GetString(GzFileToBytes(pSourceFile, DecryptPassword))
            End Function

            Private Shared Function ReadAllBytesFromStream(ByVal stream As GZipStream, ByRef buffer() As Byte) As Integer
                ' Use this method is used to read all bytes from a stream.
                Dim offset As Integer = 0
                Dim totalCount As Integer = 0
                Dim bytesRead As Integer = 0

                ' Read your first batch of bytes
                bytesRead = 0
                Const BatchSize As Integer = 4096
                If buffer.Length < BatchSize Then Array.Resize(buffer, BatchSize)

                While (True)
                    bytesRead = stream.Read(buffer, offset, BatchSize)
                    If (bytesRead = 0) Then Exit While

                    ' Increase the offset here...
                    offset += bytesRead
                    ' This is very important to store the total count of the bytes.
                    totalCount += bytesRead

                    ' Check to see if the byte buffer needs to be enlarged...
                    If buffer.Length < offset + BatchSize Then
                        ' The buffer size is doubled when it is full
                        Array.Resize(buffer, buffer.Length * 2)
                    End If
                End While
                Array.Resize(buffer, totalCount)
                Return totalCount
            End Function

            Private Shared Sub StrToGzFile(ByRef pStr As String, ByVal pDestinationFile As String, Optional ByVal EncryptPassword As String = "")
                Dim u As New UnicodeEncoding()
                Dim pBytes() As Byte = u.GetBytes(pStr)
                BytesToGzFile(pBytes, pDestinationFile, EncryptPassword)
            End Sub

            Private Shared Sub BytesToGzFile(ByRef pBytes() As Byte, ByVal pDestinationFile As String, Optional ByVal EncryptPassword As String = "")
                Dim oEncoding As Encoding = Encoding.GetEncoding("ISO-8859-1")
                Dim SBuffer As Byte() = pBytes
                Dim zipStream As GZipStream = Nothing
                If EncryptPassword = "" Then
                    Dim fs As FileStream = Nothing
                    fs = New FileStream(pDestinationFile, FileMode.Create, FileAccess.Write, FileShare.Read)
                    zipStream = New GZipStream(fs, CompressionMode.Compress)
                    zipStream.Write(SBuffer, 0, SBuffer.Length)
                    If zipStream IsNot Nothing Then zipStream.Close()
                    If fs IsNot Nothing Then fs.Close()
                Else
                    Dim Key As String = IXVINOR_ClassLib.Objets.MD5("¨$" & EncryptPassword & "¤ ", False)

                    Dim desIV() As Byte = {4, 8, 45, 54, 27, 192, 99, 28}

                    'Compression du fichier dans un flux mémoire
                    Dim oStream As New MemoryStream()

                    zipStream = New GZipStream(oStream, CompressionMode.Compress)
                    zipStream.Write(SBuffer, 0, SBuffer.Length)
                    zipStream.Flush()
                    zipStream.Close()

                    SBuffer = oStream.ToArray()

                    Dim ByteIV() As Byte = oEncoding.GetBytes(Key)

                    'Chiffrement du fichier dans un flux mémoire
                    Dim des As New TripleDESCryptoServiceProvider()
                    Dim desEncrypt As ICryptoTransform = des.CreateEncryptor(ByteIV, desIV)

                    'Ouverture du fichier de destination en écriture
                    Dim fs As New FileStream(pDestinationFile, FileMode.Create, FileAccess.Write, FileShare.Read)

                    'Chiffrement du flux mémoire et écriture dans le fichier de destination
                    Dim cs As New CryptoStream(fs, desEncrypt, CryptoStreamMode.Write)
                    cs.Write(SBuffer, 0, SBuffer.Length)

                    cs.FlushFinalBlock()

                    fs.Close()
                    cs.Close()
                    oStream.Close()

                End If
            End Sub

        End Class

        ''' <summary>
        ''' Regroupe toutes les méthodes liées aux contrats de service B1 
        ''' </summary>
        Partial Public Class ServiceContracts
            ''' <summary>Vérifie si les objets nécessaires à la GTOT sont installés et propose le cas échéant leur installation</summary>
            ''' <param name="pAskUserConfirmation">True pour demander confirmation avant de lancer l'installation / False pour lancer l'installation automatique</param>
            ''' <param name="pUseB1ProgressBar">True pour monter la ProgressBar B1</param>
            ''' <param name="pUseB1StatusBar">True pour afficher les notifications du StatusBar dans la progressbar B1</param>
            Public Shared Function CheckInstall(Optional ByVal pAskUserConfirmation As Boolean = True, Optional ByVal pWaitForB1Notif As Boolean = True, Optional ByVal pUseB1ProgressBar As Boolean = True, Optional ByVal pUseB1StatusBar As Boolean = True, Optional ByVal pWinFormProgressBar As System.Windows.Forms.ProgressBar = Nothing, Optional ByVal pWinFormLabel As System.Windows.Forms.Label = Nothing) As Boolean
                Dim blnRB1 As Boolean = SBOTools.CheckInstall(My.Application.Info.DirectoryPath & "\DI_ServiceContracts.o1umd", pAskUserConfirmation, pWaitForB1Notif, pUseB1ProgressBar, pUseB1StatusBar, pWinFormProgressBar, pWinFormLabel)
                Dim oRecordSet As SAPbobsCOM.Recordset
                oRecordSet = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                oRecordSet.DoQuery("SELECT 1 from ""@OPT1_CTR_STATUS"" ")
                If oRecordSet.EoF Then oRecordSet.DoQuery("Insert into ""@OPT1_CTR_STATUS"" (""Code"", ""Name"") values ('1','1')")
                SBOTools.ReleaseComObject(oRecordSet)
                Return blnRB1
            End Function

        End Class

    End Class
End Class

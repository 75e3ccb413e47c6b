' Replaces one SQL object name with another inside stored SQL text, or, in a read-only mode,
' exports the stored texts that mention any of a list of names. RenameSQLObject first passes the
' company database and the object-script file paths to ADOTools.RenameSQLObject. It then scans
' every user query through a DI recordset. Finally it walks the databases, tables and text columns
' listed in RenameSQLObjectScope.xml beside the executable and rewrites each matching value with
' an UPDATE on the shared ADOcnSBO connection. ExportParamsUsedBySQLObjects walks the same two
' sources but only writes matches to one file. Both methods change ADOcnSBO's current database for
' each scope entry and leave it on the company database only if they run to the end.
Option Strict Off
Option Explicit On

Imports System
Imports System.DBNull
Imports System.Xml
Imports System.Data.DataTable
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Globalization.CultureInfo
Imports System.DateTime
Imports Microsoft.VisualBasic.ControlChars
Imports IXVINOR_ClassLib.Objets
Imports IXVINOR_ClassLib.msgBox
Imports System.Security.Cryptography

Imports SAPbobsCOM
Imports SAPbouiCOM
Imports IXVINOR_ClassLib.ADOTools

Partial Public Class SBOTools

#Region "Tools"

#Region "ADO"

    Partial Public Class ADO

#Region "Objets"

        ''' <summary>
        ''' Renommage d'un objet dans SQL server (ADO)
        ''' Pour pouvoir rejouer les scripts de sauvegarde adéquats, renseigner les informations suivantes
        ''' </summary>
        ''' <param name="pAncienNom">Ancien nom de l'objet</param>
        ''' <param name="pNouveauNom">Nouveau nom de l'objet</param>
        ''' <param name="pFichierSauvegardeObjetsSQL">Fichier de sauvegarde que sera joué après la clonage</param>
        ''' <param name="pFichierCopieScriptDestinationObjetsSQL">Fichier de copie, pour repasser les scripts</param>
        ''' <param name="pFichierSauvegardeObjetsAutres">Fichier de sauvegarde que sera joué après la clonage, qui concerne les objets SQL UNIQUEMENT stocké dans SAP</param>
        ''' <param name="pFichierCopieScriptDestinationAutres">Fichier de copie, pour repasser les scripts, qui concerne les objets SQL UNIQUEMENT stocké dans SAP</param>
        Public Shared Sub RenameSQLObject(ByVal pAncienNom As String, ByVal pNouveauNom As String, _
                         Optional ByVal pFichierSauvegardeObjetsSQL As String = "", _
                         Optional ByVal pFichierCopieScriptDestinationObjetsSQL As String = "", _
                         Optional ByVal pFichierSauvegardeObjetsAutres As String = "", _
                         Optional ByVal pFichierCopieScriptDestinationAutres As String = "")
            ' Called before anything else, ahead of every use of ADOcnSBO and SBOcomp in this
            ' method.
            VerifCnx()

            '================================================================================
            'On execute le script sur la société SBOCommon
            ADOTools.RenameSQLObject(ADOcnSBO, SBOcomp.CompanyDB, _
                                     pAncienNom, pNouveauNom, pFichierSauvegardeObjetsSQL, pFichierCopieScriptDestinationObjetsSQL, SBOcomp.DbServerType)
            '================================================================================

            '================================================================================
            'les objets dans OUQR, les querys

            If Not pFichierSauvegardeObjetsAutres = "" Then FileWrite(pFichierSauvegardeObjetsAutres, "-- ********************  USERQUERIES ***************************" & vbCrLf, True)
            ' Each of the two files gets its own copy of the section header. An empty path skips
            ' only that file, so either output can be turned off on its own.
            If Not pFichierCopieScriptDestinationAutres = "" Then FileWrite(pFichierCopieScriptDestinationAutres, "-- ********************  USERQUERIES ***************************" & vbCrLf, True)

            ' The query returns every user query together with its category name, sorted by
            ' category, so the script files are grouped by category.
            Using BOM As New DI.BusinessObjectManager(SBOcomp)
                Dim oRecordSet As SAPbobsCOM.Recordset = BOM.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                oRecordSet.DoQuery("SELECT T0.""IntrnalKey"",  T0.""QName"" , T1.""CatName"",  T0.""QName"" , T0.""QString""  from OUQR T0 Inner JOIN OQCN T1 on T0.""QCategory"" = T1.""CategoryId"" ORDER BY T1.""CatName""")
                While Not oRecordSet.EoF
                    Dim ReqSql As String = oRecordSet.Fields.Item("QString").Value
                    ' Queries that do not contain the old name are skipped without any output.
                    If ExistsSQLObjectInReqSql(ReqSql, pAncienNom) Then
                        Dim NewReqSql As String = ReplaceSQLObjectInReqSql(ReqSql, pAncienNom, pNouveauNom)

                        ' The backup file gets the original text and the copy file gets the
                        ' rewritten text, both under the same category and query label, so the two
                        ' files line up entry by entry.
                        If Not pFichierSauvegardeObjetsAutres = "" Then _
                            FileWrite(pFichierSauvegardeObjetsAutres, "--" & "Catégorie : " & oRecordSet.Fields.Item("CatName").Value.ToString & " / Requête : " & oRecordSet.Fields.Item("QName").Value.ToString & vbCrLf & ReqSql & vbCrLf, True)

                        If Not pFichierCopieScriptDestinationAutres = "" Then _
                            FileWrite(pFichierCopieScriptDestinationAutres, "--" & "Catégorie : " & oRecordSet.Fields.Item("CatName").Value.ToString & " / Requête : " & oRecordSet.Fields.Item("QName").Value.ToString & vbCrLf & NewReqSql & vbCrLf, True)

                        'la donnée est spéciale, avec un formatted search attaché
                        CheckFormatedSearch(oRecordSet.Fields.Item("CatName").Value.ToString, oRecordSet.Fields.Item("QName").Value.ToString, NewReqSql, Nothing, Nothing, "-1", Nothing, True)
                    End If

                    ' MoveNext sits outside the If, so the loop moves to the next row whether or
                    ' not the current one matched.
                    oRecordSet.MoveNext()
                End While
            End Using

            ' This header starts the section for the columns listed in the scope file, in both
            ' output files.
            If Not pFichierSauvegardeObjetsAutres = "" Then FileWrite(pFichierSauvegardeObjetsAutres, "-- ********************  REQSQL IN FIELDS ***************************" & vbCrLf, True)
            If Not pFichierCopieScriptDestinationAutres = "" Then FileWrite(pFichierCopieScriptDestinationAutres, "-- ********************  REQSQL IN FIELDS ***************************" & vbCrLf, True)

            ' One recordset is reused for every field. Each Open below is paired with the Close
            ' after its loop, which must run before the next Open.
            Dim oRecordSet2 As New ADODB.Recordset

            Dim oXmlDoc As New XmlDocument
            ' The scope file must sit in the application directory. If it cannot be loaded, the
            ' exception comes after the user-query section has already been processed and written.
            oXmlDoc.Load(My.Application.Info.DirectoryPath & "\RenameSQLObjectScope.xml")

            ' Each child of the root that is not an XML comment is one database entry, holding a
            ' Name and a Tables list.
            For Each Bases As XmlNode In oXmlDoc.DocumentElement.ChildNodes
                'est une base
                If Not Bases.NodeType = XmlNodeType.Comment Then

                    Dim Type As String = Bases.SelectSingleNode("./Name").InnerText
                    Dim Nom As String = Bases.SelectSingleNode("./Name").InnerText
                    ' The name "SBO" stands for the current company database. Any other name is
                    ' used directly as the database name, for example "Archive" becomes USE
                    ' [Archive]; on SQL Server or SET SCHEMA "Archive" on HANA.
                    If Not Type = "SBO" Then
                        Nom = Type
                    Else
                        Nom = SBOcomp.CompanyDB
                    End If

                    ' Entries whose database does not exist on the server are skipped silently,
                    ' together with all their tables.
                    If ADOTools.DataBaseExists(ADOcnSBO, Nom, SBOcomp.DbServerType) Then
                        'Si la base existe, on cherche ses tables
                        Dim bases_Using As String = IIf(SBOcomp.DbServerType = BoDataServerTypes.dst_HANADB, _
                                                        "SET SCHEMA """ & Nom & """", "USE [" & Nom & "];")

                        ' Only the copy file gets the USE / SET SCHEMA line, because its UPDATE
                        ' statements use bare table names and must be replayed in the right
                        ' database. The backup file holds only the old texts.
                        If Not pFichierCopieScriptDestinationAutres = "" Then FileWrite(pFichierCopieScriptDestinationAutres, bases_Using & vbCrLf, True)

                        ADOcnSBO.Execute(bases_Using)

                        ' Tables and Fields must be present in the entry. Unlike PrimaryKeys and
                        ' Filtre, their absence is not caught.
                        For Each tables As XmlNode In Bases.SelectSingleNode("./Tables").ChildNodes
                            'est une table
                            If Not tables.NodeType = XmlNodeType.Comment Then
                                Dim Table_Name As String = tables.SelectSingleNode("./Name").InnerText
                                'Si la table existe
                                If ADOTools.TableExists(ADOcnSBO, Nom, Table_Name, SBOcomp.DbServerType) Then
                                    ' When the PrimaryKeys node is missing, SelectSingleNode
                                    ' returns Nothing and reading InnerText throws. The Catch then
                                    ' keeps "Code" as the key.
                                    Dim SelectedPK As String = "Code"
                                    Dim keyWhere As String = ""
                                    Try
                                        SelectedPK = tables.SelectSingleNode("./PrimaryKeys").InnerText
                                    Catch ex As Exception
                                        SelectedPK = "Code"
                                    End Try

                                    Try
                                        ' Filtre is an optional extra SQL condition. A missing
                                        ' node leaves it empty, and the condition is then left out
                                        ' of the SELECT.
                                        keyWhere = tables.SelectSingleNode("./Filtre").InnerText
                                    Catch ex As Exception
                                        keyWhere = ""
                                    End Try
                                    ' The $[DB] placeholder becomes the company database name in
                                    ' single quotes. For example, "U_Base = $[DB]" on database X
                                    ' becomes "U_Base = 'X'".
                                    keyWhere = keyWhere.Replace("$[DB]", "'" & StrClean(SBOcomp.CompanyDB) & "'")


                                    ' PrimaryKeys is a comma-separated list. "Code, LineId" gives
                                    ' the select list Cast("Code" as nvarchar(200)) as
                                    ' "Code",Cast("LineId" as nvarchar(200)) as "LineId". Each key
                                    ' is read back as text under its own trimmed name.
                                    Dim PK() As String = SelectedPK.Split(",")
                                    SelectedPK = ""
                                    For i As Integer = 0 To PK.Length - 1
                                        If i > 0 Then SelectedPK &= ","

                                        SelectedPK &= "Cast(""" & PK(i).Trim & """ as nvarchar(200)) as """ & PK(i).Trim & """"
                                    Next


                                    For Each fields As XmlNode In tables.SelectSingleNode("./Fields").ChildNodes
                                        If Not fields.NodeType = XmlNodeType.Comment Then
                                            Dim FieldName As String = fields.InnerText

                                            ' A listed column that does not exist in the table is
                                            ' skipped, and no recordset is opened for it.
                                            If ADOTools.ColumnExists(ADOcnSBO, Nom, Table_Name, FieldName, SBOcomp.DbServerType) Then

                                                'vide et entrée
                                                oRecordSet2.Open("SELECT " & SelectedPK & ",""" & FieldName & """  from """ & Table_Name & """" & "  WHERE  NULLIF (CAST(""" & FieldName & """ as NVARCHAR(4000)),'') is not null " & IIf(keyWhere = "", "", " AND " & keyWhere), ADOcnSBO)

                                                Do While Not oRecordSet2.EOF
                                                    Dim ReqSql As String = oRecordSet2.Fields.Item(FieldName).Value
                                                    If ExistsSQLObjectInReqSql(ReqSql, pAncienNom) Then

                                                        Dim NewReqSql As String = ReplaceSQLObjectInReqSql(ReqSql, pAncienNom, pNouveauNom)
                                                        Dim whereUpdateSQL As String = ""
                                                        Dim whereUpdateSQL2 As Object = " WHERE "
                                                        ' Two forms of the key are built for each row. With
                                                        ' Code=A1 and LineId=3, whereUpdateSQL is "Code = A1
                                                        ' / LineId = 3", a plain label for the script files.
                                                        ' whereUpdateSQL2 is " WHERE Cast("Code" as
                                                        ' nvarchar(200)) = 'A1' AND Cast("LineId" as
                                                        ' nvarchar(200)) = '3'".
                                                        For i As Integer = 0 To PK.Length - 1
                                                            If i > 0 Then
                                                                whereUpdateSQL &= " / "
                                                                whereUpdateSQL2 &= " AND "
                                                            End If
                                                            Dim champ As String = PK(i).Trim

                                                            whereUpdateSQL &= champ & " = " & oRecordSet2.Fields(champ).Value
                                                            ' The key is compared as nvarchar(200) text, the
                                                            ' same cast used in the SELECT, so numeric and text
                                                            ' keys are handled alike. The value goes through
                                                            ' StrClean before being placed in quotes.
                                                            whereUpdateSQL2 &= "Cast(""" & PK(i).Trim & """ as nvarchar(200)) = '" & StrClean(oRecordSet2.Fields(champ).Value.ToString) & "'"

                                                        Next

                                                        ' The backup file keeps the key label and the old
                                                        ' text. The copy file gets the key label and
                                                        ' the UPDATE statement.
                                                        If Not pFichierSauvegardeObjetsAutres = "" Then _
                                                            FileWrite(pFichierSauvegardeObjetsAutres, "--" & whereUpdateSQL & vbCrLf & ReqSql & vbCrLf, True)

                                                        ' The whole column value is replaced by the
                                                        ' rewritten text, passed through StrClean before
                                                        ' being quoted. The statement is written to the copy
                                                        ' file and then executed, while the recordset is
                                                        ' still open.
                                                        Dim req_Sql As String = "UPDATE """ & Table_Name & """ SET """ & FieldName & """= '" & StrClean(NewReqSql) & "' " & whereUpdateSQL2
                                                        If Not pFichierCopieScriptDestinationAutres = "" Then _
                                                            FileWrite(pFichierCopieScriptDestinationAutres, "--" & whereUpdateSQL & vbCrLf & req_Sql & vbCrLf, True)

                                                        ADOcnSBO.Execute(req_Sql)
                                                    End If
                                                    oRecordSet2.MoveNext()
                                                Loop

                                                ' Closing the recordset here lets it be opened again
                                                ' for the next field, even one in another table or
                                                ' database.
                                                oRecordSet2.Close()

                                            End If
                                        End If
                                    Next

                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' The scope loop leaves the connection on the last database it visited, so this
            ' switches back to the company database. The switch runs even when no scope entry
            ' matched.
            ADOcnSBO.Execute(IIf(SBOcomp.DbServerType = BoDataServerTypes.dst_HANADB, _
                                                        "SET SCHEMA """ & SBOcomp.CompanyDB & """", "USE [" & SBOcomp.CompanyDB & "];" & vbCrLf))
        End Sub

        ''' <summary>
        ''' Read-only counterpart of RenameSQLObject. It writes to pFichierSauvegarde every user
        ''' query and scoped column value that mentions at least one of pSQLObjects, and it changes
        ''' no data. An empty array produces only the section headers. An empty path still runs
        ''' every query but writes nothing.
        ''' </summary>
        Public Shared Sub ExportParamsUsedBySQLObjects(ByVal pSQLObjects() As String, ByVal pFichierSauvegarde As String)
            VerifCnx()


            '================================================================================
            'les objets dans OUQR, les querys
            If Not pFichierSauvegarde = "" Then FileWrite(pFichierSauvegarde, "-- ********************  USERQUERIES ***************************" & vbCrLf, True)

            ' The user-query scan is the same as in RenameSQLObject, but each text is tested
            ' against every name in the list.
            Using BOM As New DI.BusinessObjectManager(SBOcomp)
                Dim oRecordSet As SAPbobsCOM.Recordset = BOM.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                oRecordSet.DoQuery("SELECT T0.""IntrnalKey"",  T0.""QName"" , T1.""CatName"",  T0.""QName"" , T0.""QString""  from OUQR T0 Inner JOIN OQCN T1 on T0.""QCategory"" = T1.""CategoryId"" ORDER BY T1.""CatName""")
                While Not oRecordSet.EoF
                    Dim ReqSql As String = oRecordSet.Fields.Item("QString").Value
                    For i As Integer = 0 To pSQLObjects.Length - 1
                        If ExistsSQLObjectInReqSql(ReqSql, pSQLObjects(i)) Then
                            If pFichierSauvegarde <> "" Then _
                                FileWrite(pFichierSauvegarde, "--" & "Catégorie : " & oRecordSet.Fields.Item("CatName").Value.ToString & " / Requête : " & oRecordSet.Fields.Item("QName").Value.ToString & vbCrLf & ReqSql & vbCrLf, True)
                            ' Exit For stops at the first name found, so a query that mentions
                            ' several of the names is written only once.
                            Exit For
                        End If
                    Next
                    oRecordSet.MoveNext()
                End While
            End Using

            ' From here the scope file is walked exactly as in RenameSQLObject, with the same
            ' database, table and column checks.
            If Not pFichierSauvegarde = "" Then FileWrite(pFichierSauvegarde, "-- ********************  REQSQL IN FIELDS ***************************" & vbCrLf, True)

            ' As in RenameSQLObject, one recordset serves every field, and each Open needs the
            ' Close after its loop before the next Open.
            Dim oRecordSet2 As New ADODB.Recordset

            Dim oXmlDoc As New XmlDocument
            oXmlDoc.Load(My.Application.Info.DirectoryPath & "\RenameSQLObjectScope.xml")

            For Each Bases As XmlNode In oXmlDoc.DocumentElement.ChildNodes
                'est une base
                If Not Bases.NodeType = XmlNodeType.Comment Then

                    ' The same "SBO" rule applies: that name means the company database, and any
                    ' other name is used directly.
                    Dim Type As String = Bases.SelectSingleNode("./Name").InnerText
                    Dim Nom As String = Bases.SelectSingleNode("./Name").InnerText
                    If Not Type = "SBO" Then
                        Nom = Type
                    Else
                        Nom = SBOcomp.CompanyDB
                    End If

                    If ADOTools.DataBaseExists(ADOcnSBO, Nom, SBOcomp.DbServerType) Then
                        'Si la base existe, on cherche ses tables
                        Dim bases_Using As String = IIf(SBOcomp.DbServerType = BoDataServerTypes.dst_HANADB, _
                                                        "SET SCHEMA """ & Nom & """", "USE [" & Nom & "];")

                        ' The table query below uses the bare table name, so the current database
                        ' must be switched first. Nothing is written here because this method
                        ' writes no replay script.
                        ADOcnSBO.Execute(bases_Using)

                        For Each tables As XmlNode In Bases.SelectSingleNode("./Tables").ChildNodes
                            'est une table
                            If Not tables.NodeType = XmlNodeType.Comment Then
                                Dim Table_Name As String = tables.SelectSingleNode("./Name").InnerText
                                'Si la table existe
                                If ADOTools.TableExists(ADOcnSBO, Nom, Table_Name, SBOcomp.DbServerType) Then
                                    Dim SelectedPK As String = "Code"
                                    Dim keyWhere As String = ""
                                    Try
                                        ' The key and filter defaults are the same as in
                                        ' RenameSQLObject: "Code" when PrimaryKeys is missing, and
                                        ' no extra condition when Filtre is missing.
                                        SelectedPK = tables.SelectSingleNode("./PrimaryKeys").InnerText
                                    Catch ex As Exception
                                        SelectedPK = "Code"
                                    End Try

                                    Try
                                        keyWhere = tables.SelectSingleNode("./Filtre").InnerText
                                    Catch ex As Exception
                                        keyWhere = ""
                                    End Try
                                    keyWhere = keyWhere.Replace("$[DB]", "'" & StrClean(SBOcomp.CompanyDB) & "'")


                                    ' The same comma-separated key list is turned into text casts,
                                    ' so whereUpdateSQL can read each key column by its trimmed
                                    ' name.
                                    Dim PK() As String = SelectedPK.Split(",")
                                    SelectedPK = ""
                                    For i As Integer = 0 To PK.Length - 1
                                        If i > 0 Then SelectedPK &= ","

                                        SelectedPK &= "Cast(""" & PK(i).Trim & """ as nvarchar(200)) as """ & PK(i).Trim & """"
                                    Next

                                    For Each fields As XmlNode In tables.SelectSingleNode("./Fields").ChildNodes
                                        If Not fields.NodeType = XmlNodeType.Comment Then
                                            Dim FieldName As String = fields.InnerText

                                            If ADOTools.ColumnExists(ADOcnSBO, Nom, Table_Name, FieldName, SBOcomp.DbServerType) Then

                                                'vide et entrée
                                                oRecordSet2.Open("SELECT " & SelectedPK & ",""" & FieldName & """  from """ & Table_Name & """" & " WHERE  NULLIF (CAST(""" & FieldName & """ as NVARCHAR(4000)),'') is not null " & IIf(keyWhere = "", "", " AND " & keyWhere), ADOcnSBO)

                                                Do While Not oRecordSet2.EOF
                                                    Dim ReqSql As String = oRecordSet2.Fields.Item(FieldName).Value

                                                    ' Only the first name that matches triggers output
                                                    ' for the row. Its label in the form "Code = A1 /
                                                    ' LineId = 3" is written, followed by the unchanged
                                                    ' column text.
                                                    For iparams As Integer = 0 To pSQLObjects.Length - 1
                                                        If ExistsSQLObjectInReqSql(ReqSql, pSQLObjects(iparams)) Then
                                                            Dim whereUpdateSQL As String = ""
                                                            Dim whereUpdateSQL2 As Object = " WHERE "
                                                            For i As Integer = 0 To PK.Length - 1
                                                                If i > 0 Then
                                                                    whereUpdateSQL &= " / "
                                                                    whereUpdateSQL2 &= " AND "
                                                                End If
                                                                Dim champ As String = PK(i).Trim

                                                                whereUpdateSQL &= champ & " = " & oRecordSet2.Fields(champ).Value
                                                                whereUpdateSQL2 &= "Cast(""" & PK(i).Trim & """ as nvarchar(200)) = '" & StrClean(oRecordSet2.Fields(champ).Value.ToString) & "'"

                                                            Next

                                                            If Not pFichierSauvegarde = "" Then _
                                                                FileWrite(pFichierSauvegarde, "--" & whereUpdateSQL & vbCrLf & ReqSql & vbCrLf, True)

                                                            Exit For
                                                        End If
                                                    Next
                                                    oRecordSet2.MoveNext()
                                                Loop

                                                ' The recordset is closed after each field so the
                                                ' next field can open it again.
                                                oRecordSet2.Close()

                                            End If
                                        End If
                                    Next

                                End If
                            End If
                        Next
                    End If
                End If
            Next
            ' This switches the connection back to the company database after the scope loop, as
            ' at the end of RenameSQLObject.
            ADOcnSBO.Execute(IIf(SBOcomp.DbServerType = BoDataServerTypes.dst_HANADB, _
                                                        "SET SCHEMA """ & SBOcomp.CompanyDB & """", "USE [" & SBOcomp.CompanyDB & "];" & vbCrLf))
        End Sub

#End Region

    End Class

#End Region

#Region "Objets"

    Partial Public Class ParamsStdO1


    End Class

#End Region

#End Region

End Class

' Fills SAP Business One UI combo boxes with value/description pairs taken from SQL results. There
' are two paths: one builds a single batch-action XML document and sends it to the application,
' and the other adds the values one at a time from a DI recordset. In both, the first query column
' is the value and the optional second column is the description; with only one column, the value
' is reused as the description. Existing values are cleared first unless append is requested. The
' UDF variants build a CUFD/UFD1 query for a table and field alias, then hand it to the matching
' general loader.
Imports IXVINOR_ClassLib
Imports ADODB

Partial Public Class SBOTools
    Partial Public Class UI
        Public Class ComboBox
            ''' <summary>
            ''' ADO connection shared by all XML loads; it is created on the first call and then
            ''' reused without being closed.
            ''' </summary>
            Private Shared ADOcn As ADODB.Connection
            Public Shared Sub LoadValidValuesByXML(ByVal pFormUID As String, ByVal pItemUID As String, ByVal pReqSql As String, Optional ByVal pAppend As Boolean = False)
                Dim xhasDesc As Boolean = False
                Dim sState As String = ""
                Dim xVal As String
                Dim xDesc As String
                If ADOcn Is Nothing Then ADOcn = SBOTools.GetADOcnx()
                Dim xRstAll As ADODB.Recordset = ADOcn.Execute(pReqSql)
                ' A second column, when present, supplies the description; any further columns are
                ' ignored.
                xhasDesc = (xRstAll.Fields.Count > 1)

                ' Clearing happens through the UI object before the XML is sent, so the batch
                ' "add" action below only appends to whatever remains.
                If pAppend = False Then Clear(SBOforms.Item(pFormUID).Items.Item(pItemUID).Specific)

                ' The XML nests update actions down from form to item to ValidValues. Only the
                ' combo's valid values change, and every row goes in one LoadBatchActions call
                ' instead of one call per value.
                Dim _XML As New System.Text.StringBuilder("<?xml version=""1.0"" encoding=""UTF-16"" ?><Application>")
                _XML.Append("<forms><action type=""update"">")
                _XML.Append("<form uid=""" & pFormUID & """>")

                _XML.Append("<items><action type=""update"">")
                _XML.Append("<item uid=""" & pItemUID & """>")

                _XML.Append("<specific><ValidValues><action type=""add"">")

                While Not xRstAll.EOF

                    xVal = Objets.GetStr(xRstAll.Fields(0).Value)
                    If xhasDesc = True Then
                        xDesc = Objets.GetStr(xRstAll.Fields(1).Value)
                    Else
                        xDesc = Objets.GetStr(xRstAll.Fields(0).Value)
                    End If
                    ' Both attributes pass through StrCleanXML so that quotes or angle brackets in
                    ' the data cannot break the attribute markup.
                    _XML.Append("<ValidValue value=""" & Objets.StrCleanXML(xVal) & """ description=""" & Objets.StrCleanXML(xDesc) & """ />")
                    xRstAll.MoveNext()
                End While
                ' Only the recordset is closed; the shared connection stays open for the next
                ' call.
                xRstAll.Close()

                _XML.Append("</action></ValidValues></specific>")
                _XML.Append("</item>")
                _XML.Append("</action></items>")
                _XML.Append("</form>")
                _XML.Append("</action></forms>")
                _XML.Append("</Application>")
                UI.SBOApp.LoadBatchActions(_XML.ToString())

                sState = UI.SBOApp.GetLastBatchResults
                ' Success is judged by finding an empty errors element once all spaces are
                ' removed. Any other result writes the XML to a temp file named after the item and
                ' throws with the batch result text.
                If sState.Replace(" ", "").Contains("<result><errors/></result>") = False Then
                    Objets.FileWrite(My.Computer.FileSystem.SpecialDirectories.Temp & "\dbg_LoadValidValues_" & Objets.CleanNomChamp(pItemUID) & ".xml", _XML.ToString())
                    Throw New Exception("Une erreur s'est produite lors du chargement des valeurs de la combobox " & pItemUID & vbNewLine & vbNewLine & "Détails : " & vbNewLine & sState)
                End If
            End Sub


            Public Shared Sub LoadUDFValidValuesByXML(ByVal pFormUID As String, ByVal pItemUID As String, ByVal pTableID As String, ByVal pZUName As String, Optional ByVal pAppend As Boolean = False)
                ' Because of the LEFT JOIN, a field that exists but has no defined valid values
                ' still returns one row whose value and description are null.
                LoadValidValuesByXML(pFormUID, pItemUID, "SELECT T2.""FldValue"" ,T2.""Descr"" FROM CUFD T1 LEFT JOIN UFD1 T2 ON T1.""TableID""=T2.""TableID"" AND T1.""FieldID""=T2.""FieldID"" WHERE T1.""TableID""='" & Objets.StrClean(pTableID) & "' AND T1.""AliasID""='" & Objets.StrClean(pZUName) & "'", pAppend)
            End Sub

            Public Shared Sub LoadValidValuesByInLine(ByVal pCB As SAPbouiCOM.ComboBox, ByVal pReqSql As String, Optional ByVal pAppend As Boolean = False)
                ' The DI recordset is created on the company object and released through
                ' ReleaseComObject once all rows are read.
                Dim xRst As SAPbobsCOM.Recordset = DirectCast(SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset), SAPbobsCOM.Recordset)
                Dim xhasDesc As Boolean = False

                Dim xVal As String
                Dim xDesc As String

                xhasDesc = False
                xRst.DoQuery(pReqSql)
                xhasDesc = (xRst.Fields.Count > 1)

                If pAppend = False Then Clear(pCB)
                While Not xRst.EoF
                    xVal = xRst.Fields.Item(0).Value
                    If xhasDesc = True Then
                        xDesc = xRst.Fields.Item(1).Value
                    Else
                        xDesc = xRst.Fields.Item(0).Value
                    End If
                    pCB.ValidValues.Add(xVal, xDesc)
                    xRst.MoveNext()
                End While
                SBOTools.ReleaseComObject(xRst)
            End Sub

            Public Shared Sub LoadUDFValidValuesByInLine(ByVal pCB As SAPbouiCOM.ComboBox, ByVal pTableID As String, ByVal pZUName As String, Optional ByVal pAppend As Boolean = False)
                LoadValidValuesByInLine(pCB, "SELECT T2.""FldValue"" ,T2.""Descr"" FROM CUFD T1 LEFT JOIN UFD1 T2 ON T1.""TableID""=T2.""TableID"" AND T1.""FieldID""=T2.""FieldID"" WHERE T1.""TableID""='" & Objets.StrClean(pTableID) & "' AND T1.""AliasID""='" & Objets.StrClean(pZUName) & "'", pAppend)
            End Sub

            ''' <summary>
            ''' Public entry point for emptying a combo; the work is done by _ClearCombo.
            ''' </summary>
            Public Shared Sub Clear(ByVal pCB As SAPbouiCOM.ComboBox)
                _ClearCombo(pCB)
            End Sub
        End Class
    End Class
End Class

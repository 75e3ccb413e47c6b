' Links saved user queries to form items or matrix columns as formatted searches. The query's key
' is looked up by name in OUQR, and an existing CSHS assignment for the form, item and column
' decides whether the FormattedSearches object is updated or added. The existing link can also be
' read back as a query name. Results are 0 on success and -1 when the query is unknown or the DI
' call fails.
Imports IXVINOR_ClassLib.Objets

Partial Public Class SBOTools
    Partial Public Class UI
        Public Class UserQueries
            Public Shared Function CheckFormatedSearch(CatName As String, QueryName As String, Query As String, Optional Form As String = Nothing, Optional Item As String = Nothing,
                                                       Optional Col As String = "-1", Optional OnUpdatedItem As String = Nothing, Optional OverwriteQuery As Boolean = False) As Integer
                CheckFormatedSearch = SBOTools.CheckFormatedSearch(CatName, QueryName, Query, Form, Item, Col, OnUpdatedItem, OverwriteQuery)
            End Function
            ''' <summary>
            ''' When Form or Item is Nothing, the method only checks that the query exists and
            ''' returns 0.
            ''' </summary>
            Public Shared Function AssignFormatedSearch(QueryName As String, Form As String, Item As String, Optional Col As String = "-1", Optional OnUpdatedItem As String = Nothing) As Integer
                Dim oFormattedSearches As SAPbobsCOM.FormattedSearches
                Dim lErr As Integer

                Dim oRecordSet As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                oRecordSet.DoQuery("SELECT IntrnalKey FROM OUQR WHERE QName='" & StrClean(QueryName) & "'")
                If oRecordSet.EoF Then
                    SBOTools.ReleaseComObject(oRecordSet)
                    Return -1
                End If
                Dim iQueryID As Integer = oRecordSet.Fields.Item("IntrnalKey").Value

                If Not Form Is Nothing And Not Item Is Nothing Then
                    ' A Form starting with @ names a user table. Its form ID is 11000 plus the
                    ' table's TblNum, the given Item becomes the column, and item "3" is targeted.
                    ' For example, @MYTAB with TblNum 5 and Item "Code" gives form "11005", item
                    ' "3" and column "Code". An unknown table releases both recordsets and raises
                    ' an exception.
                    If Form.StartsWith("@") Then
                        Dim oRecordTable As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                        oRecordTable.DoQuery("SELECT CAST(11000+TblNum AS VARCHAR(5)) AS FormID FROM OUTB WHERE TableName='" & StrClean(Form.Substring(1), False) & "'")
                        If oRecordTable.EoF Then SBOTools.ReleaseComObject(oRecordTable) : SBOTools.ReleaseComObject(oRecordSet) : Throw New Exception("Impossible d'affecter la requête " & QueryName & " à la table " & Form & " : Table utilisateur inexistante")
                        Form = oRecordTable.Fields(0).Value
                        SBOTools.ReleaseComObject(oRecordTable)
                        Col = Item
                        Item = "3"
                    End If
                    oFormattedSearches = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oFormattedSearches)
                    ' The same recordset is reused. If a row is found, the existing assignment is
                    ' loaded by its IndexID so that it can be updated.
                    oRecordSet.DoQuery("SELECT IndexID FROM CSHS WHERE FormID='" & StrClean(Form) & "' AND ItemID='" & StrClean(Item) & "' AND Colid='" & StrClean(Col) & "'")
                    If Not oRecordSet.EoF Then
                        oFormattedSearches.GetByKey(oRecordSet.Fields("IndexID").Value)
                    End If
                    oFormattedSearches.Action = SAPbobsCOM.BoFormattedSearchActionEnum.bofsaQuery
                    oFormattedSearches.FormID = Form
                    oFormattedSearches.ItemID = Item
                    If Not Col Is Nothing Then oFormattedSearches.ColumnID = Col
                    oFormattedSearches.QueryID = iQueryID
                    ' ByField is Yes only when Col is Nothing, and Col defaults to "-1" rather
                    ' than Nothing.
                    If Not OnUpdatedItem Is Nothing Then
                        oFormattedSearches.ByField = IIf(Col Is Nothing, SAPbobsCOM.BoYesNoEnum.tYES, SAPbobsCOM.BoYesNoEnum.tNO)
                        oFormattedSearches.Refresh = SAPbobsCOM.BoYesNoEnum.tYES
                        oFormattedSearches.FieldID = OnUpdatedItem
                    End If

                    ' oRecordSet still holds the CSHS lookup, so EoF here means no assignment
                    ' exists yet.
                    If oRecordSet.EoF Then
                        lErr = oFormattedSearches.Add()
                    Else
                        lErr = oFormattedSearches.Update()
                    End If
                    If lErr <> 0 Then
                        SBOTools.ReleaseComObject(oFormattedSearches)
                        SBOTools.ReleaseComObject(oRecordSet)
                        Return -1
                    End If
                    SBOTools.ReleaseComObject(oFormattedSearches)
                End If
                SBOTools.ReleaseComObject(oRecordSet)
                Return 0
            End Function
            ''' <summary>
            ''' The left join keeps an assignment even if its query is no longer in OUQR.
            ''' </summary>
            Public Shared Function GetAssignedFormatedSearchName(Form As String, Item As String, Optional Col As String = "-1") As String
                Dim lstrSQL As String = "SELECT QName FROM CSHS LEFT JOIN OUQR ON OUQR.IntrnalKey=CSHS.QueryId WHERE FormID='" & StrClean(Form) & "' AND ItemID='" & StrClean(Item) & "' AND Colid='" & StrClean(Col) & "'"
                Return GetSelect(lstrSQL)
            End Function
        End Class
    End Class
End Class

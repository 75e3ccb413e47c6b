' Helpers for SAP UI grids. Combo-box columns are filled from SQL exactly as the combo-box loaders
' do: first column as value, optional second as description, cleared unless append is set.
' GetRowCollapseLevel and GetLeafOfRow both scan forward from a row to the first leaf of a grouped
' grid; one counts the group rows passed, the other returns the leaf index. Column widths can be
' saved with GetColumnsSizes and restored by passing that comma-separated string back to
' SetColumnsSize. The grid methods that catch errors rethrow them as new exceptions whose message
' starts with the method name.
Partial Public Class SBOTools
    Partial Public Class UI
        Public Class Grid
            Public Shared Sub LoadValidValuesByInLine(ByVal pCB As SAPbouiCOM.ComboBoxColumn, ByVal pReqSql As String, Optional ByVal pAppend As Boolean = False)
                Dim xRst As SAPbobsCOM.Recordset = DirectCast(SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset), SAPbobsCOM.Recordset)
                Dim xhasDesc As Boolean = False

                Dim xVal As String
                Dim xDesc As String

                xhasDesc = False
                xRst.DoQuery(pReqSql)
                xhasDesc = (xRst.Fields.Count > 1)

                If pAppend = False Then ClearComboBoxColumn(pCB)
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

            Public Shared Sub LoadUDFValidValuesByInLine(ByVal pCB As SAPbouiCOM.ComboBoxColumn, ByVal pTableID As String, ByVal pZUName As String, Optional ByVal pAppend As Boolean = False)
                LoadValidValuesByInLine(pCB, "SELECT T2.""FldValue"" ,T2.""Descr"" FROM CUFD T1 LEFT JOIN UFD1 T2 ON T1.""TableID""=T2.""TableID"" AND T1.""FieldID""=T2.""FieldID"" WHERE T1.""TableID""='" & Objets.StrClean(pTableID) & "' AND T1.""AliasID""='" & Objets.StrClean(pZUName) & "'", pAppend)
            End Sub

            ''' <summary>
            ''' With pRow left at -1, the first row in selection order is used, and -1 is returned
            ''' if nothing is selected. The method counts the non-leaf rows from the start row up to
            ''' the first leaf and subtracts that count from CollapseLevel. For example, with
            ''' CollapseLevel 3, if the start row and the next row are group rows and the one after
            ''' is a leaf, the count is 2 and the result is 1. Starting on a leaf returns
            ''' CollapseLevel itself.
            ''' </summary>
            Public Shared Function GetRowCollapseLevel(ByRef pGrid As SAPbouiCOM.Grid, Optional ByVal pRow As Integer = -1) As Integer
                Try
                    Dim xVal As Integer
                    Dim iCollaped As Integer = 0
                    If pRow = -1 Then
                        If pGrid.Rows.SelectedRows.Count = 0 Then Return -1
                        For i As Integer = pGrid.Rows.SelectedRows.Item(0, SAPbouiCOM.BoOrderType.ot_SelectionOrder) To pGrid.Rows.Count - 1
                            If pGrid.Rows.IsLeaf(i) = True Then Exit For
                            iCollaped += 1
                        Next i
                        xVal = pGrid.CollapseLevel - iCollaped
                    Else
                        For i As Integer = pRow To pGrid.Rows.Count - 1
                            If pGrid.Rows.IsLeaf(i) = True Then Exit For
                            iCollaped += 1
                        Next i
                        xVal = pGrid.CollapseLevel - iCollaped
                    End If
                    Return xVal
                Catch ex As Exception
                    Throw New Exception("SBOTools.UI.Grid.GetRowCollapseLevel : " & ex.Message)
                End Try
            End Function
            ''' <summary>
            ''' Returns the first leaf index at or after iGridRow. If no leaf is found it returns 0,
            ''' which cannot be told apart from a leaf at row 0.
            ''' </summary>
            Public Shared Function GetLeafOfRow(ByRef pGrid As SAPbouiCOM.Grid, ByVal iGridRow As Integer) As Integer
                Try
                    For i As Integer = iGridRow To pGrid.Rows.Count - 1
                        If pGrid.Rows.IsLeaf(i) = True Then
                            Return i
                        End If
                    Next
                    Return 0
                Catch ex As Exception
                    Throw New Exception("SBOTools.UI.Grid.GetLeafOfRow : " & ex.Message)
                End Try
            End Function

            Public Shared Sub EditableAllColumns(ByRef pGrid As SAPbouiCOM.Grid, ByVal pVal As Boolean)
                Dim iCol As Integer
                Try
                    For iCol = 0 To pGrid.Columns.Count - 1
                        pGrid.Columns.Item(iCol).Editable = pVal
                    Next
                Catch ex As Exception
                    Throw New Exception("SBOTools.UI.Grid.EnabledAllColumns : " & ex.Message)
                End Try
            End Sub

            ''' <summary>
            ''' Widths are joined with commas and no trailing comma; for example, widths 80, 120 and
            ''' 60 give "80,120,60". A grid with no columns gives an empty string.
            ''' </summary>
            Public Shared Function GetColumnsSizes(ByVal pGrid As SAPbouiCOM.Grid) As String
                Dim xColCount As Integer
                Dim xCols As String = ""
                xColCount = pGrid.Columns.Count
                For i As Integer = 0 To xColCount - 2
                    xCols &= pGrid.Columns.Item(i).Width.ToString() & ","
                Next
                If xColCount > 0 Then xCols &= pGrid.Columns.Item(xColCount - 1).Width.ToString()
                Return xCols
            End Function

            ''' <summary>
            ''' An empty string changes nothing. Each entry is converted implicitly to an integer
            ''' width for the column at the same index. Columns beyond the number of entries keep
            ''' their width, and more entries than columns would reach past the last column.
            ''' </summary>
            Public Shared Sub SetColumnsSize(ByVal pGrid As SAPbouiCOM.Grid, ByVal pSizes As String)
                Dim xCols() As String = If(pSizes = "", New String() {}, pSizes.Split(","c))
                Dim xColCount As Integer = xCols.Length
                For i As Integer = 0 To xColCount - 1
                    pGrid.Columns.Item(i).Width = xCols(i)
                Next
            End Sub
        End Class
    End Class
End Class

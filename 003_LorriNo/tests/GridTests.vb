Imports LorriNo
Imports SAPbouiCOM

''' <summary>
''' Tests of the grid and DataTable helpers on form G1, whose grid gr is bound to the DataTable DT.
''' </summary>
Public Class GridTests
    Private Const GridXml As String = "<Application><forms><action type=""add""><form uid=""G1"" FormType=""GRD"" visible=""1""><datasources><DataTables><DataTable Uid=""DT""/></DataTables></datasources>" &
        "<items><action type=""add""><item uid=""gr"" type=""128""><specific DataTable=""DT"" SelectionMode=""2""/></item></action></items></form></action></forms></Application>"
    ''' <summary>
    ''' Items A and B are in group 100 and C is in group 200, with prices 12.5, 3 and 7.25.
    ''' </summary>
    Private Const Items As String = "INSERT INTO OITM (ItemCode, ItmsGrpCod) VALUES ('A', 100), ('B', 100), ('C', 200);" &
        "INSERT INTO ITM1 VALUES ('A', 1, 12.5, 'EUR'), ('B', 1, 3, 'EUR'), ('C', 1, 7.25, 'EUR');"
    ''' <summary>
    ''' ORDER BY 2 sorts on ItemCode, so row 2 is item C.
    ''' </summary>
    Private Const Sql As String = "SELECT T0.""ItmsGrpCod"", T0.""ItemCode"", T1.""Price"" FROM OITM T0 JOIN ITM1 T1 ON T1.""ItemCode""=T0.""ItemCode"" ORDER BY 2"

    ''' <summary>
    ''' The query runs once with the ADO connection from GetADOcnx and once with Nothing, and the
    ''' same result is expected either way.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub DataTableIsFilledFromSqlWithTheForcedColumnTypes(pOverADO As Boolean)
        Using c As New TestCompany(pSql:=Items), ui As New TestClient(c)
            c.Company.UseTrusted = True
            ui.App.LoadBatchActions(GridXml)
            Dim dt As New SBOTools.UI.DataTable("G1", "DT")
            ' Price is forced to ft_Price. The assertions that follow check that the grid's column
            ' really has that type.
            dt.SpecificColFormat.Add("Price", BoFieldsType.ft_Price)
            dt.ExecuteQuery(Sql, If(pOverADO, SBOTools.GetADOcnx(), Nothing))
            Dim grid As Grid = ui.App.Forms.Item("G1").Items.Item("gr").Specific
            Assert.Equal(3, grid.DataTable.Rows.Count)
            Assert.Equal(BoFieldsType.ft_Price, grid.DataTable.Columns.Item("Price").Type)
            ' Commas are replaced by points so the price compares as "7.25" whatever decimal
            ' separator the culture uses.
            Assert.Equal({"C", "7.25"}, {grid.DataTable.GetValue("ItemCode", 2), CStr(grid.DataTable.GetValue("Price", 2)).Replace(",", ".")})

            ' What the grid shows, as a .NET table; its number columns are right-justified.
            Dim net As System.Data.DataTable = SBOTools.GridToDataTable(grid)
            Assert.Equal(GetType(Double), net.Columns("Price").DataType)
            Assert.Equal(12.5, net.Rows(0)("Price"))
            ' After this call the numeric Price column is right-justified and the text column
            ' ItemCode is not.
            SBOTools.SetRightJustifiedColumns(grid)
            Assert.True(grid.Columns.Item("Price").RightJustified)
            Assert.False(grid.Columns.Item("ItemCode").RightJustified)
        End Using
    End Sub

    <Fact>
    Public Sub GridRowsAreSelectedAsTheClicksAskAndColumnsKeepTheirSettings()
        Using c As New TestCompany(pSql:=Items & "INSERT INTO OPLN VALUES (1, 'Base'), (2, 'Promo');"), ui As New TestClient(c)
            ui.App.LoadBatchActions(GridXml)
            Dim grid As Grid = ui.App.Forms.Item("G1").Items.Item("gr").Specific
            grid.DataTable.ExecuteQuery(Sql)
            ' The add-on selects the rows on the grid's clicks, as the client sends them.
            AddHandler ui.App.ItemEvent, Sub(uid As String, ByRef e As ItemEvent, ByRef bubble As Boolean)
                                             ' Selection runs on the after-action of a click only,
                                             ' so each click selects once.
                                             If e.ItemUID = "gr" AndAlso e.EventType = BoEventTypes.et_CLICK AndAlso Not e.BeforeAction Then SBOTools.SelectGridRow(grid, e)
                                         End Sub
            Dim click = Sub(pRow As Integer, pKeys As BoModifiersEnum) ui.App.RaiseItemEvent("G1", New ItemEvent With {.ItemUID = "gr", .EventType = BoEventTypes.et_CLICK, .Row = pRow, .Modifiers = pKeys})
            ' The click sequence builds the selection {1}, then {1,2}, then {1,2,0}. The last
            ' ctrl-click on row 1 removes it, leaving {2,0} in selection order.
            click(1, BoModifiersEnum.mt_None)
            click(2, BoModifiersEnum.mt_CTRL)
            click(0, BoModifiersEnum.mt_CTRL)
            click(1, BoModifiersEnum.mt_CTRL)
            Assert.Equal({2, 0}, Selected(grid))
            ' A shift-click on row 2 leaves rows 0 to 2 selected. They are sorted first because
            ' the order of selection is not checked here.
            click(2, BoModifiersEnum.mt_SHIFT)
            Assert.Equal({0, 1, 2}, Selected(grid).OrderBy(Function(r) r))
            ' A click on row -1 without modifiers clears the selection.
            click(-1, BoModifiersEnum.mt_None)
            Assert.Empty(Selected(grid))

            ' Grouped on the item group: group 100, A, B, group 200, C.
            grid.CollapseLevel = 1
            ' With one grouping level the rows are group 100 (0), A (1), B (2), group 200 (3) and
            ' C (4). So row 0 is at level 0, row 2 at level 1, the leaf of row 3 is row 4 and the
            ' leaf of row 0 is row 1.
            Assert.Equal({0, 1, 4, 1}, {SBOTools.UI.Grid.GetRowCollapseLevel(grid, 0), SBOTools.UI.Grid.GetRowCollapseLevel(grid, 2), SBOTools.UI.Grid.GetLeafOfRow(grid, 3), SBOTools.UI.Grid.GetLeafOfRow(grid, 0)})
            ' Selecting group row 0 recursively selects it and its children 1 and 2, and expands
            ' row 0 while row 3 stays collapsed.
            SBOTools.SelectGridRow_Recurs(grid, 0, True)
            Assert.Equal({0, 1, 2}, Selected(grid))
            Assert.Equal({True, False}, {grid.Rows.IsExpanded(0), grid.Rows.IsExpanded(3)})
            Assert.Equal(0, SBOTools.UI.Grid.GetRowCollapseLevel(grid))

            ' Widths are given comma-separated in column order and read back in the same form.
            SBOTools.UI.Grid.SetColumnsSize(grid, "50,60,70")
            Assert.Equal("50,60,70", SBOTools.UI.Grid.GetColumnsSizes(grid))
            SBOTools.UI.Grid.EditableAllColumns(grid, False)
            Assert.False(grid.Columns.Item(2).Editable)

            grid.Columns.Item("ItemCode").Type = BoGridColumnType.gct_ComboBox
            Dim cb As ComboBoxColumn = grid.Columns.Item("ItemCode")
            ' The "old" value added beforehand is gone after the load, so the load replaces the
            ' valid values. Each value is the query's first column and its description is the
            ' second.
            cb.ValidValues.Add("old", "")
            SBOTools.UI.Grid.LoadValidValuesByInLine(cb, "SELECT ""ListNum"", ""ListName"" FROM OPLN")
            Assert.Equal({"1=Base", "2=Promo"}, Enumerable.Range(0, cb.ValidValues.Count).Select(Function(i) cb.ValidValues.Item(i).Value & "=" & cb.ValidValues.Item(i).Description))
        End Using
    End Sub

    ''' <summary>
    ''' Returns the selected row indexes in the order they were selected.
    ''' </summary>
    Private Shared Function Selected(pGrid As Grid) As Integer()
        Return Enumerable.Range(0, pGrid.Rows.SelectedRows.Count).Select(Function(i) pGrid.Rows.SelectedRows.Item(i, BoOrderType.ot_SelectionOrder)).ToArray()
    End Function
End Class

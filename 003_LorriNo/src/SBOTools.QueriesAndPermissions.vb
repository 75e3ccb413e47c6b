Imports IXVINOR_ClassLib.Objets

Partial Public Class SBOTools

  ''' <summary>
  ''' Création d'une requête utilisateur
  ''' </summary>
  ''' <param name="CatName">Catégorie</param>
  ''' <param name="QueryName">Nom requête</param>
  ''' <param name="Query">Requête à créer</param>
  ''' <param name="Form">Formulaire lié (facultatif)</param>
  ''' <param name="Item">Item où se situe la requête lié (facultatif, obligatoire si formulaire lié renseigné)</param>
  ''' <param name="Col">Colonne du formulaire si besoin (facultatif)</param>
  ''' <param name="OnUpdatedItem">Colonne mis à jour (facultatif)</param>
  ''' <param name="OverwriteQuery">Ecraser requête si déjà existante</param>
  ''' <returns></returns>
  Public Shared Function CheckFormatedSearch(ByVal CatName As String, ByVal QueryName As String, ByVal Query As String, Optional ByVal Form As String = Nothing, Optional ByVal Item As String = Nothing, Optional ByVal Col As String = "-1", Optional ByVal OnUpdatedItem As String = Nothing, Optional ByVal OverwriteQuery As Boolean = False) As Integer
    ' Returns 0 on success and -1 on any failed lookup or DI API write. It throws when the query
    ' exists but cannot be loaded, or when the "@" user table is missing. An existing query or
    ' search is saved again only when OverwriteQuery is set.
    Dim oQREncours As SAPbobsCOM.UserQueries
    Dim oCatEncours As SAPbobsCOM.QueryCategories
    Dim oRset As SAPbobsCOM.Recordset
    Dim oRsetTable As SAPbobsCOM.Recordset
    Dim resultatLog As Integer
    Dim CategoryId As Long
    Dim QueryID As Integer
    Dim oCFLs As SAPbobsCOM.FormattedSearches
    oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
    oRset.DoQuery("SELECT ""CategoryId"" FROM ""OQCN"" WHERE ""CatName""='" & StrClean(CatName, False) & "'")
    If oRset.EoF Then
      oCatEncours = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQueryCategories)
      oCatEncours.Name = CatName
      If oCatEncours.Add <> 0 Then
        SBOTools.ReleaseComObject(oRset)
        SBOTools.ReleaseComObject(oCatEncours)
        Return -1
      End If
      ' Add does not return the new key here, so the category is read back by name to get its
      ' CategoryId.
      oRset.DoQuery("SELECT ""CategoryId"" FROM ""OQCN"" WHERE ""CatName""='" & StrClean(CatName, False) & "'")
      If oRset.EoF Then
        SBOTools.ReleaseComObject(oRset)
        SBOTools.ReleaseComObject(oCatEncours)
        Return -1
      End If
      SBOTools.ReleaseComObject(oCatEncours)
    End If
    CategoryId = oRset.Fields.Item("CategoryId").Value
    oQREncours = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserQueries)
    oRset.DoQuery("SELECT ""IntrnalKey"" FROM ""OUQR"" WHERE ""QCategory""=" & CategoryId.ToString & " AND ""QName""='" & StrClean(QueryName, False) & "'")

    If Not oRset.EoF Then
      ' Loading the existing query makes the Update below act on that record rather than on a
      ' blank object.
      If Not oQREncours.GetByKey(oRset.Fields.Item(0).Value, CategoryId) Then
        Throw New Exception("La requête '" & QueryName & "' existe bien dans la base mais son accès est impossible.")
      End If
    End If
    oQREncours.Query = Query
    oQREncours.QueryCategory = CategoryId
    oQREncours.QueryDescription = QueryName
    ' oRset still holds the OUQR lookup from before the properties were set. The branch depends on
    ' no other query running in between.
    If Not oRset.EoF Then
      If OverwriteQuery Then
        resultatLog = oQREncours.Update()
      Else
        resultatLog = 0
      End If
    Else
      resultatLog = oQREncours.Add()
    End If

    If resultatLog <> 0 Then
      SBOTools.ReleaseComObject(oQREncours)
      SBOTools.ReleaseComObject(oRset)
      Return -1
    Else
      ' The key is read again by name so the same path works after both Add and Update.
      oRset.DoQuery("SELECT ""IntrnalKey"" FROM ""OUQR"" WHERE ""QCategory""=" & CategoryId.ToString & " AND ""QName""='" & StrClean(QueryName, False) & "'")
      If oRset.EoF Then
        SBOTools.ReleaseComObject(oQREncours)
        SBOTools.ReleaseComObject(oRset)
        Return -1
      End If
      QueryID = oRset.Fields.Item("IntrnalKey").Value
      If Not Form Is Nothing And Not Item Is Nothing Then
        ' For a user table the caller passes the table as "@name" and the column in Item. The form
        ' ID is 11000 + TblNum, so TblNum 5 gives "11005". The search goes on matrix item "3", and
        ' Item becomes the column.
        If Form.StartsWith("@") Then
          oRsetTable = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
          oRsetTable.DoQuery("SELECT CAST(11000+""TblNum"" AS VARCHAR(5)) AS ""FormID"" FROM ""OUTB"" WHERE ""TableName""='" & StrClean(Form.Substring(1), False) & "'")
          If oRsetTable.EoF Then
            SBOTools.ReleaseComObject(oRsetTable)
            SBOTools.ReleaseComObject(oQREncours)
            SBOTools.ReleaseComObject(oRset)
            Throw New Exception("Impossible d'affecter la requête " & QueryName & " à la table " & Form & " : Table utilisateur inexistante")
          End If
          Form = oRsetTable.Fields.Item(0).Value
          SBOTools.ReleaseComObject(oRsetTable)
          Col = Item
          Item = "3" 'Item 3 = Colonnes
        End If
        oCFLs = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oFormattedSearches)
        ' "-1" means a header field with no column. CSHS is then matched on form and item only.
        If Col <> "-1" Then
          oRset.DoQuery("SELECT ""IndexID"" FROM ""CSHS"" WHERE ""FormID""='" & StrClean(Form, False) & "' AND ""ItemID""='" & StrClean(Item, False) & "' AND ""ColID""='" & StrClean(Col, False) & "'")
        Else
          oRset.DoQuery("SELECT ""IndexID"" FROM ""CSHS"" WHERE ""FormID""='" & StrClean(Form, False) & "' AND ""ItemID""='" & StrClean(Item, False) & "'")
        End If
        If Not oRset.EoF Then
          ' An existing formatted search is loaded so that Update replaces it instead of adding a
          ' duplicate.
          oCFLs.GetByKey(oRset.Fields.Item("IndexID").Value)
        End If
        oCFLs.Action = SAPbobsCOM.BoFormattedSearchActionEnum.bofsaQuery
        oCFLs.FormID = Form
        oCFLs.ItemID = Item
        If Col <> "-1" Then oCFLs.ColumnID = Col
        oCFLs.QueryID = QueryID
        If Not OnUpdatedItem Is Nothing Then
          ' A header field triggers on the changed field itself (ByField yes). A column triggers
          ' on FieldID.
          oCFLs.ByField = IIf(Col = "-1", SAPbobsCOM.BoYesNoEnum.tYES, SAPbobsCOM.BoYesNoEnum.tNO)
          oCFLs.Refresh = SAPbobsCOM.BoYesNoEnum.tYES
          oCFLs.FieldID = OnUpdatedItem
        End If
        ' oRset still holds the CSHS lookup. No query may run between that lookup and this check.
        If oRset.EoF Then
          resultatLog = oCFLs.Add
        Else
          If OverwriteQuery Then
            resultatLog = oCFLs.Update
          Else
            resultatLog = 0
          End If
        End If
        If resultatLog <> 0 Then
          SBOTools.ReleaseComObject(oQREncours)
          SBOTools.ReleaseComObject(oCFLs)
          SBOTools.ReleaseComObject(oRset)
          Return -1
        Else
          SBOTools.ReleaseComObject(oCFLs)
        End If
      End If
    End If
    SBOTools.ReleaseComObject(oQREncours)
    SBOTools.ReleaseComObject(oRset)
    Return 0
  End Function

  ''' <summary>
  ''' Exécuter un requête utilisateur par menu
  ''' </summary>
  ''' <param name="CatName">Catégorie</param>
  ''' <param name="QueryName">Nom requêtes</param>
  Public Shared Sub ExecuteUserQuery(ByVal CatName As String, ByVal QueryName As String)
    Dim MenuOp As SAPbouiCOM.Menus
    ' Static cache of menu UIDs, keyed on category and query name, kept for the life of the
    ' process. The key is case-sensitive, while the menu scan below is not.
    Static MenuUIDs As New Hashtable
    Dim Actif As Boolean
    Dim IMcat As Integer
    Dim IMqy As Integer
    If MenuUIDs.ContainsKey(CatName & "->" & QueryName) Then
      SBOapp.ActivateMenuItem(MenuUIDs(CatName & "->" & QueryName))
      Exit Sub
    End If
    MenuOp = SBOapp.Menus.Item("53248").SubMenus
    For IMcat = 0 To MenuOp.Count - 1
      Actif = False
      ' A category whose caption cannot be read raises a warning and is skipped. The scan goes on
      ' to the next one.
      Try
        Actif = MenuOp.Item(IMcat).String.ToUpper = CatName.ToUpper
      Catch ex As Exception
        StatusBarSetText("Attention : La catégorie de requêtes utilisateur numéro " & (IMcat + 1).ToString & " est inaccessible : " & ex.Message, CType(5, SAPbouiCOM.BoMessageTime), SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
      End Try
      If Actif Then
        ' Only the first category with a matching caption is searched. A missing query throws
        ' without trying later categories of the same name.
        MenuOp = MenuOp.Item(IMcat).SubMenus
        For IMqy = 0 To MenuOp.Count - 1
          If MenuOp.Item(IMqy).String.ToUpper = QueryName.ToUpper Then
            MenuUIDs.Add(CatName & "->" & QueryName, MenuOp.Item(IMqy).UID)
            MenuOp.Item(IMqy).Activate()
            Exit Sub
          End If
        Next
        Throw New Exception("Le menu n'existe pas")
      End If
    Next
    Throw New Exception("Le menu n'existe pas")
  End Sub

  ''' <summary>
  ''' Créer l'accès d'une table utilisateur dans la table des accès au SDK
  ''' </summary>
  ''' <param name="TableName">Table dont l'accès doit être créer</param>
  ''' <param name="ParentPermKey">Accès parent</param>
  ''' <returns></returns>
  Public Shared Function CheckAuth(ByVal TableName As String, ByVal ParentPermKey As String) As Integer
    Dim oRset As SAPbobsCOM.Recordset
    Dim oAccEncours As SAPbobsCOM.UserPermissionTree
    oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
    ' A table that does not exist returns -1, an existing permission returns 0, and otherwise the
    ' return value is the code from Add.
    oRset.DoQuery("Select * from ""OUTB"" where ""TableName""='" & Replace(TableName, "'", "''") & "'")
    If Not oRset.EoF Then
      oAccEncours = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree)
      ' The permission ID is "IXVINOR_UDT" followed by TblNum. HasAuthOnUDT builds the same ID, so
      ' both must change together.
      If Not oAccEncours.GetByKey("IXVINOR_UDT" & oRset.Fields.Item("TblNum").Value.ToString) Then
        oAccEncours.PermissionID = "IXVINOR_UDT" & oRset.Fields.Item("TblNum").Value.ToString
        oAccEncours.Name = "Table " & TableName
        oAccEncours.ParentID = ParentPermKey
        ' "11" plus TblNum padded to three digits, so TblNum 5 gives "11005". This matches 11000 +
        ' TblNum used elsewhere while TblNum stays below 1000.
        oAccEncours.UserPermissionForms.FormType = "11" & oRset.Fields.Item("TblNum").Value.ToString.PadLeft(3, "0"c)
        oAccEncours.Options = SAPbobsCOM.BoUPTOptions.bou_FullReadNone
        SBOTools.ReleaseComObject(oRset)
        Return oAccEncours.Add
      Else
        SBOTools.ReleaseComObject(oRset)
        Return 0
      End If
    Else
      SBOTools.ReleaseComObject(oRset)
      Return -1
    End If
  End Function

  ''' <summary>
  ''' Le systèmes habilite-t-il pour une clé d'accès donnée
  ''' </summary>
  ''' <param name="PermKey">Clé d'accès SDK</param>
  ''' <returns>Accès</returns>
  Public Shared Function HasAuth(ByVal PermKey As String) As String
    Dim oSBObob As SAPbobsCOM.SBObob
    Dim oRset As SAPbobsCOM.Recordset
    oSBObob = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)
    oRset = oSBObob.GetSystemPermission(SBOcomp.UserName, PermKey)
    ' The numeric BoPermission value is turned into its valid-value string. GetAuth returns the
    ' enum itself instead.
    HasAuth = oSBObob.ConvertEnumValueToValidValue("BoPermission", oRset.Fields.Item(0).Value)
    SBOTools.ReleaseComObject(oRset)
  End Function

  ''' <summary>
  ''' Le systèmes habilite-t-il pour une clé d'accès donnée
  ''' </summary>
  ''' <param name="PermKey">Clé d'accès SDK</param>
  ''' <returns>Accès</returns>
  Public Shared Function GetAuth(ByVal PermKey As String) As SAPbobsCOM.BoPermission
    Dim oSBObob As SAPbobsCOM.SBObob
    Dim oRset As SAPbobsCOM.Recordset
    oSBObob = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)
    oRset = oSBObob.GetSystemPermission(SBOcomp.UserName, PermKey)
    GetAuth = CType(oRset.Fields.Item(0).Value, SAPbobsCOM.BoPermission)
    SBOTools.ReleaseComObject(oRset)
  End Function

  ''' <summary>
  ''' Récupère l'accès au système d'une UDT
  ''' </summary>
  ''' <param name="TableName">Nom de la table utilisateur</param>
  ''' <returns>Accès utilisateur SDK</returns>
  Public Shared Function HasAuthOnUDT(ByVal TableName As String) As String
    Dim oRset As SAPbobsCOM.Recordset
    Dim oSBObob As SAPbobsCOM.SBObob
    oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
    oRset.DoQuery("Select * from ""OUTB"" where ""TableName""='" & Replace(TableName, "'", "''") & "'")
    If Not oRset.EoF Then
      oSBObob = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)
      oRset = oSBObob.GetSystemPermission(SBOcomp.UserName, "IXVINOR_UDT" & oRset.Fields.Item("TblNum").Value.ToString)
      HasAuthOnUDT = oSBObob.ConvertEnumValueToValidValue("BoPermission", oRset.Fields.Item(0).Value)
    Else
      ' A table that does not exist is reported as "N", the same as no access.
      HasAuthOnUDT = "N"
    End If
    SBOTools.ReleaseComObject(oRset)
  End Function

  ''' <summary>
  ''' Récupérer le type de l'UDT
  ''' </summary>
  ''' <param name="pUserTable">Nom de l'UDT</param>
  ''' <returns>Type de l'UDT</returns>
  Public Shared Function GetUserTableFormID(ByVal pUserTable As String) As String
    Dim oRset As SAPbobsCOM.Recordset
    Dim UserTable As String = pUserTable
    ' The name is accepted with or without the leading "@".
    If UserTable.StartsWith("@") Then UserTable = UserTable.Substring(1)
    oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
    oRset.DoQuery("SELECT CAST(11000+""TblNum"" AS VARCHAR(5)) AS ""FormID"" FROM ""OUTB"" WHERE ""TableName""='" & StrClean(UserTable, False) & "'")
    If oRset.EoF Then
      SBOTools.ReleaseComObject(oRset)
      Throw New Exception("Table utilisateur '" & pUserTable & "' inexistante")
    Else
      GetUserTableFormID = oRset.Fields.Item(0).Value
      SBOTools.ReleaseComObject(oRset)
    End If
  End Function

  ''' <summary>
  ''' Recharger un formulaire sans perdre la valeur du champ clé si en mode OK ou en consultation
  ''' </summary>
  ''' <param name="pformUID">Identifiant du formulaire à recharger</param>
  ''' <param name="ItemKey">Identifiant du champ clé</param>
  Public Sub ReLoadForm(ByVal pformUID As String, Optional ByVal ItemKey As String = "8")
    Dim Key As String
    ' Only forms showing a saved record are reloaded. Other modes are left alone so that unsaved
    ' input is not lost.
    If SBOforms.Item(pformUID).Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE Or SBOforms.Item(pformUID).Mode = SAPbouiCOM.BoFormMode.fm_VIEW_MODE Then
      Key = SBOforms.Item(pformUID).Items.Item(ItemKey).Specific.String
      SBOforms.Item(pformUID).Select()
      ' Switching to find mode clears the fields, so the key is saved first and written back
      ' before item "1" runs the search.
      SBOforms.Item(pformUID).Mode = SAPbouiCOM.BoFormMode.fm_FIND_MODE
      SBOforms.Item(pformUID).Items.Item(ItemKey).Specific.String = Key
      SBOforms.Item(pformUID).Items.Item("1").Click(SAPbouiCOM.BoCellClickType.ct_Regular)
    End If
  End Sub

  Public Shared Sub SelectGridRow(ByRef pGrid As SAPbouiCOM.Grid, ByVal pEvent As SAPbouiCOM.ItemEvent)
    ' Row -1 is a header click and clears the selection in every mode. The rest of the method
    ' handles row clicks only.
    If pEvent.Row = -1 Then
      'Si clic sur l'entête
      'Désélection des lignes
      If pGrid.Rows.SelectedRows.Count > 0 Then
        pGrid.Rows.SelectedRows.Clear()
      End If
    ElseIf pGrid.SelectionMode = SAPbouiCOM.BoMatrixSelect.ms_Single Then
      'Grille en sélection simple
      If pGrid.Rows.IsSelected(pEvent.Row) Then
        'Si la ligne etait déjà sélectionnée désélection des lignes
        pGrid.Rows.SelectedRows.Clear()
      Else
        'Sélection de la nouvelle ligne
        pGrid.Rows.SelectedRows.Clear()
        pGrid.Rows.SelectedRows.Add(pEvent.Row)
      End If

    ElseIf pGrid.SelectionMode = SAPbouiCOM.BoMatrixSelect.ms_Auto Then
      'Grille en multisélection

      If pEvent.Row = -1 And pEvent.ColUID = "RowsHeader" Then
        'Si clic sur l'entête colonne
        pGrid.Rows.SelectedRows.AddRange(0, pGrid.Rows.Count)
      Else
        'Si clic sur ligne

        'Dans le cas ou aucune touche n'est enfoncée,
        'Vider les lignes sélectionnées
        If pEvent.Modifiers = SAPbouiCOM.BoModifiersEnum.mt_None Then
          ' Without a modifier the selection is cleared, so the toggle below always selects the
          ' clicked row. With Ctrl held, the click toggles that row inside the current selection.
          pGrid.Rows.SelectedRows.Clear()
        End If

        'Récupérer l'index de la dernière ligne
        Dim LastClickedRow As Int32 = -1
        'Charger la dernière ligne sélectionnée
        If (pGrid.Rows.SelectedRows.Count >= 1) Then

          ' The last row in selection order is the anchor for a Shift range.
          LastClickedRow = pGrid.Rows.SelectedRows.Item(pGrid.Rows.SelectedRows.Count - 1, SAPbouiCOM.BoOrderType.ot_SelectionOrder)

        End If

        ' Shift selects the anchor, the clicked row and every row between them. Anchor 2 and a
        ' click on 5 give AddRange(2, 4), which covers rows 2 to 5. Shift with nothing selected
        ' does nothing.
        If pEvent.Modifiers <> SAPbouiCOM.BoModifiersEnum.mt_SHIFT Then
          'Dans le cas ou la touche shift n'est pas enfoncée
          'Si la ligne était déjà sélectionnée, la déselectioner,
          'sinon la sélectionner
          If (pGrid.Rows.IsSelected(pEvent.Row)) Then
            pGrid.Rows.SelectedRows.Remove(pEvent.Row)
          Else
            pGrid.Rows.SelectedRows.Add(pEvent.Row)
          End If
        ElseIf LastClickedRow <> -1 Then
          'Dans le cas ou la touche Shift est enfoncée 
          If pEvent.Row < LastClickedRow Then
            'Sélectionner de la première ligne à la dernière
            pGrid.Rows.SelectedRows.AddRange(pEvent.Row, (1 + LastClickedRow - pEvent.Row))
          Else
            'Sélectionner de la dernière ligne à la première
            pGrid.Rows.SelectedRows.AddRange(LastClickedRow, (1 + pEvent.Row - LastClickedRow))
          End If
        End If

      End If
    End If
  End Sub

  ''' <summary>
  ''' Selects or deselects a row. In multi-select mode it also does this for all of the row's
  ''' descendants.
  ''' </summary>
  Public Shared Sub SelectGridRow_Recurs(ByRef pGrid As SAPbouiCOM.Grid, ByVal pRow As Integer, ByVal pSelected As Boolean)
    If pGrid.SelectionMode = SAPbouiCOM.BoMatrixSelect.ms_Single Then
      'Grille en sélection simple
      'Vider les lignes sélectionnées
      pGrid.Rows.SelectedRows.Clear()
    End If

    If pSelected Then
      pGrid.Rows.SelectedRows.Add(pRow)
    Else
      If pGrid.Rows.IsSelected(pRow) Then
        pGrid.Rows.SelectedRows.Remove(pRow)
      End If
    End If

    If pGrid.SelectionMode = SAPbouiCOM.BoMatrixSelect.ms_Auto Then
      ' Collapsed nodes are expanded first so their children exist as rows. Children follow their
      ' parent, so the scan starts at pRow; the row count is read again at each row, since the
      ' children's own expansions add rows.
      If Not pGrid.Rows.IsLeaf(pRow) Then
        If Not pGrid.Rows.IsExpanded(pRow) Then
          pGrid.Rows.Expand(pRow)
        End If
        Dim i As Int32 = pRow
        While i < pGrid.Rows.Count
          If pGrid.Rows.GetParent(i) = pRow Then
            SelectGridRow_Recurs(pGrid, i, pSelected)
          End If

          i += 1
        End While
      End If

    End If


  End Sub

  Public Shared Function RecordsetToDatatable(ByVal pTb As SAPbobsCOM.Recordset) As System.Data.DataTable
    Dim Retour As New System.Data.DataTable
    Dim NCol As System.Data.DataColumn
    Dim Fds As SAPbobsCOM.Fields
    Dim Fd As SAPbobsCOM.Field
    Dim DRow As System.Data.DataRow
    Dim i As Integer
    Fds = pTb.Fields
    For i = 0 To Fds.Count - 1
      Fd = Fds.Item(i)
      NCol = New System.Data.DataColumn(Fd.Name)
      ' Field types not listed keep the DataColumn default of String. Two fields with the same
      ' name make Columns.Add throw.
      Select Case Fd.Type
        Case SAPbobsCOM.BoFieldTypes.db_Alpha, SAPbobsCOM.BoFieldTypes.db_Memo
          NCol.DataType = GetType(String)
        Case SAPbobsCOM.BoFieldTypes.db_Numeric, SAPbobsCOM.BoFieldTypes.db_Float
          NCol.DataType = GetType(Double)
        Case SAPbobsCOM.BoFieldTypes.db_Date
          NCol.DataType = GetType(Date)
      End Select
      Retour.Columns.Add(NCol)
    Next
    ' Rows are read from the start whatever the current position. The recordset is left at EoF.
    pTb.MoveFirst()

    While Not pTb.EoF
      DRow = Retour.NewRow
      For i = 0 To Fds.Count - 1
        Fd = Fds.Item(i)
        DRow(Fd.Name) = Fd.Value
      Next
      Retour.Rows.Add(DRow)
      pTb.MoveNext()
    End While
    RecordsetToDatatable = Retour
  End Function
End Class

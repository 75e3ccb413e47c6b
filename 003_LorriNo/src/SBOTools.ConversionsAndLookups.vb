Imports IXVINOR_ClassLib
Imports SAPbobsCOM

Partial Public Class SBOTools
    ''' <summary>
    ''' Default for the last argument of Recherche2SQL when the one- or two-argument overload is
    ''' called; as a Shared Boolean it starts False unless set elsewhere.
    ''' </summary>
    Public Shared Recherche2SQL_DefaultAutoStartWith As Boolean
    ''' <summary>
    ''' Default for the clean-up flag, used only by the single-argument Recherche2SQL overload.
    ''' </summary>
    Public Shared Recherche2SQL_DefaultAutoStrClean As Boolean

#Region " Currency SBO-String Format Conversion tools "

    ''' <summary>
    ''' Turns a number written with the company's separators into a Double. It strips the thousands
    ''' separator and turns the decimal separator into ".", the only decimal mark Val reads. For
    ''' example, with ThousSep "." and DecSep ",", "1.234,5" becomes "1234,5", then "1234.5", giving
    ''' 1234.5.
    ''' </summary>
    Public Shared Function SBOVal(ByVal pStr As String) As Double
        Dim oRset As SAPbobsCOM.Recordset
        ' The separators are read from OADM on the first call and kept in these Static locals, so
        ' a later change to the company settings is not seen while the process runs.
        Static IsInit As Boolean = False
        Static ThousSepStr As String = ""
        Static DecSepStr As String = ""
        Static ThousSepNeeded As Boolean = False
        Static DecSepNeeded As Boolean = False
        If Not IsInit Then
            oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            oRset.DoQuery("SELECT ""ThousSep"", ""DecSep"" FROM ""OADM""")
            ' If OADM returns no row, both separators stay empty strings.
            If Not oRset.EoF Then
                ThousSepStr = oRset.Fields.Item("ThousSep").Value
                DecSepStr = oRset.Fields.Item("DecSep").Value
            End If
            ' An empty or space thousands separator is left in the text; Val ignores spaces, so "1
            ' 234" still parses as 1234.
            If ThousSepStr <> "" AndAlso ThousSepStr <> " " Then ThousSepNeeded = True
            If DecSepStr <> "." Then DecSepNeeded = True
            IsInit = True
            SBOTools.ReleaseComObject(oRset)
        End If

        ' The four branches only skip Replace calls that would change nothing; each gives the same
        ' result as applying both replacements in this order.
        If ThousSepNeeded Then
            If DecSepNeeded Then
                ' The thousands separator is removed before the decimal one becomes "."; in the
                ' reverse order, with ThousSep ".", the new decimal point would be stripped as
                ' well.
                Return Val(pStr.Replace(ThousSepStr, "").Replace(DecSepStr, "."))
            Else
                Return Val(pStr.Replace(ThousSepStr, ""))
            End If
        Else
            If DecSepNeeded Then
                Return Val(pStr.Replace(DecSepStr, "."))
            Else
                Return Val(pStr)
            End If
        End If
    End Function

    ''' <summary>
    ''' Formats a Double as text with the company decimal separator and no thousands grouping, the
    ''' reverse of what SBOVal reads.
    ''' </summary>
    Public Shared Function SBOStr(ByVal pVal As Double) As String
        Dim oRset As SAPbobsCOM.Recordset
        Static IsInit As Boolean = False
        Static DecSepStr As String = ""
        Static DecSepNeeded As Boolean = False
        ' A cloned invariant culture is used so the output does not follow the current thread's
        ' culture.
        Static sbof_numformat As System.Globalization.CultureInfo = Nothing

        ' Works like the SBOVal cache but with its own Statics, so each function queries OADM
        ' once, on its own first call.
        If Not IsInit Then
            oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            oRset.DoQuery("SELECT ""DecSep"" FROM ""OADM""")
            If Not oRset.EoF Then DecSepStr = oRset.Fields.Item("DecSep").Value
            If DecSepStr <> "." Then DecSepNeeded = True
            IsInit = True
            SBOTools.ReleaseComObject(oRset)

            ' Niveau régional des formatages numériques 
            ' Par défaut les formats numériques sont positionnés selon le format souhaité
            ' Décimales : "." pour le format invariant
            sbof_numformat = System.Globalization.CultureInfo.InvariantCulture.Clone
            ' This pins the separator to ".", which is the character the Replace below swaps for
            ' DecSepStr.
            sbof_numformat.NumberFormat.NumberDecimalSeparator = "."
        End If

        If DecSepNeeded Then
            ' The format "0." plus 339 "#" always shows an integer digit and only the decimals
            ' needed, with no trailing zeros and no point for whole numbers. For example, 1234.5
            ' gives "1234.5", then "1234,5" when DecSep is ",", while 3 gives "3".
            Return pVal.ToString("0." & New String("#"c, 339), sbof_numformat).Replace(".", DecSepStr).Trim
        Else
            Return pVal.ToString("0." & New String("#"c, 339), sbof_numformat)
        End If
    End Function

#End Region

#Region " De/ClearCombo Tools "
    Public Shared Sub ClearComboBox(ByVal pComboBox As SAPbouiCOM.ComboBox)
        _ClearCombo(pComboBox)
    End Sub
    Public Shared Sub ClearComboBoxColumn(ByVal pComboBox As SAPbouiCOM.ComboBoxColumn)
        _ClearCombo(pComboBox)
    End Sub
    Public Shared Sub ClearButtonCombo(ByVal pButtonCombo As SAPbouiCOM.ButtonCombo)
        _ClearCombo(pButtonCombo)
    End Sub
    ''' <summary>
    ''' A single late-bound body serves all three public wrappers, so the argument only needs a
    ''' ValidValues collection with Count and Remove.
    ''' </summary>
    Private Shared Sub _ClearCombo(ByVal pCombo As Object)
        Dim ValidValLst = pCombo.ValidValues
        ' Count is read once, and each pass removes index 0, so the counter only sets how many
        ' removals happen; with 3 values the first entry is removed three times.
        For idx As Long = ValidValLst.Count - 1 To 0 Step -1
            ValidValLst.Remove(0, SAPbouiCOM.BoSearchKey.psk_Index)
        Next
        ValidValLst = Nothing
    End Sub
#End Region

#Region " SBO Tools "
    ''' <summary>
    ''' Asks the SeriesService for the default numbering series of the given document type and
    ''' returns its series number.
    ''' </summary>
    Public Shared Function GetDefaultSerie(ByVal TypeDoc As SAPbobsCOM.BoObjectTypes) As Integer
        ' --> Document::Document Setup::Document Numbering
        ' Initialisation de l'accès aux séries SAP SBO
        Dim oSeriesService As SAPbobsCOM.SeriesService
        Dim oSeries As SAPbobsCOM.Series
        Dim Series_Params As SAPbobsCOM.DocumentTypeParams
        oSeriesService = SBOcomp.GetCompanyService.GetBusinessService(ServiceTypes.SeriesService)
        ' The object fetched here is replaced by the GetDefaultSeries result below; only the value
        ' returned by the service is read.
        oSeries = oSeriesService.GetDataInterface(SAPbobsCOM.SeriesServiceDataInterfaces.ssdiSeries)
        Series_Params = oSeriesService.GetDataInterface(SeriesServiceDataInterfaces.ssdiDocumentTypeParams)
        Series_Params.Document = TypeDoc

        ' Récupération de la série par défaut
        oSeries = oSeriesService.GetDefaultSeries(Series_Params)
        Return oSeries.Series
    End Function

    Public Shared Function GetIntituleSerie(ByVal pSerieNum As Integer, Optional ByVal pObjectType As SAPbobsCOM.BoObjectTypes = -1) As String
        Dim oRset As SAPbobsCOM.Recordset
        oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        ' -1 is the optional default and filters on the series number alone; any other value also
        ' requires ObjectCode to equal the enum's integer value.
        If pObjectType = -1 Then
            oRset.DoQuery("SELECT ""SeriesName"" FROM ""NNM1"" WHERE ""Series""=" & pSerieNum.ToString)
        Else
            oRset.DoQuery("SELECT ""SeriesName"" FROM ""NNM1"" WHERE ""ObjectCode""=" & CInt(pObjectType).ToString & " AND ""Series""=" & pSerieNum.ToString)
        End If

        ' Returns "N/A" when no row matches; otherwise the name comes from the row the recordset
        ' is on after the query.
        GetIntituleSerie = If(oRset.EoF, "N/A", oRset.Fields.Item("SeriesName").Value)
        SBOTools.ReleaseComObject(oRset)
    End Function

    ''' <summary>
    ''' Returns the UnitCode whose display name matches, or -1 when none does.
    ''' </summary>
    Public Shared Function GetUnitCode(ByVal pStrUnite As String, Optional ByVal pLike As Boolean = False) As Integer
        Dim oRset As SAPbobsCOM.Recordset
        oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        If Not pLike Then
            ' Single quotes are doubled so the name stays inside the SQL literal; in the LIKE
            ' branch any % or _ in the caller's text acts as a wildcard.
            oRset.DoQuery("SELECT ""UnitCode"" FROM ""OWGT"" WHERE ""UnitDisply""='" & pStrUnite.Replace("'", "''") & "'")
        Else
            oRset.DoQuery("SELECT ""UnitCode"" FROM ""OWGT"" WHERE ""UnitDisply"" LIKE '" & pStrUnite.Replace("'", "''") & "'")
        End If
        GetUnitCode = If(oRset.EoF, -1, oRset.Fields.Item("UnitCode").Value)
        SBOTools.ReleaseComObject(oRset)
    End Function

    ''' <summary>
    ''' Looks up a price list by name and returns its ListNum minus one, or -1 when no row matches;
    ''' ListNum 3 gives 2, and ListNum 0 would also give -1.
    ''' </summary>
    Public Shared Function GetListNum(ByVal pIntitule As String, Optional ByVal pLike As Boolean = False) As Integer
        Dim oRset As SAPbobsCOM.Recordset
        oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        If pLike Then
            oRset.DoQuery("SELECT ""ListNum"" FROM ""OPLN"" WHERE ""ListName"" LIKE '" & IXVINOR_ClassLib.Objets.StrClean(pIntitule, False) & "'")
        Else
            oRset.DoQuery("SELECT ""ListNum"" FROM ""OPLN"" WHERE ""ListName"" = '" & IXVINOR_ClassLib.Objets.StrClean(pIntitule, False) & "'")
        End If
        If Not oRset.EoF Then
            ' Column 0 is the only column selected, ListNum.
            GetListNum = oRset.Fields.Item(0).Value - 1
        Else
            GetListNum = -1
        End If
        SBOTools.ReleaseComObject(oRset)
    End Function

    ''' <summary>
    ''' Calls the SBObob bridge with customer, item, quantity and date, and returns column 0 of the
    ''' resulting recordset untyped.
    ''' </summary>
    Public Shared Function GetItemPrice(ByVal pItemCode As String, _
                                        Optional ByVal pCardCode As String = "", _
                                        Optional ByVal pQte As Double = 0, _
                                        Optional ByVal pDateTransaction As Date = Nothing) As Object
        Dim oSboBob As SBObob
        Dim oRset As SAPbobsCOM.Recordset
        oSboBob = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)
        oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        ' The recordset created just above is released at once, because oRset is reassigned to the
        ' one GetItemPrice returns, which is released at the end.
        SBOTools.ReleaseComObject(oRset)
        oRset = oSboBob.GetItemPrice(pCardCode, pItemCode, pQte, pDateTransaction)
        GetItemPrice = oRset.Fields.Item(0).Value
        SBOTools.ReleaseComObject(oSboBob)
        SBOTools.ReleaseComObject(oRset)
    End Function

    ''' <summary>
    ''' Makes the same bridge call as GetItemPrice but returns column 1 of the result instead of
    ''' column 0.
    ''' </summary>
    Public Shared Function GetItemDevise(ByVal pItemCode As String, _
                                         Optional ByVal pCardCode As String = "", _
                                         Optional ByVal pQte As Double = 0, _
                                         Optional ByVal pDateTransaction As Date = Nothing) As Object
        Dim oSboBob As SBObob
        Dim oRset As SAPbobsCOM.Recordset
        oSboBob = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)
        oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        SBOTools.ReleaseComObject(oRset)
        oRset = oSboBob.GetItemPrice(pCardCode, pItemCode, pQte, pDateTransaction)
        GetItemDevise = oRset.Fields.Item(1).Value
        SBOTools.ReleaseComObject(oSboBob)
        SBOTools.ReleaseComObject(oRset)
    End Function

    ''' <summary>
    ''' Unlike the Shared helpers around it, this needs an instance. It returns instLction from the
    ''' first CTR1 row of the contract joined to OINS, or "" when there is none.
    ''' </summary>
    Public Function GetInstallLocationContrat(ByVal pContractID As Integer) As String
        Dim oRset As SAPbobsCOM.Recordset
        oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        oRset.DoQuery("SELECT ""instLction"" FROM ""CTR1"" INNER JOIN ""OINS"" ON OINS.""insID""=CTR1.""InsID"" WHERE ""CTR1"".""ContractID""=" & pContractID.ToString)
        GetInstallLocationContrat = If(oRset.EoF, "", oRset.Fields.Item(0).Value)
        SBOTools.ReleaseComObject(oRset)
    End Function

    ''' <summary>
    ''' An instance method returning the CardName for the code, or "" when no business partner
    ''' matches.
    ''' </summary>
    Public Function GetCardName(ByVal pCardCode As String) As String
        Dim oRset As SAPbobsCOM.Recordset
        oRset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        oRset.DoQuery("SELECT ""CardName"" FROM ""OCRD"" WHERE ""CardCode""='" & Objets.StrClean(pCardCode, False) & "'")
        GetCardName = If(oRset.EoF, "", oRset.Fields.Item(0).Value)
        SBOTools.ReleaseComObject(oRset)
    End Function

    ''' <summary>
    ''' The arguments are pasted into "SELECT f FROM t WHERE k=v" as given, so a text key must
    ''' already carry its quotes, e.g. "'C001'". Returns the first column of the first row as text,
    ''' or "".
    ''' </summary>
    Public Shared Function GetSelectFromWhere(ByVal pRequestField As String, ByVal pTable As String, ByVal pKeyField As String, ByVal pValueKey As String) As String
        Dim oRset As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        oRset.DoQuery("SELECT " & pRequestField & " FROM " & pTable & " WHERE " & pKeyField & "=" & pValueKey)
        Return If(oRset.EoF, "", oRset.Fields.Item(0).Value.ToString)
    End Function

    ''' <summary>
    ''' Runs any query and returns the first column of the first row as text, or "" when there are
    ''' no rows.
    ''' </summary>
    Public Shared Function GetSelect(ByVal pReqSql As String) As String
        Dim oRset As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        Try
            oRset.DoQuery(pReqSql)
            GetSelect = If(oRset.EoF, "", oRset.Fields.Item(0).Value.ToString)
            SBOTools.ReleaseComObject(oRset)
        Catch ex As Exception
            ' The recordset is released on the error path too, before the exception goes back to
            ' the caller.
            SBOTools.ReleaseComObject(oRset)
            ' A bare Throw rethrows with the original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs a statement through a recordset without reading any result back.
    ''' </summary>
    Public Shared Sub SQLExec(ByVal pReqSql As String)
        Dim oRset As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        oRset.DoQuery(pReqSql)
        SBOTools.ReleaseComObject(oRset)
    End Sub

    ''' <summary>
    ''' Reads a yyyyMMdd string: four characters of year, two of month, then the rest as day.
    ''' Strings of 6 characters or fewer return Nothing, i.e. DateTime.MinValue.
    ''' </summary>
    Public Shared Function DStr2Date(ByVal pStr As String) As Date
        If pStr.Length > 6 Then
            ' The substrings are converted to Integer implicitly, so non-numeric text throws.
            Return New DateTime(pStr.Substring(0, 4), pStr.Substring(4, 2), pStr.Substring(6))
        End If
        Return Nothing
    End Function

    Public Shared Function TStr2Time(ByVal pStr As String) As Date
        ' CDate parses the text with the current culture's date and time rules.
        Return CDate(pStr)
    End Function

    ''' <summary>
    ''' Reads the integer as HHMM: 930 becomes 9.3, formatted as "9.30" or "9,30" depending on the
    ''' culture, and either mark is replaced, giving "9:30"; 1415 gives "14:15".
    ''' </summary>
    Public Shared Function Int2StrTime(ByVal pTime As Integer) As String
        Return Format(pTime / 100, "0.00").Replace(".", ":").Replace(",", ":").Trim
    End Function

    ''' <summary>
    ''' Produces the same yyyyMMdd form that DStr2Date parses.
    ''' </summary>
    Public Shared Function Date2Str(ByVal pDate As Date) As String
        Return Format(pDate, "yyyyMMdd")
    End Function

    ''' <summary>
    ''' Turns user search text into a LIKE pattern: literal % and _ are bracketed so they match
    ''' themselves, and * becomes the % wildcard. With pAutoStartWith, "ab" gives "ab%"; without it,
    ''' "*ab" gives "%ab%" and "ab" stays an exact match.
    ''' </summary>
    Public Shared Function Recherche2SQL(ByVal pStrRecherche As String, ByVal pAutoStrClean As Boolean, ByVal pAutoStartWith As Boolean) As String
        ' The brackets are added before * becomes %, so the wildcards made from * are not escaped.
        Dim TmpRecherche As String = pStrRecherche.Replace("%", "[%]").Replace("_", "[_]").Replace("*", "%")
        If pAutoStartWith Then
            If Not TmpRecherche.EndsWith("%") Then
                TmpRecherche &= "%"
            End If
        Else
            ' Without auto start-with, only a leading wildcard adds a trailing one, which turns
            ' the pattern into a contains search.
            If TmpRecherche.StartsWith("%") AndAlso Not TmpRecherche.EndsWith("%") Then
                TmpRecherche &= "%"
            End If
        End If
        If pAutoStrClean Then
            ' Clean-up runs last, on the already escaped pattern.
            TmpRecherche = Objets.StrClean(TmpRecherche, False)
        End If
        Return TmpRecherche
    End Function

    Public Shared Function Recherche2SQL(ByVal pStrRecherche As String, ByVal pAutoStrClean As Boolean) As String
        ' Takes the start-with behaviour from the Shared default.
        Return Recherche2SQL(pStrRecherche, pAutoStrClean, Recherche2SQL_DefaultAutoStartWith)
    End Function

    Public Shared Function Recherche2SQL(ByVal pStrRecherche As String) As String
        ' Takes both flags from the Shared defaults.
        Return Recherche2SQL(pStrRecherche, Recherche2SQL_DefaultAutoStrClean, Recherche2SQL_DefaultAutoStartWith)
    End Function
    ''' <summary>
    ''' Right-aligns each grid column whose DataTable column has a numeric type; the same index is
    ''' used for both collections, so their column order must match.
    ''' </summary>
    Public Shared Sub SetRightJustifiedColumns(ByRef ZeGrid As SAPbouiCOM.Grid)
        Dim oCol As SAPbouiCOM.DataColumn
        With ZeGrid.DataTable.Columns
            For idx As Integer = 0 To .Count - 1
                oCol = .Item(idx)
                If oCol.Type = SAPbouiCOM.BoFieldsType.ft_Float OrElse _
                       oCol.Type = SAPbouiCOM.BoFieldsType.ft_Quantity OrElse _
                       oCol.Type = SAPbouiCOM.BoFieldsType.ft_Measure OrElse _
                       oCol.Type = SAPbouiCOM.BoFieldsType.ft_Percent OrElse _
                       oCol.Type = SAPbouiCOM.BoFieldsType.ft_Price OrElse _
                       oCol.Type = SAPbouiCOM.BoFieldsType.ft_Rate OrElse _
                       oCol.Type = SAPbouiCOM.BoFieldsType.ft_Sum OrElse _
                       oCol.Type = SAPbouiCOM.BoFieldsType.ft_Integer Then
                    ZeGrid.Columns.Item(idx).RightJustified = True
                End If
            Next
        End With
    End Sub

#End Region

#Region " Permissions manager "

    ''' <summary>
    ''' Creates the permission with name, options and optional parent and form type if the key is
    ''' absent, or renames it when asked and the name differs. Returns the Add or Update result, or
    ''' 0 when nothing changes.
    ''' </summary>
    Public Shared Function CheckAuth(ByVal PermKey As String, ByVal PermName As String, ByVal permType As SAPbobsCOM.BoUPTOptions, _
                                     Optional ByVal ParentPermKey As String = Nothing, Optional ByVal FormType As String = Nothing, _
                                     Optional ByVal RenamePermIfDiff As Boolean = False) As Integer
        Dim oUPT As SAPbobsCOM.UserPermissionTree
        oUPT = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree)
        If Not oUPT.GetByKey(PermKey) Then
            oUPT.PermissionID = PermKey
            oUPT.Name = PermName
            If ParentPermKey IsNot Nothing Then oUPT.ParentID = ParentPermKey
            If FormType IsNot Nothing Then oUPT.UserPermissionForms.FormType = FormType
            oUPT.Options = permType
            CheckAuth = oUPT.Add
        ElseIf RenamePermIfDiff And oUPT.Name <> PermName Then
            oUPT.Name = PermName
            CheckAuth = oUPT.Update
        Else
            CheckAuth = 0
        End If
        SBOTools.ReleaseComObject(oUPT)
    End Function

    ''' <summary>
    ''' Removes the permission when the key exists and returns Remove's result; a missing key
    ''' returns 0, the Integer default.
    ''' </summary>
    Public Shared Function RemoveAuth(ByVal PermKey As String) As Integer
        Dim oUPT As SAPbobsCOM.UserPermissionTree
        oUPT = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree)
        If oUPT.GetByKey(PermKey) Then RemoveAuth = oUPT.Remove
        SBOTools.ReleaseComObject(oUPT)
    End Function

#End Region

End Class

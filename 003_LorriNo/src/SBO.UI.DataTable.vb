' Wraps one SAP UI DataTable and fills it either by the DataTable's own ExecuteQuery or from an
' ADO connection. The ADO path turns the result into a .NET DataTable, then CopyFrom rewrites it
' as the serialized XML that LoadSerializedXML accepts. Column types are inferred from the .NET
' column types unless SpecificColFormat names the column, in which case that SAP type is used. On
' the native path without any override, the result of ExecuteQuery is kept as it is.
Imports IXVINOR_ClassLib
Imports ADODB
Imports System.Text

Partial Public Class SBOTools
    Partial Public Class UI
        Partial Public Class DataTable

            ''' <summary>
            ''' Maps exact source column names to a forced SAP field type. CopyFrom consults it for
            ''' every column, and ExecuteQuery uses it to decide whether a native result must be
            ''' reloaded.
            ''' </summary>
            Private _SpecificColFormat As New Dictionary(Of String, SAPbouiCOM.BoFieldsType)
            Property SpecificColFormat() As Dictionary(Of String, SAPbouiCOM.BoFieldsType)
                Get
                    Return _SpecificColFormat
                End Get
                Set(ByVal value As Dictionary(Of String, SAPbouiCOM.BoFieldsType))
                    _SpecificColFormat = value
                End Set
            End Property

            Public Sub New(ByRef pDataTable As SAPbouiCOM.DataTable)
                datatable = pDataTable
            End Sub
            ''' <summary>
            ''' Looks the DataTable up by form UID and DataTable UID through SBOforms, so the form
            ''' must already be open.
            ''' </summary>
            Public Sub New(ByVal pformUID As String, ByVal pDataTableUID As String)
                datatable = SBOforms.Item(pformUID).DataSources.DataTables.Item(pDataTableUID)
            End Sub


            Public Sub ExecuteQuery(ByVal pQuery As String, Optional ByVal pADOCN As ADODB.Connection = Nothing)
                Using xBOM As New SBOTools.DI.BusinessObjectManager(Nothing)
                    Dim xChrono As New clsChrono(True, True)
                    If pADOCN Is Nothing Then
                        datatable.ExecuteQuery(pQuery)
                        ' When overrides exist, the freshly loaded result is sent through CopyFrom
                        ' so the forced column types are applied.
                        If SpecificColFormat.Count <> 0 Then CopyFrom(datatable)
                    Else
                        ' The ADO path always rebuilds the table through CopyFrom, so type
                        ' inference and overrides both apply.
                        Dim xDT As System.Data.DataTable = ADOTools.QueryToDataTable(pQuery, pADOCN)
                        Me.CopyFrom(xDT)
                    End If
                End Using
            End Sub

            Public Sub CopyFrom(pSrc As System.Data.DataTable)
                ' Records the SAP type chosen for each column so that every cell in the rows
                ' section is formatted to match its column declaration.
                Dim oDTRstFields As New Dictionary(Of String, SAPbouiCOM.BoFieldsType)
                Dim _XML As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-16"" ?>")
                _XML.Append("<DataTable Uid=""" & datatable.UniqueID & """>")
                _XML.Append("<Columns>")
                For iCol As Integer = 0 To pSrc.Columns.Count - 1
                    Dim col As DataColumn = pSrc.Columns(iCol)
                    If Not SpecificColFormat.ContainsKey(col.ColumnName) Then

                        ' Types are matched by their full type-name strings. Dates become ft_Date,
                        ' Decimal/Double/Single become ft_Float, the listed integer types become
                        ' ft_Integer, and everything else, such as strings, becomes text.
                        Select Case col.DataType.ToString()
                            Case GetType(Date).ToString()
                                oDTRstFields.Add(col.ColumnName, SAPbouiCOM.BoFieldsType.ft_Date)
                                _XML.Append("<Column Uid=""" & Objets.StrCleanXML(col.ColumnName) & """ Type=""" & CInt(SAPbouiCOM.BoFieldsType.ft_Date).ToString() & """ MaxLength=""0""/>")
                            Case GetType(Decimal).ToString(), GetType(Double).ToString(), GetType(Single).ToString()
                                oDTRstFields.Add(col.ColumnName, SAPbouiCOM.BoFieldsType.ft_Float)
                                _XML.Append("<Column Uid=""" & Objets.StrCleanXML(col.ColumnName) & """ Type=""" & CInt(SAPbouiCOM.BoFieldsType.ft_Float).ToString() & """ MaxLength=""0""/>")
                            Case GetType(Integer).ToString(), GetType(Short).ToString() _
                                        , GetType(Int32).ToString(), GetType(Int64).ToString() _
                                        , GetType(UInt16).ToString(), GetType(UInt32).ToString(), GetType(UInt32).ToString() _
                                        , GetType(UInt32).ToString()
                                oDTRstFields.Add(col.ColumnName, SAPbouiCOM.BoFieldsType.ft_Integer)
                                _XML.Append("<Column Uid=""" & Objets.StrCleanXML(col.ColumnName) & """ Type=""" & CInt(SAPbouiCOM.BoFieldsType.ft_Integer).ToString() & """ MaxLength=""0""/>")
                            Case Else
                                ' A MaxLength of -1 (the DataColumn default, meaning unset) or
                                ' above 254 becomes ft_Text with length 0. A column with MaxLength
                                ' 50 becomes ft_AlphaNumeric with MaxLength 50.
                                If col.MaxLength < 0 OrElse col.MaxLength > 254 Then
                                    oDTRstFields.Add(col.ColumnName, SAPbouiCOM.BoFieldsType.ft_Text)
                                    _XML.Append("<Column Uid=""" & Objets.StrCleanXML(col.ColumnName) & """ Type=""" & CInt(SAPbouiCOM.BoFieldsType.ft_Text).ToString() & """ MaxLength=""0""/>")
                                Else
                                    oDTRstFields.Add(col.ColumnName, SAPbouiCOM.BoFieldsType.ft_AlphaNumeric)
                                    _XML.Append("<Column Uid=""" & Objets.StrCleanXML(col.ColumnName) & """ Type=""" & CInt(SAPbouiCOM.BoFieldsType.ft_AlphaNumeric).ToString() & """ MaxLength=""" & col.MaxLength.ToString() & """/>")
                                End If
                        End Select
                    Else
                        oDTRstFields.Add(col.ColumnName, SpecificColFormat(col.ColumnName))
                        ' An overridden column declared alphanumeric is given length 254; every
                        ' other overridden type is given 0.
                        _XML.Append("<Column Uid=""" & Objets.StrCleanXML(col.ColumnName) & """ Type=""" & CInt(SpecificColFormat(col.ColumnName)).ToString() & """ MaxLength=""" & IIf(SpecificColFormat(col.ColumnName) = SAPbouiCOM.BoFieldsType.ft_AlphaNumeric, "254", "0") & """/>")
                    End If
                    col = Nothing
                Next
                _XML.Append("</Columns>")
                _XML.Append("<Rows>")
                ' Each row emits one cell per source column, in column order, keyed by column
                ' name.
                For Each row As DataRow In pSrc.Rows
                    _XML.Append("<Row>")
                    _XML.Append("<Cells>")
                    Dim iCol As Integer
                    Dim xKey As String
                    Dim colVal As Object
                    For iCol = 0 To pSrc.Columns.Count - 1
                        xKey = pSrc.Columns(iCol).ColumnName
                        colVal = row.Item(iCol)
                        If colVal IsNot DBNull.Value Then
                            Select Case oDTRstFields(xKey)
                                Case SAPbouiCOM.BoFieldsType.ft_Date
                                    ' Dates are written as yyyyMMdd: four-digit year, two-digit
                                    ' month, two-digit day.
                                    _XML.Append("<Cell><ColumnUid>" & Objets.StrCleanXML(xKey) & "</ColumnUid><Value>" & Format(CDate(colVal), "yyyyMMdd") & "</Value></Cell>")
                                Case SAPbouiCOM.BoFieldsType.ft_Float, SAPbouiCOM.BoFieldsType.ft_Price, SAPbouiCOM.BoFieldsType.ft_Quantity, SAPbouiCOM.BoFieldsType.ft_Measure, SAPbouiCOM.BoFieldsType.ft_Percent, SAPbouiCOM.BoFieldsType.ft_Rate, SAPbouiCOM.BoFieldsType.ft_Sum
                                    ' Floats are formatted to six decimals before ValClean. For
                                    ' example, 2.5 becomes 2.500000, using the current culture's
                                    ' decimal separator.
                                    _XML.Append("<Cell><ColumnUid>" & Objets.StrCleanXML(xKey) & "</ColumnUid><Value>" & Objets.ValClean(Format(Objets.xVal(colVal), "0.000000")) & "</Value></Cell>")
                                Case SAPbouiCOM.BoFieldsType.ft_Integer, SAPbouiCOM.BoFieldsType.ft_ShortNumber
                                    ' CInt rounds half to even, so 2.5 becomes 2, and it throws
                                    ' OverflowException for Int64 values above 2147483647.
                                    _XML.Append("<Cell><ColumnUid>" & Objets.StrCleanXML(xKey) & "</ColumnUid><Value>" & Objets.ValClean(CInt(colVal)) & "</Value></Cell>")
                                Case Else
                                    _XML.Append("<Cell><ColumnUid>" & Objets.StrCleanXML(xKey) & "</ColumnUid><Value>" & Objets.StrCleanXML(colVal) & "</Value></Cell>")
                            End Select
                        Else
                            ' Null cells get a fixed value per type: 18991231 for dates, 0.000000
                            ' for floats, 0 for integers, and an empty string otherwise.
                            Select Case oDTRstFields(xKey)
                                Case SAPbouiCOM.BoFieldsType.ft_Date
                                    _XML.Append("<Cell><ColumnUid>" & Objets.StrCleanXML(xKey) & "</ColumnUid><Value>" & "18991231" & "</Value></Cell>")
                                Case SAPbouiCOM.BoFieldsType.ft_Float, SAPbouiCOM.BoFieldsType.ft_Price, SAPbouiCOM.BoFieldsType.ft_Quantity, SAPbouiCOM.BoFieldsType.ft_Measure, SAPbouiCOM.BoFieldsType.ft_Percent, SAPbouiCOM.BoFieldsType.ft_Rate, SAPbouiCOM.BoFieldsType.ft_Sum
                                    _XML.Append("<Cell><ColumnUid>" & Objets.StrCleanXML(xKey) & "</ColumnUid><Value>" & "0.000000" & "</Value></Cell>")
                                Case SAPbouiCOM.BoFieldsType.ft_Integer, SAPbouiCOM.BoFieldsType.ft_ShortNumber
                                    _XML.Append("<Cell><ColumnUid>" & Objets.StrCleanXML(xKey) & "</ColumnUid><Value>" & "0" & "</Value></Cell>")
                                Case Else
                                    _XML.Append("<Cell><ColumnUid>" & Objets.StrCleanXML(xKey) & "</ColumnUid><Value>" & "" & "</Value></Cell>")
                            End Select
                        End If
                    Next
                    _XML.Append("</Cells>")
                    _XML.Append("</Row>")
                Next
                _XML.Append("</Rows>")
                _XML.Append("</DataTable>")
                ' dxs_All loads the column definitions and rows together. Any &apos; entities in
                ' the built XML are turned back into plain apostrophes first.
                datatable.LoadSerializedXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_All, _XML.ToString().Replace("&apos;", "'"))
            End Sub

        End Class 'fin DataTable
    End Class
End Class

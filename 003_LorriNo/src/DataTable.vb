' Copies a source data table into the wrapped SAPbouiCOM data table by rebuilding its serialized
' XML. The source's Rows section is reused verbatim, while its Columns section is either kept or
' regenerated so that columns listed in SpecificColFormat take an overridden type.
Imports System.Text
Imports IXVINOR_ClassLib.Objets

Partial Public Class SBOTools
    Partial Public Class UI
        Partial Public Class DataTable
            Private datatable As SAPbouiCOM.DataTable
            Sub CopyFrom(ByVal pSrc As SAPbouiCOM.DataTable)
                Dim strXML As New Text.StringBuilder
                strXML.Append("<?xml version=""1.0"" encoding=""UTF-16"" ?>")
                ' The wrapper's own UniqueID is used, so the rebuilt XML loads into this table
                ' rather than into the source.
                strXML.Append("<DataTable Uid=""" & datatable.UniqueID & """>")
                Dim xDoc As New System.Xml.XmlDocument
                xDoc.InnerXml = StrCleanInnerXML(pSrc.SerializeAsXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_All), False)
                ' With no type overrides the source column definitions are copied as they are;
                ' otherwise each column is rebuilt from pSrc.Columns, keeping its name and
                ' MaxLength but taking its type from SpecificColFormat when that name is a key
                ' there.
                If SpecificColFormat.Count = 0 Then
                    strXML.Append("<Columns>")
                    strXML.Append(xDoc.SelectSingleNode("//DataTable/Columns").InnerXml)
                    strXML.Append("</Columns><Rows>")
                Else
                    strXML.Append("<Columns>")
                    For i As Integer = 0 To pSrc.Columns.Count - 1
                        With pSrc.Columns.Item(i)
                            If SpecificColFormat.ContainsKey(.Name) = False Then
                                strXML.Append("<Column Uid=""" & StrCleanXML(.Name) & """ Type=""" & CInt(.Type).ToString & """ MaxLength=""" & .MaxLength.ToString & """/>")
                            Else
                                strXML.Append("<Column Uid=""" & StrCleanXML(.Name) & """ Type=""" & CInt(SpecificColFormat.Item(.Name)).ToString & """ MaxLength=""" & .MaxLength.ToString & """/>")
                            End If
                        End With
                    Next
                    strXML.Append("</Columns><Rows>")
                End If
                strXML.Append(xDoc.SelectSingleNode("//DataTable/Rows").InnerXml)

                strXML.Append("</Rows></DataTable>")
                ' The &apos; entities are turned back into plain apostrophes before loading.
                datatable.LoadSerializedXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_All, strXML.ToString.Replace("&apos;", "'"))
            End Sub
        End Class
    End Class
End Class

' Shared DI helpers. Name lookups between DI objects, properties, tables and database fields all
' go through one mapping, created on first use from DIMAP.o1dimap under AppPath(True) and then
' reused by every later call. The remaining helpers copy user fields between business objects,
' export a query result to a delimited file, and set a single property or user field by name
' through reflection.
Imports IXVINOR_ClassLib.Objets

Partial Public Class SBOTools
    Partial Public Class DI
        ''' <summary>
        ''' Stays Nothing until InitDIMAP first runs; once set, it is never replaced.
        ''' </summary>
        Public Shared DIMAP As DIPropertyDBFieldNameMapping = Nothing
        Public Shared Sub InitDIMAP()
            If DIMAP Is Nothing Then
                DIMAP = New DIPropertyDBFieldNameMapping(AppPath(True) & "DIMAP.o1dimap")
            End If
        End Sub
        Public Shared Function GetTableName(pDIObjectName As String)
            Call InitDIMAP()
            Return DIMAP.GetTableName(pDIObjectName)
        End Function
        Public Shared Function GetTableNameFromObjectID(pObjectID As Integer) As String
            Call InitDIMAP()
            Return DIMAP.GetTableNameFromObjectID(pObjectID)
        End Function
        Public Shared Function GetDIObjectName(pTableName As String)
            Call InitDIMAP()
            Return DIMAP.GetDIObjectName(pTableName)
        End Function
        Public Shared Function GetDBFieldName(ByVal pDIObjectName As String, ByVal pDIPropertyName As String) As String
            Call InitDIMAP()
            Return DIMAP.GetDBFieldName(pDIObjectName, pDIPropertyName)
        End Function
        'Return nothing when fieldname is not found
        Public Shared Function GetDIPropertyName(ByVal pTableName As String, ByVal pFieldName As String) As String
            Call InitDIMAP()
            Return DIMAP.GetDIPropertyName(pTableName, pFieldName)
        End Function
        ''' <summary>
        ''' Destination fields are matched by the source field's name. By default only fields with a
        ''' non-empty default value are copied, and passing False copies every field. Null source
        ''' values are skipped, so the destination keeps its current value for them.
        ''' </summary>
        Public Shared Sub UserFieldsCopy(ByRef pSrcObject As Object, ByRef pDstObject As Object, Optional pOnlyFieldWithDefaultValue As Boolean = True)
            Dim SrcFldList As SAPbobsCOM.Fields = pSrcObject.UserFields.Fields
            Dim DstFldList As SAPbobsCOM.Fields = pDstObject.UserFields.Fields
            For i = 0 To SrcFldList.Count - 1
                If GetStr(SrcFldList.Item(i).DefaultValue, False) <> "" OrElse pOnlyFieldWithDefaultValue = False Then
                    If SrcFldList.Item(i).IsNull() = SAPbobsCOM.BoYesNoEnum.tNO Then
                        DstFldList.Item(SrcFldList.Item(i).Name).Value = SrcFldList.Item(i).Value
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' The COM recordset is released as soon as it has been converted, so the file is written
        ''' from the detached System.Data.DataTable.
        ''' </summary>
        Public Shared Sub ReqToCSVfile(pReqSQL As String, pFileName As String, Optional pAppend As Boolean = False, Optional pSeparator As String = ";", Optional pEncoding As System.Text.Encoding = Nothing, Optional pIncludeFieldName As Boolean = False)
            Dim recSet As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            recSet.DoQuery(pReqSQL)
            Dim myTable As System.Data.DataTable = RecordsetToDatatable(recSet)
            SBOTools.ReleaseComObject(recSet)
            Call WriteDataTableInFile(myTable, pFileName, pSeparator, pIncludeFieldName, pEncoding, pAppend)
        End Sub
        ''' <summary>
        ''' Returns True only when the new value differed and was written, and False when it already
        ''' matched. Names starting with U_ go to user fields. Any other name must be a writable
        ''' property of the I-prefixed interface of the SAPbobsCOM type named by pTypeObjSBO, or an
        ''' exception is raised.
        ''' </summary>
        Public Shared Function SetValueThroughReflector(ByRef pObject As Object, pfieldName As String, pFieldValue As Object, pTypeObjSBO As String) As Object
            Dim IsChanged As Object

            Using BOM As New BusinessObjectManager
                Dim sboob As SAPbobsCOM.SBObob = BOM.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)

                Dim BoType As Type = Type.GetType("SAPbobsCOM." & pTypeObjSBO & ",Interop.SAPbobsCOM", False, True).GetInterface("I" & pTypeObjSBO)
                IsChanged = False
                '************     Test de la présence de la Propriété dans l'objet no UDF
                If Not pfieldName.StartsWith("U_") Then
                    Dim ObjPpty As Reflection.PropertyInfo
                    Try
                        ObjPpty = BoType.GetProperty(pfieldName)
                    Catch ex As Exception
                        Throw New Exception("Propriété " & pfieldName & " introuvable dans l'objet de type " & pTypeObjSBO)
                    End Try
                    If ObjPpty Is Nothing Then
                        Throw New Exception("Propriété " & pfieldName & " introuvable dans l'objet de type " & pTypeObjSBO)
                    End If
                    If ObjPpty.CanWrite = False Then
                        Throw New Exception("Propriété " & pfieldName & " non modifiable")
                    End If
                    ' For a write-only property the current value stays an empty string, and the
                    ' comparison below uses that value.
                    Dim o As Object = ""
                    If ObjPpty.CanRead Then o = ObjPpty.GetValue(pObject, Nothing)

                    Dim t As Type = ObjPpty.PropertyType

                    'Convert the value from text to enum
                    If ObjPpty.PropertyType.ToString.StartsWith("SAPbobsCOM.Bo") OrElse ObjPpty.PropertyType.ToString.EndsWith("Enum") Then
                        Try
                            For j As Integer = 0 To System.Enum.GetNames(t).Length - 1
                                If System.Enum.GetNames(t)(j).ToUpper = pFieldValue.ToUpper Then
                                    Dim i As Integer = System.Enum.Parse(t, pFieldValue, ignorecase:=True)
                                    pFieldValue = sboob.ConvertEnumValueToValidValue(t.ToString.Replace("SAPbobsCOM.", ""), i)
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception
                            'Error can happen if several ENUM values are identical
                        End Try
                        pFieldValue = sboob.ConvertValidValueToEnumValue(t.ToString.Replace("SAPbobsCOM.", ""), pFieldValue.ToUpper.Trim)
                    End If
                    ' Text is coerced to the property's exact numeric type before comparing. For
                    ' example, "2.5" becomes 2.5 on a Double property, while on an Int32 property
                    ' CInt rounds it to 2.
                    Select Case t.ToString
                        Case "System.Decimal", "System.Single", "System.Double"
                            pFieldValue = Convert.ChangeType(CDbl(pFieldValue), t)
                        Case "System.Int32", "System.Int16", "System.Int64"
                            pFieldValue = Convert.ChangeType(CInt(pFieldValue), t)
                    End Select

                    ' Only a differing value is logged (at level 6) and written, so applying the
                    ' same value again leaves the object untouched.
                    If o <> pFieldValue Then
                        IsChanged = True
                        AddLog("SetValueThroughReflector : " & pTypeObjSBO & "." & pfieldName & "=" & pFieldValue.ToString, 6)
                        ObjPpty.SetValue(pObject, pFieldValue, Nothing)
                    Else
                        AddLog("SetValueThroughReflector : " & pTypeObjSBO & "." & pfieldName & " inchangé", 6)
                    End If
                Else
                    Dim ObjFpty As SAPbobsCOM.Field
                    Try
                        ObjFpty = pObject.UserFields.Fields.Item(pfieldName)
                    Catch ex As Exception
                        Throw New Exception("ZU " & pfieldName & " introuvable dans l'objet de type " & pTypeObjSBO)
                    End Try
                    Dim o As Object = ObjFpty.Value
                    ' Float user fields receive a Double, so the comparison below is numeric.
                    If ObjFpty.Type = SAPbobsCOM.BoFieldTypes.db_Float Then pFieldValue = CDbl(pFieldValue)

                    If o <> pFieldValue Then
                        IsChanged = True
                        AddLog("SetValueThroughReflector : " & pTypeObjSBO & "." & pfieldName & "=" & pFieldValue.ToString, 6)
                        ObjFpty.Value = pFieldValue
                    Else
                        AddLog("SetValueThroughReflector : " & pTypeObjSBO & "." & pfieldName & " inchangé", 6)
                    End If
                End If
            End Using
            Return IsChanged
        End Function

    End Class
End Class

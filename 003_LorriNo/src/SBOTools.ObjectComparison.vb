' Compares two SAPbobsCOM objects of the same named type by reflecting over that type's
' "I"-prefixed interface, and returns True only when no difference was found. Plain objects are
' walked property by property. Nested SAPbobsCOM object properties are compared by recursive calls
' that carry the same exclusions, log writer and concordance tables. Types exposing Count are
' walked as collections, line by line through SetCurrentLine, or field by field by name when the
' type name ends in "Fields". The three concordance hashtables translate codes between source and
' destination, so renumbered values still count as equal. With a log writer, each difference is
' written as a semicolon-separated line and the walk goes on; without one, the first difference
' ends the call with False.
Imports System.Data.SqlClient
Imports System
Imports System.IO
Imports System.Reflection
Imports System.text
Imports System.Web
Imports System.Windows.Forms
Imports ADODB
Partial Public Class SBOTools


    ''' <summary>
    ''' Compare 2 Objets SBO.
    ''' ATTENTION : ne fonctionne que pour un objet référencé dans SAPBobsCOM
    ''' </summary>
    ''' <param name="pTypeObjSBO">Type de l'objet à comparer sous la forme document,finance,matière...</param>
    Public Shared Function CompareSboObjectFromAnother(ByRef pObjectSource As Object,
                                                 ByRef pObjectDest As Object,
                                                 ByVal pTypeObjSBO As String,
                                                 Optional ByVal exclusions As ArrayList = Nothing,
                                                 Optional ByRef ofileLog As System.IO.StreamWriter = Nothing,
                                                 Optional ByVal pConcordanceSrc As Hashtable = Nothing,
                                                 Optional ByVal pConcordanceDst As Hashtable = Nothing,
                                                 Optional ByVal pConcordanceDstReverse As Hashtable = Nothing) As Boolean
        ' Any exception not handled by an inner Try reaches the outer Catch, which records it in
        ' the class's LastError members and returns False.
        Try
            Dim oParamsMethod As New Object
            ' Optional arguments left as Nothing become empty collections, so Contains and indexer
            ' lookups below need no null checks; a Hashtable indexer gives Nothing for an absent
            ' key, and the concordance tests rely on that.
            If exclusions Is Nothing Then exclusions = New ArrayList
            Dim strConcordance As String = ""
            Dim strValeurActuelle As String = ""
            Dim blnResultat As Boolean = True

            If pConcordanceSrc Is Nothing Then pConcordanceSrc = New Hashtable

            If pConcordanceDst Is Nothing Then pConcordanceDst = New Hashtable

            If pConcordanceDstReverse Is Nothing Then pConcordanceDstReverse = New Hashtable

            ' Resolves the class by name in the Interop.SAPbobsCOM assembly, without throwing and
            ' ignoring case. Members are then read from the interface named "I" plus the same
            ' name; for example, pTypeObjSBO "X" gives class SAPbobsCOM.X and interface IX.
            ' Whether that interface has a Count property selects the single-object walk or the
            ' collection walk.
            Dim oType As Type = Type.GetType("SAPbobsCOM." & pTypeObjSBO & ",Interop.SAPbobsCOM",
                                             False, True)
            ' Si pas de indice
            If oType.GetInterface("I" & pTypeObjSBO).GetProperty("Count") Is Nothing Then

                ' Parcours de toutes les propriétés contenues dans pObjectSource.
                For Each oProperty As PropertyInfo In oType.GetInterface("I" & pTypeObjSBO).GetProperties()

                    ' The property named Properties is read as an indexed property with arguments
                    ' 1 to 64, and each index is compared and logged separately as
                    ' "Properties(n)".
                    If oProperty.Name = "Properties" AndAlso Not (exclusions.Contains(oProperty.Name)) Then

                        For index As Int32 = 1 To 64

                            oParamsMethod = New Object(0) {}
                            oParamsMethod(0) = index

                            ' Both values arrive as Object, so <> is a late-bound comparison of
                            ' the values themselves rather than of references.
                            If oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, oParamsMethod) <> oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, oParamsMethod) Then

                                If Not ofileLog Is Nothing Then
                                    ' Carriage returns inside values are replaced by spaces so
                                    ' each difference stays on a single log line.
                                    ofileLog.WriteLine(oProperty.Name & "(" & index.ToString & ");'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, oParamsMethod).ToString.Replace(vbCr, " ") & "';'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, oParamsMethod).ToString.Replace(vbCr, " ") & "'")
                                    blnResultat = False
                                Else
                                    ' Without a log writer there is nowhere to report, so the
                                    ' first difference returns False straight away.
                                    Return False
                                End If
                            End If
                        Next

                    ElseIf oProperty.PropertyType.ToString.StartsWith("SAPbobsCOM") AndAlso Not oProperty.PropertyType.ToString.StartsWith("SAPbobsCOM.Bo") AndAlso Not oProperty.PropertyType.ToString.StartsWith("SAPbobsCOM.ItemTypeEnum") AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "OperationCode347Enum" AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "DiscountGroupBaseObjectEnum" AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "DiscountGroupRelationsEnum" AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "ShaamGroupEnum" AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "AssesseeTypeEnum" Then

                        ' Reaching this branch means the property's type is a SAPbobsCOM type
                        ' other than a Bo-prefixed type, ItemTypeEnum or the five listed enums, so
                        ' it is treated as a nested object. Its type name minus the "SAPbobsCOM."
                        ' prefix becomes pTypeObjSBO of a recursive call. Browser and excluded
                        ' names are skipped, and an exception while reading or recursing is
                        ' swallowed, leaving the result unchanged.
                        If oProperty.Name <> "Browser" AndAlso Not (exclusions.Contains(oProperty.Name)) Then
                            Try

                                Dim objvalueSource = oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing)
                                Dim objvalueDest = oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing)
                                'Parcours IObject qui ne sont ni des properties ni des ObjectsList
                                If Not CompareSboObjectFromAnother(objvalueSource, objvalueDest, oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length), exclusions, ofileLog, pConcordanceSrc, pConcordanceDst, pConcordanceDstReverse) Then
                                    If ofileLog Is Nothing Then
                                        Return False
                                    Else
                                        blnResultat = False
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Else
                        ' Scalar and enum properties are compared only when writable, so read-only
                        ' values are never reported; an exception while reading one is swallowed
                        ' and the property counts as equal.
                        If oProperty.CanWrite AndAlso Not (exclusions.Contains(oProperty.Name)) Then

                            Try

                                ' The mapped comparison applies only when all three tables hold an
                                ' entry under the property name; each entry is itself a Hashtable
                                ' keyed by a value's ToString text.
                                If Not pConcordanceSrc(oProperty.Name) Is Nothing AndAlso Not pConcordanceDst(oProperty.Name) Is Nothing AndAlso Not pConcordanceDstReverse(oProperty.Name) Is Nothing Then


                                    Dim hddoc As Hashtable = pConcordanceSrc(oProperty.Name)
                                    Dim hdDstDoc As Hashtable = pConcordanceDst(oProperty.Name)
                                    Dim hdDstRevDoc As Hashtable = pConcordanceDstReverse(oProperty.Name)

                                    ' Worked example: with source table {"3"→"A"}, destination
                                    ' table {"A"→"5"} and reverse table {"5"→"A"}, a source value
                                    ' 3 gives key "A" and expected destination "5". A destination
                                    ' value 5 then matches; a value 7 is logged, with "A" and the
                                    ' reverse entry for "7".
                                    strConcordance = hddoc(oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing).ToString)
                                    ' The reverse lookup only supplies the destination value's key
                                    ' for the log text; it plays no part in deciding whether the
                                    ' values differ.
                                    strValeurActuelle = hdDstRevDoc(oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing).ToString)
                                    ' When the source value has no entry, strConcordance stays
                                    ' Nothing and no expected destination value is looked up at
                                    ' all.
                                    Dim valExpectedDst = If(strConcordance Is Nothing, Nothing, hdDstDoc(strConcordance))

                                    ' A source value missing from the source table, or a shared
                                    ' key with no destination counterpart, counts as a difference
                                    ' and is logged as "Index introuvable" with the actual value.
                                    If Not valExpectedDst Is Nothing Then
                                        ' The comparison is textual, so the destination's ToString
                                        ' must equal the mapped text exactly; 5 and "05" would
                                        ' differ.
                                        If oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing).ToString <> valExpectedDst.ToString Then

                                            If Not ofileLog Is Nothing Then
                                                ' Log format is name;'source' (source
                                                ' key);'destination' (destination key).
                                                ofileLog.WriteLine(oProperty.Name & ";'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing).ToString.Replace(vbCr, " ") & "' (" & strConcordance & ");'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing).ToString.Replace(vbCr, " ") & "' (" & strValeurActuelle & ");'")
                                                blnResultat = False
                                            Else
                                                Return False
                                            End If
                                        End If
                                    Else

                                        If Not ofileLog Is Nothing Then
                                            ofileLog.WriteLine(oProperty.Name & ";" & strConcordance & ";Index introuvable (Valeur Actuelle : " & strValeurActuelle & ");'")
                                            blnResultat = False
                                        Else
                                            Return False
                                        End If
                                    End If

                                Else

                                    ' Without a full set of concordance tables, the raw values are
                                    ' compared directly by late-bound <>.
                                    If oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing) <> oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing) Then
                                        If Not ofileLog Is Nothing Then
                                            ofileLog.WriteLine(oProperty.Name & ";'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing).ToString.Replace(vbCr, " ") & "';'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing).ToString.Replace(vbCr, " ") & "'")
                                            blnResultat = False
                                        Else
                                            Return False
                                        End If
                                    End If

                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    End If

                Next

            Else
                'Gestion des tables indicés

                If Not pTypeObjSBO.EndsWith("Fields") Then

                    ' For a line collection the line counts must match first. A mismatch returns
                    ' False at once even when a log writer is given, so no line of this collection
                    ' is compared.
                    If oType.GetInterface("I" & pTypeObjSBO).GetProperty("Count").GetValue(pObjectSource, Nothing) <> oType.GetInterface("I" & pTypeObjSBO).GetProperty("Count").GetValue(pObjectDest, Nothing) Then
                        If Not ofileLog Is Nothing Then
                            ofileLog.WriteLine(pTypeObjSBO & ";nombre d'éléments différents;nombre d'éléments différents")
                            blnResultat = False
                        End If
                        Return False
                    End If

                    ' The loop and the "(Ligne n)" log text count from 1, while SetCurrentLine
                    ' receives the zero-based index - 1.
                    For index As Int32 = 1 To oType.GetInterface("I" & pTypeObjSBO).GetProperty("Count").GetValue(pObjectSource, Nothing)

                        oParamsMethod = New Object(0) {}
                        oParamsMethod(0) = (index - 1)
                        ' Only the source is positioned here; oParamsMethod(0) is then replaced by
                        ' the destination line chosen below.
                        oType.GetInterface("I" & pTypeObjSBO).GetMethod("SetCurrentLine").Invoke(pObjectSource, oParamsMethod)

                        ' Basculer les index pour les articles spécifiques

                        If pTypeObjSBO.EndsWith("Items_Prices") AndAlso Not pConcordanceSrc("PriceList") Is Nothing AndAlso Not pConcordanceDst("PriceList") Is Nothing Then

                            Dim hddoc As Hashtable = pConcordanceSrc("PriceList")
                            Dim hdDstDoc As Hashtable = pConcordanceDst("PriceList")
                            strConcordance = hddoc(oType.GetInterface("I" & pTypeObjSBO).GetProperty("PriceList").GetValue(pObjectSource, Nothing).ToString)
                            oParamsMethod(0) = If(strConcordance Is Nothing, -1, CInt(hdDstDoc(strConcordance)) - 1)

                        Else

                            ' checkAllLines supplies the destination line for other collections; a
                            ' result of -1 keeps the positional line index - 1.
                            Dim indexMatch = checkAllLines(pObjectSource, pObjectDest, pTypeObjSBO, exclusions)
                            If indexMatch <> -1 And indexMatch <> oParamsMethod(0) Then
                                oParamsMethod(0) = indexMatch
                            End If

                        End If

                        ' A negative line means no destination price list was matched; the line is
                        ' then reported as "Liste de prix introuvable" instead of being compared.
                        If oParamsMethod(0) >= 0 Then

                            ' The destination is positioned only after the line is chosen, so
                            ' every property read below pairs source line index - 1 with that
                            ' destination line.
                            oType.GetInterface("I" & pTypeObjSBO).GetMethod("SetCurrentLine").Invoke(pObjectDest, oParamsMethod)

                            ' Parcours de toutes les propriétés contenues dans pObjectSource.
                            For Each oProperty As PropertyInfo In oType.GetInterface("I" & pTypeObjSBO).GetProperties()
                                ' Same type filter as the single-object walk, but with no
                                ' Properties or Browser special cases; nested objects on the
                                ' current line are compared recursively.
                                If oProperty.PropertyType.ToString.StartsWith("SAPbobsCOM") _
                                    AndAlso Not oProperty.PropertyType.ToString.StartsWith("SAPbobsCOM.Bo") _
                                    AndAlso Not oProperty.PropertyType.ToString.StartsWith("SAPbobsCOM.ItemTypeEnum") _
                                    AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "OperationCode347Enum" _
                                    AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "DiscountGroupBaseObjectEnum" _
                                    AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "DiscountGroupRelationsEnum" _
                                    AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "ShaamGroupEnum" _
                                    AndAlso oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length) <> "AssesseeTypeEnum" Then
                                    Try
                                        ' The exclusion check sits inside the Try, so an excluded
                                        ' nested property is never read.
                                        If Not exclusions.Contains(oProperty.Name) Then

                                            Dim objvalueSource = oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing)
                                            Dim objvalueDest = oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing)

                                            'Parcours IObject qui ne sont ni des properties ni des ObjectsList
                                            If Not CompareSboObjectFromAnother(objvalueSource, objvalueDest, oProperty.PropertyType.ToString.Substring("SAPbobsCOM.".Length), exclusions, ofileLog, pConcordanceSrc, pConcordanceDst, pConcordanceDstReverse) Then
                                                If ofileLog Is Nothing Then
                                                    Return False
                                                Else
                                                    blnResultat = False
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception


                                    End Try

                                Else

                                    ' Scalar properties of a line follow the same writable,
                                    ' exclusion and concordance rules as a single object, with "
                                    ' (Ligne n)" added after the property name in the log.
                                    If oProperty.CanWrite AndAlso Not (exclusions.Contains(oProperty.Name)) Then
                                        Try
                                            If Not pConcordanceSrc(oProperty.Name) Is Nothing AndAlso Not pConcordanceDst(oProperty.Name) Is Nothing AndAlso Not pConcordanceDstReverse(oProperty.Name) Is Nothing Then

                                                Dim hddoc As Hashtable = pConcordanceSrc(oProperty.Name)
                                                Dim hdDstDoc As Hashtable = pConcordanceDst(oProperty.Name)
                                                Dim hdDstRevDoc As Hashtable = pConcordanceDstReverse(oProperty.Name)

                                                strConcordance = hddoc(oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing).ToString)

                                                strValeurActuelle = hdDstRevDoc(oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing).ToString)

                                                Dim valExpectedDst = If(strConcordance Is Nothing, Nothing, hdDstDoc(strConcordance))

                                                If Not valExpectedDst Is Nothing Then
                                                    ' The destination text is compared against the
                                                    ' mapped value, so a line counts as equal when its
                                                    ' value translates to the source's key.
                                                    If (oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing).ToString <> valExpectedDst) Then

                                                        If Not ofileLog Is Nothing Then
                                                            ofileLog.WriteLine(oProperty.Name & " (Ligne " & index.ToString & ");'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing).ToString & "'(" & strConcordance & ");'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing).ToString.Replace(vbCr, " ") & "'(" & strValeurActuelle & ")")
                                                            blnResultat = False
                                                        Else
                                                            Return False
                                                        End If
                                                    End If
                                                Else

                                                    If Not ofileLog Is Nothing Then
                                                        ofileLog.WriteLine(oProperty.Name & " (Ligne " & index.ToString & ");" & strConcordance & ";Index introuvable (Valeur Actuelle : " & strValeurActuelle & ");'")
                                                        blnResultat = False
                                                    Else
                                                        Return False
                                                    End If
                                                End If

                                            Else

                                                If oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing) <> oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing) Then
                                                    If Not ofileLog Is Nothing Then
                                                        ofileLog.WriteLine(oProperty.Name & " (Ligne " & index.ToString & ");'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectSource, Nothing).ToString.Replace(vbCr, " ") & "';'" & oType.GetInterface("I" & pTypeObjSBO).GetProperty(oProperty.Name).GetValue(pObjectDest, Nothing).ToString.Replace(vbCr, " ") & "'")
                                                        blnResultat = False
                                                    Else
                                                        Return False
                                                    End If
                                                End If

                                            End If
                                        Catch ex As Exception

                                        End Try

                                    End If

                                End If

                            Next
                        Else
                            If Not ofileLog Is Nothing Then
                                ' strConcordance was set by this line's price-list lookup; IIf
                                ' prints an empty string when the source list was unmapped.
                                ofileLog.WriteLine(pTypeObjSBO & " (Ligne " & index.ToString & ")" & ";" & IIf(strConcordance Is Nothing, "", strConcordance) & ";Liste de prix introuvable")
                                blnResultat = False
                            Else
                                Return False
                            End If
                        End If

                    Next

                Else

                    ' Field collections are walked over the source count. A source position beyond
                    ' the destination count is skipped silently, so extra source fields are never
                    ' reported.
                    For index As Int32 = 1 To oType.GetInterface("I" & pTypeObjSBO).GetProperty("Count").GetValue(pObjectSource, Nothing)
                        oParamsMethod = New Object(0) {}
                        oParamsMethod(0) = (index - 1)

                        If oType.GetInterface("I" & pTypeObjSBO).GetProperty("Count").GetValue(pObjectDest, Nothing) >= index Then

                            ' Item takes the zero-based position on the source, then the field's
                            ' name on the destination, so destination fields in a different order
                            ' still pair up.
                            Dim oFieldSource As SAPbobsCOM.Field = oType.GetInterface("I" & pTypeObjSBO).GetMethod("Item").Invoke(pObjectSource, oParamsMethod)

                            oParamsMethod = New Object(0) {}
                            oParamsMethod(0) = oFieldSource.Name
                            Try
                                ' Any failure in this Try, such as a destination with no field of
                                ' that name, is logged as "Le Champ n'existe pas" without clearing
                                ' blnResultat, so it alone does not make the result False.
                                Dim oFieldDest As SAPbobsCOM.Field = oType.GetInterface("I" & pTypeObjSBO).GetMethod("Item").Invoke(pObjectDest, oParamsMethod)

                                ' Values are compared before the exclusion list is checked, so an
                                ' excluded field is still read but never reported.
                                If oFieldDest.Value <> oFieldSource.Value AndAlso Not exclusions.Contains(oFieldSource.Name) Then
                                    If Not ofileLog Is Nothing Then
                                        blnResultat = False
                                        ofileLog.WriteLine(oFieldSource.Name & ";'" & oFieldSource.Value.ToString.Replace(vbCr, " ") & "';'" & oFieldDest.Value.ToString.Replace(vbCr, " ") & "'")
                                    Else
                                        Return False
                                    End If
                                End If
                            Catch ex As Exception
                                If Not ofileLog Is Nothing Then
                                    ofileLog.WriteLine(oFieldSource.Name & ";'" & oFieldSource.Value.ToString.Replace(vbCr, " ") & "';Le Champ n'existe pas")
                                End If
                            End Try

                        End If

                    Next
                End If
            End If

            ' True only if nothing was recorded as different; without a log writer, any difference
            ' has already returned False.
            Return blnResultat

        Catch ex As Exception

            ' A failure inside a nested call lands here in that call and returns False, which its
            ' caller treats as a difference; the message names the type that was being compared.
            LastErrorNum = -1
            LastErrorString = "Une exception s'est produite lors de la vérification de l'objet " & pTypeObjSBO & " : " & ex.Message
            LastErrorSource = ex.StackTrace
            If Not ofileLog Is Nothing Then
                ofileLog.WriteLine(pTypeObjSBO & ";;Une exception s'est produite lors de la vérification de l'objet " & pTypeObjSBO & " : " & ex.Message & ex.StackTrace)
            End If

            Return False
        End Try


    End Function


End Class

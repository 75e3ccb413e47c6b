Imports LorriNo

''' <summary>
''' Tests of the object type list and of the DI property to database field mapping.
''' </summary>
Public Class ObjectTypeTests
    <Fact>
    Public Sub ObjectTypeNamesAndDocumentKeysComeFromTheEmbeddedList()
        Using c As New TestCompany(pSql:="INSERT INTO OINV (DocEntry, DocNum) VALUES (42, 5);")
            ' Keys are type codes as strings. Code 300 maps to an empty name.
            Dim h As Hashtable = SBOTools.GetObjectTypeList()
            Assert.Equal("oInvoices", h("13"))
            Assert.Equal("", h("300"))
            ' The name matches whatever its case, and a numeric code passes through unchanged.
            Assert.Equal("13", SBOTools.GetObjectTypeFromStrings("OINVOICES"))
            Assert.Equal("13", SBOTools.GetObjectTypeFromStrings("13"))
            ' For invoices (13), DocNum 5 is turned into DocEntry 42 from OINV. For type 4 the key
            ' comes back as given.
            Assert.Equal("42", SBOTools.GetObjectKeyFromStrings("13", "5"))
            Assert.Equal("A1", SBOTools.GetObjectKeyFromStrings("4", "A1"))
            ' An unknown object type throws.
            Assert.ThrowsAny(Of Exception)(Function() SBOTools.GetObjectKeyFromStrings("999", "1"))
        End Using
    End Sub

    <Fact>
    Public Sub DIPropertiesAndDatabaseFieldsMapThroughAPlainMappingFile()
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, "<Objects><oDeliveryNotes Table=""ODLN""><Property Name=""DocStatus""><Alias>U_ASRDocStatus</Alias></Property></oDeliveryNotes>" &
                             "<oItems Table=""OITM""><Property Name=""ItemName""><Alias>ItemName</Alias></Property></oItems></Objects>")
        Try
            ' DIMAP is shared, so it is set to Nothing in Finally for other tests.
            SBOTools.DI.DIMAP = New SBOTools.DI.DIPropertyDBFieldNameMapping(f)
            Assert.Equal("ODLN", SBOTools.DI.GetTableName("oDeliveryNotes"))
            Assert.Equal("ODLN", SBOTools.DI.GetTableNameFromObjectID(SAPbobsCOM.BoObjectTypes.oDeliveryNotes))
            Assert.Equal("oItems", SBOTools.DI.GetDIObjectName("OITM"))
            Assert.Equal("U_ASRDocStatus", SBOTools.DI.GetDBFieldName("oDeliveryNotes", "DocStatus"))
            Assert.Equal("DocStatus", SBOTools.DI.GetDIPropertyName("ODLN", "U_ASRDocStatus"))
            ' A field with no mapping gives Nothing.
            Assert.Null(SBOTools.DI.GetDIPropertyName("ODLN", "DocNum"))
        Finally
            SBOTools.DI.DIMAP = Nothing
            File.Delete(f)
        End Try
    End Sub
End Class

Imports LorriNo
Imports SAPbobsCOM

Public Class UserMetadataTests
    ' A user table IXVINOR_TST with an alphanumeric field Ref (valid values A and B), made as an add-on does.
    Friend Shared Sub AddTableAndField(c As TestCompany)
        ' The table and field are made through the DI metadata objects, whose Add gives 0 on
        ' success.
        Dim t As UserTablesMD = c.Company.GetBusinessObject(BoObjectTypes.oUserTables)
        t.TableName = "IXVINOR_TST" : t.TableDescription = "Essai" : t.TableType = BoUTBTableType.bott_NoObject
        Assert.Equal(0, t.Add())
        Dim f As UserFieldsMD = c.Company.GetBusinessObject(BoObjectTypes.oUserFields)
        f.TableName = "IXVINOR_TST" : f.Name = "Ref" : f.Description = "Référence" : f.Type = BoFieldTypes.db_Alpha : f.EditSize = 10
        ' Each valid value is set on the current row, and ValidValues.Add opens the next one; "B"
        ' is left on the open row, and f.Add keeps it too, as the two values listed in
        ' UserTableTests show.
        f.ValidValues.Value = "A" : f.ValidValues.Description = "Avant" : f.ValidValues.Add()
        f.ValidValues.Value = "B" : f.ValidValues.Description = "Bas"
        Assert.Equal(0, f.Add())
    End Sub

    <Fact>
    Public Sub UserTablesFieldsKeysAndValidValuesAreFoundChangedAndRemoved()
        Using c As New TestCompany()
            AddTableAndField(c)
            ' UDTExists ignores case and takes the table name without "@"; UDFExists takes the
            ' field with its "U_" prefix, while ValidValueExists and GetFieldID take the bare
            ' name.
            Assert.True(SBOTools.UDTExists("ixvinor_tst"))
            Assert.False(SBOTools.UDTExists("IXVINOR_NONE"))
            Assert.True(SBOTools.UDFExists("IXVINOR_TST", "U_Ref"))
            ' The valid value match ignores case, so "b" finds "B".
            Assert.True(SBOTools.ValidValueExists("IXVINOR_TST", "Ref", "b"))
            Assert.False(SBOTools.ValidValueExists("IXVINOR_TST", "Ref", "C"))
            ' The table's only field has ID 0, and a missing field gives -1 rather than throwing.
            Assert.Equal(0, SBOTools.GetFieldID("IXVINOR_TST", "Ref"))
            Assert.Equal(-1, SBOTools.GetFieldID("IXVINOR_TST", "Autre"))

            Assert.False(SBOTools.IndexExists("IXVINOR_TST", "ixRef"))
            ' CreateIndex gives 0 on success, after which IndexExists finds the index by the same
            ' name.
            Assert.Equal(0, SBOTools.CreateIndex("IXVINOR_TST", "ixRef", "Ref", True))
            Assert.True(SBOTools.IndexExists("IXVINOR_TST", "ixRef"))

            ' RenameUDF changes the description, which GetUDFDescription reads back by the field's
            ' "U_" name.
            Assert.Equal(0, SBOTools.RenameUDF("IXVINOR_TST", "Ref", "Code client"))
            Assert.Equal("Code client", SBOTools.GetUDFDescription("IXVINOR_TST", "U_Ref"))
            ' ResizeUDF takes the field from 10 to 30 characters, and GetUDFSize reads back the
            ' new size.
            Assert.Equal(0, SBOTools.ResizeUDF("IXVINOR_TST", "Ref", 30))
            Assert.Equal(30, SBOTools.GetUDFSize("IXVINOR_TST", "Ref"))

            Assert.Equal(0, SBOTools.RenameUDT("IXVINOR_TST", "Table d'essai"))
            Assert.Equal("Table d'essai", SBOTools.GetUDTDescription("IXVINOR_TST"))
            Assert.Equal(0, SBOTools.RemoveUDT("IXVINOR_TST"))
            Assert.False(SBOTools.UDTExists("IXVINOR_TST"))
            ' Once the table is removed, its description comes back as Nothing instead of an
            ' error.
            Assert.Null(SBOTools.GetUDTDescription("IXVINOR_TST"))
        End Using
    End Sub

    <Fact>
    Public Sub ASystemTableFieldIsFoundOnTheObjectInAnyCaseAndRemoved()
        ' Item A1 is seeded so that GetByKey loads a real object whose fields UDFExists can
        ' search.
        Using c As New TestCompany(pSql:="INSERT INTO OITM (""ItemCode"") VALUES ('A1');")
            Dim f As UserFieldsMD = c.Company.GetBusinessObject(BoObjectTypes.oUserFields)
            f.TableName = "OITM" : f.Name = "FretSAP" : f.Description = "Fret" : f.Type = BoFieldTypes.db_Alpha : f.EditSize = 10
            Assert.Equal(0, f.Add())
            Dim item As Items = c.Company.GetBusinessObject(BoObjectTypes.oItems)
            item.GetByKey("A1")
            ' On a business object, the field is found with or without "U_" and in any case.
            Assert.True(SBOTools.UDFExists(item, "FretSAP"))
            Assert.True(SBOTools.UDFExists(item, "u_fretsap"))
            Assert.False(SBOTools.UDFExists(item, "Autre"))
            Assert.Equal(0, SBOTools.RemoveUDF("OITM", "FretSAP"))
            Assert.False(SBOTools.UDFExists("OITM", "FretSAP"))
            ' For a field that is gone, GetUDFSize gives -1.
            Assert.Equal(-1, SBOTools.GetUDFSize("OITM", "FretSAP"))
        End Using
    End Sub
End Class

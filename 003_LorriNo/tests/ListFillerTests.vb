Imports System.Windows.Forms

''' <summary>
''' Tests of the WinForms list fillers, which read stores, user fields and price lists from the
''' company.
''' </summary>
Public Class ListFillerTests
    <Fact>
    Public Sub ListsAreFilledFromTheCompanyOnlyWhileEmpty()
        ' The OCRD field with the same alias must not appear when the OITM fields are loaded.
        Using c As New TestCompany(pSql:="INSERT INTO OWHS VALUES ('01', 'Principal'), ('02', 'Annexe'); INSERT INTO OPLN (ListNum, ListName) VALUES (1, 'Base');" &
                                         "INSERT INTO CUFD (TableID, FieldID, AliasID, Descr) VALUES ('OITM', 0, 'Eco', 'Écotaxe'), ('OCRD', 0, 'Eco', 'Autre');")
            Dim stores As New CheckedListBox, fields As New CheckedListBox, prices As New ComboBox, types As New ComboBox
            ' Each filler runs twice. The counts below prove that the second call adds nothing to
            ' a list that is no longer empty.
            For i As Integer = 1 To 2
                SBOTools.CLBLoadStores(stores)
                SBOTools.CLBLoadZU(fields, "OITM")
                SBOTools.CBLoadListePrix(prices)
                SBOTools.CBLoadServerType(types, SBOTools.SupportedServerType.MSSQL)
            Next
            Assert.Equal({"Principal", "Annexe"}, stores.Items.Cast(Of String))
            Assert.Equal({"Écotaxe"}, fields.Items.Cast(Of String))
            Assert.Equal({"Base"}, prices.Items.Cast(Of String))
            ' Asking for MSSQL lists the plain MSSQL type and each of its versions up to 2016.
            Assert.Equal({"MSSQL", "MSSQL2005", "MSSQL2008", "MSSQL2012", "MSSQL2014", "MSSQL2016"}, types.Items.Cast(Of String))
            ' Converting HANA to its name and back gives the same server type.
            Assert.Equal(SAPbobsCOM.BoDataServerTypes.dst_HANADB, SBOTools.Str2ServerType(SBOTools.ServerType2Str(SAPbobsCOM.BoDataServerTypes.dst_HANADB)))
        End Using
    End Sub
End Class

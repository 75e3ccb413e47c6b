Imports LorriNo

Public Class AddressFormatTests
    <Fact>
    Public Sub AddressIsFormattedWithALayoutAndWithItsCountrysLayout()
        ' France is tied to address format 1 and state 75 to Paris, so the bill-to row of C1 can
        ' be described with the layout of its country.
        Using c As New TestCompany(pSql:="INSERT INTO OADF VALUES (1, '$T $1$N$3 $2[U]$N$5[D] $6[D]'); INSERT INTO OCRY VALUES ('FR', 'France', 1);" &
                "INSERT INTO OCST VALUES ('75', 'FR', 'Paris');" &
                "INSERT INTO CRD1 (CardCode, LineNum, Address, AdresType, Street, StreetNo, City, ZipCode, State, Country) VALUES ('C1', 0, 'Siège', 'B', 'rue de Rivoli', '12', 'Paris', '75001', '75', 'FR');")
            Dim f As New SBOTools.clsAddressFormater With {.Prenom = "jean", .Nom = "Martin", .Ville = "Lyon", .CodePays = "FR"}
            ' The bracket tokens reshape each value: jean becomes Jean, Martin becomes MARTIN,
            ' Lyon is cut to LYO and FR is lowercased.
            Assert.Equal("Jean MARTIN, LYO - fr", f.ToString("${FN}[P] ${LN}[U], $L[3]$2[U] - $6[O]"))
            Assert.Equal("12 rue de Rivoli" & vbCrLf & "75001 PARIS" & vbCrLf & "Paris France", SBOTools.GetAddressDescription("C1", "Siège", SAPbobsCOM.BoAddressType.bo_BillTo))
            ' C1 has only a bill-to row, so asking for its ship-to address returns an empty string
            ' instead of failing.
            Assert.Equal("", SBOTools.GetAddressDescription("C1", "Siège", SAPbobsCOM.BoAddressType.bo_ShipTo))
            f.CodePays = "Allemagne"
            ' A country value with no OCRY row makes ToString throw.
            Assert.Throws(Of Exception)(Function() f.ToString())
        End Using
    End Sub
End Class

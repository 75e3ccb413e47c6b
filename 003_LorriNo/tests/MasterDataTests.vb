Imports LorriNo
Imports SAPbobsCOM

''' <summary>
''' Tests of lookups on series, weight units, price lists, item prices, contracts and business
''' partners, and of the permission helpers.
''' </summary>
Public Class MasterDataTests
    <Fact>
    Public Sub SeriesUnitsPriceListsPricesAndNamesAreLookedUp()
        ' Object 17 has default series 7 named "Primaire". C1 uses price list 2, in which A1 costs
        ' 12 USD against 10 EUR in list 1.
        Using c As New TestCompany(pSql:="INSERT INTO ONNM VALUES ('17', 1, 7); INSERT INTO NNM1 VALUES ('17', 7, 'Primaire', 1);" &
                "INSERT INTO OWGT VALUES (1, 'kg'), (2, 'g'); INSERT INTO OPLN VALUES (1, 'Base'), (2, 'Vente');" &
                "INSERT INTO OITM (ItemCode) VALUES ('A1'); INSERT INTO ITM1 VALUES ('A1', 1, 10, 'EUR'), ('A1', 2, 12, 'USD');" &
                "INSERT INTO OCRD (CardCode, CardName, CardType, ListNum) VALUES ('C1', 'Client 1', 'C', 2);" &
                "INSERT INTO CTR1 (ContractID, Line, InsID) VALUES (5, 1, 3); INSERT INTO OINS (insID, instLction) VALUES (3, 'Atelier');")
            Assert.Equal(7, SBOTools.GetDefaultSerie(BoObjectTypes.oOrders))
            Assert.Equal("Primaire", SBOTools.GetIntituleSerie(7, BoObjectTypes.oOrders))
            ' Series 8 does not exist, so its name reads "N/A".
            Assert.Equal("N/A", SBOTools.GetIntituleSerie(8))
            Assert.Equal(1, SBOTools.GetUnitCode("kg"))
            ' With True, "k%" is matched as a LIKE pattern and finds kg (1). Without it, the text
            ' must match exactly, which fails (-1).
            Assert.Equal(1, SBOTools.GetUnitCode("k%", True))
            Assert.Equal(-1, SBOTools.GetUnitCode("k%"))
            ' The position of the list among the lists (ListNum - 1), as price lines are indexed.
            Assert.Equal(1, SBOTools.GetListNum("Vente"))
            Assert.Equal(-1, SBOTools.GetListNum("Ach%"))
            ' Given customer C1, the price comes from its list 2. Without a customer, list 1 is
            ' used.
            Assert.Equal(12.0, SBOTools.GetItemPrice("A1", "C1"))
            Assert.Equal("USD", SBOTools.GetItemDevise("A1", "C1"))
            Assert.Equal(10.0, SBOTools.GetItemPrice("A1"))
            Assert.Equal("Atelier", New SBOTools().GetInstallLocationContrat(5))
            Assert.Equal("Client 1", New SBOTools().GetCardName("C1"))
        End Using
    End Sub

    <Fact>
    Public Sub PermissionsAreAddedRenamedRemovedAndChecked()
        ' manager is a superuser ("Y") and u2 is not. USR3 gives u2 read access ('R') on IXV_P.
        Using c As New TestCompany(pSql:="INSERT INTO OUSR VALUES (1, 'manager', 'Manager', 'Y'), (2, 'u2', 'Vendeur', 'N');" &
                "INSERT INTO USR3 VALUES (2, 'IXV_P', 'R');")
            UserMetadataTests.AddTableAndField(c)
            Assert.Equal(0, SBOTools.CheckAuth("IXV_P", "Tarifs", BoUPTOptions.bou_FullNone))
            ' IXV_C is created as a child of IXV_P and attached to form 60001, which the query
            ' that follows checks.
            Assert.Equal(0, SBOTools.CheckAuth("IXV_C", "Listes", BoUPTOptions.bou_FullReadNone, "IXV_P", "60001"))
            Assert.Equal("IXV_P|60001", c.Scalar("SELECT ""Father"" || '|' || ""FormId"" FROM OUPT JOIN UPT1 ON ""PermId""=""AbsId"" WHERE ""AbsId""='IXV_C'"))
            ' Without RenamePermIfDiff an existing permission keeps its name "Tarifs". With it,
            ' the name becomes "Prix".
            Assert.Equal(0, SBOTools.CheckAuth("IXV_P", "Prix", BoUPTOptions.bou_FullNone))
            Assert.Equal("Tarifs", c.Scalar("SELECT ""Name"" FROM OUPT WHERE ""AbsId""='IXV_P'"))
            Assert.Equal(0, SBOTools.CheckAuth("IXV_P", "Prix", BoUPTOptions.bou_FullNone, RenamePermIfDiff:=True))
            Assert.Equal("Prix", c.Scalar("SELECT ""Name"" FROM OUPT WHERE ""AbsId""='IXV_P'"))
            Assert.Equal(0, SBOTools.RemoveAuth("IXV_C"))
            Assert.Null(c.Scalar("SELECT 1 FROM OUPT WHERE ""AbsId""='IXV_C'"))

            ' For a user table, a permission IXVINOR_UDT1 bound to form 11001 is created. A table
            ' that does not exist gives -1.
            Assert.Equal(0, SBOTools.CheckAuth("IXVINOR_TST", "IXV_P"))
            Assert.Equal("11001", c.Scalar("SELECT ""FormId"" FROM UPT1 WHERE ""PermId""='IXVINOR_UDT1'"))
            Assert.Equal(-1, SBOTools.CheckAuth("IXVINOR_NONE", "IXV_P"))
            Assert.Equal("11001", SBOTools.GetUserTableFormID("@IXVINOR_TST"))

            ' The superuser manager has full access "F". u2 gets the "R" recorded in USR3 and no
            ' access "N" on the user table.
            Assert.Equal("F", SBOTools.HasAuth("IXV_P"))
            c.Company.UserName = "u2"
            Assert.Equal("R", SBOTools.HasAuth("IXV_P"))
            Assert.Equal(BoPermission.boper_ReadOnly, SBOTools.GetAuth("IXV_P"))
            Assert.Equal("N", SBOTools.HasAuthOnUDT("IXVINOR_TST"))
            Assert.Equal("N", SBOTools.HasAuthOnUDT("IXVINOR_NONE"))
        End Using
    End Sub
End Class

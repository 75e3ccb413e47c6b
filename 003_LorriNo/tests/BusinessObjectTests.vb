Imports LorriNo
Imports SAPbobsCOM

Public Class BusinessObjectTests
    <Fact>
    Public Sub BusinessObjectManagerTakesObjectsFromItsCompany()
        Using c As New TestCompany(pSql:="INSERT INTO OITM (ItemCode) VALUES ('A1');"), other As New TestCompany("AUTRE", pSql:="INSERT INTO OITM (ItemCode) VALUES ('B1');")
            SBOTools.SBOcomp = c.Company
            Using m As New SBOTools.DI.BusinessObjectManager(), mo As New SBOTools.DI.BusinessObjectManager(other.Company)
                Dim i As Items = m.GetBusinessObject(BoObjectTypes.oItems)
                Assert.True(i.GetByKey("A1"))
                Dim o As Items = mo.GetBusinessObject(BoObjectTypes.oItems)
                Assert.True(o.GetByKey("B1"))
                Assert.False(o.GetByKey("A1"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ServiceContractStatusesAreInstalledAndFoundByTrialContracts()
        Using c As New TestCompany(pSql:="INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('C1', 'Client', 'C');")
            SBOTools.SBOapp = Nothing
            Assert.True(SBOTools.DI.ServiceContracts.CheckInstall(False, False, False, False))
            Assert.Equal("1", c.Scalar("SELECT ""Code"" FROM ""@OPT1_CTR_STATUS"""))
            Assert.Equal(CInt(BoSvcContractStatus.cs_Approved), SBOTools.DI.ServiceContracts.GetEnumValueForStatut(BoSvcContractStatus.cs_Approved))
            Assert.Equal(CInt(BoSvcContractStatus.cs_Draft), SBOTools.DI.ServiceContracts.GetEnumValueForStatut(BoSvcContractStatus.cs_Draft))
            Assert.Equal(c.Company.Version.ToString, c.Scalar("SELECT ""U_B1Version"" FROM ""@OPT1_CTR_STATUS"""))
            Assert.Null(c.Scalar("SELECT 1 FROM OCTR"))
            Assert.False(SBOTools.DI.ServiceContracts.CheckInstall(False, False, False, False))
        End Using
    End Sub
End Class

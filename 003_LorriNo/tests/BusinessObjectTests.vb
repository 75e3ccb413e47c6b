Imports LorriNo
Imports SAPbobsCOM

Public Class BusinessObjectTests
    <Fact>
    Public Sub ServiceContractStatusesAreInstalledAndFoundByTrialContracts()
        Using c As New TestCompany(pSql:="INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('C1', 'Client', 'C');")
            ' Runs with no UI application set.
            SBOTools.SBOapp = Nothing
            ' The first call installs and returns True, writing status row 1 with the company
            ' version; a second call finds nothing to do and returns False.
            Assert.True(SBOTools.DI.ServiceContracts.CheckInstall(False, False, False, False))
            Assert.Equal("1", c.Scalar("SELECT ""Code"" FROM ""@OPT1_CTR_STATUS"""))
            Assert.Equal(CInt(BoSvcContractStatus.cs_Approved), SBOTools.DI.ServiceContracts.GetEnumValueForStatut(BoSvcContractStatus.cs_Approved))
            Assert.Equal(CInt(BoSvcContractStatus.cs_Draft), SBOTools.DI.ServiceContracts.GetEnumValueForStatut(BoSvcContractStatus.cs_Draft))
            Assert.Equal(c.Company.Version.ToString, c.Scalar("SELECT ""U_B1Version"" FROM ""@OPT1_CTR_STATUS"""))
            ' The install creates no contract.
            Assert.Null(c.Scalar("SELECT 1 FROM OCTR"))
            Assert.False(SBOTools.DI.ServiceContracts.CheckInstall(False, False, False, False))
        End Using
    End Sub
End Class

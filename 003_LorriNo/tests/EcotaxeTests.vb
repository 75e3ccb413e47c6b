Imports System.Windows.Forms
Imports LorriNo
Imports LorriNo.clsEcotaxe.en_EcotaxeManagement

''' <summary>
''' Tests moving the old DEEE/SORECOP settings to the ecotaxe object and installing the standard
''' rules. As an IDisposable class, each test gets a new instance and Dispose runs after it, so the
''' constructor and Dispose clear the shared ADO connection around every test.
''' </summary>
Public Class EcotaxeTests
    Implements IDisposable

    ''' <summary>
    ''' Freight 1 is DEEE with VAT codes D20 and C20, freight 2 is SORECOP with D55 and C55; item
    ''' USB weighs 0.1 and partner C1 has VAT group EX0.
    ''' </summary>
    Private Const Company As String = "INSERT INTO OEXD VALUES (1, 'DEEE', 'D20', 'C20'), (2, 'SORECOP', 'D55', 'C55');" &
        "INSERT INTO OITM (ItemCode, BWeight1) VALUES ('USB', 0.1); INSERT INTO OCRD (CardCode, ECVatGroup) VALUES ('C1', 'EX0');"

    <Fact>
    Public Sub OldDeeeSorecopSettingsMoveToTheEcotaxeObject()
        Using c As New TestCompany(pSql:=Company)
            c.Company.UseTrusted = True
            ' Installs the old DEEE_SORECOP_UDT settings first; the UPDATE then fills the old
            ' U_OPT1_ fields that the later migration must carry over.
            Assert.True(Answering(Function() SBOTools.ParamsStdO1.CheckInstall_DEEESORECOP_OR_ECOTAXEV2(False, DEEE_SORECOP_UDT)))
            c.Exec("UPDATE OEXD SET U_OPT1_TAX = CASE ExpnsCode WHEN 1 THEN 'DEEE' ELSE 'SORECOP' END;" &
                   "UPDATE OITM SET U_OPT1_DEEE = 'DEEE-PAM2', U_OPT1_SORECOP = 'SOR-USB', U_OPT1_CAP_STOCKAGE = 32 WHERE ItemCode = 'USB'")
            ' With the old fields filled, the company is detected as using the old settings, and
            ' the item's amounts are read from them.
            Assert.Equal(DEEE_SORECOP_UDT, clsEcotaxe.GetEcotaxeManagementInCompany(c.Company))
            Assert.Equal(0.02, SBOTools.ParamsStdO1.GetDEEEPriceForItm("USB"))
            Assert.Equal(1.28, SBOTools.ParamsStdO1.GetSORECOPAmountForItm("USB", 4))

            ' The SQL functions are kept by the company (only SQL Server and HANA run them).
            Answering(Function() SBOTools.ParamsStdO1.CheckInstall_DEEESORECOP_OR_ECOTAXEV2(False, Ecotaxe_UDO, pForceInstall:=True))
            ' After the forced Ecotaxe_UDO install, the company also keeps the weight unit-price
            ' function as a routine.
            Assert.Equal("FUNCTION", c.Scalar("SELECT ROUTINE_TYPE FROM ""INFORMATION_SCHEMA.ROUTINES"" WHERE ROUTINE_NAME = 'SYMETIX_Ecotaxe_fnGetUnitPrice_Weight'"))
            Assert.Equal(Ecotaxe_UDO, clsEcotaxe.GetEcotaxeManagementInCompany(c.Company))
            ' The migration gives 5 DEEE codes, the lowest on freight 1, and SOR-USB on flux
            ' SORECOP with freight 2. SOR-USB's line amount and the item's two ecotaxe fields come
            ' from the old settings.
            Assert.Equal("5|1|SORECOP|2", c.Scalar("SELECT COUNT(*) || '|' || MIN(U_ExpnsCode) || '|' || (SELECT U_Flux || '|' || U_ExpnsCode FROM ""@SYMETIX_ECOTAXE"" WHERE Code = 'SOR-USB') FROM ""@SYMETIX_ECOTAXE"" WHERE Code LIKE 'DEEE%'"))
            Assert.Equal(0.01, c.Scalar("SELECT U_MontantS FROM ""@SYMETIX_ECOTAXEL"" WHERE Code = 'SOR-USB'"))
            Assert.Equal("DEEE-PAM2|SOR-USB", c.Scalar("SELECT U_SYMETIX_Ecotaxe1 || '|' || U_SYMETIX_Ecotaxe2 FROM OITM WHERE ItemCode = 'USB'"))
            Assert.Equal(2, clsEcotaxe.GetFretLineNum("USB", 2))
            ' GetVatCodeOFromOEXD returns freight 2's C55, while GetVatCodeFromOEXD below returns
            ' freight 1's D20.
            Assert.Equal("C55", clsEcotaxe.GetVatCodeOFromOEXD("2"))
        End Using
    End Sub

    <Theory>
    <InlineData(SAPbobsCOM.BoDataServerTypes.dst_MSSQL2016, "ISNULL(c.")>
    <InlineData(SAPbobsCOM.BoDataServerTypes.dst_HANADB, "IFNULL(c.")>
    Public Sub WithoutOldSettingsTheStandardRulesTakeTheChosenFreight(pServerType As SAPbobsCOM.BoDataServerTypes, pVatSearch As String)
        ' Runs on SQL Server and on HANA; the VAT search query must use that server's null
        ' function, ISNULL or IFNULL.
        Using c As New TestCompany(pServerType:=pServerType, pSql:=Company)
            c.Company.UseTrusted = True
            ' No old tables: the freight asked for each goes with the standard rules.
            Assert.True(Answering(Function() clsEcotaxe.CheckInstall(), 2))
            ' Answering with 2 picks freight 2, so all 9 standard rules carry freight 2.
            Assert.Equal("9|2", c.Scalar("SELECT COUNT(*) || '|' || MIN(U_ExpnsCode) FROM ""@SYMETIX_ECOTAXE"""))
            ' 9 document forms: per freight its code, unit price and VAT code, then the exclusion; the country
            ' settings' two searches; the object form's two.
            Assert.Equal(94, c.Scalar("SELECT COUNT(*) FROM CSHS"))
            ' The search for form 139, column 115 passes freight 2 together with the line's
            ' country.
            Assert.Contains("($[$38.1.0], 2, $[RDR12.CountryS]", CStr(c.Scalar("SELECT QString FROM OUQR JOIN CSHS ON QueryId = IntrnalKey WHERE FormID = '139' AND ColID = '115'")))
            Assert.Contains(pVatSearch, CStr(c.Scalar("SELECT QString FROM OUQR JOIN CSHS ON QueryId = IntrnalKey WHERE FormID = '139' AND ColID = '133'")))
            ' The exclusion flag is set straight in the table; CardCodeIsExclude must read it back
            ' for C1.
            c.Exec("UPDATE OCRD SET U_SYMETIX_EcoExclu = 'Y'")
            Assert.True(clsEcotaxe.CardCodeIsExclude("C1"))
            Assert.Equal("EX0", clsEcotaxe.GetVatCode("C1"))
            Assert.Equal("D20", clsEcotaxe.GetVatCodeFromOEXD("1"))
        End Using
    End Sub

    ' Presses the default button of each window the call opens (metadata confirmation); the freight
    ' choice is answered with pFret.
    Private Shared Function Answering(Of T)(pCall As Func(Of T), Optional pFret As Integer = 0) As T
        ' Hands each window the call opens to MetadataInstallerTests.Answering. The freight choice
        ' gets pFret as its ExpnsCode and closes with OK; any other window has its default button
        ' pressed, and a window with neither is left alone.
        Return MetadataInstallerTests.Answering(pCall, Sub(f)
                                                           If TypeOf f Is frmEcotaxe_FretChoice Then
                                                               CType(f, frmEcotaxe_FretChoice).ExpnsCode = pFret
                                                               f.DialogResult = DialogResult.OK
                                                           ElseIf f.AcceptButton IsNot Nothing Then
                                                               f.AcceptButton.PerformClick()
                                                           End If
                                                       End Sub)
    End Function

    ' The install opens the shared ADO connection only when none is left from another company.
    Public Sub New()
        SBOTools.ADO.ADOcnSBO = Nothing
    End Sub

    ''' <summary>
    ''' Clears the shared ADO connection again, so the next test does not reuse the one this test's
    ''' install opened.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SBOTools.ADO.ADOcnSBO = Nothing
    End Sub
End Class

Imports LorriNo

Public Class DIObjectCopyTests
    ''' <summary>
    ''' Seed partners: C1 is filled (contact Paul, ship-to address LIV in Lyon, payment method, bank
    ''' BNP, two contacts, one bank account) while C2 has empty fields, no address and no contacts.
    ''' C1 and C2 therefore start different, and a copy from C1 to C2 has something to move in every
    ''' sub-object.
    ''' </summary>
    Private Const Partners As String =
        "INSERT INTO OCRD (CardCode, CardName, CardType, CntctPrsn, ShipToDef, PymCode, BankCode) VALUES ('C1', 'Un', 'C', 'Paul', 'LIV', 'VIR', 'BNP'), ('C2', 'Deux', 'S', '', '', '', '');" &
        "INSERT INTO OCPR (CardCode, CntctCode, Name) VALUES ('C1', 1, 'Paul'), ('C1', 2, 'Anne');" &
        "INSERT INTO CRD1 (CardCode, LineNum, Address, AdresType, Street, City, Country) VALUES ('C1', 0, 'LIV', 'S', '1 rue A', 'Lyon', 'FR');" &
        "INSERT INTO OCRB (AbsEntry, CardCode, BankCode, Account) VALUES (1, 'C1', 'BNP', '123'), (2, 'C2', 'BNPP', '123');"

    ''' <summary>
    ''' Loads a partner by code from the shared SBOTools company and fails the test at once if the
    ''' key is missing. Each call returns a new object, so a test that must see saved rows calls it
    ''' again rather than reusing an earlier one.
    ''' </summary>
    Private Shared Function Partner(ByVal pCode As String) As SAPbobsCOM.BusinessPartners
        Dim bp As SAPbobsCOM.BusinessPartners = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
        Assert.True(bp.GetByKey(pCode))
        Return bp
    End Function

    <Fact>
    Public Sub UpdateCopiesAPartnerThatCompareThenFindsEqual()
        Using c As New TestCompany(pSql:=Partners)
            ' CardCode and BPCode are left out of the copy and the compare, so the two partners
            ' keep their own codes.
            Dim excl As New ArrayList From {"CardCode", "BPCode"}
            Dim log As New StringWriter
            ' Passing a writer makes the compare write out its differences; here they go to a
            ' throwaway memory stream, and only the False result is checked.
            Using w As New StreamWriter(New MemoryStream)
                Assert.False(SBOTools.CompareSboObjectFromAnother(Partner("C1"), Partner("C2"), "BusinessPartners", excl, w))
            End Using
            Dim bp2 As SAPbobsCOM.BusinessPartners = Partner("C2")
            ' LastErrorNum is shared by all SBOTools calls, so it is reset first; otherwise an
            ' error left by an earlier test would be read as this call's.
            SBOTools.LastErrorNum = 0
            SBOTools.UpdateSboObjectFromAnother(Partner("C1"), bp2, "BusinessPartners", excl)
            Assert.Equal(0, SBOTools.LastErrorNum)
            ' UpdateSboObjectFromAnother only fills bp2 in memory; the data reaches the tables
            ' through Update, which must return 0.
            Assert.Equal(0, bp2.Update())
            ' C2 had no address and no contacts, so Lyon and a count of 2 show that the address
            ' row and both contact rows of C1 were copied.
            Assert.Equal("Lyon", c.Scalar("SELECT City FROM CRD1 WHERE CardCode = 'C2'"))
            Assert.Equal(2L, c.Scalar("SELECT COUNT(*) FROM OCPR WHERE CardCode = 'C2'"))
            ' The compare uses freshly loaded partners so it reads what was saved; LastErrorString
            ' is the failure message.
            Assert.True(SBOTools.CompareSboObjectFromAnother(Partner("C1"), Partner("C2"), "BusinessPartners", excl), SBOTools.LastErrorString)
        End Using
    End Sub

    <Fact>
    Public Sub CompareMapsCodesInsideSubObjects()
        Using c As New TestCompany(pSql:="INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('C1', 'X', 'C'), ('C2', 'X', 'C');" &
                                         "INSERT INTO OCRB (AbsEntry, CardCode, BankCode, Account) VALUES (1, 'C1', 'BNP', '123'), (2, 'C2', 'BNPP', '123');")
            ' The three maps take a source code to a shared key (BNP to K), a key to a destination
            ' code (K to BNPP), and a destination code back to the key (BNPP to K). With them,
            ' C1's BNP bank account and C2's BNPP account count as equal although the codes
            ' differ.
            Dim src As New Hashtable From {{"BankCode", New Hashtable From {{"BNP", "K"}}}}
            Dim dst As New Hashtable From {{"BankCode", New Hashtable From {{"K", "BNPP"}}}}
            Dim rev As New Hashtable From {{"BankCode", New Hashtable From {{"BNPP", "K"}}}}
            ' Nothing in place of the writer means the differences are not written anywhere.
            Assert.True(SBOTools.CompareSboObjectFromAnother(Partner("C1"), Partner("C2"), "BusinessPartners", New ArrayList From {"CardCode", "BPCode"}, Nothing, src, dst, rev))
        End Using
    End Sub

    <Theory>
    <InlineData("DefaultBankCode")>
    <InlineData("BankCode")>
    Public Sub ACodeMissingFromTheSourceMappingFailsTheCopyAndIsADifference(pProp As String)
        Using c As New TestCompany(pSql:=Partners)
            ' The source map knows only CIC, so C1's BNP has no key; the theory runs this once for
            ' DefaultBankCode and once for BankCode.
            Dim src As New Hashtable From {{pProp, New Hashtable From {{"CIC", "K"}}}}
            Dim dst As New Hashtable From {{pProp, New Hashtable From {{"K", "BNPP"}}}}
            Dim excl As New ArrayList From {"CardCode", "BPCode"}
            SBOTools.LastErrorNum = 0
            SBOTools.UpdateSboObjectFromAnother(Partner("C1"), Partner("C2"), "BusinessPartners", excl, Nothing, False, src, dst)
            ' A code missing from the source map makes the update set LastErrorNum to -1.
            Assert.Equal(-1, SBOTools.LastErrorNum)
            ' C1 compared with itself still gives False, so the unmapped code counts as a
            ' difference even when both sides hold it. The check is repeated with a writer to show
            ' that writing the differences does not change the result.
            Assert.False(SBOTools.CompareSboObjectFromAnother(Partner("C1"), Partner("C1"), "BusinessPartners", excl, Nothing, src, dst, dst))
            Using w As New StreamWriter(New MemoryStream)
                Assert.False(SBOTools.CompareSboObjectFromAnother(Partner("C1"), Partner("C1"), "BusinessPartners", excl, w, src, dst, dst))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CompareReadsTheDestinationPriceOfTheMappedPriceList()
        ' The prices are crossed: I1 costs 10 in list 1 and 20 in list 2, while I2 costs 20 in
        ' list 1 and 10 in list 2.
        Using c As New TestCompany(pSql:="INSERT INTO OITM (ItemCode) VALUES ('I1'), ('I2');" &
                                         "INSERT INTO ITM1 (ItemCode, PriceList, Price) VALUES ('I1', 1, 10), ('I1', 2, 20), ('I2', 1, 20), ('I2', 2, 10);")
            Dim i1 As SAPbobsCOM.Items = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oItems), i2 As SAPbobsCOM.Items = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oItems)
            Assert.True(i1.GetByKey("I1") AndAlso i2.GetByKey("I2"))
            Dim src As New Hashtable From {{"PriceList", New Hashtable From {{"1", "K1"}, {"2", "K2"}}}}
            ' List 1 maps to list 2 and list 2 to list 1. The compare must match I1's list 1 price
            ' (10) with I2's list 2 price (10), and I1's list 2 price (20) with I2's list 1 price
            ' (20). The items are equal only when the destination price is read from the mapped
            ' list.
            Dim dst As New Hashtable From {{"PriceList", New Hashtable From {{"K1", "2"}, {"K2", "1"}}}}
            Dim rev As New Hashtable From {{"PriceList", New Hashtable From {{"2", "K1"}, {"1", "K2"}}}}
            Assert.True(SBOTools.CompareSboObjectFromAnother(i1, i2, "Items", New ArrayList From {"ItemCode"}, Nothing, src, dst, rev), SBOTools.LastErrorString)
        End Using
    End Sub

    <Fact>
    Public Sub AFieldToRemoveIsTakenFromTheRowOfEachObjectThatHasIt()
        Using c As New TestCompany()
            ' An unsaved order with two lines, A and B, so that its XML has more than one row.
            Dim d As SAPbobsCOM.Documents = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oOrders)
            d.Lines.ItemCode = "A"
            d.Lines.Add()
            d.Lines.ItemCode = "B"
            Dim x As New Xml.XmlDocument
            x.LoadXml(d.GetAsXML())
            ' LineTotal is removed for the Documents object under /BOM/BO. The assertion looks at
            ' the additional-expenses rows, so the field must go from every sub-object row that
            ' has it, not only from the document lines.
            SBOTools.XMLRemoveReadOnly(x, "Documents", "/BOM/BO", New ArrayList From {"LineTotal"})
            Assert.Null(x.SelectSingleNode("/BOM/BO/DocumentsAdditionalExpenses/row/LineTotal"))
        End Using
    End Sub

    <Fact>
    Public Sub CopiesOfContractAndEquipmentCardAreAddedAsNewOnes()
        ' One contract for customer C1 with a single line for equipment SN1, and one equipment
        ' card for that same serial number.
        Using c As New TestCompany(pSql:="INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('C1', 'X', 'C');" &
                                         "INSERT INTO OCTR (ContractID, CstmrCode, Descriptio, CntrcType, Status, StartDate, EndDate) VALUES (1, 'C1', 'Maintenance', 'S', 'A', '2024-01-01', '2024-12-31');" &
                                         "INSERT INTO CTR1 (ContractID, Line, ItemCode, InternalSN, InsID, StartDate, EndDate) VALUES (1, 0, 'PUMP', 'SN1', 1, '2024-01-01', '2024-12-31');" &
                                         "INSERT INTO OINS (insID, customer, itemCode, internalSN, instLction) VALUES (1, 'C1', 'PUMP', 'SN1', 'Atelier');")
            Dim ctr As SAPbobsCOM.ServiceContracts = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oServiceContracts)
            Assert.True(ctr.GetByKey(1))
            ' CopyServiceContracts returns a new contract; Add gives it key 2, and its description
            ' and line serial number must match contract 1.
            Dim copy As SAPbobsCOM.ServiceContracts = SBOTools.CopyServiceContracts(ctr)
            Assert.NotNull(copy)
            Assert.Equal(0, copy.Add())
            Assert.Equal("Maintenance", c.Scalar("SELECT Descriptio FROM OCTR WHERE ContractID = 2"))
            Assert.Equal("SN1", c.Scalar("SELECT InternalSN FROM CTR1 WHERE ContractID = 2"))
            Dim card As SAPbobsCOM.CustomerEquipmentCards = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oCustomerEquipmentCards)
            Assert.True(card.GetByKey(1))
            ' The equipment card is copied the same way: its copy is added as insID 2 with the
            ' same install location.
            Dim cardCopy As SAPbobsCOM.CustomerEquipmentCards = SBOTools.CopyCustomerEquipmentCards(card)
            Assert.Equal(0, cardCopy.Add())
            Assert.Equal("Atelier", c.Scalar("SELECT instLction FROM OINS WHERE insID = 2"))
        End Using
    End Sub

    <Fact>
    Public Sub CopyOfAPartnerIsAddedInAnotherCompany()
        ' Two separate companies; the partner is read through SRC's own company object, not
        ' through SBOTools.SBOcomp.
        Using src As New TestCompany("SRC", pSql:=Partners), dst As New TestCompany("DST")
            Dim bp As SAPbobsCOM.BusinessPartners = src.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
            Assert.True(bp.GetByKey("C1"))
            SBOTools.LastErrorNum = 0
            ' CopyBusinessPartner is given both companies. Add on the copy writes into DST,
            ' keeping card code C1, its name and its address row.
            Dim copy As SAPbobsCOM.BusinessPartners = SBOTools.CopyBusinessPartner(bp, src.Company, dst.Company)
            Assert.NotNull(copy)
            Assert.Equal(0, copy.Add())
            Assert.Equal("Un", dst.Scalar("SELECT CardName FROM OCRD WHERE CardCode = 'C1'"))
            Assert.Equal("Lyon", dst.Scalar("SELECT City FROM CRD1 WHERE CardCode = 'C1'"))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateCopiesAContractAndAnEquipmentCardThatCompareThenFindsEqual()
        ' U_Note is a user column on contract lines. Contract 2 and card 2 differ from contract 1
        ' and card 1 in every seeded field, and contract 2 has one line where contract 1 has two.
        Using c As New TestCompany(pSql:="ALTER TABLE CTR1 ADD COLUMN U_Note NVARCHAR(20);" &
                                         "INSERT INTO OCTR (ContractID, CstmrCode, Descriptio, CntrcType, Status, EndDate) VALUES (1, 'C1', 'Maintenance', 'S', 'A', '2030-12-31'), (2, 'C2', '', 'C', 'D', NULL);" &
                                         "INSERT INTO CTR1 (ContractID, Line, ItemCode, InternalSN, U_Note) VALUES (1, 1, 'PUMP', 'SN1', 'a'), (1, 2, 'PUMP', 'SN2', 'b'), (2, 1, 'X', '', '');" &
                                         "INSERT INTO OINS (insID, customer, itemCode, internalSN, instLction) VALUES (1, 'C1', 'PUMP', 'SN1', 'Atelier'), (2, 'C2', 'X', 'SN9', '');")
            ' Nothing is excluded from the copy or the compare.
            Dim excl As New ArrayList
            ' Each pair holds the DI object type and the name passed to the SBOTools calls. The
            ' objects are typed Object, so the one loop serves both types through late binding.
            For Each t As Object() In {New Object() {SAPbobsCOM.BoObjectTypes.oServiceContracts, "ServiceContracts"}, New Object() {SAPbobsCOM.BoObjectTypes.oCustomerEquipmentCards, "CustomerEquipmentCards"}}
                Dim src As Object = SBOTools.SBOcomp.GetBusinessObject(t(0)), dst As Object = SBOTools.SBOcomp.GetBusinessObject(t(0))
                Assert.True(src.GetByKey(1) AndAlso dst.GetByKey(2))
                SBOTools.LastErrorNum = 0
                SBOTools.UpdateSboObjectFromAnother(src, dst, t(1), excl)
                Assert.Equal(0, SBOTools.LastErrorNum)
                Assert.Equal(0, dst.Update())
                ' Key 2 is reloaded so the compare reads what Update saved, not the copy held in
                ' memory.
                Assert.True(dst.GetByKey(2))
                Assert.True(SBOTools.CompareSboObjectFromAnother(src, dst, t(1), excl), SBOTools.LastErrorString)
            Next
            ' After the loop, contract 2 holds contract 1's customer, description, type and end
            ' date. Its single X line is replaced by SN1 a and SN2 b in line order, user field
            ' included, and card 2 holds card 1's values.
            Assert.Equal("C1 Maintenance S 2030-12-31", c.Scalar("SELECT CstmrCode || ' ' || Descriptio || ' ' || CntrcType || ' ' || EndDate FROM OCTR WHERE ContractID = 2"))
            Assert.Equal("SN1 a,SN2 b", c.Scalar("SELECT GROUP_CONCAT(InternalSN || ' ' || U_Note) FROM (SELECT * FROM CTR1 WHERE ContractID = 2 ORDER BY Line)"))
            Assert.Equal("C1 PUMP SN1 Atelier", c.Scalar("SELECT customer || ' ' || itemCode || ' ' || internalSN || ' ' || instLction FROM OINS WHERE insID = 2"))
        End Using
    End Sub

    <Theory>
    <InlineData("tYES")>
    <InlineData("Y")>
    Public Sub ReflectorSetsAnEnumByNameOrValueAndUserFieldsAreCopied(pBlock As String)
        ' U_Grade is added both as a table column and as a CUFD entry with default A, so it exists
        ' as a user field on OCRD.
        Using c As New TestCompany(pSql:="ALTER TABLE OCRD ADD COLUMN U_Grade NVARCHAR(5) DEFAULT 'A';" &
                                         "INSERT INTO CUFD (TableID, FieldID, AliasID, TypeID, Dflt) VALUES ('OCRD', 0, 'Grade', 'A', 'A');" &
                                         "INSERT INTO OCRD (CardCode, CardName, CardType, PaymBlock) VALUES ('C1', 'Un', 'C', 'N'), ('C2', 'Deux', 'C', 'N');")
            Dim bp As SAPbobsCOM.BusinessPartners = Partner("C1")
            ' PaymentBlock is set once by enum member name (tYES) and once by value (Y); both must
            ' end as tYES.
            Assert.True(SBOTools.DI.SetValueThroughReflector(bp, "PaymentBlock", pBlock, "BusinessPartners"))
            Assert.True(SBOTools.DI.SetValueThroughReflector(bp, "U_Grade", "B", "BusinessPartners"))
            ' Setting U_Grade again to the value it already holds returns False.
            Assert.False(SBOTools.DI.SetValueThroughReflector(bp, "U_Grade", "B", "BusinessPartners"))
            Assert.Equal(SAPbobsCOM.BoYesNoEnum.tYES, bp.PaymentBlock)
            Dim bp2 As SAPbobsCOM.BusinessPartners = Partner("C2")
            ' UserFieldsCopy takes bp's in-memory user field value (B, never saved for C1) into
            ' bp2; saving bp2 writes B for C2.
            SBOTools.DI.UserFieldsCopy(bp, bp2)
            Assert.Equal(0, bp2.Update())
            Assert.Equal("B", c.Scalar("SELECT U_Grade FROM OCRD WHERE CardCode = 'C2'"))
        End Using
    End Sub

    <Fact>
    Public Sub SequentialUpdateCopiesAPartnerStageByStageAndDropsDiscountsOfMissingGroups()
        ' C1 has discounts for item groups 5 and 9, but only group 5 exists in OITB; C2 already
        ' has 15 for group 5.
        Using c As New TestCompany(pSql:=Partners & "INSERT INTO OITB (ItmsGrpCod, ItmsGrpNam) VALUES (5, 'Pompes');" &
                                         "INSERT INTO OSPG (CardCode, ObjType, ObjKey, Discount) VALUES ('C1', '4', '5', 10), ('C1', '4', '9', 20), ('C2', '4', '5', 15);")
            Dim bp2 As SAPbobsCOM.BusinessPartners = Partner("C2")
            SBOTools.LastErrorNum = 0
            ' The sequential update saves by itself, so no Update follows. On failure the message
            ' also shows the DI error description.
            SBOTools.UpdateBusinessPartner_Sequential(Partner("C1"), bp2, New ArrayList From {"CardCode", "BPCode"})
            Assert.True(SBOTools.LastErrorNum = 0, SBOTools.LastErrorString & " / " & c.Company.GetLastErrorDescription())
            ' Every header field of C1, including contact, ship-to address, payment method and
            ' bank, must now be on C2.
            Assert.Equal("Un C Paul LIV VIR BNP", c.Scalar("SELECT CardName || ' ' || CardType || ' ' || CntctPrsn || ' ' || ShipToDef || ' ' || PymCode || ' ' || BankCode FROM OCRD WHERE CardCode = 'C2'"))
            Assert.Equal("Lyon", c.Scalar("SELECT City FROM CRD1 WHERE CardCode = 'C2'"))
            Assert.Equal(2L, c.Scalar("SELECT COUNT(*) FROM OCPR WHERE CardCode = 'C2'"))
            ' Only group 5 remains, with C1's 10 replacing C2's 15; the group 9 discount is
            ' dropped because that group does not exist.
            Assert.Equal("5 10", c.Scalar("SELECT GROUP_CONCAT(ObjKey || ' ' || Discount) FROM OSPG WHERE CardCode = 'C2'"))
        End Using
    End Sub

    <Fact>
    Public Sub SequentialUpdateFromAPartnerWithoutDiscountGroupsCompletes()
        ' The seed has no OSPG rows, so the sequential update must finish without error and create
        ' none.
        Using c As New TestCompany(pSql:=Partners)
            SBOTools.LastErrorNum = 0
            SBOTools.UpdateBusinessPartner_Sequential(Partner("C1"), Partner("C2"), New ArrayList From {"CardCode", "BPCode"})
            Assert.True(SBOTools.LastErrorNum = 0, SBOTools.LastErrorString)
            Assert.Equal("Un C Paul LIV", c.Scalar("SELECT CardName || ' ' || CardType || ' ' || CntctPrsn || ' ' || ShipToDef FROM OCRD WHERE CardCode = 'C2'"))
            Assert.Equal(0L, c.Scalar("SELECT COUNT(*) FROM OSPG"))
        End Using
    End Sub

    <Fact>
    Public Sub QueryIsWrittenToACsvFileAndAppended()
        ' The card name contains the separator ;, so the CSV field must be quoted.
        Using c As New TestCompany(pSql:="INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('C1', 'Un; et deux', 'C');")
            Dim f As String = Path.Combine(c.Folder, "bp.csv")
            ' The first call writes a header and quotes the value that holds ;. The second call
            ' adds one line to the same file, using | as the separator and writing no header.
            SBOTools.DI.ReqToCSVfile("SELECT CardCode, CardName FROM OCRD", f, pIncludeFieldName:=True)
            SBOTools.DI.ReqToCSVfile("SELECT CardCode, CardType FROM OCRD", f, True, "|")
            Assert.Equal({"CardCode;CardName", "C1;""Un; et deux""", "C1|C"}, File.ReadAllLines(f))
        End Using
    End Sub

    <Theory>
    <InlineData("A", 2, 1)>
    <InlineData("A", 3, -1)>
    Public Sub CheckAllLinesFindsTheFirstDestinationLineEqualToTheSourceLine(pItem As String, pQty As Double, pExpected As Integer)
        ' Source order 1 has a single line built from the theory's item and quantity; destination
        ' order 2 has B 2 at index 0 and A 2 at index 1.
        Using c As New TestCompany(pSql:="INSERT INTO ORDR (DocEntry, DocNum, CardCode) VALUES (1, 1, 'C1'), (2, 2, 'C1');" &
                                         "INSERT INTO RDR1 (DocEntry, LineNum, ItemCode, Quantity) VALUES (1, 0, '" & pItem & "', " & pQty & "), (2, 0, 'B', 2), (2, 1, 'A', 2);")
            Dim src As SAPbobsCOM.Documents = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oOrders), dst As SAPbobsCOM.Documents = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oOrders)
            Assert.True(src.GetByKey(1) AndAlso dst.GetByKey(2))
            ' With A 2, the first equal destination line is index 1; with A 3, no destination line
            ' matches and the result is -1. Nothing is excluded from the line compare.
            Assert.Equal(pExpected, SBOTools.checkAllLines(src.Lines, dst.Lines, "Document_Lines", New ArrayList))
        End Using
    End Sub
End Class

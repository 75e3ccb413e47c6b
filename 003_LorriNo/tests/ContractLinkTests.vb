Imports LorriNo

Public Class ContractLinkTests
    <Fact>
    Public Sub UnlinkedEquipmentCardIsRelinkedToItsSerialNumberContract()
        ' One contract with two serial-number lines for cards 1 and 2; U_Note shows whether user
        ' fields survive a relink, and ONNM's next contract key starts at 1.
        Using c As New TestCompany(pSql:="ALTER TABLE CTR1 ADD COLUMN U_Note NVARCHAR(20);" &
                                         "INSERT INTO OCTR (ContractID, CstmrCode, CntrcType, Status, EndDate) VALUES (1, 'C1', 'S', 'A', '2030-12-31');" &
                                         "INSERT INTO CTR1 (ContractID, Line, ItemCode, InternalSN, InsID, EndDate, U_Note) VALUES (1, 1, 'PUMP', 'SN1', 1, '2030-12-31', 'a'), (1, 2, 'PUMP', 'SN2', 2, '2030-12-31', 'b');" &
                                         "INSERT INTO OINS (insID, customer, itemCode, internalSN) VALUES (1, 'C1', 'PUMP', 'SN1'), (2, 'C1', 'PUMP', 'SN2');" &
                                         "INSERT INTO ONNM (ObjectCode, AutoKey) VALUES ('190', 1);")
            Try
                SBOTools.oItemGroupsDeLink = 7
                ' LastErrorString is the assertion message, so a failure shows why the call
                ' failed.
                Assert.True(SBOTools.UnLinkCustomerEquipmentCard(1), SBOTools.LastErrorString)
                Assert.Equal("G", c.Scalar("SELECT CntrcType FROM OCTR"))
                Assert.Equal(1L, c.Scalar("SELECT COUNT(*) FROM CTR1"))
                ' Unlinking turns the contract from S to G and leaves one line without a serial
                ' number.
                Assert.Null(c.Scalar("SELECT InternalSN FROM CTR1"))

                Assert.True(SBOTools.ReLinkCustomerEquipmentCard(1), SBOTools.LastErrorString)
                Assert.Equal("S", c.Scalar("SELECT CntrcType FROM OCTR"))
                ' Relinking restores both lines in order, with their serials and U_Note values and
                ' ItemGroup 0.
                Assert.Equal("SN1 a 0,SN2 b 0", c.Scalar("SELECT GROUP_CONCAT(InternalSN || ' ' || U_Note || ' ' || ItemGroup) FROM (SELECT * FROM CTR1 ORDER BY Line)"))
                ' The contract's backup is removed once it is relinked.
                Assert.Equal(0, SBOTools.colBackupLinkServiceContract.Count)
                Assert.True(SBOTools.CorrectServiceContractNextKey())
                ' The next key goes from 1 to 2, past the existing ContractID 1.
                Assert.Equal(2L, c.Scalar("SELECT AutoKey FROM ONNM"))
            Finally
                ' These backup collections are Shared, so they are emptied even after a failed
                ' assertion.
                SBOTools.colBackupLinkServiceContract.Clear()
                SBOTools.colBackupLinkCustomerEquipmentCard.Clear()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CardWhoseSecondContractRefusesUnlinkIsRelinkedAndTheContractUnlinkedOnRetry()
        Using c As New TestCompany(pSql:="INSERT INTO OCTR (ContractID, CstmrCode, CntrcType, Status, EndDate) VALUES (1, 'C1', 'S', 'A', '2030-12-31'), (2, 'C1', 'S', 'A', '2030-12-31');" &
                                         "INSERT INTO CTR1 (ContractID, Line, ItemCode, InternalSN, InsID, EndDate) VALUES (1, 1, 'PUMP', 'SN1', 1, '2030-12-31'), (2, 1, 'PUMP', 'SN1', 1, '2030-12-31');" &
                                         "INSERT INTO OINS (insID, customer, itemCode, internalSN) VALUES (1, 'C1', 'PUMP', 'SN1');" &
                                         "CREATE TRIGGER Refus BEFORE UPDATE ON OCTR WHEN OLD.ContractID = 2 BEGIN SELECT RAISE(ABORT, 'refus'); END;")
            Try
                SBOTools.oItemGroupsDeLink = 7
                ' Card 1 is on both contracts; contract 2 refuses, so the call returns False after
                ' contract 1 has already become G.
                Assert.False(SBOTools.UnLinkCustomerEquipmentCard(1))
                Assert.Equal("G S", c.Scalar("SELECT GROUP_CONCAT(CntrcType, ' ') FROM (SELECT * FROM OCTR ORDER BY ContractID)"))
                ' Relinking the card returns contract 1 to S.
                Assert.True(SBOTools.ReLinkCustomerEquipmentCard(1), SBOTools.LastErrorString)
                Assert.Equal("S S", c.Scalar("SELECT GROUP_CONCAT(CntrcType, ' ') FROM (SELECT * FROM OCTR ORDER BY ContractID)"))

                c.Exec("DROP TRIGGER Refus")
                ' With the trigger gone, contract 2 alone unlinks by its ID passed as text.
                Assert.True(SBOTools.UnLinkServiceContract("2"), SBOTools.LastErrorString)
                Assert.Equal("G", c.Scalar("SELECT CntrcType FROM OCTR WHERE ContractID = 2"))
            Finally
                SBOTools.colBackupLinkServiceContract.Clear()
                SBOTools.colBackupLinkCustomerEquipmentCard.Clear()
            End Try
        End Using
    End Sub
End Class

Imports LorriNo
Imports SAPbouiCOM

''' <summary>
''' Tests of the menu helpers and of opening a quotation form.
''' </summary>
Public Class MenuTests
    <Fact>
    Public Sub MenusAreAddedReplacedEnabledAndRemoved()
        Using c As New TestCompany(), ui As New TestClient(c)
            ' The count of the client's own menus, kept to check that everything added is removed
            ' at the end.
            Dim own As Integer = ui.App.Menus.Count
            Dim top As MenuItem = SBOTools.UI.Menus.Add(ui.App.Menus, "APL", "Tarifs", BoMenuType.mt_POPUP)
            SBOTools.UI.Menus.Add(top.SubMenus, "APL1", "Mise à jour", BoMenuType.mt_STRING)
            ' Added again: replaced by default, kept as it is when asked.
            Assert.Equal("Lancer", SBOTools.UI.Menus.Add(top.SubMenus, "APL1", "Lancer", BoMenuType.mt_STRING).String)
            Assert.Equal("Lancer", SBOTools.UI.Menus.Add(top.SubMenus, "APL1", "Autre", BoMenuType.mt_STRING, pRemoveIfExists:=False).String)
            Assert.Equal(1, top.SubMenus.Count)

            ' APL1 is found from the top-level collection although it sits under APL. An unknown
            ' id is ignored without error.
            SBOTools.UI.Menus.Enable(ui.App.Menus, "APL1", False)
            SBOTools.UI.Menus.Enable(ui.App.Menus, "NONE", False)
            Assert.False(ui.App.Menus.Item("APL1").Enabled)
            ' The client throws when a disabled menu is activated.
            Assert.Throws(Of Exception)(Sub() ui.App.ActivateMenuItem("APL1"))

            SBOTools.UI.Menus.RemoveIfExists(ui.App.Menus, "APL1")
            ' Removing a menu that is already gone must not throw.
            SBOTools.UI.Menus.RemoveIfExists(ui.App.Menus, "APL1")
            Assert.False(SBOTools.UI.Menus.Exists(ui.App.Menus, "APL1"))
            SBOTools.UI.Menus.Remove(ui.App.Menus, top)
            Assert.Equal(own, ui.App.Menus.Count)
        End Using
    End Sub

    <Fact>
    Public Sub OpenDevisOpensAQuotationFormOnTheQuotationsNumber()
        ' Quotation DocEntry 7 has DocNum 12.
        Using c As New TestCompany(pSql:="INSERT INTO OQUT (DocEntry, DocNum, CardCode) VALUES (7, 12, 'C1');"), ui As New TestClient(c)
            ' OpenDevis returns the uid of a form of type 149, left in find mode with the DocNum
            ' 12 (not the DocEntry) in item 8.
            Dim f As Form = ui.App.Forms.Item(SBOTools.UI.OpenDevis(7))
            Assert.Equal("149", f.TypeEx)
            Assert.Equal(BoFormMode.fm_FIND_MODE, f.Mode)
            Assert.Equal("12", CType(f.Items.Item("8").Specific, EditText).Value)
        End Using
    End Sub

    <Theory>
    <InlineData("manager", True)>
    <InlineData("clerk", False)>
    Public Sub IsSuperUserReadsTheFlagOfTheConnectedUser(pUser As String, pExpected As Boolean)
        Using c As New TestCompany(pSql:="INSERT INTO OUSR VALUES (1, 'manager', 'Manager', 'Y'), (2, 'clerk', 'Clerk', 'N');")
            ' The user is changed between a disconnect and a connect, so IsSuperUser reads the
            ' flag of the new login.
            c.Company.Disconnect()
            c.Company.UserName = pUser
            c.Company.Connect()
            Assert.Equal(pExpected, SBOTools.IsSuperUser())
        End Using
    End Sub
End Class

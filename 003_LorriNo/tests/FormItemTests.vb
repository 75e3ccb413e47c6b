Imports LorriNo
Imports SAPbouiCOM

''' <summary>
''' Tests of the SBOTools item helpers against FormXml loaded into the test client. Values are
''' written through the helpers or the client's own objects and read back through GetValItem and
''' GetValDataSource. Both option buttons are bound to the one user datasource UOpt, so they share a
''' single value.
''' </summary>
Public Class FormItemTests
    ' A form of the add-on as the client loads it from batch XML: one item of each kind the helpers read or write.
    Friend Const FormXml As String = "<Application><forms><action type=""add""><form uid=""F1"" FormType=""TST"" visible=""1"">" &
        "<datasources><userdatasources><action type=""add""><datasource uid=""UOpt"" type=""9"" size=""1""/><datasource uid=""UPrice"" type=""4""/><datasource uid=""UNum"" type=""0""/></action></userdatasources>" &
        "<dbdatasources><action type=""add""><datasource tablename=""OITM""/></action></dbdatasources></datasources>" &
        "<items><action type=""add""><item uid=""1"" type=""4""><specific caption=""OK""/></item><item uid=""8"" type=""16""/><item uid=""st"" type=""8""><specific caption=""Code""/></item>" &
        "<item uid=""cb"" type=""113""><specific><ValidValues><action type=""add""><ValidValue value=""A"" description=""Alpha""/></action></ValidValues></specific></item><item uid=""ck"" type=""121""/>" &
        "<item uid=""o1"" type=""122""><specific val_on=""1""><databind databound=""1"" table="""" alias=""UOpt""/></specific></item>" &
        "<item uid=""o2"" type=""122""><specific val_on=""2""><databind databound=""1"" table="""" alias=""UOpt""/></specific></item>" &
        "<item uid=""mx"" type=""127""><specific><columns><action type=""add""><column uid=""c1"" type=""16""/></action></columns></specific></item>" &
        "</action></items></form></action></forms></Application>"

    <Fact>
    Public Sub ItemValuesAreWrittenAndReadOnTheClientsForm()
        ' The OADM row gives two price decimals, so 12.345 written to the price datasource is
        ' expected back as "12.35".
        Using c As New TestCompany(pSql:="INSERT INTO OADM (""PriceDec"") VALUES (2);"), ui As New TestClient(c)
            ui.App.LoadBatchActions(FormXml)
            Assert.True(SBOTools.FormExists("F1"))
            Assert.False(SBOTools.FormExists("F2"))
            Assert.Same(ui.App.Forms.Item("F1"), SBOTools.GetLastFormByType("TST"))
            ' "oitm " is lower case with a trailing space and still matches the OITM datasource,
            ' so the lookup is expected to ignore case and surrounding spaces.
            Assert.True(SBOTools.DBSourceExists("F1", "oitm "))
            Assert.True(SBOTools.WaitForm("TST", pActive:=True))
            ' An unknown form type with a timeout of 1 must come back False instead of waiting.
            Assert.False(SBOTools.WaitForm("NONE", pTimeOut:=1))

            SBOTools.SetValEditText("F1", "8", "A1")
            SBOTools.SetValCheckBox("F1", "ck", True)
            ' Setting o2 to "2" writes UOpt, so reading o1 afterwards also gives "2".
            SBOTools.SetValOption("F1", "o2", "2")
            CType(ui.App.Forms.Item("F1").Items.Item("cb").Specific, ComboBox).Select("A")
            SBOTools.SetValDataSource("F1", "UPrice", 12.345)
            SBOTools.SetValDataSource("F1", "UNum", 5)
            ' A static text and a button read as their caption, a checkbox as "True", and the
            ' combo box as the selected value "A", not its description "Alpha".
            Assert.Equal({"A1", "Code", "OK", "True", "A", "2", "12.35", "5"},
                         {SBOTools.GetValItem("F1", "8"), SBOTools.GetValItem("F1", "st"), SBOTools.GetValItem("F1", "1"), SBOTools.GetValItem("F1", "ck"),
                          SBOTools.GetValItem("F1", "cb"), SBOTools.GetValItem("F1", "o1"), SBOTools.GetValDataSource("F1", "UPrice"), SBOTools.GetValDataSource("F1", "UNum")})

            ' A matrix cell set on another thread, after its delay.
            Dim mx As Matrix = ui.App.Forms.Item("F1").Items.Item("mx").Specific
            mx.AddRow()
            ' With UseAsyncMethod the call returns before the cell changes, so the assertion polls
            ' for up to 5000 ms instead of reading the cell at once.
            SBOTools.SetValEditText("F1", "mx", "c1", 1, "later", UseAsyncMethod:=True, AsyncDelay:=50)
            Assert.True(Threading.SpinWait.SpinUntil(Function() CType(mx.Columns.Item("c1").Cells.Item(1).Specific, EditText).Value = "later", 5000))

            ' A missing item reads as "" and the status bar tells why.
            Assert.Equal("", SBOTools.GetValItem("F1", "zz"))
            ' Single() also checks that the missing item raised exactly one status bar message.
            Assert.Contains("zz", ui.App.StatusBar.Messages.Single())
        End Using
    End Sub

    ''' <summary>
    ''' In OK mode ReLoadForm is expected to press button 1 once, in find mode, with item 8 still
    ''' holding "A1". In update mode it must press nothing.
    ''' </summary>
    <Theory>
    <InlineData(BoFormMode.fm_OK_MODE, True)>
    <InlineData(BoFormMode.fm_UPDATE_MODE, False)>
    Public Sub ReLoadFormSearchesTheShownRecordAgainUnlessItIsBeingEdited(pMode As BoFormMode, pSearched As Boolean)
        Using c As New TestCompany(), ui As New TestClient(c)
            ui.App.LoadBatchActions(FormXml)
            Dim f As Form = ui.App.Forms.Item("F1")
            f.Mode = pMode
            SBOTools.SetValEditText("F1", "8", "A1")
            Dim searched As New List(Of String)
            ' Only the before-action of pressing button 1 is recorded, as mode and item 8's value.
            ' Here uid is the form's uid, not the item's.
            AddHandler ui.App.ItemEvent, Sub(uid As String, ByRef e As ItemEvent, ByRef bubble As Boolean)
                                             If e.ItemUID = "1" AndAlso e.EventType = BoEventTypes.et_ITEM_PRESSED AndAlso e.BeforeAction Then searched.Add(f.Mode.ToString & ":" & SBOTools.GetValItem(uid, "8"))
                                         End Sub
            Call New SBOTools().ReLoadForm("F1")
            ' The OK-mode case expects the single entry "fm_FIND_MODE:A1". The update-mode case
            ' expects no entry.
            Assert.Equal(If(pSearched, {"fm_FIND_MODE:A1"}, {}), searched.ToArray())
        End Using
    End Sub
End Class

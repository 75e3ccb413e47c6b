Imports LorriNo
Imports SAPbouiCOM

''' <summary>An add-on screen as an add-on writer makes it: its Load opens the form, its handlers note what reaches them.</summary>
Public Class SampleForm
    Inherits clsSBOForms
    ''' <summary>
    ''' Each handler appends one line per event it accepts, so a test can compare the exact order in
    ''' which events reached the form.
    ''' </summary>
    Public ReadOnly Seen As New List(Of String)
    ''' <summary>
    ''' Written into the form XML by Load; a test sets it before Add to get a form of another type.
    ''' </summary>
    Public FormType As String = "IXVTST"

    Public Overrides Function Load(Optional pFormUID As String = "") As String
        ' Adds user data sources Code, Name and Ref, a button item 1 and edit items tCode, tName
        ' and tRef bound to them by alias; the UID returned below must match the uid in this XML.
        SBOTools.SBOapp.LoadBatchActions("<Application><forms><action type=""add""><form uid=""IXVTST1"" FormType=""" & FormType & """ visible=""1""><datasources><userdatasources><action type=""add"">" &
            String.Concat({"Code", "Name", "Ref"}.Select(Function(d) "<datasource uid=""" & d & """ type=""9"" size=""30""/>")) & "</action></userdatasources></datasources><items><action type=""add""><item uid=""1"" type=""4""/>" &
            String.Concat({"Code", "Name", "Ref"}.Select(Function(d) "<item uid=""t" & d & """ type=""16""><specific><databind databound=""1"" table="""" alias=""" & d & """/></specific></item>")) & "</action></items></form></action></forms></Application>")
        Return "IXVTST1"
    End Function

    Public Overrides Sub ItemEvent(ByRef pEvent As Object, ByRef pBubbleEvent As Boolean)
        ' Only the before-action phase is noted, so each click adds one entry rather than two.
        If pEvent.BeforeAction Then Seen.Add(CType(pEvent.EventType, BoEventTypes).ToString & " " & pEvent.ItemUID)
    End Sub

    Public Overrides Sub MenuEvent(ByRef pVal As Object, ByRef BubbleEvent As Boolean)
        If pVal.BeforeAction Then Seen.Add("menu " & pVal.MenuUID)
    End Sub

    Public Overrides Sub RightClickEvent(ByRef eventInfo As Object, ByRef BubbleEvent As Boolean)
        ' Unlike item and menu events, right clicks are noted whatever BeforeAction holds.
        Seen.Add("right click " & eventInfo.ItemUID)
    End Sub

    Public Overrides Sub FormDataEvent(ByRef BusinessObjectInfo As Object, ByRef BubbleEvent As Boolean)
        Seen.Add("data " & BusinessObjectInfo.FormUID)
    End Sub

    ''' <summary>
    ''' Left empty: picker clicks still appear in Seen, noted by ItemEvent as et_PICKER_CLICKED.
    ''' </summary>
    Public Overrides Sub PickerEvent(pItemUID As String, pColUID As String, pRowUID As String)
    End Sub
End Class

Public Class AutoManagedFormTests
    <Fact>
    Public Sub AnAutoManagedFormSavesBrowsesAndSearchesItsUserTable()
        Using c As New TestCompany(), ui As New TestClient(c)
            ' The two rows take codes 00000001 and 00000002, so the next code saved in Add mode is
            ' 00000003.
            UserMetadataTests.AddTableAndField(c)
            c.Exec("INSERT INTO ""@IXVINOR_TST"" VALUES ('00000001', 'Un', 'A'), ('00000002', 'Deux', 'B');")
            Dim f As New SampleForm
            SBOTools.UI.Forms.Add(f, pAutoManageUserTable:="[@IXVINOR_TST]")
            ' After Add the form is registered under its FormUID in htForms.
            Assert.Same(f, SBOTools.UI.Forms.htForms(f.FormUID))
            Dim Value = Function(uid As String) CType(f.SBOForm.Items.Item(uid).Specific, EditText)

            ' Add mode: "1" saves the data sources as a new row under the next code.
            ui.App.ActivateMenuItem("1282")
            Value("tName").Value = "Trois" : Value("tRef").Value = "C"
            f.SBOForm.Items.Item("1").Click()
            ' Codes are zero-padded to eight digits; Name and U_Ref receive the values typed into
            ' tName and tRef.
            Assert.Equal("Trois|C", c.Scalar("SELECT ""Name""||'|'||""U_Ref"" FROM ""@IXVINOR_TST"" WHERE ""Code""='00000003'"))
            Assert.Equal(BoFormMode.fm_OK_MODE, f.SBOForm.Mode)
            ' After the save the form is in OK mode and the key field is locked.
            Assert.False(f.SBOForm.Items.Item("tCode").Enabled)

            ' Browse menus load the first row, then the next.
            ui.App.ActivateMenuItem("1290")
            ui.App.ActivateMenuItem("1288")
            ' Browsing fills all three bound fields from the row, U_Ref going into tRef.
            Assert.Equal("00000002|Deux|B", Value("tCode").Value & "|" & Value("tName").Value & "|" & Value("tRef").Value)

            ' Find mode: "1" saves the form's search query, and the key chosen is loaded.
            ui.App.ActivateMenuItem("1281")
            Value("tCode").Value = "00000001"
            f.SBOForm.Items.Item("1").Click()
            ' The search is stored in OUQR under "Search " followed by the form type, here IXVTST.
            Assert.Equal(1L, c.Scalar("SELECT COUNT(*) FROM OUQR WHERE ""QName""='Search IXVTST'"))
            Assert.Equal("Un", Value("tName").Value)

            ui.App.RaiseRightClickEvent(New ContextMenuInfo With {.FormUID = f.FormUID, .ItemUID = "tRef", .BeforeAction = True})
            ui.App.RaiseFormDataEvent(New BusinessObjectInfo With {.FormUID = f.FormUID, .EventType = BoEventTypes.et_FORM_DATA_ADD})
            ' The save click in Find mode also raised a picker click on tCode, the key field,
            ' before the chosen row was loaded.
            Assert.Equal({"menu 1282", "et_CLICK 1", "et_ITEM_PRESSED 1", "menu 1290", "menu 1288", "menu 1281", "et_CLICK 1", "et_ITEM_PRESSED 1", "et_PICKER_CLICKED tCode", "right click tRef", "data IXVTST1"}, f.Seen)
            ' No status bar message means none of these steps reported an error.
            Assert.Empty(ui.App.StatusBar.Messages)

            ' A date the calendar lacks stops the save, and the transaction it opened is rolled back.
            With f.SBOForm.DataSources.UserDataSources.Item("Ref")
                ' 30 February is not a calendar date, so Save fails when it converts the Ref
                ' value.
                .DataType = BoDataType.dt_DATE : .ValueEx = "20240230"
            End With
            Assert.ThrowsAny(Of ArgumentException)(Function() f.AutoManage.Save())
            Assert.False(c.Company.InTransaction)
        End Using
    End Sub

    <Fact>
    Public Sub AFormAddedUnderOneEventFilterReceivesItsEvents()
        Using c As New TestCompany(), ui As New TestClient(c)
            ' The add-on lets through the events of one form type of the client.
            Dim filters As EventFilters = ui.App.GetFilter
            ' The filter names only form type 139, yet the form of type IXVTSTF is expected to get
            ' its events once Add has run.
            filters.Add(BoEventTypes.et_ALL_EVENTS).AddEx("139")
            ui.App.SetFilter(filters)
            Dim f As New SampleForm With {.FormType = "IXVTSTF"}
            SBOTools.UI.Forms.Add(f)
            f.SBOForm.Items.Item("1").Click()
            ' With no menu used, only the click and the item press of button 1 reach the form.
            Assert.Equal({"et_CLICK 1", "et_ITEM_PRESSED 1"}, f.Seen)
        End Using
    End Sub

    <Theory>
    <InlineData("Name", "Name", "Un")>
    <InlineData("Ref", "U_Ref", "A")>
    Public Sub AFormKeyedOnNameOrOnAUserFieldSavesAndFindsByThatColumn(pKeyField As String, pColumn As String, pKey As String)
        Using c As New TestCompany(), ui As New TestClient(c)
            UserMetadataTests.AddTableAndField(c)
            c.Exec("INSERT INTO ""@IXVINOR_TST"" VALUES ('00000001', 'Un', 'A'), ('00000002', 'Deux', 'B');")
            Dim f As New SampleForm
            ' The key field picks the column the search uses: Name is its own column, Ref is the
            ' user field U_Ref.
            SBOTools.UI.Forms.Add(f, pAutoManageUserTable:="[@IXVINOR_TST]", pAutoManageUserTableKeyField:=pKeyField)
            Dim Value = Function(uid As String) CType(f.SBOForm.Items.Item(uid).Specific, EditText)

            ui.App.ActivateMenuItem("1282")
            Value("tName").Value = "Trois" : Value("tRef").Value = "C"
            f.SBOForm.Items.Item("1").Click()
            ' Whatever the key field, a new row still gets the next numeric Code.
            Assert.Equal("Trois|C", c.Scalar("SELECT ""Name""||'|'||""U_Ref"" FROM ""@IXVINOR_TST"" WHERE ""Code""='00000003'"))

            ' The saved search selects the key's column first, and the key found is loaded.
            ui.App.ActivateMenuItem("1281")
            Value("t" & pKeyField).Value = pKey
            f.SBOForm.Items.Item("1").Click()
            ' The saved query selects the key column first and Code second, e.g. SELECT U_Ref,
            ' Code when keyed on Ref.
            Assert.StartsWith("SELECT " & pColumn & ", Code", CStr(c.Scalar("SELECT ""QString"" FROM OUQR WHERE ""QName""='Search IXVTST'")))
            ' Finding by Name Un or by Ref A loads the first row, whose Code shows in tCode.
            Assert.Equal("00000001", Value("tCode").Value)
            Assert.Empty(ui.App.StatusBar.Messages)
        End Using
    End Sub
End Class

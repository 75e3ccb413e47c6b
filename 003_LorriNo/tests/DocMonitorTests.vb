Imports LorriNo
Imports SAPbouiCOM

Public Class DocMonitorTests
    <Theory>
    <InlineData(clsDocMonitor.en_TypeAction.Informe, True)>
    <InlineData(clsDocMonitor.en_TypeAction.Bloque, False)>
    Public Sub AQuotationHeldElsewhereWarnsOrBlocksThroughTheRegister(pAction As clsDocMonitor.en_TypeAction, pCanSave As Boolean)
        Using c As New TestCompany(), ui As New TestClient(c)
            ' A quotation form (type 149): series "88", number "8", button "1".
            ui.App.LoadBatchActions("<Application><forms><action type=""add""><form uid=""Q1"" FormType=""149"" visible=""1""><items><action type=""add""><item uid=""1"" type=""4""/><item uid=""8"" type=""16""/>" &
                                    "<item uid=""88"" type=""113""><specific><ValidValues><action type=""add""><ValidValue value=""1"" description=""Primaire""/></action></ValidValues></specific></item></action></items></form></action></forms></Application>")
            Dim q As Form = ui.App.Forms.Item("Q1")
            CType(q.Items.Item("88").Specific, ComboBox).Select("1")
            CType(q.Items.Item("8").Specific, EditText).Value = "42"
            ' Raises the form-data-load event for Q1 before and then after the load, as the client
            ' does when a document is opened in the form.
            Dim Opened = Sub()
                             For Each before In {True, False}
                                 ui.App.RaiseFormDataEvent(New BusinessObjectInfo With {.FormUID = "Q1", .EventType = BoEventTypes.et_FORM_DATA_LOAD, .BeforeAction = before})
                             Next
                         End Sub
            ' Finally clears clsDocMonitor's shared SBOapp and SBOcomp, so later tests do not run
            ' with this test's client and company.
            Try
                ' Logged in as manager, Init installs the register.
                clsDocMonitor.Init(ui.App, pActionOuvertureSAP_DevisDejaOuvertDansAutre:=pAction)
                ' Another application holds quotation 42 when the client opens it.
                clsDocMonitor.WriteOpen("CRM", 1, 42)
                Opened()
                ' Exactly one message box is shown; it names the current user, the application
                ' that holds the document and its login.
                Assert.StartsWith("Ce document est déjà ouvert par '" & Environment.UserName & "' dans CRM avec le login 'manager'", ui.App.MessageBoxTexts.Single())
                ' Informe warns and leaves button 1 enabled, and also registers SAP after CRM;
                ' Bloque disables the button and registers nothing for SAP.
                Assert.Equal(pCanSave, q.Items.Item("1").Enabled)
                Assert.Equal(If(pCanSave, "CRM|SAP", "CRM"), c.Scalar("SELECT group_concat(""U_AppName"", '|') FROM (SELECT * FROM ""@IXVINOR_DOCOUVERTS"" ORDER BY ""Code"")"))
                ' Released there, it is registered for this client when opened, and released when closed.
                clsDocMonitor.WriteClose(1, 42, "CRM")
                Opened()
                ' Once CRM has released it, the load leaves saving enabled and registers only SAP.
                Assert.True(q.Items.Item("1").Enabled)
                Assert.Equal("SAP", c.Scalar("SELECT group_concat(""U_AppName"", '|') FROM ""@IXVINOR_DOCOUVERTS"""))
                q.Close()
                ' Closing the form removes the SAP row, and no status bar message is shown at any
                ' point.
                Assert.Equal(0L, c.Scalar("SELECT COUNT(*) FROM ""@IXVINOR_DOCOUVERTS"""))
                Assert.Empty(ui.App.StatusBar.Messages)
            Finally
                clsDocMonitor.SBOapp = Nothing
                clsDocMonitor.SBOcomp = Nothing
            End Try
        End Using
    End Sub
End Class

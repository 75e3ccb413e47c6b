Imports System.Xml
Imports LorriNo
Imports SAPbouiCOM

Public Class FormLoaderTests
    ' A screen file of the add-on: a fixed form whose button lies beyond its client area.
    Private Const Srf As String = "<Application><forms><action type=""add""><form uid=""FL"" FormType=""FLT"" color=""5"" width=""310"" height=""210"" client_width=""300"" client_height=""200"" left=""0"" top=""0"" BorderStyle=""0"" visible=""1"">" &
        "<items><action type=""add""><item uid=""1"" type=""4"" left=""350"" top=""180"" width=""65"" height=""40""/></action></items></form></action></forms></Application>"

    <Fact>
    Public Sub AFormOpensAgainWhereAndAsItWasLeft()
        Dim app As String = "LorriNoTest" & Guid.NewGuid().ToString("N")
        Using c As New TestCompany(), ui As New TestClient(c)
            Dim srfFile As String = Path.Combine(c.Folder, "form.srf")
            File.WriteAllText(srfFile, Srf)
            Try
                ' First opening: centred on the client, shown, and allowed to grow to its items.
                Dim f As Form = SBOTools.LoadFormWithSettings(app, SBOTools.LoadAndCleanSRF(srfFile))
                Assert.Same(ui.App.Forms.ActiveForm, f)
                Assert.Equal({490, 412, 415, 220}, {f.Left, f.Top, f.MaxWidth, f.MaxHeight})

                ' Moved and resized by the user, saved, closed and opened again.
                f.Left = 10 : f.Top = 20 : f.Resize(500, 400)
                SBOTools.FormSaveSettings(app, "FL")
                f.Close()
                f = SBOTools.LoadFormWithSettings(app, SBOTools.LoadAndCleanSRF(srfFile))
                Assert.Equal({10, 20, 500, 400}, {f.Left, f.Top, f.Width, f.Height})

                ' The same settings written into the screen's XML before the client makes the form.
                Dim xml As XmlDocument = SBOTools.LoadAndCleanSRF(srfFile)
                SBOTools.FormXMLLoadSettings(app, xml)
                Dim fx As XmlElement = xml.SelectSingleNode("/Application/forms/action/form")
                Assert.Equal({"10", "20", "500", "400", "", ""}, {fx.GetAttribute("left"), fx.GetAttribute("top"), fx.GetAttribute("client_width"), fx.GetAttribute("client_height"), fx.GetAttribute("width"), fx.GetAttribute("color")})

                ' A form left maximized opens maximized.
                f.State = BoFormStateEnum.fs_Maximized
                SBOTools.FormSaveSettings(app, "FL")
                f.Close()
                Assert.Equal(BoFormStateEnum.fs_Maximized, SBOTools.LoadFormWithSettings(app, SBOTools.LoadAndCleanSRF(srfFile)).State)
            Finally
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\" & app, False)
            End Try
        End Using
    End Sub
End Class

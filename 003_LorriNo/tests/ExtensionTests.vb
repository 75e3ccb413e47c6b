''' <summary>An extension as LoadExtension starts it: its DLL is this test assembly (LorriNo.Tests).</summary>
Public Class SampleExtension
    Inherits clsExtensionBase

    ''' <summary>
    ''' Writes the app domain name, AppName and company database to the status bar, so the test can
    ''' see in which domain and with what values the extension was started.
    ''' </summary>
    Public Overrides Sub init(pSBOapp As SAPbouiCOM.Application, pSBOcomp As SAPbobsCOM.Company)
        pSBOapp.StatusBar.SetText(AppDomain.CurrentDomain.FriendlyName & ":" & AppName & ":" & pSBOcomp.CompanyDB)
    End Sub
End Class

''' <summary>
''' Loads SampleExtension from a copy of this test assembly and checks the shared and local copies
''' it leaves, first for one version and then for a newer one.
''' </summary>
Public Class ExtensionTests
    <Fact>
    Public Sub LoadExtensionKeepsTheCopiesInStepAndStartsTheExtensionInItsOwnDomain()
        ' The previous value is kept so Finally can restore it.
        Dim config As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        Using c As New TestCompany()
            Try
                ' The application data folder, where the shared and local copies go.
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(c.Folder, "appdata"))
                Dim app As SAPbouiCOM.Application = SAPbouiCOM.Application.Start(c.Company)
                SBOTools.SBOapp = app
                ' dflt is the default directory: it holds the extension DLL (a copy of this test
                ' assembly) and its version file.
                Dim dflt As String = Path.Combine(c.Folder, "dflt"), ver As String = Path.Combine(c.Folder, "dflt", "LorriNo.Tests.ver.xml")
                Directory.CreateDirectory(dflt)
                File.Copy(GetType(SampleExtension).Assembly.Location, Path.Combine(dflt, "LorriNo.Tests.dll"))
                ' The version file lists LorriNo and both DI/UI interop DLLs by full path from the
                ' test's base directory, so they are copied along with the extension.
                File.WriteAllText(ver, "<Extension><Version>1.2</Version><FilesDependencies>" &
                                  String.Concat({"LorriNo.dll", "Interop.SAPbobsCOM.dll", "Interop.SAPbouiCOM.dll"}.Select(Function(f) "<File>" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f) & "</File>")) &
                                  "</FilesDependencies></Extension>")
                Dim ext As clsExtensionBase = SBOTools.LoadExtension("LorriNo.Tests", "SampleExtension", "App", dflt)
                ' The single status message shows init ran in a domain named LorriNo.Tests, with
                ' AppName App and company TESTCO.
                Assert.Equal({"LorriNo.Tests:App:TESTCO"}, app.StatusBar.Messages)
                Assert.Equal(dflt, ext.DefaultDirectory)
                Dim x64 As String = Path.Combine(c.Folder, "appdata", "ZalteRen", "x64")
                ' The shared copy goes under ZalteRen/x64/Shared/LorriNo_Tests, and the version
                ' file there reads 1.2. The local copy under App holds the dependency LorriNo.dll.
                Assert.Equal("1.2", File.ReadAllText(Path.Combine(x64, "Shared", "LorriNo_Tests", "LorriNo.Tests.ver.xml")))
                Assert.True(File.Exists(Path.Combine(x64, "App", "LorriNo_Tests", "LorriNo.dll")))
                ' A newer version brings its new file to the local copy; the shared files it replaces are kept.
                File.WriteAllText(Path.Combine(dflt, "LorriNo.Tests.txt"), "1.3")
                File.WriteAllText(ver, File.ReadAllText(ver).Replace("1.2", "1.3"))
                SBOTools.LoadExtension("LorriNo.Tests", "SampleExtension", "App", dflt)
                ' After the second load, the new file is in the local copy, and the shared DLL it
                ' replaced is kept under Save_1_3.
                Assert.Equal("1.3", File.ReadAllText(Path.Combine(x64, "App", "LorriNo_Tests", "LorriNo.Tests.txt")))
                Assert.True(File.Exists(Path.Combine(x64, "Shared", "LorriNo_Tests", "Save_1_3", "LorriNo.Tests.dll")))
            Finally
                ' Restores the shared SBOapp and XDG_CONFIG_HOME even when an assertion fails, so
                ' later tests do not see this test's client or folder.
                SBOTools.SBOapp = Nothing
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", config)
            End Try
        End Using
    End Sub
End Class

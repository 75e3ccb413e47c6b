Imports System.Reflection
Imports LorriNo

Public Class ConnectTests
    <Fact>
    Public Sub ConnectJoinsTheClientAndItsCompany()
        Using c As New TestCompany(pSql:="INSERT INTO OPLN (ListNum, ListName) VALUES (1, 'Base');")
            Dim app As SAPbouiCOM.Application = SAPbouiCOM.Application.Start(c.Company)
            Try
                ' Default mode: the client's own DI session.
                Assert.True(SBOTools.Connect())
                ' Connect takes the application, its Forms collection and its company as the same
                ' objects.
                Assert.Same(app, SBOTools.SBOapp)
                Assert.Same(app.Forms, SBOTools.SBOforms)
                Assert.Same(c.Company, SBOTools.SBOcomp)

                ' 2005 mode: a DI company of its own, logged in through the client's context.
                Assert.True(SBOTools.Connect(pForceSBO2005CompatibilityMode:=True))
                ' Here SBOcomp is a new Company logged in as manager, and GetSelect queries run on
                ' it.
                Assert.NotSame(c.Company, SBOTools.SBOcomp)
                Assert.Equal("manager", SBOTools.SBOcomp.UserName)
                Assert.Equal("Base", SBOTools.GetSelect("SELECT ""ListName"" FROM OPLN"))
                ' The test closes this second session itself before switching to UI only.
                SBOTools.SBOcomp.Disconnect()

                ' UI-only mode keeps the application but leaves SBOcomp empty.
                Assert.True(SBOTools.ConnectOnlyUI())
                Assert.Same(app, SBOTools.SBOapp)
                Assert.Null(SBOTools.SBOcomp)
            Finally
                ' These fields are Shared, so they are cleared even when an assertion fails.
                SBOTools.SBOapp = Nothing
                SBOTools.SBOforms = Nothing
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ConnectSboAltStoresTheLoginOnceThenOpensASecondConnection()
        Using c As New TestCompany()
            c.Company.UseTrusted = True
            ' The user answers the login dialog that the first call shows.
            Dim asked As Integer = 0
            Using t As New System.Windows.Forms.Timer With {.Interval = 50}
                AddHandler t.Tick, Sub()
                                       For Each f In System.Windows.Forms.Application.OpenForms.OfType(Of AskSqlCon)().ToList()
                                           asked += 1
                                           f.Login = "alt"
                                           f.Pass = "s3cret"
                                           f.DialogResult = System.Windows.Forms.DialogResult.OK
                                       Next
                                   End Sub
                t.Start()
                ' The dialog runs modally here, and the 50 ms timer ticks inside its message loop.
                SBOTools.ConnectSboAlt("TestApp")
            End Using
            Assert.Equal(1, asked)
            Assert.Equal("alt", c.Scalar("SELECT U_UserSAP FROM [@IXVINOR_SBOTALTCNXPRM] WHERE Code='TestApp'"))
            ' The password is stored under Code TestApp, but not as the typed text.
            Assert.NotEqual("s3cret", c.Scalar("SELECT U_PassSAP FROM [@IXVINOR_SBOTALTCNXPRM] WHERE Code='TestApp'"))

            Dim alt As SAPbobsCOM.Company = AltCompany()
            Assert.NotSame(c.Company, alt)
            Assert.True(alt.Connected)
            Assert.Equal("alt", alt.UserName)
            ' The connection receives the plain password, so the stored value is turned back into
            ' it before login.
            Assert.Equal("s3cret", alt.Password)
            Assert.Equal(c.Company.CompanyDB, alt.CompanyDB)
            alt.Disconnect()

            ' Later calls read the stored login without asking.
            SBOTools.ConnectSboAlt("TestApp")
            Assert.Equal("s3cret", AltCompany().Password)
            AltCompany().Disconnect()
        End Using
    End Sub

    ' ConnectSboAlt keeps its connection in a private field that nothing reads.
    Private Shared Function AltCompany() As SAPbobsCOM.Company
        ' Reads the Shared field by reflection, hence Nothing as the target.
        Return CType(GetType(SBOTools).GetField("_SBOcomp_Alt", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), SAPbobsCOM.Company)
    End Function
End Class

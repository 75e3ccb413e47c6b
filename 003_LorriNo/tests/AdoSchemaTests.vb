''' <summary>
''' Exercises the ADO schema helpers against a test company over a trusted connection opened by
''' GetADOcnx, once as SQL Server and once as HANA. One test probes views, tables and columns, then
''' adds a column and reads its type back. The other renames a view and checks that the user queries
''' and a parameter table's text that name it are rewritten, replayed to a script file and exported.
''' Dispose clears the shared ADOcnSBO after each test, so no test starts with the connection
''' another test opened for its own company.
''' </summary>
Public Class AdoSchemaTests
    Implements IDisposable

    <Theory>
    <InlineData(SAPbobsCOM.BoDataServerTypes.dst_MSSQL2016, "nvarchar")>
    <InlineData(SAPbobsCOM.BoDataServerTypes.dst_HANADB, "NVARCHAR")>
    Public Sub SchemaIsProbedAndAColumnAddedOverADO(pServerType As SAPbobsCOM.BoDataServerTypes, pTypeName As String)
        Using c As New TestCompany(pServerType:=pServerType, pSql:="CREATE VIEW V_PRICES AS SELECT * FROM OPLN;")
            c.Company.UseTrusted = True
            SBOTools.GetADOcnx()
            Assert.True(SBOTools.ADO.ViewExists("TESTCO", "V_PRICES"))
            ' OPLN is a table, so the view probe rejects it: each probe checks the object kind as
            ' well as the name.
            Assert.False(SBOTools.ADO.ViewExists("TESTCO", "OPLN"))
            Assert.True(SBOTools.ADO.TableExists("TESTCO", "OPLN"))
            Assert.False(SBOTools.ADO.TableExists("TESTCO", "V_NONE"))
            Assert.False(SBOTools.ADO.ColumnExists("TESTCO", "OPLN", "U_Eco"))
            SBOTools.ADO.AddColumn("TESTCO", "OPLN", "U_Eco", "NVARCHAR(30)")
            Assert.True(SBOTools.ADO.ColumnExists("TESTCO", "OPLN", "U_Eco"))
            Dim rs As ADODB.Recordset = SBOTools.ADO.GetColumnInfos("TESTCO", "OPLN", "U_Eco")
            ' The type name comes back in the server's casing, lowercase on SQL Server and
            ' uppercase on HANA, and the length is compared as text.
            Assert.Equal({pTypeName, "30"}, {rs.Fields("DATA_TYPE").Value, rs.Fields("CHARACTER_MAXIMUM_LENGTH").Value.ToString})
            Assert.Equal(1, SBOTools.ADO.GetRecordCount(rs))
            rs.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RenamingAViewRewritesTheUserQueriesAndTextsThatUseIt()
        Using c As New TestCompany(pSql:="CREATE VIEW V_OLD AS SELECT * FROM OPLN; INSERT INTO OQCN VALUES (1, 'Cat');" &
                                         "INSERT INTO OUQR VALUES (1, 1, 'Q', 'SELECT * FROM V_OLD'), (2, 1, 'Other', 'SELECT * FROM V_OLDER');" &
                                         "CREATE TABLE ""@IXVINOR_DVTC_PARAMS"" (Code NVARCHAR(50), Name NVARCHAR(100), U_ReqSqlInfosItem NTEXT);" &
                                         "INSERT INTO ""@IXVINOR_DVTC_PARAMS"" VALUES ('A', 'A', 'SELECT x FROM V_OLD v');")
            c.Company.UseTrusted = True
            SBOTools.GetADOcnx()
            Dim replay As String = Path.Combine(c.Folder, "replay.sql"), used As String = Path.Combine(c.Folder, "used.sql")
            SBOTools.ADO.RenameSQLObject("V_OLD", "V_NEW", pFichierCopieScriptDestinationAutres:=replay)
            Assert.True(SBOTools.ADO.ViewExists("TESTCO", "V_NEW"))
            ' Only whole names are replaced: V_OLDER contains V_OLD, yet its query is left as it
            ' was.
            Assert.Equal({"SELECT * FROM V_NEW", "SELECT * FROM V_OLDER"}, {c.Scalar("SELECT QString FROM OUQR WHERE QName = 'Q'"), c.Scalar("SELECT QString FROM OUQR WHERE QName = 'Other'")})
            Assert.Equal("SELECT x FROM V_NEW v", c.Scalar("SELECT U_ReqSqlInfosItem FROM ""@IXVINOR_DVTC_PARAMS"""))
            ' Changes made outside the view itself are also written to the file given as
            ' pFichierCopieScriptDestinationAutres, as UPDATE statements carrying the new text.
            Assert.Contains("UPDATE ""@IXVINOR_DVTC_PARAMS"" SET ""U_ReqSqlInfosItem""= 'SELECT x FROM V_NEW v'", File.ReadAllText(replay))
            SBOTools.ADO.ExportParamsUsedBySQLObjects({"V_NEW"}, used)
            Dim listed As String = File.ReadAllText(used)
            Assert.Contains("Catégorie : Cat / Requête : Q" & vbCrLf & "SELECT * FROM V_NEW", listed)
            Assert.Contains("SELECT x FROM V_NEW v", listed)
            ' The export lists only the texts that reference the named objects, so the query Other
            ' over V_OLDER is absent.
            Assert.DoesNotContain("Other", listed)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SBOTools.ADO.ADOcnSBO = Nothing
    End Sub
End Class

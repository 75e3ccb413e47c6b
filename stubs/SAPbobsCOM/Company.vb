' Stand-in for the SAP Business One DI API over a SQLite company file: the company (connection,
' errors, transactions, business objects) and the recordset. A company is the file
' <Server>/<CompanyDB>.sqlite; Server is a folder of this machine.
Imports System.Xml
Imports Mono.Data.Sqlite

Public Class Company
    Inherits MarshalByRefObject ' other application domains (extensions) reach it by reference, as they reach the COM object
    Public Property Server As String = ""
    Public Property CompanyDB As String = ""
    Public Property UserName As String = ""
    Public Property Password As String = ""
    Public Property DbServerType As BoDataServerTypes = BoDataServerTypes.dst_MSSQL
    Public Property LicenseServer As String = ""
    Public Property language As BoSuppLangs = BoSuppLangs.ln_English
    Public Property UseTrusted As Boolean
    Public Property DbUserName As String = ""
    Public Property DbPassword As String = ""
    Public Property XmlExportType As BoXmlExportTypes = BoXmlExportTypes.xet_AllNodes
    Public Property XMLAsString As Boolean

    ' The release this stand-in answers for (10.0).
    Public ReadOnly Property Version As Integer = 1000000

    Friend Cn As SqliteConnection
    Friend Tx As SqliteTransaction
    Private ErrCode As Integer
    Private ErrText As String = ""
    Friend NewKey As String = ""
    Private ReadOnly ColCache As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property Connected As Boolean
        Get
            Return Cn IsNot Nothing
        End Get
    End Property

    Public Function Connect() As Integer
        Try
            If Cn IsNot Nothing Then Disconnect()
            ' Only Server and CompanyDB are used to open the company file. UserName, Password,
            ' DbUserName, DbPassword and LicenseServer are not checked here, unlike the DI API,
            ' whose Connect logs on with them and asks the licence server for a licence.
            Cn = SqliteCompany.OpenCompany(Server, CompanyDB)
            SetError(0, "")
            Return 0
        Catch ex As Exception
            Return SetError(-4008, "Connexion à la société '" & CompanyDB & "' impossible : " & ex.Message)
        End Try
    End Function

    Public Sub Disconnect()
        If Tx IsNot Nothing Then EndTransaction(BoWfTransOpt.wf_RollBack)
        If Cn IsNot Nothing Then Cn.Dispose()
        Cn = Nothing
        ColCache.Clear()
    End Sub

    ' The UI client hands the DI company a context "Server=<folder>;CompanyDB=<db>;DbServerType=<n>;UserName=<user>".
    Public Function GetContextCookie() As String
        ' Each call gives a new random text that nothing here reads. SetSboLoginContext below
        ' takes its settings straight from plain key=value pairs, so the cookie plays no part in
        ' the context, as it does with the DI and UI APIs.
        Return Guid.NewGuid().ToString("N")
    End Function

    Public Function SetSboLoginContext(ByVal strContext As String) As Integer
        Try
            Dim b As New System.Data.Common.DbConnectionStringBuilder() With {.ConnectionString = strContext}
            Server = CStr(b("Server"))
            CompanyDB = CStr(b("CompanyDB"))
            If b.ContainsKey("DbServerType") Then DbServerType = CType([Enum].Parse(GetType(BoDataServerTypes), CStr(b("DbServerType"))), BoDataServerTypes)
            If b.ContainsKey("UserName") Then UserName = CStr(b("UserName"))
            Return 0
        Catch ex As Exception
            Return SetError(-1, "Contexte de connexion invalide : " & ex.Message)
        End Try
    End Function

    Friend Function SetError(pCode As Integer, pText As String) As Integer
        ErrCode = pCode
        ErrText = pText
        Return pCode
    End Function

    Public Sub GetLastError(ByRef errCode As Integer, ByRef errMsg As String)
        errCode = Me.ErrCode
        errMsg = ErrText
    End Sub

    Public Function GetLastErrorCode() As Integer
        Return ErrCode
    End Function

    Public Function GetLastErrorDescription() As String
        Return ErrText
    End Function

    Public ReadOnly Property InTransaction As Boolean
        Get
            Return Tx IsNot Nothing
        End Get
    End Property

    Public Sub StartTransaction()
        If Tx IsNot Nothing Then Throw New InvalidOperationException("Une transaction est déjà en cours.")
        Tx = Open().BeginTransaction()
    End Sub

    Public Sub EndTransaction(ByVal endType As BoWfTransOpt)
        If Tx Is Nothing Then Throw New InvalidOperationException("Aucune transaction en cours.")
        If endType = BoWfTransOpt.wf_Commit Then Tx.Commit() Else Tx.Rollback()
        Tx.Dispose()
        Tx = Nothing
        ColCache.Clear()
    End Sub

    Public Function GetNewObjectKey() As String
        Return NewKey
    End Function

    Friend Function Open() As SqliteConnection
        If Cn Is Nothing Then Throw New InvalidOperationException("La société n'est pas connectée.")
        Return Cn
    End Function

    ' Runs the project's SQL (adapted in SqliteCompany) or the stand-in's own SQL with values @p0, @p1...
    Friend Function Run(pSql As String, ParamArray pValues As Object()) As SqlResult
        Return SqliteCompany.Run(Open(), pSql, Tx, pValues)
    End Function

    ' Runs pWork inside the open transaction, or in one of its own; failures become the last error.
    Friend Function Write(pWork As Action) As Integer
        Dim own As Boolean = Tx Is Nothing
        Try
            If own Then StartTransaction()
            pWork()
            If own Then EndTransaction(BoWfTransOpt.wf_Commit)
            Return SetError(0, "")
        Catch ex As Exception
            If own AndAlso Tx IsNot Nothing Then EndTransaction(BoWfTransOpt.wf_RollBack)
            Dim code As Integer = If(TypeOf ex Is DIException, CType(ex, DIException).Code, -1)
            Return SetError(code, ex.Message)
        End Try
    End Function

    Friend Function Columns(pTable As String) As HashSet(Of String)
        Dim res As HashSet(Of String) = Nothing
        If ColCache.TryGetValue(pTable, res) Then Return res
        res = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each r As Object() In Run("PRAGMA table_info(""" & pTable.Replace("""", """""") & """)").Rows
            res.Add(CStr(r(1)))
        Next
        If res.Count > 0 Then ColCache(pTable) = res
        Return res
    End Function

    Friend Sub ForgetColumns()
        ColCache.Clear()
    End Sub

    Public Function GetBusinessObject(ByVal [Object] As BoObjectTypes) As Object
        Open()
        Select Case [Object]
            Case BoObjectTypes.BoRecordset : Return New Recordset(Me)
            Case BoObjectTypes.BoBridge : Return New SBObob(Me)
            Case BoObjectTypes.oItems : Return New Items().Attach(Me)
            Case BoObjectTypes.oBusinessPartners : Return New BusinessPartners().Attach(Me)
            Case BoObjectTypes.oProductTrees : Return New ProductTrees().Attach(Me)
            Case BoObjectTypes.oServiceContracts : Return New ServiceContracts().Attach(Me)
            Case BoObjectTypes.oCustomerEquipmentCards : Return New CustomerEquipmentCards().Attach(Me)
            Case BoObjectTypes.oUserPermissionTree : Return New UserPermissionTree().Attach(Me)
            Case BoObjectTypes.oUserQueries : Return New UserQueries().Attach(Me)
            Case BoObjectTypes.oQueryCategories : Return New QueryCategories().Attach(Me)
            Case BoObjectTypes.oFormattedSearches : Return New FormattedSearches().Attach(Me)
            Case BoObjectTypes.oUserTables : Return New UserTablesMD().Attach(Me)
            Case BoObjectTypes.oUserFields : Return New UserFieldsMD().Attach(Me)
            Case BoObjectTypes.oUserKeys : Return New UserKeysMD().Attach(Me)
            Case BoObjectTypes.oUserObjectsMD : Return New UserObjectsMD().Attach(Me)
        End Select
        If Documents.Prefix.ContainsKey([Object]) Then Return New Documents([Object]).Attach(Me)
        ' Any object type that is neither listed above nor a document type in Documents.Prefix
        ' throws here, whereas the DI API gives business objects for many more types.
        Throw New NotSupportedException("Type d'objet non géré : " & [Object].ToString())
    End Function

    ' FileName is the XML itself when XMLAsString is set.
    Public Function GetBusinessObjectFromXML(ByVal FileName As String, ByVal ObjectIndex As Integer) As Object
        Dim doc As New XmlDocument()
        If XMLAsString Then doc.LoadXml(FileName) Else doc.Load(FileName)
        Dim bo As XmlNode = doc.SelectNodes("/BOM/BO")(ObjectIndex)
        Dim t As String = bo.SelectSingleNode("AdmInfo/Object").InnerText
        Dim o As DIObject = CType(GetBusinessObject(CType(If(IsNumeric(t), CInt(t), [Enum].Parse(GetType(BoObjectTypes), t)), BoObjectTypes)), DIObject)
        o.FromXml(bo)
        Return o
    End Function

    Public Function GetCompanyService() As CompanyService
        Return New CompanyService(Me)
    End Function

    Public ReadOnly Property UserTables As UserTables
        Get
            Return New UserTables(Me)
        End Get
    End Property
End Class

Public Class CompanyClass
    Inherits Company
End Class

Friend Class DIException
    Inherits Exception
    Public ReadOnly Code As Integer
    Public Sub New(pCode As Integer, pText As String)
        MyBase.New(pText)
        Code = pCode
    End Sub
End Class

Public Class Recordset
    Private ReadOnly Comp As Company
    Friend Res As New SqlResult
    Private Pos As Integer
    Private mFields As Fields

    Friend Sub New(pComp As Company)
        Comp = pComp
    End Sub

    Public Sub DoQuery(ByVal QueryStr As String)
        Res = Comp.Run(QueryStr)
        Pos = 0
        mFields = Nothing
    End Sub

    Public ReadOnly Property Fields As Fields
        Get
            If mFields Is Nothing Then
                Dim l As New List(Of Field)
                For i As Integer = 0 To Res.Names.Count - 1
                    Dim idx As Integer = i
                    Dim t As BoFieldTypes = FieldType(Res.DeclTypes(i))
                    l.Add(New Field(Res.Names(i), t, Function() If(Pos < Res.Rows.Count, Res.Rows(Pos)(idx), Nothing), Nothing))
                Next
                mFields = New Fields(l)
            End If
            Return mFields
        End Get
    End Property

    Friend Shared Function FieldType(pDecl As String) As BoFieldTypes
        Dim t As String = If(pDecl, "").ToUpperInvariant()
        If t.Contains("INT") Then Return BoFieldTypes.db_Numeric
        If t.Contains("DATE") OrElse t.Contains("TIME") Then Return BoFieldTypes.db_Date
        If t.Contains("REAL") OrElse t.Contains("NUM") OrElse t.Contains("DEC") OrElse t.Contains("DOUB") OrElse t.Contains("FLOAT") Then Return BoFieldTypes.db_Float
        If t.Contains("TEXT") AndAlso Not t.Contains("CHAR") Then Return BoFieldTypes.db_Memo
        Return BoFieldTypes.db_Alpha
    End Function

    Public ReadOnly Property EoF As Boolean
        Get
            Return Pos >= Res.Rows.Count
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            Return Res.Rows.Count
        End Get
    End Property

    Public Sub MoveFirst()
        Pos = 0
    End Sub

    Public Sub MoveNext()
        If Pos < Res.Rows.Count Then Pos += 1
    End Sub

    ' <BOM><BO><AdmInfo><Object>oRecordset</Object></AdmInfo><Recordset><row>columns...</row></Recordset></BO></BOM>
    ' A recordset without rows gives one row of empty columns, as a DI object at its end does.
    Public Function GetAsXML() As String
        Dim doc As New XmlDocument()
        Dim bo As XmlElement = DIObject.NewBO(doc, "oRecordset")
        Dim sect As XmlElement = doc.CreateElement("Recordset")
        bo.AppendChild(sect)
        For Each r As Object() In If(Res.Rows.Count = 0, {New Object(Res.Names.Count - 1) {}}.ToList, Res.Rows)
            Dim row As XmlElement = doc.CreateElement("row")
            For i As Integer = 0 To Res.Names.Count - 1
                Dim col As XmlElement = doc.CreateElement(XmlConvert.EncodeName(Res.Names(i)))
                col.InnerText = DIObject.ToXmlText(r(i))
                col.IsEmpty = False
                row.AppendChild(col)
            Next
            sect.AppendChild(row)
        Next
        Return doc.OuterXml
    End Function
End Class

Public Interface IFields
    ReadOnly Property Count As Integer
    Function Item(ByVal Index As Object) As Field
End Interface

Public Class Fields
    Implements IFields
    Friend ReadOnly List As List(Of Field)

    Friend Sub New(pList As List(Of Field))
        List = pList
    End Sub

    Public ReadOnly Property Count As Integer Implements IFields.Count
        Get
            Return List.Count
        End Get
    End Property

    Public Function Item(ByVal Index As Object) As Field Implements IFields.Item
        If TypeOf Index Is String Then
            For Each f As Field In List
                If String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Throw New ArgumentException("Nom de champ invalide : " & CStr(Index))
        End If
        Return List(CInt(Index))
    End Function

    ' Fields(i) as well as Fields.Item(i).
    Default Public ReadOnly Property ByIndex(ByVal Index As Object) As Field
        Get
            Return Item(Index)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public Class Field
    Private ReadOnly Getter As Func(Of Object)
    Private ReadOnly Setter As Action(Of Object)
    Public ReadOnly Property Name As String
    Public ReadOnly Property Type As BoFieldTypes
    ' For user fields, their default value and linked table (CUFD).
    Public ReadOnly Property DefaultValue As String
    Public ReadOnly Property LinkedTable As String

    Friend Sub New(pName As String, pType As BoFieldTypes, pGetter As Func(Of Object), pSetter As Action(Of Object), Optional pDefault As String = "", Optional pLinked As String = "")
        Name = pName
        Type = pType
        Getter = pGetter
        Setter = pSetter
        DefaultValue = pDefault
        LinkedTable = pLinked
    End Sub

    ' The DI API gives no NULL (an empty value of the field's type instead) and numbers as Double.
    Public Property Value As Object
        Get
            Dim v As Object = Getter()
            If v IsNot Nothing AndAlso Not TypeOf v Is DBNull Then
                If Type = BoFieldTypes.db_Date AndAlso TypeOf v Is String Then Return DIRows.ParseDate(CStr(v))
                If TypeOf v Is Decimal Then Return CDbl(v)
                Return v
            End If
            Select Case Type
                Case BoFieldTypes.db_Numeric : Return 0
                Case BoFieldTypes.db_Float : Return 0.0
                Case BoFieldTypes.db_Date : Return New Date(1899, 12, 30)
                Case Else : Return ""
            End Select
        End Get
        Set(value As Object)
            If Setter Is Nothing Then Throw New InvalidOperationException("Le champ " & Name & " est en lecture seule.")
            Setter(value)
        End Set
    End Property

    Public Function IsNull() As BoYesNoEnum
        Dim v As Object = Getter()
        Return If(v Is Nothing OrElse TypeOf v Is DBNull, BoYesNoEnum.tYES, BoYesNoEnum.tNO)
    End Function
End Class

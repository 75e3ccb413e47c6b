' Stand-in for the SAP Business One DI API over a SQLite company file: what some objects do beyond
' keeping their rows (documents, user metadata that changes the company's tables, user tables) and
' the services (company service, series, batch details, UDO general services, SBObob bridge).
Imports System.Globalization
Imports System.Reflection

Partial Public Class Documents
    Friend ReadOnly ObjectType As BoObjectTypes
    Friend Shared ReadOnly Prefix As New Dictionary(Of BoObjectTypes, String) From {
        {BoObjectTypes.oQuotations, "QUT"}, {BoObjectTypes.oOrders, "RDR"}, {BoObjectTypes.oDeliveryNotes, "DLN"},
        {BoObjectTypes.oInvoices, "INV"}, {BoObjectTypes.oReturns, "RDN"}, {BoObjectTypes.oCreditNotes, "RIN"},
        {BoObjectTypes.oPurchaseQuotations, "PQT"}, {BoObjectTypes.oPurchaseOrders, "POR"}, {BoObjectTypes.oPurchaseDeliveryNotes, "PDN"},
        {BoObjectTypes.oPurchaseInvoices, "PCH"}, {BoObjectTypes.oPurchaseReturns, "RPD"}, {BoObjectTypes.oPurchaseCreditNotes, "RPC"},
        {BoObjectTypes.oInventoryGenEntry, "IGN"}, {BoObjectTypes.oInventoryGenExit, "IGE"}, {BoObjectTypes.oDrafts, "DRF"}}

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return ObjectType
    End Function

    Friend Overrides Sub AddRow()
        Row("DocNum") = CInt(Comp.Run("SELECT IFNULL(MAX(""DocNum""),0)+1 FROM """ & Table & """").Rows(0)(0))
        MyBase.AddRow()
    End Sub

    ' A document read from XML carries no object type; its lines are kept under it.
    Friend Overrides Sub UpdateRow()
        Row("ObjType") = CInt(ObjectType).ToString()
        MyBase.UpdateRow()
    End Sub

    Public Function UpdateFromXML(ByVal FileName As String) As Integer
        Browser.ReadXml(FileName, 0)
        Return Update()
    End Function

    Public Function Cancel() As Integer
        Return Comp.Write(Sub() Comp.Run("UPDATE """ & Table & """ SET ""CANCELED""='Y', ""DocStatus""='C' WHERE ""DocEntry""=@p0", DocEntry))
    End Function
End Class

Partial Public Class UserTablesMD
    Friend Overrides Sub AddRow()
        ' The company keeps user table names in upper case.
        TableName = TableName.ToUpperInvariant()
        Row("TableName") = TableName
        Row("TblNum") = CInt(Comp.Run("SELECT IFNULL(MAX(""TblNum""),0)+1 FROM OUTB").Rows(0)(0))
        MyBase.AddRow()
        Dim cols As String
        Select Case TableType
            Case BoUTBTableType.bott_MasterData
                cols = """Code"" NVARCHAR(50) PRIMARY KEY, ""Name"" NVARCHAR(100), ""DocEntry"" INTEGER, ""Canceled"" CHAR(1), ""Object"" NVARCHAR(20), ""LogInst"" INTEGER, ""UserSign"" INTEGER, ""CreateDate"" DATETIME, ""UpdateDate"" DATETIME"
            Case BoUTBTableType.bott_MasterDataLines
                cols = """Code"" NVARCHAR(50), ""LineId"" INTEGER, ""Object"" NVARCHAR(20), ""LogInst"" INTEGER, PRIMARY KEY (""Code"", ""LineId"")"
            Case BoUTBTableType.bott_Document
                cols = """DocEntry"" INTEGER PRIMARY KEY, ""DocNum"" INTEGER, ""Canceled"" CHAR(1), ""Object"" NVARCHAR(20), ""Status"" CHAR(1), ""UserSign"" INTEGER, ""CreateDate"" DATETIME, ""UpdateDate"" DATETIME"
            Case BoUTBTableType.bott_DocumentLines
                cols = """DocEntry"" INTEGER, ""LineId"" INTEGER, ""VisOrder"" INTEGER, ""Object"" NVARCHAR(20), PRIMARY KEY (""DocEntry"", ""LineId"")"
            Case Else
                cols = """Code"" NVARCHAR(50) PRIMARY KEY, ""Name"" NVARCHAR(100)"
        End Select
        Comp.Run("CREATE TABLE ""@" & TableName & """ (" & cols & ")")
        Comp.ForgetColumns()
    End Sub

    Friend Overrides Sub RemoveRow()
        MyBase.RemoveRow()
        For Each t As String In {"CUFD", "UFD1"}
            Comp.Run("DELETE FROM " & t & " WHERE ""TableID""=@p0", "@" & TableName)
        Next
        For Each t As String In {"OUKD", "UKD1"}
            Comp.Run("DELETE FROM " & t & " WHERE ""TableName""=@p0", TableName)
        Next
        Comp.Run("DROP TABLE ""@" & TableName & """")
        Comp.ForgetColumns()
    End Sub
End Class

Partial Public Class UserFieldsMD
    Private Function SqlType() As String
        Select Case Type
            Case BoFieldTypes.db_Memo : Return "NTEXT"
            Case BoFieldTypes.db_Numeric : Return "INTEGER"
            Case BoFieldTypes.db_Float : Return "NUMERIC(19,6)"
            Case BoFieldTypes.db_Date : Return "DATETIME"
            Case Else : Return "NVARCHAR(" & If(EditSize > 0, EditSize, If(Size > 0, Size, 10)) & ")"
        End Select
    End Function

    Friend Overrides Sub AddRow()
        ' The fields of a user table are kept under "@NAME", however the caller wrote its name.
        Dim udt As String = TableName.TrimStart("@"c).ToUpperInvariant()
        If Comp.Run("SELECT 1 FROM OUTB WHERE ""TableName""=@p0", udt).Rows.Count > 0 Then TableName = "@" & udt : Row("TableID") = TableName
        If Comp.Columns(TableName).Count = 0 Then Throw New DIException(-1, "Table inexistante : " & TableName)
        If Comp.Columns(TableName).Contains("U_" & Name) Then Throw New DIException(-2035, "Le champ U_" & Name & " existe déjà dans " & TableName)
        Row("FieldID") = CInt(Comp.Run("SELECT IFNULL(MAX(""FieldID""),-1)+1 FROM CUFD WHERE ""TableID""=@p0", TableName).Rows(0)(0))
        If Type = BoFieldTypes.db_Alpha AndAlso EditSize = 0 Then Row("EditSize") = If(Size > 0, Size, 10)
        ' An alphanumeric field's size in the database is its edit size.
        If Type = BoFieldTypes.db_Alpha Then Row("SizeID") = Row("EditSize")
        MyBase.AddRow()
        Comp.Run("ALTER TABLE """ & TableName & """ ADD COLUMN ""U_" & Name & """ " & SqlType() & If(DefaultValue = "", "", " DEFAULT '" & DefaultValue.Replace("'", "''") & "'"))
        Comp.ForgetColumns()
    End Sub

    Friend Overrides Sub UpdateRow()
        If Type = BoFieldTypes.db_Alpha Then Row("SizeID") = EditSize
        MyBase.UpdateRow()
    End Sub

    Friend Overrides Sub RemoveRow()
        MyBase.RemoveRow()
        Comp.Run("ALTER TABLE """ & TableName & """ DROP COLUMN ""U_" & Name & """")
        Comp.ForgetColumns()
    End Sub
End Class

Partial Public Class UserKeysMD
    Private Function UdtName() As String
        Return If(TableName.StartsWith("@"), TableName, "@" & TableName)
    End Function

    Friend Overrides Sub AddRow()
        Row("KeyId") = CInt(Comp.Run("SELECT IFNULL(MAX(""KeyId""),-1)+1 FROM OUKD WHERE ""TableName""=@p0", TableName).Rows(0)(0))
        MyBase.AddRow()
        Dim cols As New List(Of String)
        For Each r As Dictionary(Of String, Object) In Elements.Rows
            If Not Elements.IsBlank(r) Then cols.Add("""U_" & CStr(r("ColAlias")) & """")
        Next
        Comp.Run("CREATE " & If(Unique = BoYesNoEnum.tYES, "UNIQUE ", "") & "INDEX """ & UdtName() & "_" & KeyName & """ ON """ & UdtName() & """ (" & String.Join(",", cols) & ")")
    End Sub
End Class

Partial Public Class UserTable
    ' Name of the user table, without "@".
    Public ReadOnly Property TableName As String
        Get
            Return Table.Substring(1)
        End Get
    End Property
End Class

Public Class UserTables
    Private ReadOnly Comp As Company

    Friend Sub New(pComp As Company)
        Comp = pComp
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return CInt(Comp.Run("SELECT COUNT(*) FROM OUTB").Rows(0)(0))
        End Get
    End Property

    ' By name (without "@") or by position.
    Public Function Item(ByVal Index As Object) As UserTable
        Dim name As String = If(TypeOf Index Is String, CStr(Index), CStr(Comp.Run("SELECT ""TableName"" FROM OUTB ORDER BY ""TblNum""").Rows(CInt(Index))(0)))
        If Comp.Columns("@" & name).Count = 0 Then Throw New ArgumentException("Table utilisateur inexistante : " & name)
        Return CType(New UserTable("@" & name).Attach(Comp), UserTable)
    End Function
End Class

Public Class CompanyService
    Private ReadOnly Comp As Company

    Friend Sub New(pComp As Company)
        Comp = pComp
    End Sub

    Public Function GetBusinessService(ByVal serviceCode As ServiceTypes) As Object
        If serviceCode = ServiceTypes.BatchNumberDetailsService Then Return New BatchNumberDetailsService(Comp)
        ' Any service code other than BatchNumberDetailsService gives a SeriesService in this
        ' stub, unlike the DI API, which returns the service for the code asked for.
        Return New SeriesService(Comp)
    End Function

    Public Function GetGeneralService(ByVal pServiceCode As String) As GeneralService
        Return New GeneralService(Comp, pServiceCode)
    End Function
End Class

Public Class SeriesService
    Private ReadOnly Comp As Company

    Friend Sub New(pComp As Company)
        Comp = pComp
    End Sub

    Public Function GetDataInterface(ByVal [Interface] As SeriesServiceDataInterfaces) As Object
        If [Interface] = SeriesServiceDataInterfaces.ssdiDocumentTypeParams Then Return New DocumentTypeParams
        Return New Series
    End Function

    ' The default series of the document type (ONNM).
    Public Function GetDefaultSeries(ByVal pDocumentTypeParams As DocumentTypeParams) As Series
        Dim r As SqlResult = Comp.Run("SELECT ""DfltSeries"" FROM ONNM WHERE ""ObjectCode""=@p0", pDocumentTypeParams.Document)
        If r.Rows.Count = 0 Then Throw New ArgumentException("Type de document sans numérotation : " & pDocumentTypeParams.Document)
        Return New Series With {.Series = Convert.ToInt32(r.Rows(0)(0))}
    End Function
End Class

' The details of the batches (OBTN, by AbsEntry): their user fields are read and written here.
Public Class BatchNumberDetailsService
    Private ReadOnly Comp As Company

    Friend Sub New(pComp As Company)
        Comp = pComp
    End Sub

    Public Function GetDataInterface(ByVal [Interface] As BatchNumberDetailsServiceDataInterfaces) As Object
        Return New BatchNumberDetailParams
    End Function

    Public Function [Get](ByVal BatchNumberDetailParams As BatchNumberDetailParams) As BatchNumberDetail
        Dim d As New BatchNumberDetail()
        d.Attach(Comp)
        If Not d.GetByKey(BatchNumberDetailParams.DocEntry) Then Throw New InvalidOperationException(Comp.GetLastErrorDescription())
        Return d
    End Function

    Public Sub Update(ByVal BatchNumberDetail As BatchNumberDetail)
        If BatchNumberDetail.Update() <> 0 Then Throw New InvalidOperationException(Comp.GetLastErrorDescription())
    End Sub
End Class

Public Class BatchNumberDetailParams
    Public Property DocEntry As Integer
End Class

Public Interface IBatchNumberDetail
    ReadOnly Property DocEntry As Integer
    ReadOnly Property UserFields As Fields
End Interface

Public Class BatchNumberDetail
    Inherits DIObject
    Implements IBatchNumberDetail
    <Col("AbsEntry")> Public ReadOnly Property DocEntry As Integer Implements IBatchNumberDetail.DocEntry

    Friend Sub New()
        MyBase.New("OBTN", "AbsEntry")
    End Sub

    ' A service's data gives its user fields by UserFields.Item(name).
    Public ReadOnly Property UserFields As Fields Implements IBatchNumberDetail.UserFields
        Get
            Return New UserFields(Me).Fields
        End Get
    End Property

    ' The object type of batch details (10000044), which BoObjectTypes does not list.
    Friend Overrides Function TypeCode() As BoObjectTypes
        Return CType(10000044, BoObjectTypes)
    End Function
End Class

Public Class DocumentTypeParams
    Public Property Document As String = ""
End Class

Public Class Series
    Public Property Series As Integer
End Class

' The service of a user-defined object (OUDO): its data goes to the object's table and child tables.
Public Class GeneralService
    Private ReadOnly Comp As Company
    Private ReadOnly Code As String
    Private ReadOnly MainTable As String

    Friend Sub New(pComp As Company, pCode As String)
        Comp = pComp
        Code = pCode
        Dim r As SqlResult = Comp.Run("SELECT ""TableName"" FROM OUDO WHERE ""Code""=@p0", pCode)
        If r.Rows.Count = 0 Then Throw New ArgumentException("Objet utilisateur inexistant : " & pCode)
        MainTable = "@" & CStr(r.Rows(0)(0))
    End Sub

    Public Function GetDataInterface(ByVal [Interface] As GeneralServiceDataInterfaces) As Object
        Return New GeneralData
    End Function

    Public Function Add(ByVal Data As GeneralData) As Object
        If Comp.Write(Sub() Insert(Data)) <> 0 Then Throw New InvalidOperationException(Comp.GetLastErrorDescription())
        ' Add returns Nothing in this stub, unlike the DI API, whose Add returns the key
        ' parameters of the record it created.
        Return Nothing
    End Function

    Private Sub Insert(Data As GeneralData)
        Dim row As Dictionary(Of String, Object) = Data.Values
        If Comp.Columns(MainTable).Contains("DocEntry") Then row("DocEntry") = CInt(Comp.Run("SELECT IFNULL(MAX(""DocEntry""),0)+1 FROM """ & MainTable & """").Rows(0)(0))
        row("Object") = Code
        DIRows.InsertInto(Comp, MainTable, row)
        For Each kv As KeyValuePair(Of String, GeneralDataCollection) In Data.Children
            For i As Integer = 0 To kv.Value.Items.Count - 1
                Dim c As Dictionary(Of String, Object) = kv.Value.Items(i).Values
                For Each k As String In {"Code", "DocEntry"}
                    If row.ContainsKey(k) Then c(k) = row(k)
                Next
                c("LineId") = i + 1
                c("Object") = Code
                DIRows.InsertInto(Comp, "@" & kv.Key, c)
            Next
        Next
    End Sub
End Class

Public Class GeneralData
    Friend ReadOnly Values As Dictionary(Of String, Object) = DIRows.NewRow()
    Friend ReadOnly Children As New Dictionary(Of String, GeneralDataCollection)(StringComparer.OrdinalIgnoreCase)

    Public Sub SetProperty(ByVal Name As String, ByVal Value As Object)
        Values(Name) = DIRows.ToDb(Value)
    End Sub

    Public Function Child(ByVal Name As String) As GeneralDataCollection
        If Not Children.ContainsKey(Name) Then Children(Name) = New GeneralDataCollection
        Return Children(Name)
    End Function
End Class

Public Class GeneralDataCollection
    Friend ReadOnly Items As New List(Of GeneralData)

    Public Function Add() As GeneralData
        Items.Add(New GeneralData)
        Return Items(Items.Count - 1)
    End Function
End Class

' The bridge object (BoBridge): company-wide helpers answered from the company's tables.
Public Class SBObob
    Private ReadOnly Comp As Company

    Friend Sub New(pComp As Company)
        Comp = pComp
    End Sub

    Private Function Result(pSql As String, ParamArray pValues As Object()) As Recordset
        Dim rs As New Recordset(Comp)
        rs.Res = Comp.Run(pSql, pValues)
        Return rs
    End Function

    Public Function GetLocalCurrency() As Recordset
        Return Result("SELECT ""MainCurncy"" FROM OADM")
    End Function

    Public Function GetSystemCurrency() As Recordset
        Return Result("SELECT ""SysCurrncy"" FROM OADM")
    End Function

    ' The rate of a currency at a date (ORTT: local currency for one unit); an error when none is set.
    Public Function GetCurrencyRate(ByVal Currency As String, ByVal RateDate As Date) As Recordset
        Dim rs As Recordset = Result("SELECT ""Rate"" FROM ORTT WHERE ""Currency""=@p0 AND ""RateDate""=@p1", Currency, RateDate.Date)
        If rs.EoF Then Throw New InvalidOperationException("Taux de change de " & Currency & " au " & RateDate.ToShortDateString() & " non défini")
        Return rs
    End Function

    ' Price and currency of the item in the business partner's price list (list 1 without one).
    Public Function GetItemPrice(ByVal CardCode As String, ByVal ItemCode As String, ByVal Amount As Double, ByVal RefDate As Date) As Recordset
        ' Amount and RefDate are ignored here, and only the item's row in the partner's price list
        ' (or list 1) is read, whereas the DI API also applies the special prices and discounts
        ' that depend on quantity and date.
        Return Result("SELECT ""Price"", ""Currency"" FROM ITM1 WHERE ""ItemCode""=@p0 AND ""PriceList""=IFNULL((SELECT ""ListNum"" FROM OCRD WHERE ""CardCode""=@p1),1)", ItemCode, CardCode)
    End Function

    ' The value rounded to the company's decimals for its kind (OADM), as text.
    Public Function Format_MoneyToString(ByVal Money As Double, ByVal Precision As BoMoneyPrecisionTypes) As Recordset
        Dim col As String = {"SumDec", "PriceDec", "RateDec", "QtyDec", "PercentDec", "MeasureDec"}(CInt(Precision))
        Dim dec As Integer = Convert.ToInt32(Comp.Run("SELECT """ & col & """ FROM OADM").Rows(0)(0))
        Return Result("SELECT @p0 AS ""Money""", Money.ToString("F" & dec, CultureInfo.InvariantCulture))
    End Function

    ' The user's permission (BoPermission value) on a permission of the tree: full for a superuser.
    Public Function GetSystemPermission(ByVal UserCode As String, ByVal PermissionID As String) As Recordset
        Dim rs As Recordset = Result("SELECT CASE WHEN U.""SUPERUSER""='Y' THEN 'F' ELSE IFNULL((SELECT ""Permission"" FROM USR3 WHERE ""UserLink""=U.""USERID"" AND ""PermId""=@p1),'N') END AS ""Permission"" FROM OUSR U WHERE U.""USER_CODE""=@p0", UserCode, PermissionID)
        For Each r As Object() In rs.Res.Rows
            r(0) = ConvertValidValueToEnumValue("BoPermission", CStr(r(0)))
        Next
        Return rs
    End Function

    Private Shared Function EnumType(pName As String) As Type
        Dim t As Type = GetType(SBObob).Assembly.GetType("SAPbobsCOM." & pName, False, True)
        If t Is Nothing OrElse Not t.IsEnum Then Throw New ArgumentException("Énumération inconnue : " & pName)
        Return t
    End Function

    Public Function ConvertEnumValueToValidValue(ByVal EnumTypeName As String, ByVal EnumValue As Integer) As String
        Return Convert.ToString(DIRows.ToDb([Enum].ToObject(EnumType(EnumTypeName), EnumValue)), CultureInfo.InvariantCulture)
    End Function

    Public Function ConvertValidValueToEnumValue(ByVal EnumTypeName As String, ByVal ValidValue As String) As Integer
        Dim t As Type = EnumType(EnumTypeName)
        For Each f As FieldInfo In t.GetFields(BindingFlags.Public Or BindingFlags.Static)
            If Equals(Convert.ToString(DIRows.ToDb(f.GetValue(Nothing)), CultureInfo.InvariantCulture), ValidValue) Then Return CInt(f.GetValue(Nothing))
        Next
        Throw New ArgumentException("Valeur '" & ValidValue & "' inconnue pour " & EnumTypeName)
    End Function
End Class

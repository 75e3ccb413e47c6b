' Stand-in for the SAP Business One DI API over a SQLite company file: the enumerations the project
' uses. <Db("x")> gives the value a member has in the company's tables where it is not its number.

<AttributeUsage(AttributeTargets.Field)>
Friend Class DbAttribute
    Inherits Attribute
    Public ReadOnly Code As String
    Public Sub New(pCode As String)
        Code = pCode
    End Sub
End Class

''' <summary>
''' The DI API's enumeration has many more object types than these, and only these exist here.
''' </summary>
Public Enum BoObjectTypes
    oBusinessPartners = 2
    oItems = 4
    oInvoices = 13
    oCreditNotes = 14
    oDeliveryNotes = 15
    oReturns = 16
    oOrders = 17
    oPurchaseInvoices = 18
    oPurchaseCreditNotes = 19
    oPurchaseDeliveryNotes = 20
    oPurchaseReturns = 21
    oPurchaseOrders = 22
    oQuotations = 23
    oInventoryGenEntry = 59
    oInventoryGenExit = 60
    oProductTrees = 66
    oDrafts = 112
    oUserKeys = 151
    oUserFields = 152
    oUserTables = 153
    oUserQueries = 154
    oQueryCategories = 155
    oFormattedSearches = 156
    oUserPermissionTree = 157
    oCustomerEquipmentCards = 176
    oServiceContracts = 190
    oUserObjectsMD = 206
    BoRecordset = 300
    BoBridge = 305
    oPurchaseQuotations = 540000006
End Enum

''' <summary>
''' The DI API also has members for the numbers 2, 3 and 5, which this stub leaves out.
''' </summary>
Public Enum BoDataServerTypes
    dst_MSSQL = 1
    dst_MSSQL2005 = 4
    dst_MSSQL2008 = 6
    dst_MSSQL2012 = 7
    dst_MSSQL2014 = 8
    dst_HANADB = 9
    dst_MSSQL2016 = 10
End Enum

''' <summary>
''' There are only English and French here, while the DI API lists many more languages.
''' </summary>
Public Enum BoSuppLangs
    ln_English = 3
    ln_French = 22
End Enum

Public Enum BoYesNoEnum
    <Db("N")> tNO = 0
    <Db("Y")> tYES = 1
End Enum

Public Enum BoWfTransOpt
    wf_RollBack = 0
    wf_Commit = 1
End Enum

Public Enum BoXmlExportTypes
    xet_AllNodes = 0
    xet_ValidNodesOnly = 1
    xet_NodesAsProperties = 2
    xet_ExportImportMode = 3
End Enum

Public Enum BoFieldTypes
    <Db("A")> db_Alpha = 0
    <Db("M")> db_Memo = 1
    <Db("N")> db_Numeric = 2
    <Db("D")> db_Date = 3
    <Db("B")> db_Float = 4
End Enum

Public Enum BoFldSubTypes
    <Db("")> st_None = 0
    <Db("?")> st_Address = 63
    <Db("#")> st_Phone = 35
    <Db("T")> st_Time = 84
    <Db("R")> st_Rate = 82
    <Db("S")> st_Sum = 83
    <Db("P")> st_Price = 80
    <Db("Q")> st_Quantity = 81
    <Db("%")> st_Percentage = 37
    <Db("M")> st_Measurement = 77
    <Db("B")> st_Link = 66
    <Db("I")> st_Image = 73
End Enum

Public Enum BoUTBTableType
    bott_Document = 1
    bott_DocumentLines = 2
    bott_MasterData = 3
    bott_MasterDataLines = 4
    bott_NoObject = 0
    bott_NoObjectAutoIncrement = 5
End Enum

Public Enum BoItemTreeTypes
    <Db("N")> iNotATree = 0
    <Db("A")> iAssemblyTree = 1
    <Db("S")> iSalesTree = 2
    <Db("P")> iProductionTree = 3
    <Db("T")> iTemplateTree = 4
    <Db("I")> iIngredient = 5
End Enum

Public Enum BoDocLineType
    <Db("R")> dlt_Regular = 0
    <Db("A")> dlt_Alternative = 1
End Enum

Public Enum BoDocSpecialLineType
    <Db("T")> dslt_Text = 0
    <Db("S")> dslt_Subtotal = 1
End Enum

Public Enum BoCardTypes
    <Db("C")> cCustomer = 0
    <Db("S")> cSupplier = 1
    <Db("L")> cLid = 2
End Enum

Public Enum BoAddressType
    <Db("S")> bo_ShipTo = 0
    <Db("B")> bo_BillTo = 1
End Enum

Public Enum BoContractTypes
    <Db("C")> ct_Customer = 0
    <Db("G")> ct_ItemGroup = 1
    <Db("S")> ct_SerialNumber = 2
End Enum

Public Enum BoSvcContractStatus
    <Db("A")> cs_Approved = 0
    <Db("F")> cs_Frozen = 1
    <Db("T")> cs_Terminated = 2
    <Db("D")> cs_Draft = 3
End Enum

Public Enum BoServiceTypes
    <Db("R")> srvcRegular = 0
    <Db("W")> srvcWarranty = 1
End Enum

Public Enum BoRemindUnits
    <Db("D")> reu_Days = 0
    <Db("W")> reu_Weeks = 1
    <Db("M")> reu_Month = 2
End Enum

Public Enum BoResolutionUnits
    <Db("H")> reu_Hours = 0
    <Db("D")> reu_Days = 1
End Enum

Public Enum BoPermission
    <Db("F")> boper_Full = 0
    <Db("R")> boper_ReadOnly = 1
    <Db("N")> boper_None = 2
End Enum

Public Enum BoUPTOptions
    bou_FullReadNone = 0
    bou_FullNone = 1
    bou_ReadNone = 2
End Enum

Public Enum BoMoneyPrecisionTypes
    mpt_Sum = 0
    mpt_Price = 1
    mpt_Rate = 2
    mpt_Quantity = 3
    mpt_Percent = 4
    mpt_Measure = 5
End Enum

Public Enum BoFormattedSearchActionEnum
    <Db("N")> bofsaNone = 0
    <Db("Q")> bofsaQuery = 1
    <Db("V")> bofsaValidValues = 2
End Enum

' No member is 0: the blank line of a partner without discount groups has no base type.
Public Enum DiscountGroupBaseObjectEnum
    <Db("4")> dgboItemGroups = 4
    <Db("8")> dgboItemProperties = 8
    <Db("43")> dgboManufacturer = 43
End Enum

Public Enum ServiceTypes
    SeriesService = 1
    BatchNumberDetailsService = 2
End Enum

Public Enum BatchNumberDetailsServiceDataInterfaces
    bndsBatchNumberDetailParams = 0
End Enum

Public Enum SeriesServiceDataInterfaces
    ssdiSeries = 0
    ssdiDocumentTypeParams = 1
End Enum

Public Enum GeneralServiceDataInterfaces
    gsGeneralData = 0
End Enum

''' <summary>
''' There is only the no-subtype member here, while the DI API's enumeration has further document
''' subtypes.
''' </summary>
Public Enum BoDocumentSubType
    <Db("--")> bod_None = 0
End Enum

''' <summary>
''' There is only dwh_No here, while the DI API's enumeration has further warehouse update types.
''' </summary>
Public Enum BoDocWhsUpdateTypes
    dwh_No = 0
End Enum

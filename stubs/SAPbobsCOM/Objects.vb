' Stand-in for the SAP Business One DI API over a SQLite company file: the business objects and their
' line collections, each an interface I<Name> and a class <Name> over its table (see DIObject.vb).

Public Interface IItems
    ''' <summary>
    ''' There are only three properties here. The DI API's Items also has ItemName, ItemsGroupCode
    ''' and many more, which code compiled against this stub cannot reach.
    ''' </summary>
    Property ItemCode As String
    ReadOnly Property PriceList As Items_Prices
    ReadOnly Property UserFields As UserFields
End Interface

Public Class Items
    Inherits DIObject
    Implements IItems
    Public Property ItemCode As String Implements IItems.ItemCode
    Public ReadOnly Property PriceList As New Items_Prices Implements IItems.PriceList
    Public ReadOnly Property UserFields As UserFields Implements IItems.UserFields

    Friend Sub New()
        MyBase.New("OITM", "ItemCode")
        _UserFields = New UserFields(Me)
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oItems
    End Function
End Class

Public Interface IItems_Prices
    Property PriceList As Integer
    Property Price As Double
    Property Currency As String
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class Items_Prices
    Inherits DILines
    Implements IItems_Prices
    Public Property PriceList As Integer Implements IItems_Prices.PriceList
    Public Property Price As Double Implements IItems_Prices.Price
    Public Property Currency As String Implements IItems_Prices.Currency

    Friend Sub New()
        MyBase.New("ITM1", "PriceList", "ItemCode", "ItemCode")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IItems_Prices.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IItems_Prices.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IItems_Prices.Add
        Add()
    End Sub
End Class

''' <summary>
''' The DI API's BusinessPartners has many more properties than these, Phone1 and EmailAddress among
''' them.
''' </summary>
Public Interface IBusinessPartners
    Property CardCode As String
    Property CardName As String
    Property CardType As BoCardTypes
    Property ContactPerson As String
    Property ShipToDefault As String
    Property BilltoDefault As String
    Property PeymentMethodCode As String
    Property PaymentBlock As BoYesNoEnum
    Property PaymentBlockDescription As Integer
    Property DefaultBankCode As String
    Property DefaultAccount As String
    Property DefaultBranch As String
    Property BankCountry As String
    Property Series As Integer
    ReadOnly Property ContactEmployees As ContactEmployees
    ReadOnly Property Addresses As BPAddresses
    ReadOnly Property BPBankAccounts As BPBankAccounts
    ReadOnly Property DiscountGroups As BPDiscountGroups
    ReadOnly Property UserFields As UserFields
End Interface

Public Class BusinessPartners
    Inherits DIObject
    Implements IBusinessPartners
    Public Property CardCode As String Implements IBusinessPartners.CardCode
    Public Property CardName As String Implements IBusinessPartners.CardName
    Public Property CardType As BoCardTypes Implements IBusinessPartners.CardType
    <Col("CntctPrsn")> Public Property ContactPerson As String Implements IBusinessPartners.ContactPerson
    <Col("ShipToDef")> Public Property ShipToDefault As String Implements IBusinessPartners.ShipToDefault
    <Col("BillToDef")> Public Property BilltoDefault As String Implements IBusinessPartners.BilltoDefault
    <Col("PymCode")> Public Property PeymentMethodCode As String Implements IBusinessPartners.PeymentMethodCode
    <Col("PaymBlock")> Public Property PaymentBlock As BoYesNoEnum Implements IBusinessPartners.PaymentBlock
    <Col("PaymBlkDsc")> Public Property PaymentBlockDescription As Integer Implements IBusinessPartners.PaymentBlockDescription
    <Col("BankCode")> Public Property DefaultBankCode As String Implements IBusinessPartners.DefaultBankCode
    <Col("DflAccount")> Public Property DefaultAccount As String Implements IBusinessPartners.DefaultAccount
    <Col("DflBranch")> Public Property DefaultBranch As String Implements IBusinessPartners.DefaultBranch
    <Col("BankCountr")> Public Property BankCountry As String Implements IBusinessPartners.BankCountry
    Public Property Series As Integer Implements IBusinessPartners.Series
    Public ReadOnly Property ContactEmployees As New ContactEmployees Implements IBusinessPartners.ContactEmployees
    Public ReadOnly Property Addresses As New BPAddresses Implements IBusinessPartners.Addresses
    Public ReadOnly Property BPBankAccounts As New BPBankAccounts Implements IBusinessPartners.BPBankAccounts
    Public ReadOnly Property DiscountGroups As New BPDiscountGroups Implements IBusinessPartners.DiscountGroups
    Public ReadOnly Property UserFields As UserFields Implements IBusinessPartners.UserFields

    Friend Sub New()
        MyBase.New("OCRD", "CardCode")
        _UserFields = New UserFields(Me)
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oBusinessPartners
    End Function
End Class

Public Interface IContactEmployees
    Property Name As String
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class ContactEmployees
    Inherits DILines
    Implements IContactEmployees
    Public Property Name As String Implements IContactEmployees.Name

    Friend Sub New()
        MyBase.New("OCPR", "CntctCode", "CardCode", "CardCode")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IContactEmployees.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IContactEmployees.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IContactEmployees.Add
        Add()
    End Sub
End Class

Public Interface IBPAddresses
    Property AddressName As String
    Property AddressType As BoAddressType
    Property Street As String
    Property StreetNo As String
    Property Block As String
    Property BuildingFloorRoom As String
    Property City As String
    Property ZipCode As String
    Property County As String
    Property State As String
    Property Country As String
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class BPAddresses
    Inherits DILines
    Implements IBPAddresses
    <Col("Address")> Public Property AddressName As String Implements IBPAddresses.AddressName
    <Col("AdresType")> Public Property AddressType As BoAddressType Implements IBPAddresses.AddressType
    Public Property Street As String Implements IBPAddresses.Street
    Public Property StreetNo As String Implements IBPAddresses.StreetNo
    Public Property Block As String Implements IBPAddresses.Block
    <Col("Building")> Public Property BuildingFloorRoom As String Implements IBPAddresses.BuildingFloorRoom
    Public Property City As String Implements IBPAddresses.City
    Public Property ZipCode As String Implements IBPAddresses.ZipCode
    Public Property County As String Implements IBPAddresses.County
    Public Property State As String Implements IBPAddresses.State
    Public Property Country As String Implements IBPAddresses.Country

    Friend Sub New()
        MyBase.New("CRD1", "LineNum", "CardCode", "CardCode")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IBPAddresses.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IBPAddresses.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IBPAddresses.Add
        Add()
    End Sub
End Class

Public Interface IBPBankAccounts
    Property BPCode As String
    Property BankCode As String
    Property AccountNo As String
    Property Branch As String
    Property Country As String
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class BPBankAccounts
    Inherits DILines
    Implements IBPBankAccounts
    <Col("CardCode")> Public Property BPCode As String Implements IBPBankAccounts.BPCode
    Public Property BankCode As String Implements IBPBankAccounts.BankCode
    <Col("Account")> Public Property AccountNo As String Implements IBPBankAccounts.AccountNo
    Public Property Branch As String Implements IBPBankAccounts.Branch
    Public Property Country As String Implements IBPBankAccounts.Country

    Friend Sub New()
        MyBase.New("OCRB", "AbsEntry", "CardCode", "CardCode")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IBPBankAccounts.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IBPBankAccounts.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IBPBankAccounts.Add
        Add()
    End Sub
End Class

Public Interface IBPDiscountGroups
    Property BaseObjectType As DiscountGroupBaseObjectEnum
    Property ObjectEntry As String
    Property DiscountPercentage As Double
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class BPDiscountGroups
    Inherits DILines
    Implements IBPDiscountGroups
    <Col("ObjType")> Public Property BaseObjectType As DiscountGroupBaseObjectEnum Implements IBPDiscountGroups.BaseObjectType
    <Col("ObjKey")> Public Property ObjectEntry As String Implements IBPDiscountGroups.ObjectEntry
    <Col("Discount")> Public Property DiscountPercentage As Double Implements IBPDiscountGroups.DiscountPercentage

    Friend Sub New()
        MyBase.New("OSPG", "ObjKey", "CardCode", "CardCode")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IBPDiscountGroups.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IBPDiscountGroups.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IBPDiscountGroups.Add
        Add()
    End Sub
End Class

''' <summary>
''' The DI API's ProductTrees also has properties this stub lacks, Warehouse among them.
''' </summary>
Public Interface IProductTrees
    Property TreeCode As String
    Property TreeType As BoItemTreeTypes
    Property Quantity As Double
    Property PriceList As Integer
    ReadOnly Property Items As ProductTrees_Lines
End Interface

Public Class ProductTrees
    Inherits DIObject
    Implements IProductTrees
    <Col("Code")> Public Property TreeCode As String Implements IProductTrees.TreeCode
    Public Property TreeType As BoItemTreeTypes Implements IProductTrees.TreeType
    <Col("Qauntity")> Public Property Quantity As Double Implements IProductTrees.Quantity
    <Col("PriceList")> Public Property PriceList As Integer Implements IProductTrees.PriceList
    Public ReadOnly Property Items As New ProductTrees_Lines Implements IProductTrees.Items

    Friend Sub New()
        MyBase.New("OITT", "Code")
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oProductTrees
    End Function
End Class

Public Interface IProductTrees_Lines
    Property ItemCode As String
    Property Quantity As Double
    Property Price As Double
    Property Currency As String
    Property PriceList As Integer
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class ProductTrees_Lines
    Inherits DILines
    Implements IProductTrees_Lines
    <Col("Code")> Public Property ItemCode As String Implements IProductTrees_Lines.ItemCode
    Public Property Quantity As Double Implements IProductTrees_Lines.Quantity
    Public Property Price As Double Implements IProductTrees_Lines.Price
    Public Property Currency As String Implements IProductTrees_Lines.Currency
    Public Property PriceList As Integer Implements IProductTrees_Lines.PriceList

    Friend Sub New()
        MyBase.New("ITT1", "ChildNum", "Father", "Code")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IProductTrees_Lines.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IProductTrees_Lines.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IProductTrees_Lines.Add
        Add()
    End Sub
End Class

Public Interface IServiceContracts
    ReadOnly Property ContractID As Integer
    Property CustomerCode As String
    Property Description As String
    Property ContractType As BoContractTypes
    Property ServiceType As BoServiceTypes
    Property Status As BoSvcContractStatus
    Property StartDate As Date
    Property EndDate As Date
    Property TerminationDate As Date
    Property Renewal As BoYesNoEnum
    Property RemindUnit As BoRemindUnits
    Property ReminderTime As Integer
    Property ResponseTime As Double
    Property ResponseUnit As BoResolutionUnits
    Property ResolutionTime As Double
    Property ResolutionUnit As BoResolutionUnits
    Property IncludeParts As BoYesNoEnum
    Property IncludeLabor As BoYesNoEnum
    Property IncludeTravel As BoYesNoEnum
    Property IncludeHolidays As BoYesNoEnum
    Property MondayEnabled As BoYesNoEnum
    Property MondayStart As Date
    Property MondayEnd As Date
    Property TuesdayEnabled As BoYesNoEnum
    Property TuesdayStart As Date
    Property TuesdayEnd As Date
    Property WednesdayEnabled As BoYesNoEnum
    Property WednesdayStart As Date
    Property WednesdayEnd As Date
    Property ThursdayEnabled As BoYesNoEnum
    Property ThursdayStart As Date
    Property ThursdayEnd As Date
    Property FridayEnabled As BoYesNoEnum
    Property FridayStart As Date
    Property FridayEnd As Date
    Property SaturdayEnabled As BoYesNoEnum
    Property SaturdayStart As Date
    Property SaturdayEnd As Date
    Property SundayEnabled As BoYesNoEnum
    Property SundayStart As Date
    Property SundayEnd As Date
    ReadOnly Property Lines As ServiceContract_Lines
    ReadOnly Property UserFields As UserFields
End Interface

Public Class ServiceContracts
    Inherits DIObject
    Implements IServiceContracts
    Public ReadOnly Property ContractID As Integer Implements IServiceContracts.ContractID
    <Col("CstmrCode")> Public Property CustomerCode As String Implements IServiceContracts.CustomerCode
    <Col("Descriptio")> Public Property Description As String Implements IServiceContracts.Description
    <Col("CntrcType")> Public Property ContractType As BoContractTypes Implements IServiceContracts.ContractType
    <Col("SrvcType")> Public Property ServiceType As BoServiceTypes Implements IServiceContracts.ServiceType
    Public Property Status As BoSvcContractStatus Implements IServiceContracts.Status
    <Col("StartDate")> Public Property StartDate As Date Implements IServiceContracts.StartDate
    <Col("EndDate")> Public Property EndDate As Date Implements IServiceContracts.EndDate
    <Col("TermDate")> Public Property TerminationDate As Date Implements IServiceContracts.TerminationDate
    Public Property Renewal As BoYesNoEnum Implements IServiceContracts.Renewal
    Public Property RemindUnit As BoRemindUnits Implements IServiceContracts.RemindUnit
    Public Property ReminderTime As Integer Implements IServiceContracts.ReminderTime
    Public Property ResponseTime As Double Implements IServiceContracts.ResponseTime
    Public Property ResponseUnit As BoResolutionUnits Implements IServiceContracts.ResponseUnit
    Public Property ResolutionTime As Double Implements IServiceContracts.ResolutionTime
    Public Property ResolutionUnit As BoResolutionUnits Implements IServiceContracts.ResolutionUnit
    Public Property IncludeParts As BoYesNoEnum Implements IServiceContracts.IncludeParts
    Public Property IncludeLabor As BoYesNoEnum Implements IServiceContracts.IncludeLabor
    Public Property IncludeTravel As BoYesNoEnum Implements IServiceContracts.IncludeTravel
    Public Property IncludeHolidays As BoYesNoEnum Implements IServiceContracts.IncludeHolidays
    Public Property MondayEnabled As BoYesNoEnum Implements IServiceContracts.MondayEnabled
    Public Property MondayStart As Date Implements IServiceContracts.MondayStart
    Public Property MondayEnd As Date Implements IServiceContracts.MondayEnd
    Public Property TuesdayEnabled As BoYesNoEnum Implements IServiceContracts.TuesdayEnabled
    Public Property TuesdayStart As Date Implements IServiceContracts.TuesdayStart
    Public Property TuesdayEnd As Date Implements IServiceContracts.TuesdayEnd
    Public Property WednesdayEnabled As BoYesNoEnum Implements IServiceContracts.WednesdayEnabled
    Public Property WednesdayStart As Date Implements IServiceContracts.WednesdayStart
    Public Property WednesdayEnd As Date Implements IServiceContracts.WednesdayEnd
    Public Property ThursdayEnabled As BoYesNoEnum Implements IServiceContracts.ThursdayEnabled
    Public Property ThursdayStart As Date Implements IServiceContracts.ThursdayStart
    Public Property ThursdayEnd As Date Implements IServiceContracts.ThursdayEnd
    Public Property FridayEnabled As BoYesNoEnum Implements IServiceContracts.FridayEnabled
    Public Property FridayStart As Date Implements IServiceContracts.FridayStart
    Public Property FridayEnd As Date Implements IServiceContracts.FridayEnd
    Public Property SaturdayEnabled As BoYesNoEnum Implements IServiceContracts.SaturdayEnabled
    Public Property SaturdayStart As Date Implements IServiceContracts.SaturdayStart
    Public Property SaturdayEnd As Date Implements IServiceContracts.SaturdayEnd
    Public Property SundayEnabled As BoYesNoEnum Implements IServiceContracts.SundayEnabled
    Public Property SundayStart As Date Implements IServiceContracts.SundayStart
    Public Property SundayEnd As Date Implements IServiceContracts.SundayEnd
    Public ReadOnly Property Lines As New ServiceContract_Lines Implements IServiceContracts.Lines
    Public ReadOnly Property UserFields As UserFields Implements IServiceContracts.UserFields

    Friend Sub New()
        MyBase.New("OCTR", "ContractID")
        _UserFields = New UserFields(Me)
        AutoKey = "ContractID"
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oServiceContracts
    End Function
End Class

Public Interface IServiceContract_Lines
    Property ItemCode As String
    Property ItemGroup As Integer
    Property InternalSerialNum As String
    Property ManufacturerSerialNum As String
    Property StartDate As Date
    Property EndDate As Date
    Property TerminationDate As Date
    ReadOnly Property UserFields As UserFields
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class ServiceContract_Lines
    Inherits DILines
    Implements IServiceContract_Lines
    Public Property ItemCode As String Implements IServiceContract_Lines.ItemCode
    <Col("ItemGroup")> Public Property ItemGroup As Integer Implements IServiceContract_Lines.ItemGroup
    <Col("InternalSN")> Public Property InternalSerialNum As String Implements IServiceContract_Lines.InternalSerialNum
    <Col("ManufSN")> Public Property ManufacturerSerialNum As String Implements IServiceContract_Lines.ManufacturerSerialNum
    Public Property StartDate As Date Implements IServiceContract_Lines.StartDate
    Public Property EndDate As Date Implements IServiceContract_Lines.EndDate
    <Col("TermDate")> Public Property TerminationDate As Date Implements IServiceContract_Lines.TerminationDate
    Public ReadOnly Property UserFields As UserFields Implements IServiceContract_Lines.UserFields

    Friend Sub New()
        MyBase.New("CTR1", "Line", "ContractID", "ContractID")
        _UserFields = New UserFields(Me)
    End Sub

    Private ReadOnly Property ICount As Integer Implements IServiceContract_Lines.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IServiceContract_Lines.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IServiceContract_Lines.Add
        Add()
    End Sub
End Class

Public Interface ICustomerEquipmentCards
    Property CustomerCode As String
    Property ItemCode As String
    Property InternalSerialNum As String
    Property ManufacturerSerialNum As String
    Property InstallLocation As String
    ReadOnly Property UserFields As UserFields
End Interface

Public Class CustomerEquipmentCards
    Inherits DIObject
    Implements ICustomerEquipmentCards
    <Col("customer")> Public Property CustomerCode As String Implements ICustomerEquipmentCards.CustomerCode
    <Col("itemCode")> Public Property ItemCode As String Implements ICustomerEquipmentCards.ItemCode
    <Col("internalSN")> Public Property InternalSerialNum As String Implements ICustomerEquipmentCards.InternalSerialNum
    <Col("manufSN")> Public Property ManufacturerSerialNum As String Implements ICustomerEquipmentCards.ManufacturerSerialNum
    <Col("instLction")> Public Property InstallLocation As String Implements ICustomerEquipmentCards.InstallLocation
    Public ReadOnly Property UserFields As UserFields Implements ICustomerEquipmentCards.UserFields

    Friend Sub New()
        MyBase.New("OINS", "insID")
        _UserFields = New UserFields(Me)
        AutoKey = "insID"
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oCustomerEquipmentCards
    End Function
End Class

''' <summary>
''' The DI API's Documents has many more properties than these, such as Comments and DocTotal.
''' </summary>
Public Interface IDocuments
    ReadOnly Property DocEntry As Integer
    Property DocNum As Integer
    Property HandWritten As BoYesNoEnum
    Property DocumentSubType As BoDocumentSubType
    Property WareHouseUpdateType As BoDocWhsUpdateTypes
    Property NumberOfInstallments As Integer
    Property SalesPersonCode As Integer
    Property CardCode As String
    Property Series As Integer
    Property DocDate As Date
    Property DocDueDate As Date
    Property TaxDate As Date
    Property ShipToCode As String
    Property Address As String
    Property Address2 As String
    Property DiscountPercent As Double
    ReadOnly Property Lines As Document_Lines
    ReadOnly Property SpecialLines As Document_SpecialLines
    ReadOnly Property Expenses As DocumentsAdditionalExpenses
    ReadOnly Property TaxExtension As TaxExtension
    ReadOnly Property AddressExtension As AddressExtension
    ReadOnly Property UserFields As UserFields
End Interface

Public Class Documents
    Inherits DIObject
    Implements IDocuments
    Public ReadOnly Property DocEntry As Integer Implements IDocuments.DocEntry
    Public Property DocNum As Integer Implements IDocuments.DocNum
    <Col("Handwrtten")> Public Property HandWritten As BoYesNoEnum Implements IDocuments.HandWritten
    <Col("DocSubType")> Public Property DocumentSubType As BoDocumentSubType Implements IDocuments.DocumentSubType
    Public Property WareHouseUpdateType As BoDocWhsUpdateTypes Implements IDocuments.WareHouseUpdateType
    <Col("Installmnt")> Public Property NumberOfInstallments As Integer Implements IDocuments.NumberOfInstallments
    <Col("SlpCode")> Public Property SalesPersonCode As Integer Implements IDocuments.SalesPersonCode
    Public Property CardCode As String Implements IDocuments.CardCode
    Public Property Series As Integer Implements IDocuments.Series
    Public Property DocDate As Date Implements IDocuments.DocDate
    Public Property DocDueDate As Date Implements IDocuments.DocDueDate
    Public Property TaxDate As Date Implements IDocuments.TaxDate
    Public Property ShipToCode As String Implements IDocuments.ShipToCode
    Public Property Address As String Implements IDocuments.Address
    Public Property Address2 As String Implements IDocuments.Address2
    <Col("DiscPrcnt")> Public Property DiscountPercent As Double Implements IDocuments.DiscountPercent
    Public ReadOnly Property Lines As New Document_Lines Implements IDocuments.Lines
    Public ReadOnly Property SpecialLines As New Document_SpecialLines Implements IDocuments.SpecialLines
    Public ReadOnly Property Expenses As New DocumentsAdditionalExpenses Implements IDocuments.Expenses
    Public ReadOnly Property TaxExtension As New TaxExtension Implements IDocuments.TaxExtension
    Public ReadOnly Property AddressExtension As New AddressExtension Implements IDocuments.AddressExtension
    Public ReadOnly Property UserFields As UserFields Implements IDocuments.UserFields

    Friend Sub New(pType As BoObjectTypes)
        MyBase.New("O" & Prefix(pType), "DocEntry")
        ObjectType = pType
        For Each k As DIRows In {Lines, SpecialLines, Expenses, TaxExtension, AddressExtension, Lines.Expenses}
            k.Table = Prefix(pType) & k.Table
        Next
        _UserFields = New UserFields(Me)
        AutoKey = "DocEntry"
    End Sub
End Class

''' <summary>
''' The DI API's Document_Lines has many more properties than these, such as ItemDescription and
''' WarehouseCode.
''' </summary>
Public Interface IDocument_Lines
    ReadOnly Property LineNum As Integer
    Property ItemCode As String
    Property Quantity As Double
    Property Price As Double
    Property UnitPrice As Double
    Property DiscountPercent As Double
    Property LineTotal As Double
    Property Currency As String
    Property Weight1 As Double
    Property TreeType As BoItemTreeTypes
    ReadOnly Property VisualOrder As Integer
    Property GrossBuyPrice As Double
    Property GrossBase As Integer
    ReadOnly Property BatchNumbers As BatchNumbers
    ReadOnly Property SerialNumbers As SerialNumbers
    ReadOnly Property Expenses As Document_LinesAdditionalExpenses
    ReadOnly Property UserFields As UserFields
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class Document_Lines
    Inherits DILines
    Implements IDocument_Lines
    Public ReadOnly Property LineNum As Integer Implements IDocument_Lines.LineNum
    Public Property ItemCode As String Implements IDocument_Lines.ItemCode
    Public Property Quantity As Double Implements IDocument_Lines.Quantity
    Public Property Price As Double Implements IDocument_Lines.Price
    <Col("PriceBefDi")> Public Property UnitPrice As Double Implements IDocument_Lines.UnitPrice
    <Col("DiscPrcnt")> Public Property DiscountPercent As Double Implements IDocument_Lines.DiscountPercent
    Public Property LineTotal As Double Implements IDocument_Lines.LineTotal
    Public Property Currency As String Implements IDocument_Lines.Currency
    Public Property Weight1 As Double Implements IDocument_Lines.Weight1
    Public Property TreeType As BoItemTreeTypes Implements IDocument_Lines.TreeType
    <Col("VisOrder")> Public ReadOnly Property VisualOrder As Integer Implements IDocument_Lines.VisualOrder
    <Col("GrossBuyPr")> Public Property GrossBuyPrice As Double Implements IDocument_Lines.GrossBuyPrice
    Public Property GrossBase As Integer Implements IDocument_Lines.GrossBase
    Public ReadOnly Property BatchNumbers As New BatchNumbers Implements IDocument_Lines.BatchNumbers
    Public ReadOnly Property SerialNumbers As New SerialNumbers Implements IDocument_Lines.SerialNumbers
    Public ReadOnly Property Expenses As New Document_LinesAdditionalExpenses Implements IDocument_Lines.Expenses
    Public ReadOnly Property UserFields As UserFields Implements IDocument_Lines.UserFields

    Friend Sub New()
        MyBase.New("1", "LineNum", "DocEntry", "DocEntry", "ObjType", "ObjType")
        _UserFields = New UserFields(Me)
    End Sub

    Private ReadOnly Property ICount As Integer Implements IDocument_Lines.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IDocument_Lines.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IDocument_Lines.Add
        Add()
    End Sub
End Class

Public Interface IDocument_SpecialLines
    Property LineType As BoDocSpecialLineType
    Property AfterLineNumber As Integer
    Property LineText As String
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class Document_SpecialLines
    Inherits DILines
    Implements IDocument_SpecialLines
    Public Property LineType As BoDocSpecialLineType Implements IDocument_SpecialLines.LineType
    <Col("AftLineNum")> Public Property AfterLineNumber As Integer Implements IDocument_SpecialLines.AfterLineNumber
    Public Property LineText As String Implements IDocument_SpecialLines.LineText

    Friend Sub New()
        MyBase.New("10", "LineSeq", "DocEntry", "DocEntry")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IDocument_SpecialLines.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IDocument_SpecialLines.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IDocument_SpecialLines.Add
        Add()
    End Sub
End Class

Public Interface IDocumentsAdditionalExpenses
    Property ExpenseCode As Integer
    Property LineTotal As Double
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class DocumentsAdditionalExpenses
    Inherits DILines
    Implements IDocumentsAdditionalExpenses
    <Col("ExpnsCode")> Public Property ExpenseCode As Integer Implements IDocumentsAdditionalExpenses.ExpenseCode
    Public Property LineTotal As Double Implements IDocumentsAdditionalExpenses.LineTotal

    Friend Sub New()
        MyBase.New("3", "LineNum", "DocEntry", "DocEntry")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IDocumentsAdditionalExpenses.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IDocumentsAdditionalExpenses.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IDocumentsAdditionalExpenses.Add
        Add()
    End Sub
End Class

Public Interface IDocument_LinesAdditionalExpenses
    Property ExpenseCode As Integer
    Property LineTotal As Double
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class Document_LinesAdditionalExpenses
    Inherits DILines
    Implements IDocument_LinesAdditionalExpenses
    <Col("ExpnsCode")> Public Property ExpenseCode As Integer Implements IDocument_LinesAdditionalExpenses.ExpenseCode
    Public Property LineTotal As Double Implements IDocument_LinesAdditionalExpenses.LineTotal

    Friend Sub New()
        MyBase.New("2", "GroupNum", "DocEntry", "DocEntry", "LineNum", "LineNum")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IDocument_LinesAdditionalExpenses.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IDocument_LinesAdditionalExpenses.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IDocument_LinesAdditionalExpenses.Add
        Add()
    End Sub
End Class

Public Interface ITaxExtension
    Property StreetS As String
    Property BlockS As String
    Property CityS As String
    Property ZipCodeS As String
    Property StateS As String
    Property CountryS As String
    Property StreetB As String
    Property BlockB As String
    Property CityB As String
    Property ZipCodeB As String
    Property StateB As String
    Property CountryB As String
End Interface

Public Class TaxExtension
    Inherits DIRows
    Implements ITaxExtension
    Public Property StreetS As String Implements ITaxExtension.StreetS
    Public Property BlockS As String Implements ITaxExtension.BlockS
    Public Property CityS As String Implements ITaxExtension.CityS
    Public Property ZipCodeS As String Implements ITaxExtension.ZipCodeS
    Public Property StateS As String Implements ITaxExtension.StateS
    Public Property CountryS As String Implements ITaxExtension.CountryS
    Public Property StreetB As String Implements ITaxExtension.StreetB
    Public Property BlockB As String Implements ITaxExtension.BlockB
    Public Property CityB As String Implements ITaxExtension.CityB
    Public Property ZipCodeB As String Implements ITaxExtension.ZipCodeB
    Public Property StateB As String Implements ITaxExtension.StateB
    Public Property CountryB As String Implements ITaxExtension.CountryB

    Friend Sub New()
        MyBase.New("12", Nothing, "DocEntry", "DocEntry")
    End Sub
End Class

Public Interface IAddressExtension
    Property ShipToStreet As String
    Property ShipToStreetNo As String
    Property ShipToBlock As String
    Property ShipToBuilding As String
    Property ShipToCity As String
    Property ShipToZipCode As String
    Property ShipToCounty As String
    Property ShipToState As String
    Property ShipToCountry As String
    Property ShipToAddress2 As String
    Property ShipToAddress3 As String
    Property ShipToGlobalLocationNumber As String
    Property BillToStreet As String
    Property BillToStreetNo As String
    Property BillToBlock As String
    Property BillToBuilding As String
    Property BillToCity As String
    Property BillToZipCode As String
    Property BillToCounty As String
    Property BillToState As String
    Property BillToCountry As String
    Property BillToAddress2 As String
    Property BillToAddress3 As String
    Property BillToGlobalLocationNumber As String
End Interface

Public Class AddressExtension
    Inherits DIRows
    Implements IAddressExtension
    <Col("StreetS")> Public Property ShipToStreet As String Implements IAddressExtension.ShipToStreet
    <Col("StreetNoS")> Public Property ShipToStreetNo As String Implements IAddressExtension.ShipToStreetNo
    <Col("BlockS")> Public Property ShipToBlock As String Implements IAddressExtension.ShipToBlock
    <Col("BuildingS")> Public Property ShipToBuilding As String Implements IAddressExtension.ShipToBuilding
    <Col("CityS")> Public Property ShipToCity As String Implements IAddressExtension.ShipToCity
    <Col("ZipCodeS")> Public Property ShipToZipCode As String Implements IAddressExtension.ShipToZipCode
    <Col("CountyS")> Public Property ShipToCounty As String Implements IAddressExtension.ShipToCounty
    <Col("StateS")> Public Property ShipToState As String Implements IAddressExtension.ShipToState
    <Col("CountryS")> Public Property ShipToCountry As String Implements IAddressExtension.ShipToCountry
    <Col("Address2S")> Public Property ShipToAddress2 As String Implements IAddressExtension.ShipToAddress2
    <Col("Address3S")> Public Property ShipToAddress3 As String Implements IAddressExtension.ShipToAddress3
    <Col("GlbLocNumS")> Public Property ShipToGlobalLocationNumber As String Implements IAddressExtension.ShipToGlobalLocationNumber
    <Col("StreetB")> Public Property BillToStreet As String Implements IAddressExtension.BillToStreet
    <Col("StreetNoB")> Public Property BillToStreetNo As String Implements IAddressExtension.BillToStreetNo
    <Col("BlockB")> Public Property BillToBlock As String Implements IAddressExtension.BillToBlock
    <Col("BuildingB")> Public Property BillToBuilding As String Implements IAddressExtension.BillToBuilding
    <Col("CityB")> Public Property BillToCity As String Implements IAddressExtension.BillToCity
    <Col("ZipCodeB")> Public Property BillToZipCode As String Implements IAddressExtension.BillToZipCode
    <Col("CountyB")> Public Property BillToCounty As String Implements IAddressExtension.BillToCounty
    <Col("StateB")> Public Property BillToState As String Implements IAddressExtension.BillToState
    <Col("CountryB")> Public Property BillToCountry As String Implements IAddressExtension.BillToCountry
    <Col("Address2B")> Public Property BillToAddress2 As String Implements IAddressExtension.BillToAddress2
    <Col("Address3B")> Public Property BillToAddress3 As String Implements IAddressExtension.BillToAddress3
    <Col("GlbLocNumB")> Public Property BillToGlobalLocationNumber As String Implements IAddressExtension.BillToGlobalLocationNumber

    Friend Sub New()
        MyBase.New("12", Nothing, "DocEntry", "DocEntry")
    End Sub
End Class

Public Interface IBatchNumbers
    Property BaseLineNumber As Integer
    Property BatchNumber As String
    Property Quantity As Double
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class BatchNumbers
    Inherits DILines
    Implements IBatchNumbers
    ' The document line the row belongs to (its own column, set from the line when saved).
    <Col("BaseLinNum")> Public Property BaseLineNumber As Integer Implements IBatchNumbers.BaseLineNumber
    <Col("BatchNum")> Public Property BatchNumber As String Implements IBatchNumbers.BatchNumber
    Public Property Quantity As Double Implements IBatchNumbers.Quantity

    Friend Sub New()
        MyBase.New("IBT1", "BatchNum", "BaseType", "ObjType", "BaseEntry", "DocEntry", "BaseLinNum", "LineNum")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IBatchNumbers.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IBatchNumbers.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IBatchNumbers.Add
        Add()
    End Sub
End Class

Public Interface ISerialNumbers
    Property BaseLineNumber As Integer
    Property SystemSerialNumber As Integer
    Property InternalSerialNumber As String
    Property ManufacturerSerialNumber As String
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class SerialNumbers
    Inherits DILines
    Implements ISerialNumbers
    ' The document line the row belongs to (its own column, set from the line when saved).
    <Col("BaseLinNum")> Public Property BaseLineNumber As Integer Implements ISerialNumbers.BaseLineNumber
    <Col("SysSerial")> Public Property SystemSerialNumber As Integer Implements ISerialNumbers.SystemSerialNumber
    <Col("IntrSerial")> Public Property InternalSerialNumber As String Implements ISerialNumbers.InternalSerialNumber
    <Col("SuppSerial")> Public Property ManufacturerSerialNumber As String Implements ISerialNumbers.ManufacturerSerialNumber

    Friend Sub New()
        MyBase.New("SRI1", "SysSerial", "BaseType", "ObjType", "BaseEntry", "DocEntry", "BaseLinNum", "LineNum")
    End Sub

    Private ReadOnly Property ICount As Integer Implements ISerialNumbers.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements ISerialNumbers.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements ISerialNumbers.Add
        Add()
    End Sub
End Class

Public Interface IUserPermissionTree
    Property PermissionID As String
    Property Name As String
    Property ParentID As String
    Property Options As BoUPTOptions
    ReadOnly Property UserPermissionForms As UserPermissionForms
End Interface

Public Class UserPermissionTree
    Inherits DIObject
    Implements IUserPermissionTree
    <Col("AbsId")> Public Property PermissionID As String Implements IUserPermissionTree.PermissionID
    Public Property Name As String Implements IUserPermissionTree.Name
    <Col("Father")> Public Property ParentID As String Implements IUserPermissionTree.ParentID
    Public Property Options As BoUPTOptions Implements IUserPermissionTree.Options
    Public ReadOnly Property UserPermissionForms As New UserPermissionForms Implements IUserPermissionTree.UserPermissionForms

    Friend Sub New()
        MyBase.New("OUPT", "AbsId")
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oUserPermissionTree
    End Function
End Class

Public Interface IUserPermissionForms
    Property FormType As String
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class UserPermissionForms
    Inherits DILines
    Implements IUserPermissionForms
    <Col("FormId")> Public Property FormType As String Implements IUserPermissionForms.FormType

    Friend Sub New()
        MyBase.New("UPT1", "LineNum", "PermId", "AbsId")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IUserPermissionForms.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IUserPermissionForms.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IUserPermissionForms.Add
        Add()
    End Sub
End Class

Public Interface IUserQueries
    Property QueryCategory As Integer
    Property QueryDescription As String
    Property Query As String
End Interface

Public Class UserQueries
    Inherits DIObject
    Implements IUserQueries
    <Col("QCategory")> Public Property QueryCategory As Integer Implements IUserQueries.QueryCategory
    <Col("QName")> Public Property QueryDescription As String Implements IUserQueries.QueryDescription
    <Col("QString")> Public Property Query As String Implements IUserQueries.Query

    Friend Sub New()
        MyBase.New("OUQR", "IntrnalKey", "QCategory")
        AutoKey = "IntrnalKey"
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oUserQueries
    End Function
End Class

Public Interface IQueryCategories
    ReadOnly Property Code As Integer
    Property Name As String
End Interface

Public Class QueryCategories
    Inherits DIObject
    Implements IQueryCategories
    <Col("CategoryId")> Public ReadOnly Property Code As Integer Implements IQueryCategories.Code
    <Col("CatName")> Public Property Name As String Implements IQueryCategories.Name

    Friend Sub New()
        MyBase.New("OQCN", "CategoryId")
        AutoKey = "CategoryId"
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oQueryCategories
    End Function
End Class

Public Interface IFormattedSearches
    ReadOnly Property Index As Integer
    Property FormID As String
    Property ItemID As String
    Property ColumnID As String
    Property Action As BoFormattedSearchActionEnum
    Property QueryID As Integer
    Property Refresh As BoYesNoEnum
    Property FieldID As String
    Property ByField As BoYesNoEnum
End Interface

Public Class FormattedSearches
    Inherits DIObject
    Implements IFormattedSearches
    <Col("IndexID")> Public ReadOnly Property Index As Integer Implements IFormattedSearches.Index
    Public Property FormID As String Implements IFormattedSearches.FormID
    Public Property ItemID As String Implements IFormattedSearches.ItemID
    <Col("ColID")> Public Property ColumnID As String Implements IFormattedSearches.ColumnID
    <Col("ActionT")> Public Property Action As BoFormattedSearchActionEnum Implements IFormattedSearches.Action
    <Col("QueryId")> Public Property QueryID As Integer Implements IFormattedSearches.QueryID
    Public Property Refresh As BoYesNoEnum Implements IFormattedSearches.Refresh
    Public Property FieldID As String Implements IFormattedSearches.FieldID
    Public Property ByField As BoYesNoEnum Implements IFormattedSearches.ByField

    Friend Sub New()
        MyBase.New("CSHS", "IndexID")
        AutoKey = "IndexID"
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oFormattedSearches
    End Function
End Class

Public Interface IUserTablesMD
    Property TableName As String
    Property TableDescription As String
    Property TableType As BoUTBTableType
    Property Archivable As BoYesNoEnum
End Interface

Public Class UserTablesMD
    Inherits DIObject
    Implements IUserTablesMD
    Public Property TableName As String Implements IUserTablesMD.TableName
    <Col("Descr")> Public Property TableDescription As String Implements IUserTablesMD.TableDescription
    <Col("ObjectType")> Public Property TableType As BoUTBTableType Implements IUserTablesMD.TableType
    Public Property Archivable As BoYesNoEnum Implements IUserTablesMD.Archivable

    Friend Sub New()
        MyBase.New("OUTB", "TableName")
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oUserTables
    End Function
End Class

Public Interface IUserFieldsMD
    Property TableName As String
    ReadOnly Property FieldID As Integer
    Property Name As String
    Property Description As String
    Property Type As BoFieldTypes
    Property SubType As BoFldSubTypes
    Property EditSize As Integer
    Property Size As Integer
    Property DefaultValue As String
    Property Mandatory As BoYesNoEnum
    Property LinkedTable As String
    Property LinkedUDO As String
    ReadOnly Property ValidValues As ValidValuesMD
End Interface

Public Class UserFieldsMD
    Inherits DIObject
    Implements IUserFieldsMD
    <Col("TableID")> Public Property TableName As String Implements IUserFieldsMD.TableName
    Public ReadOnly Property FieldID As Integer Implements IUserFieldsMD.FieldID
    <Col("AliasID")> Public Property Name As String Implements IUserFieldsMD.Name
    <Col("Descr")> Public Property Description As String Implements IUserFieldsMD.Description
    <Col("TypeID")> Public Property Type As BoFieldTypes Implements IUserFieldsMD.Type
    <Col("EditType")> Public Property SubType As BoFldSubTypes Implements IUserFieldsMD.SubType
    Public Property EditSize As Integer Implements IUserFieldsMD.EditSize
    <Col("SizeID")> Public Property Size As Integer Implements IUserFieldsMD.Size
    <Col("Dflt")> Public Property DefaultValue As String Implements IUserFieldsMD.DefaultValue
    <Col("NotNull")> Public Property Mandatory As BoYesNoEnum Implements IUserFieldsMD.Mandatory
    <Col("RTable")> Public Property LinkedTable As String Implements IUserFieldsMD.LinkedTable
    <Col("RelUDO")> Public Property LinkedUDO As String Implements IUserFieldsMD.LinkedUDO
    Public ReadOnly Property ValidValues As New ValidValuesMD Implements IUserFieldsMD.ValidValues

    Friend Sub New()
        MyBase.New("CUFD", "TableID", "FieldID")
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oUserFields
    End Function
End Class

Public Interface IValidValuesMD
    Property Value As String
    Property Description As String
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class ValidValuesMD
    Inherits DILines
    Implements IValidValuesMD
    <Col("FldValue")> Public Property Value As String Implements IValidValuesMD.Value
    <Col("Descr")> Public Property Description As String Implements IValidValuesMD.Description

    Friend Sub New()
        MyBase.New("UFD1", "IndexID", "TableID", "TableID", "FieldID", "FieldID")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IValidValuesMD.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IValidValuesMD.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IValidValuesMD.Add
        Add()
    End Sub
End Class

Public Interface IUserKeysMD
    Property TableName As String
    Property KeyName As String
    Property Unique As BoYesNoEnum
    ReadOnly Property Elements As UserKeysMD_Elements
End Interface

Public Class UserKeysMD
    Inherits DIObject
    Implements IUserKeysMD
    Public Property TableName As String Implements IUserKeysMD.TableName
    Public Property KeyName As String Implements IUserKeysMD.KeyName
    <Col("UniqueKey")> Public Property Unique As BoYesNoEnum Implements IUserKeysMD.Unique
    Public ReadOnly Property Elements As New UserKeysMD_Elements Implements IUserKeysMD.Elements

    Friend Sub New()
        MyBase.New("OUKD", "TableName", "KeyId")
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oUserKeys
    End Function
End Class

Public Interface IUserKeysMD_Elements
    Property ColumnAlias As String
    ReadOnly Property Count As Integer
    Sub SetCurrentLine(ByVal LineNum As Integer)
    Sub Add()
End Interface

Public Class UserKeysMD_Elements
    Inherits DILines
    Implements IUserKeysMD_Elements
    <Col("ColAlias")> Public Property ColumnAlias As String Implements IUserKeysMD_Elements.ColumnAlias

    Friend Sub New()
        MyBase.New("UKD1", "SubKeyId", "TableName", "TableName", "KeyId", "KeyId")
    End Sub

    Private ReadOnly Property ICount As Integer Implements IUserKeysMD_Elements.Count
        Get
            Return Count
        End Get
    End Property
    Private Sub ISetCurrentLine(ByVal LineNum As Integer) Implements IUserKeysMD_Elements.SetCurrentLine
        SetCurrentLine(LineNum)
    End Sub
    Private Sub IAdd() Implements IUserKeysMD_Elements.Add
        Add()
    End Sub
End Class

Public Interface IUserObjectsMD
    Property Code As String
    Property Name As String
    Property TableName As String
End Interface

Public Class UserObjectsMD
    Inherits DIObject
    Implements IUserObjectsMD
    Public Property Code As String Implements IUserObjectsMD.Code
    Public Property Name As String Implements IUserObjectsMD.Name
    Public Property TableName As String Implements IUserObjectsMD.TableName

    Friend Sub New()
        MyBase.New("OUDO", "Code")
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oUserObjectsMD
    End Function
End Class

Public Interface IUserTable
    Property Code As String
    Property Name As String
    ReadOnly Property UserFields As UserFields
End Interface

Public Class UserTable
    Inherits DIObject
    Implements IUserTable
    Public Property Code As String Implements IUserTable.Code
    Public Property Name As String Implements IUserTable.Name
    Public ReadOnly Property UserFields As UserFields Implements IUserTable.UserFields

    Friend Sub New(pTable As String)
        MyBase.New(pTable, "Code")
        _UserFields = New UserFields(Me)
    End Sub

    Friend Overrides Function TypeCode() As BoObjectTypes
        Return BoObjectTypes.oUserTables
    End Function
End Class

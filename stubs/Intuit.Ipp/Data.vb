' Stand-in for Intuit.Ipp.Data (QuickBooks Online entities): the classes, members and enums 008 uses.
' The entities are plain data: the local company store (DataService) keeps them as JSON.
Namespace Global.Intuit.Ipp.Data

    Partial Public Class ReferenceType
        ''' <summary>
        ''' The library's ReferenceType also has a type member, which this stub leaves out; only
        ''' name and Value are kept.
        ''' </summary>
        Public Property name As String
        Public Property Value As String
    End Class

    Partial Public Class ModificationMetaData
        Public Property CreateTime As Date
        Public Property LastUpdatedTime As Date
        Public Property LastUpdatedTimeSpecified As Boolean
    End Class

    Partial Public Class NameValue
        Public Property Name As String
        Public Property Value As String
    End Class

    Partial Public Class EmailAddress
        Public Property Address As String
    End Class

    Partial Public Class TelephoneNumber
        Public Property FreeFormNumber As String
    End Class

    Partial Public Class PhysicalAddress
        Public Property Line1 As String
        Public Property Line2 As String
        Public Property Line3 As String
        Public Property Line4 As String
        Public Property City As String
        Public Property Country As String
        Public Property CountrySubDivisionCode As String
        Public Property PostalCode As String
    End Class

    Partial Public Class LinkedTxn
        Public Property TxnId As String
        Public Property TxnType As String
    End Class

    Partial Public Class MemoRef
        Public Property Value As String
    End Class

    Partial Public Class IntuitEntity
        Public Property Id As String
        Public Property SyncToken As String
        Public Property MetaData As ModificationMetaData
        Public Property sparse As Boolean
        Public Property sparseSpecified As Boolean
    End Class

    Partial Public Class Transaction
        Inherits IntuitEntity
        Public Property DocNumber As String
        Public Property TxnDate As Date
        Public Property TxnDateSpecified As Boolean
        Public Property PrivateNote As String
        Public Property Line As Line()
        Public Property TxnTaxDetail As TxnTaxDetail
        Public Property GlobalTaxCalculation As GlobalTaxCalculationEnum
        Public Property GlobalTaxCalculationSpecified As Boolean
    End Class

    Partial Public Class SalesTransaction
        Inherits Transaction
        Public Property CustomerRef As ReferenceType
        Public Property CustomerMemo As MemoRef
        Public Property BillAddr As PhysicalAddress
        Public Property ShipAddr As PhysicalAddress
        Public Property ClassRef As ReferenceType
        Public Property SalesTermRef As ReferenceType
        Public Property DueDate As Date
        Public Property DueDateSpecified As Boolean
        Public Property TotalAmt As Decimal
        Public Property TotalAmtSpecified As Boolean
        Public Property ApplyTaxAfterDiscount As Boolean
        Public Property ApplyTaxAfterDiscountSpecified As Boolean
        Public Property PrintStatus As PrintStatusEnum
        Public Property PrintStatusSpecified As Boolean
        Public Property EmailStatus As EmailStatusEnum
        Public Property EmailStatusSpecified As Boolean
        Public Property BillEmail As EmailAddress
        Public Property BillEmailCc As EmailAddress
        Public Property Balance As Decimal
        Public Property BalanceSpecified As Boolean
        Public Property PaymentMethodRef As ReferenceType
        Public Property PaymentRefNum As String
        Public Property AllowOnlineACHPayment As Boolean
        Public Property AllowOnlineACHPaymentSpecified As Boolean
        Public Property AllowOnlineCreditCardPayment As Boolean
        Public Property AllowOnlineCreditCardPaymentSpecified As Boolean
    End Class

    Partial Public Class Invoice
        Inherits SalesTransaction
    End Class

    Partial Public Class Estimate
        Inherits SalesTransaction
        Public Property TxnStatus As String
        Public Property ExpirationDate As Date
        Public Property ExpirationDateSpecified As Boolean
    End Class

    Partial Public Class SalesReceipt
        Inherits SalesTransaction
    End Class

    Partial Public Class CreditMemo
        Inherits SalesTransaction
    End Class

    Partial Public Class Payment
        Inherits Transaction
        Public Property CustomerRef As ReferenceType
        Public Property PaymentMethodRef As ReferenceType
        Public Property PaymentRefNum As String
        Public Property TotalAmt As Decimal
        Public Property TotalAmtSpecified As Boolean
    End Class

    Partial Public Class PurchaseOrder
        Inherits Transaction
        Public Property VendorRef As ReferenceType
        Public Property ClassRef As ReferenceType
        Public Property ShipAddr As PhysicalAddress
        Public Property DueDate As Date
        Public Property DueDateSpecified As Boolean
        Public Property ExpectedDate As Date
        Public Property ExpectedDateSpecified As Boolean
        Public Property Memo As String
        Public Property POStatus As PurchaseOrderStatusEnum
        Public Property POStatusSpecified As Boolean
    End Class

    Partial Public Class Bill
        Inherits Transaction
        Public Property VendorRef As ReferenceType
        Public Property APAccountRef As ReferenceType
        Public Property SalesTermRef As ReferenceType
        Public Property DueDate As Date
        Public Property DueDateSpecified As Boolean
    End Class

    Partial Public Class Purchase
        Inherits Transaction
        Public Property PaymentMethodRef As ReferenceType
        Public Property AccountRef As ReferenceType
        Public Property PaymentType As PaymentTypeEnum
        Public Property PaymentTypeSpecified As Boolean
    End Class

    Partial Public Class TimeActivity
        Inherits IntuitEntity
        Public Property TxnDate As Date
        Public Property TxnDateSpecified As Boolean
        Public Property [NameOf] As TimeActivityTypeEnum
        Public Property NameOfSpecified As Boolean
        Public Property EmployeeRef As ReferenceType
        Public Property VendorRef As ReferenceType
        Public Property CustomerRef As ReferenceType
        Public Property ItemRef As ReferenceType
        Public Property ClassRef As ReferenceType
        Public Property BillableStatus As BillableStatusEnum
        Public Property BillableStatusSpecified As Boolean
        Public Property Hours As Integer
        Public Property HoursSpecified As Boolean
        Public Property Minutes As Integer
        Public Property MinutesSpecified As Boolean
        Public Property StartTime As Date
        Public Property StartTimeSpecified As Boolean
        Public Property EndTime As Date
        Public Property EndTimeSpecified As Boolean
        Public Property Description As String
    End Class

    Partial Public Class Line
        Public Property Id As String
        Public Property LineNum As String
        Public Property Description As String
        Public Property Amount As Decimal
        Public Property AmountSpecified As Boolean
        Public Property LinkedTxn As LinkedTxn()
        Public Property DetailType As LineDetailTypeEnum
        Public Property DetailTypeSpecified As Boolean
        Public Property AnyIntuitObject As Object
    End Class

    Partial Public Class SalesItemLineDetail
        Public Property InventorySiteRef As ReferenceType
        Public Property ItemRef As ReferenceType
        Public Property ClassRef As ReferenceType
        Public Property Qty As Decimal
        Public Property QtySpecified As Boolean
        Public Property TaxCodeRef As ReferenceType
        Public Property ServiceDate As Date
        Public Property ServiceDateSpecified As Boolean
        Public Property ItemElementName As ItemChoiceType
        Public Property AnyIntuitObject As Object
    End Class

    Partial Public Class GroupLineDetail
        Public Property ServiceDate As Date
        Public Property ServiceDateSpecified As Boolean
        Public Property GroupItemRef As ReferenceType
        Public Property Quantity As Decimal
        Public Property QuantitySpecified As Boolean
        Public Property Line As Line()
    End Class

    Partial Public Class DiscountLineDetail
        Public Property ServiceDate As Date
        Public Property ServiceDateSpecified As Boolean
        Public Property PercentBased As Boolean
        Public Property PercentBasedSpecified As Boolean
        Public Property ClassRef As ReferenceType
        Public Property TaxCodeRef As ReferenceType
    End Class

    Partial Public Class AccountBasedExpenseLineDetail
        Public Property CustomerRef As ReferenceType
        Public Property AccountRef As ReferenceType
    End Class

    Partial Public Class ItemBasedExpenseLineDetail
        Public Property CustomerRef As ReferenceType
        Public Property ClassRef As ReferenceType
        Public Property ItemRef As ReferenceType
        Public Property Qty As Decimal
        Public Property QtySpecified As Boolean
        Public Property BillableStatus As BillableStatusEnum
        Public Property BillableStatusSpecified As Boolean
        Public Property ItemElementName As ItemChoiceType
        Public Property AnyIntuitObject As Object
    End Class

    Partial Public Class TxnTaxDetail
        Public Property TxnTaxCodeRef As ReferenceType
        Public Property TotalTax As Decimal
        Public Property TotalTaxSpecified As Boolean
    End Class

    Partial Public Class Customer
        Inherits IntuitEntity
        Public Property CreditLimit As Decimal
        Public Property IsProject As Boolean
        Public Property IsProjectSpecified As Boolean
        Public Property DisplayName As String
        Public Property Title As String
        Public Property GivenName As String
        Public Property MiddleName As String
        Public Property FamilyName As String
        Public Property FullyQualifiedName As String
        Public Property CompanyName As String
        Public Property Active As Boolean
        Public Property ActiveSpecified As Boolean
        Public Property PrimaryPhone As TelephoneNumber
        Public Property AlternatePhone As TelephoneNumber
        Public Property Fax As TelephoneNumber
        Public Property PrimaryEmailAddr As EmailAddress
        Public Property BillAddr As PhysicalAddress
        Public Property ShipAddr As PhysicalAddress
        Public Property Notes As String
        Public Property Job As Boolean
        Public Property JobSpecified As Boolean
        Public Property BillWithParent As Boolean
        Public Property BillWithParentSpecified As Boolean
        Public Property ParentRef As ReferenceType
        Public Property Level As Integer
        Public Property LevelSpecified As Boolean
        Public Property CustomerTypeRef As ReferenceType
        Public Property SalesTermRef As ReferenceType
        Public Property PriceLevelRef As ReferenceType
        Public Property Balance As Decimal
        Public Property BalanceSpecified As Boolean
        Public Property BalanceWithJobs As Decimal
        Public Property BalanceWithJobsSpecified As Boolean
        Public Property Taxable As Boolean
        Public Property DefaultTaxCodeRef As ReferenceType
        Public Property TaxExemptionReasonId As String
        Public Property ResaleNum As String
        Public Property PreferredDeliveryMethod As String
    End Class

    Partial Public Class Vendor
        Inherits IntuitEntity
        Public Property Title As String
        Public Property MiddleName As String
        Public Property AlternatePhone As TelephoneNumber
        Public Property Fax As TelephoneNumber
        Public Property DisplayName As String
        Public Property GivenName As String
        Public Property FamilyName As String
        Public Property CompanyName As String
        Public Property Active As Boolean
        Public Property PrimaryPhone As TelephoneNumber
        Public Property PrimaryEmailAddr As EmailAddress
        Public Property BillAddr As PhysicalAddress
    End Class

    Partial Public Class Employee
        Inherits IntuitEntity
        Public Property Title As String
        Public Property MiddleName As String
        Public Property AlternatePhone As TelephoneNumber
        Public Property Fax As TelephoneNumber
        Public Property PrimaryAddr As PhysicalAddress
        Public Property DisplayName As String
        Public Property GivenName As String
        Public Property FamilyName As String
        Public Property Active As Boolean
        Public Property PrimaryPhone As TelephoneNumber
        Public Property PrimaryEmailAddr As EmailAddress
    End Class

    Partial Public Class Item
        Inherits IntuitEntity
        Public Property PrefVendorRef As ReferenceType
        Public Property PrintGroupedItems As Boolean
        Public Property PrintGroupedItemsSpecified As Boolean
        Public Property Name As String
        Public Property Description As String
        Public Property PurchaseDesc As String
        Public Property Active As Boolean
        Public Property ActiveSpecified As Boolean
        Public Property FullyQualifiedName As String
        Public Property Taxable As Boolean
        Public Property UnitPrice As Decimal
        Public Property UnitPriceSpecified As Boolean
        Public Property PurchaseCost As Decimal
        Public Property Type As ItemTypeEnum
        Public Property TypeSpecified As Boolean
        Public Property ClassRef As ReferenceType
        Public Property SalesTaxCodeRef As ReferenceType
        Public Property QtyOnHand As Decimal
        Public Property ItemGroupDetail As ItemComponentLine()
    End Class

    Partial Public Class ItemComponentLine
        Public Property ItemRef As ReferenceType
        Public Property Qty As Decimal
        Public Property QtySpecified As Boolean
    End Class

    Partial Public Class Term
        Inherits IntuitEntity
        Public Property Name As String
        Public Property Active As Boolean
        Public Property Type As String
        Public Property AnyIntuitObjects As Object()
        Public Property ItemsElementName As ItemsChoiceType()
    End Class

    Partial Public Class TaxCode
        Inherits IntuitEntity
        Public Property TaxCodeConfigType As GTMConfigTypeEnum
        Public Property Name As String
        Public Property TaxGroup As Boolean
        Public Property SalesTaxRateList As TaxRateList
        Public Property Active As Boolean
    End Class

    Partial Public Class TaxRateList
        Public Property TaxRateDetail As TaxRateDetail()
    End Class

    Partial Public Class TaxRateDetail
        Public Property TaxRateRef As ReferenceType
    End Class

    Partial Public Class TaxRate
        Inherits IntuitEntity
        Public Property EffectiveTaxRate As EffectiveTaxRate()
        Public Property Name As String
        Public Property RateValue As Decimal
        Public Property RateValueSpecified As Boolean
        Public Property Active As Boolean
    End Class

    Partial Public Class Account
        Inherits IntuitEntity
        Public Property FullyQualifiedName As String
        Public Property AcctNum As String
        Public Property ParentRef As ReferenceType
        Public Property AccountType As AccountTypeEnum
        Public Property Active As Boolean
    End Class

    Partial Public Class [Class]
        Inherits IntuitEntity
        Public Property FullyQualifiedName As String
        Public Property ParentRef As ReferenceType
        Public Property Active As Boolean
    End Class

    Partial Public Class CustomerType
        Inherits IntuitEntity
        Public Property ParentRef As ReferenceType
        Public Property Name As String
        Public Property Active As Boolean
    End Class

    Partial Public Class PaymentMethod
        Inherits IntuitEntity
        Public Property Name As String
        Public Property Active As Boolean
    End Class

    Partial Public Class CompanyInfo
        Inherits IntuitEntity
        Public Property NameValue As NameValue()
    End Class

    Partial Public Class Preferences
        Inherits IntuitEntity
        Public Property AccountingInfoPrefs As CompanyAccountingPrefs
        Public Property TaxPrefs As TaxPrefs
        Public Property OtherPrefs As NameValue()
    End Class

    Partial Public Class CompanyAccountingPrefs
        Public Property BookCloseDate As Date
        Public Property BookCloseDateSpecified As Boolean
        Public Property ClassTrackingPerTxn As Boolean
        Public Property ClassTrackingPerTxnSpecified As Boolean
        Public Property ClassTrackingPerTxnLine As Boolean
        Public Property ClassTrackingPerTxnLineSpecified As Boolean
    End Class

    Partial Public Class TaxPrefs
        Public Property UsingSalesTax As Boolean
        Public Property UsingSalesTaxSpecified As Boolean
        Public Property PartnerTaxEnabled As Boolean
        Public Property PartnerTaxEnabledSpecified As Boolean
    End Class

    Partial Public Class EffectiveTaxRate
        Public Property RateValue As Decimal
        Public Property RateValueSpecified As Boolean
        Public Property EffectiveDate As Date
        Public Property EffectiveDateSpecified As Boolean
    End Class

    Partial Public Class Company
        Inherits IntuitEntity
        Public Property Country As String
    End Class

    ''' <summary>
    ''' The library's enum also has a PrintComplete value, which this stub lacks, so a printed
    ''' transaction cannot be marked as such here.
    ''' </summary>
    Public Enum PrintStatusEnum
        NotSet
        NeedToPrint
    End Enum

    ''' <summary>
    ''' The library's enum also has an EmailSent value, which this stub lacks, so a sent transaction
    ''' cannot be marked as such here.
    ''' </summary>
    Public Enum EmailStatusEnum
        NotSet
        NeedToSend
    End Enum

    Public Enum GlobalTaxCalculationEnum
        TaxInclusive
        TaxExcluded
        NotApplicable
    End Enum

    ''' <summary>
    ''' Only these seven detail kinds exist here; the library's enum has more, such as TaxLineDetail
    ''' and PaymentLineDetail, and code that reads lines from the real service can meet those.
    ''' </summary>
    Public Enum LineDetailTypeEnum
        SalesItemLineDetail
        DiscountLineDetail
        SubTotalLineDetail
        GroupLineDetail
        DescriptionOnly
        AccountBasedExpenseLineDetail
        ItemBasedExpenseLineDetail
    End Enum

    Public Enum ItemTypeEnum
        Inventory
        NonInventory
        Assembly
        Discount
        OtherCharge
        Payment
        Group
        Service
        Category
    End Enum

    ''' <summary>
    ''' The library's enum offers other price choices besides UnitPrice; here a line's
    ''' AnyIntuitObject can be tagged only as a unit price or left NotSet.
    ''' </summary>
    Public Enum ItemChoiceType
        NotSet
        UnitPrice
    End Enum

    Public Enum ItemsChoiceType
        NotSet
        DueDays
        DayOfMonthDue
        DueNextMonthDays
    End Enum

    Public Enum BillableStatusEnum
        NotSet
        Billable
        HasBeenBilled
        NotBillable
    End Enum

    Public Enum TimeActivityTypeEnum
        NotSet
        Employee
        Vendor
    End Enum

    Public Enum PurchaseOrderStatusEnum
        Open
        Closed
    End Enum

    ''' <summary>
    ''' The library's enum also has Check and CreditCard, which this stub lacks, so a purchase here
    ''' can be marked only as Cash or left at NotSet.
    ''' </summary>
    Public Enum PaymentTypeEnum
        NotSet
        Cash
    End Enum

    ''' <summary>A value's name on the wire (in queries and the service's JSON) is its EnumMember value.</summary>
    Public Enum AccountTypeEnum
        ''' <summary>
        ''' The library's enum has many more account types, such as Bank, Income and Expense; this
        ''' stub keeps only the two that carry wire names plus NotSet, so any other type has no
        ''' value here.
        ''' </summary>
        NotSet
        <System.Runtime.Serialization.EnumMember(Value:="Other Current Asset")>
        OtherCurrentAsset
        <System.Runtime.Serialization.EnumMember(Value:="Accounts Receivable")>
        AccountsReceivable
    End Enum

    Public Enum GTMConfigTypeEnum
        NotSet
        User_Defined
    End Enum

End Namespace

' Stand-in for the QuickBooks Desktop SDK's COM objects (QBFC16): the concrete values and request objects
' behind the part's own interop interfaces (008_ObraVan/src/Interop/QBFC16/1_QBFC_Library.vb).
Imports System.Runtime.InteropServices

Namespace Global.Interop.QBFC16

''' <summary>What the front end fills in for Address; every part is there to be set.</summary>
Partial Public Class Address
    Implements IAddress

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("Address")
        End Get
    End Property

    Private ReadOnly _Addr1 As New QBStringValue
    Public ReadOnly Property Addr1 As IQBStringType Implements IAddress.Addr1
        Get
            Return _Addr1
        End Get
    End Property

    Private ReadOnly _Addr2 As New QBStringValue
    Public ReadOnly Property Addr2 As IQBStringType Implements IAddress.Addr2
        Get
            Return _Addr2
        End Get
    End Property

    Private ReadOnly _Addr3 As New QBStringValue
    Public ReadOnly Property Addr3 As IQBStringType Implements IAddress.Addr3
        Get
            Return _Addr3
        End Get
    End Property

    Private ReadOnly _Addr4 As New QBStringValue
    Public ReadOnly Property Addr4 As IQBStringType Implements IAddress.Addr4
        Get
            Return _Addr4
        End Get
    End Property

    Private ReadOnly _Addr5 As New QBStringValue
    Public ReadOnly Property Addr5 As IQBStringType Implements IAddress.Addr5
        Get
            Return _Addr5
        End Get
    End Property

    Private ReadOnly _City As New QBStringValue
    Public ReadOnly Property City As IQBStringType Implements IAddress.City
        Get
            Return _City
        End Get
    End Property

    Private ReadOnly _State As New QBStringValue
    Public ReadOnly Property State As IQBStringType Implements IAddress.State
        Get
            Return _State
        End Get
    End Property

    Private ReadOnly _PostalCode As New QBStringValue
    Public ReadOnly Property PostalCode As IQBStringType Implements IAddress.PostalCode
        Get
            Return _PostalCode
        End Get
    End Property

    Private ReadOnly _Country As New QBStringValue
    Public ReadOnly Property Country As IQBStringType Implements IAddress.Country
        Get
            Return _Country
        End Get
    End Property

    Private ReadOnly _Note As New QBStringValue
    Public ReadOnly Property Note As IQBStringType Implements IAddress.Note
        Get
            Return _Note
        End Get
    End Property
End Class

''' <summary>What the front end fills in for AddressBlock; every part is there to be set.</summary>
Public Class AddressBlock
    Implements IAddressBlock

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("AddressBlock")
        End Get
    End Property

    Private ReadOnly _Addr1 As New QBStringValue
    Public ReadOnly Property Addr1 As IQBStringType Implements IAddressBlock.Addr1
        Get
            Return _Addr1
        End Get
    End Property

    Private ReadOnly _Addr2 As New QBStringValue
    Public ReadOnly Property Addr2 As IQBStringType Implements IAddressBlock.Addr2
        Get
            Return _Addr2
        End Get
    End Property

    Private ReadOnly _Addr3 As New QBStringValue
    Public ReadOnly Property Addr3 As IQBStringType Implements IAddressBlock.Addr3
        Get
            Return _Addr3
        End Get
    End Property

    Private ReadOnly _Addr4 As New QBStringValue
    Public ReadOnly Property Addr4 As IQBStringType Implements IAddressBlock.Addr4
        Get
            Return _Addr4
        End Get
    End Property

    Private ReadOnly _Addr5 As New QBStringValue
    Public ReadOnly Property Addr5 As IQBStringType Implements IAddressBlock.Addr5
        Get
            Return _Addr5
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ShipToAddress; every part is there to be set.</summary>
Partial Public Class ShipToAddress
    Implements IShipToAddress

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ShipToAddress")
        End Get
    End Property

    Private ReadOnly _Name As New QBStringValue
    Public ReadOnly Property Name As IQBStringType Implements IShipToAddress.Name
        Get
            Return _Name
        End Get
    End Property

    Private ReadOnly _Addr1 As New QBStringValue
    Public ReadOnly Property Addr1 As IQBStringType Implements IShipToAddress.Addr1
        Get
            Return _Addr1
        End Get
    End Property

    Private ReadOnly _Addr2 As New QBStringValue
    Public ReadOnly Property Addr2 As IQBStringType Implements IShipToAddress.Addr2
        Get
            Return _Addr2
        End Get
    End Property

    Private ReadOnly _Addr3 As New QBStringValue
    Public ReadOnly Property Addr3 As IQBStringType Implements IShipToAddress.Addr3
        Get
            Return _Addr3
        End Get
    End Property

    Private ReadOnly _Addr4 As New QBStringValue
    Public ReadOnly Property Addr4 As IQBStringType Implements IShipToAddress.Addr4
        Get
            Return _Addr4
        End Get
    End Property

    Private ReadOnly _Addr5 As New QBStringValue
    Public ReadOnly Property Addr5 As IQBStringType Implements IShipToAddress.Addr5
        Get
            Return _Addr5
        End Get
    End Property

    Private ReadOnly _City As New QBStringValue
    Public ReadOnly Property City As IQBStringType Implements IShipToAddress.City
        Get
            Return _City
        End Get
    End Property

    Private ReadOnly _State As New QBStringValue
    Public ReadOnly Property State As IQBStringType Implements IShipToAddress.State
        Get
            Return _State
        End Get
    End Property

    Private ReadOnly _PostalCode As New QBStringValue
    Public ReadOnly Property PostalCode As IQBStringType Implements IShipToAddress.PostalCode
        Get
            Return _PostalCode
        End Get
    End Property

    Private ReadOnly _Country As New QBStringValue
    Public ReadOnly Property Country As IQBStringType Implements IShipToAddress.Country
        Get
            Return _Country
        End Get
    End Property

    Private ReadOnly _Note As New QBStringValue
    Public ReadOnly Property Note As IQBStringType Implements IShipToAddress.Note
        Get
            Return _Note
        End Get
    End Property

    Private ReadOnly _DefaultShipTo As New QBBoolValue
    Public ReadOnly Property DefaultShipTo As IQBBoolType Implements IShipToAddress.DefaultShipTo
        Get
            Return _DefaultShipTo
        End Get
    End Property
End Class

''' <summary>What the front end fills in for CreditCardInfo; every part is there to be set.</summary>
Public Class CreditCardInfo
    Implements ICreditCardInfo

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("CreditCardInfo")
        End Get
    End Property

    Private ReadOnly _CreditCardNumber As New QBStringValue
    Public ReadOnly Property CreditCardNumber As IQBStringType Implements ICreditCardInfo.CreditCardNumber
        Get
            Return _CreditCardNumber
        End Get
    End Property

    Private ReadOnly _ExpirationMonth As New QBIntValue
    Public ReadOnly Property ExpirationMonth As IQBIntType Implements ICreditCardInfo.ExpirationMonth
        Get
            Return _ExpirationMonth
        End Get
    End Property

    Private ReadOnly _ExpirationYear As New QBIntValue
    Public ReadOnly Property ExpirationYear As IQBIntType Implements ICreditCardInfo.ExpirationYear
        Get
            Return _ExpirationYear
        End Get
    End Property

    Private ReadOnly _NameOnCard As New QBStringValue
    Public ReadOnly Property NameOnCard As IQBStringType Implements ICreditCardInfo.NameOnCard
        Get
            Return _NameOnCard
        End Get
    End Property

    Private ReadOnly _CreditCardAddress As New QBStringValue
    Public ReadOnly Property CreditCardAddress As IQBStringType Implements ICreditCardInfo.CreditCardAddress
        Get
            Return _CreditCardAddress
        End Get
    End Property

    Private ReadOnly _CreditCardPostalCode As New QBStringValue
    Public ReadOnly Property CreditCardPostalCode As IQBStringType Implements ICreditCardInfo.CreditCardPostalCode
        Get
            Return _CreditCardPostalCode
        End Get
    End Property
End Class

''' <summary>What the front end fills in for CustomerMod; every part is there to be set.</summary>
Public Class CustomerMod
    Implements ICustomerMod

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("CustomerMod")
        End Get
    End Property

    Private ReadOnly _ListID As New QBIDValue
    Public ReadOnly Property ListID As IQBIDType Implements ICustomerMod.ListID
        Get
            Return _ListID
        End Get
    End Property

    Private ReadOnly _EditSequence As New QBStringValue
    Public ReadOnly Property EditSequence As IQBStringType Implements ICustomerMod.EditSequence
        Get
            Return _EditSequence
        End Get
    End Property

    Private ReadOnly _Name As New QBStringValue
    Public ReadOnly Property Name As IQBStringType Implements ICustomerMod.Name
        Get
            Return _Name
        End Get
    End Property

    Private ReadOnly _IsActive As New QBBoolValue
    Public ReadOnly Property IsActive As IQBBoolType Implements ICustomerMod.IsActive
        Get
            Return _IsActive
        End Get
    End Property

    Private ReadOnly _ShipAddress As New Address
    Public ReadOnly Property ShipAddress As IAddress Implements ICustomerMod.ShipAddress
        Get
            Return _ShipAddress
        End Get
    End Property

    Private ReadOnly _ShipToAddressList As New ShipToAddressList
    Public ReadOnly Property ShipToAddressList As IShipToAddressList Implements ICustomerMod.ShipToAddressList
        Get
            Return _ShipToAddressList
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ORCustomerListQuery; every part is there to be set.</summary>
Public Class ORCustomerListQuery
    Implements IORCustomerListQuery

    ''' <summary>
    ''' The ListID list and the full-name list are separate here, and both can be filled at once;
    ''' QBFC's OR objects also carry an ortype property naming the branch in use, which this class
    ''' does not have.
    ''' </summary>
    Private ReadOnly _ListIDList As New BSTRList
    Public ReadOnly Property ListIDList As IBSTRList Implements IORCustomerListQuery.ListIDList
        Get
            Return _ListIDList
        End Get
    End Property

    Private ReadOnly _FullNameList As New BSTRList
    Public ReadOnly Property FullNameList As IBSTRList Implements IORCustomerListQuery.FullNameList
        Get
            Return _FullNameList
        End Get
    End Property
End Class

''' <summary>What the front end fills in for CustomerQuery; every part is there to be set.</summary>
Public Class CustomerQuery
    Implements ICustomerQuery

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("CustomerQuery")
        End Get
    End Property

    Private ReadOnly _ORCustomerListQuery As New ORCustomerListQuery
    Public ReadOnly Property ORCustomerListQuery As IORCustomerListQuery Implements ICustomerQuery.ORCustomerListQuery
        Get
            Return _ORCustomerListQuery
        End Get
    End Property

    Private ReadOnly _IncludeRetElementList As New BSTRList
    Public ReadOnly Property IncludeRetElementList As IBSTRList Implements ICustomerQuery.IncludeRetElementList
        Get
            Return _IncludeRetElementList
        End Get
    End Property
End Class

''' <summary>What the front end fills in for QBMaxReturnedFilter; every part is there to be set.</summary>
Public Class QBMaxReturnedFilter
    Implements IQBMaxReturnedFilter

    Private ReadOnly _MaxReturned As New QBIntValue
    Public ReadOnly Property MaxReturned As IQBIntType Implements IQBMaxReturnedFilter.MaxReturned
        Get
            Return _MaxReturned
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ORListQuery; every part is there to be set.</summary>
Public Class ORListQuery
    Implements IORListQuery

    Private ReadOnly _ListFilter As New QBMaxReturnedFilter
    Public ReadOnly Property ListFilter As IQBMaxReturnedFilter Implements IORListQuery.ListFilter
        Get
            Return _ListFilter
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ORListQueryWithOwnerIDAndClass; every part is there to be set.</summary>
Public Class ORListQueryWithOwnerIDAndClass
    Implements IORListQueryWithOwnerIDAndClass

    Private ReadOnly _ListWithClassFilter As New QBMaxReturnedFilter
    Public ReadOnly Property ListWithClassFilter As IQBMaxReturnedFilter Implements IORListQueryWithOwnerIDAndClass.ListWithClassFilter
        Get
            Return _ListWithClassFilter
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ItemServiceQuery; every part is there to be set.</summary>
Public Class ItemServiceQuery
    Implements IItemServiceQuery

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ItemServiceQuery")
        End Get
    End Property

    Private ReadOnly _iterator As New QBENiteratorValue
    Public ReadOnly Property iterator As IQBENiteratorType Implements IItemServiceQuery.iterator
        Get
            Return _iterator
        End Get
    End Property

    Private ReadOnly _iteratorID As New QBStringValue
    Public ReadOnly Property iteratorID As IQBStringType Implements IItemServiceQuery.iteratorID
        Get
            Return _iteratorID
        End Get
    End Property

    Private ReadOnly _ORListQueryWithOwnerIDAndClass As New ORListQueryWithOwnerIDAndClass
    Public ReadOnly Property ORListQueryWithOwnerIDAndClass As IORListQueryWithOwnerIDAndClass Implements IItemServiceQuery.ORListQueryWithOwnerIDAndClass
        Get
            Return _ORListQueryWithOwnerIDAndClass
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ItemInventoryQuery; every part is there to be set.</summary>
Public Class ItemInventoryQuery
    Implements IItemInventoryQuery

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ItemInventoryQuery")
        End Get
    End Property

    Private ReadOnly _iterator As New QBENiteratorValue
    Public ReadOnly Property iterator As IQBENiteratorType Implements IItemInventoryQuery.iterator
        Get
            Return _iterator
        End Get
    End Property

    Private ReadOnly _iteratorID As New QBStringValue
    Public ReadOnly Property iteratorID As IQBStringType Implements IItemInventoryQuery.iteratorID
        Get
            Return _iteratorID
        End Get
    End Property

    Private ReadOnly _ORListQueryWithOwnerIDAndClass As New ORListQueryWithOwnerIDAndClass
    Public ReadOnly Property ORListQueryWithOwnerIDAndClass As IORListQueryWithOwnerIDAndClass Implements IItemInventoryQuery.ORListQueryWithOwnerIDAndClass
        Get
            Return _ORListQueryWithOwnerIDAndClass
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ItemInventoryAssemblyQuery; every part is there to be set.</summary>
Public Class ItemInventoryAssemblyQuery
    Implements IItemInventoryAssemblyQuery

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ItemInventoryAssemblyQuery")
        End Get
    End Property

    Private ReadOnly _iterator As New QBENiteratorValue
    Public ReadOnly Property iterator As IQBENiteratorType Implements IItemInventoryAssemblyQuery.iterator
        Get
            Return _iterator
        End Get
    End Property

    Private ReadOnly _iteratorID As New QBStringValue
    Public ReadOnly Property iteratorID As IQBStringType Implements IItemInventoryAssemblyQuery.iteratorID
        Get
            Return _iteratorID
        End Get
    End Property

    Private ReadOnly _ORListQueryWithOwnerIDAndClass As New ORListQueryWithOwnerIDAndClass
    Public ReadOnly Property ORListQueryWithOwnerIDAndClass As IORListQueryWithOwnerIDAndClass Implements IItemInventoryAssemblyQuery.ORListQueryWithOwnerIDAndClass
        Get
            Return _ORListQueryWithOwnerIDAndClass
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ItemNonInventoryQuery; every part is there to be set.</summary>
Public Class ItemNonInventoryQuery
    Implements IItemNonInventoryQuery

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ItemNonInventoryQuery")
        End Get
    End Property

    Private ReadOnly _iterator As New QBENiteratorValue
    Public ReadOnly Property iterator As IQBENiteratorType Implements IItemNonInventoryQuery.iterator
        Get
            Return _iterator
        End Get
    End Property

    Private ReadOnly _iteratorID As New QBStringValue
    Public ReadOnly Property iteratorID As IQBStringType Implements IItemNonInventoryQuery.iteratorID
        Get
            Return _iteratorID
        End Get
    End Property

    Private ReadOnly _ORListQueryWithOwnerIDAndClass As New ORListQueryWithOwnerIDAndClass
    Public ReadOnly Property ORListQueryWithOwnerIDAndClass As IORListQueryWithOwnerIDAndClass Implements IItemNonInventoryQuery.ORListQueryWithOwnerIDAndClass
        Get
            Return _ORListQueryWithOwnerIDAndClass
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ItemOtherChargeQuery; every part is there to be set.</summary>
Public Class ItemOtherChargeQuery
    Implements IItemOtherChargeQuery

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ItemOtherChargeQuery")
        End Get
    End Property

    Private ReadOnly _iterator As New QBENiteratorValue
    Public ReadOnly Property iterator As IQBENiteratorType Implements IItemOtherChargeQuery.iterator
        Get
            Return _iterator
        End Get
    End Property

    Private ReadOnly _iteratorID As New QBStringValue
    Public ReadOnly Property iteratorID As IQBStringType Implements IItemOtherChargeQuery.iteratorID
        Get
            Return _iteratorID
        End Get
    End Property

    Private ReadOnly _ORListQueryWithOwnerIDAndClass As New ORListQueryWithOwnerIDAndClass
    Public ReadOnly Property ORListQueryWithOwnerIDAndClass As IORListQueryWithOwnerIDAndClass Implements IItemOtherChargeQuery.ORListQueryWithOwnerIDAndClass
        Get
            Return _ORListQueryWithOwnerIDAndClass
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ItemPaymentQuery; every part is there to be set.</summary>
Public Class ItemPaymentQuery
    Implements IItemPaymentQuery

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ItemPaymentQuery")
        End Get
    End Property

    Private ReadOnly _iterator As New QBENiteratorValue
    Public ReadOnly Property iterator As IQBENiteratorType Implements IItemPaymentQuery.iterator
        Get
            Return _iterator
        End Get
    End Property

    Private ReadOnly _iteratorID As New QBStringValue
    Public ReadOnly Property iteratorID As IQBStringType Implements IItemPaymentQuery.iteratorID
        Get
            Return _iteratorID
        End Get
    End Property

    Private ReadOnly _ORListQueryWithOwnerIDAndClass As New ORListQueryWithOwnerIDAndClass
    Public ReadOnly Property ORListQueryWithOwnerIDAndClass As IORListQueryWithOwnerIDAndClass Implements IItemPaymentQuery.ORListQueryWithOwnerIDAndClass
        Get
            Return _ORListQueryWithOwnerIDAndClass
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ItemDiscountQuery; every part is there to be set.</summary>
Public Class ItemDiscountQuery
    Implements IItemDiscountQuery

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ItemDiscountQuery")
        End Get
    End Property

    Private ReadOnly _iterator As New QBENiteratorValue
    Public ReadOnly Property iterator As IQBENiteratorType Implements IItemDiscountQuery.iterator
        Get
            Return _iterator
        End Get
    End Property

    Private ReadOnly _iteratorID As New QBStringValue
    Public ReadOnly Property iteratorID As IQBStringType Implements IItemDiscountQuery.iteratorID
        Get
            Return _iteratorID
        End Get
    End Property

    Private ReadOnly _ORListQueryWithOwnerIDAndClass As New ORListQueryWithOwnerIDAndClass
    Public ReadOnly Property ORListQueryWithOwnerIDAndClass As IORListQueryWithOwnerIDAndClass Implements IItemDiscountQuery.ORListQueryWithOwnerIDAndClass
        Get
            Return _ORListQueryWithOwnerIDAndClass
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ItemGroupQuery; every part is there to be set.</summary>
Public Class ItemGroupQuery
    Implements IItemGroupQuery

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ItemGroupQuery")
        End Get
    End Property

    Private ReadOnly _iterator As New QBENiteratorValue
    Public ReadOnly Property iterator As IQBENiteratorType Implements IItemGroupQuery.iterator
        Get
            Return _iterator
        End Get
    End Property

    Private ReadOnly _iteratorID As New QBStringValue
    Public ReadOnly Property iteratorID As IQBStringType Implements IItemGroupQuery.iteratorID
        Get
            Return _iteratorID
        End Get
    End Property

    Private ReadOnly _ORListQuery As New ORListQuery
    Public ReadOnly Property ORListQuery As IORListQuery Implements IItemGroupQuery.ORListQuery
        Get
            Return _ORListQuery
        End Get
    End Property
End Class

''' <summary>What the front end fills in for InvoiceAdd; every part is there to be set.</summary>
Public Class InvoiceAdd
    Implements IInvoiceAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("InvoiceAdd")
        End Get
    End Property

    Private ReadOnly _CustomerRef As New BaseRef
    Public ReadOnly Property CustomerRef As IQBBaseRef Implements IInvoiceAdd.CustomerRef
        Get
            Return _CustomerRef
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements IInvoiceAdd.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _TemplateRef As New BaseRef
    Public ReadOnly Property TemplateRef As IQBBaseRef Implements IInvoiceAdd.TemplateRef
        Get
            Return _TemplateRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements IInvoiceAdd.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements IInvoiceAdd.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _BillAddress As New Address
    Public ReadOnly Property BillAddress As IAddress Implements IInvoiceAdd.BillAddress
        Get
            Return _BillAddress
        End Get
    End Property

    Private ReadOnly _ShipAddress As New Address
    Public ReadOnly Property ShipAddress As IAddress Implements IInvoiceAdd.ShipAddress
        Get
            Return _ShipAddress
        End Get
    End Property

    Private ReadOnly _PONumber As New QBStringValue
    Public ReadOnly Property PONumber As IQBStringType Implements IInvoiceAdd.PONumber
        Get
            Return _PONumber
        End Get
    End Property

    Private ReadOnly _TermsRef As New BaseRef
    Public ReadOnly Property TermsRef As IQBBaseRef Implements IInvoiceAdd.TermsRef
        Get
            Return _TermsRef
        End Get
    End Property

    Private ReadOnly _DueDate As New QBDateValue
    Public ReadOnly Property DueDate As IQBDateType Implements IInvoiceAdd.DueDate
        Get
            Return _DueDate
        End Get
    End Property

    Private ReadOnly _ItemSalesTaxRef As New BaseRef
    Public ReadOnly Property ItemSalesTaxRef As IQBBaseRef Implements IInvoiceAdd.ItemSalesTaxRef
        Get
            Return _ItemSalesTaxRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements IInvoiceAdd.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _IsToBePrinted As New QBBoolValue
    Public ReadOnly Property IsToBePrinted As IQBBoolType Implements IInvoiceAdd.IsToBePrinted
        Get
            Return _IsToBePrinted
        End Get
    End Property

    Private ReadOnly _IsToBeEmailed As New QBBoolValue
    Public ReadOnly Property IsToBeEmailed As IQBBoolType Implements IInvoiceAdd.IsToBeEmailed
        Get
            Return _IsToBeEmailed
        End Get
    End Property
End Class

''' <summary>What the front end fills in for InvoiceMod; every part is there to be set.</summary>
Public Class InvoiceMod
    Implements IInvoiceMod

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("InvoiceMod")
        End Get
    End Property

    Private ReadOnly _TxnID As New QBIDValue
    Public ReadOnly Property TxnID As IQBIDType Implements IInvoiceMod.TxnID
        Get
            Return _TxnID
        End Get
    End Property

    Private ReadOnly _EditSequence As New QBStringValue
    Public ReadOnly Property EditSequence As IQBStringType Implements IInvoiceMod.EditSequence
        Get
            Return _EditSequence
        End Get
    End Property

    Private ReadOnly _CustomerRef As New BaseRef
    Public ReadOnly Property CustomerRef As IQBBaseRef Implements IInvoiceMod.CustomerRef
        Get
            Return _CustomerRef
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements IInvoiceMod.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements IInvoiceMod.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements IInvoiceMod.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _BillAddress As New Address
    Public ReadOnly Property BillAddress As IAddress Implements IInvoiceMod.BillAddress
        Get
            Return _BillAddress
        End Get
    End Property

    Private ReadOnly _ShipAddress As New Address
    Public ReadOnly Property ShipAddress As IAddress Implements IInvoiceMod.ShipAddress
        Get
            Return _ShipAddress
        End Get
    End Property

    Private ReadOnly _TermsRef As New BaseRef
    Public ReadOnly Property TermsRef As IQBBaseRef Implements IInvoiceMod.TermsRef
        Get
            Return _TermsRef
        End Get
    End Property

    Private ReadOnly _DueDate As New QBDateValue
    Public ReadOnly Property DueDate As IQBDateType Implements IInvoiceMod.DueDate
        Get
            Return _DueDate
        End Get
    End Property

    Private ReadOnly _ItemSalesTaxRef As New BaseRef
    Public ReadOnly Property ItemSalesTaxRef As IQBBaseRef Implements IInvoiceMod.ItemSalesTaxRef
        Get
            Return _ItemSalesTaxRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements IInvoiceMod.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _IsToBePrinted As New QBBoolValue
    Public ReadOnly Property IsToBePrinted As IQBBoolType Implements IInvoiceMod.IsToBePrinted
        Get
            Return _IsToBePrinted
        End Get
    End Property

    Private ReadOnly _IsToBeEmailed As New QBBoolValue
    Public ReadOnly Property IsToBeEmailed As IQBBoolType Implements IInvoiceMod.IsToBeEmailed
        Get
            Return _IsToBeEmailed
        End Get
    End Property
End Class

''' <summary>What the front end fills in for CreditMemoAdd; every part is there to be set.</summary>
Public Class CreditMemoAdd
    Implements ICreditMemoAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("CreditMemoAdd")
        End Get
    End Property

    Private ReadOnly _CustomerRef As New BaseRef
    Public ReadOnly Property CustomerRef As IQBBaseRef Implements ICreditMemoAdd.CustomerRef
        Get
            Return _CustomerRef
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements ICreditMemoAdd.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements ICreditMemoAdd.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements ICreditMemoAdd.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _BillAddress As New Address
    Public ReadOnly Property BillAddress As IAddress Implements ICreditMemoAdd.BillAddress
        Get
            Return _BillAddress
        End Get
    End Property

    Private ReadOnly _ShipAddress As New Address
    Public ReadOnly Property ShipAddress As IAddress Implements ICreditMemoAdd.ShipAddress
        Get
            Return _ShipAddress
        End Get
    End Property

    Private ReadOnly _ItemSalesTaxRef As New BaseRef
    Public ReadOnly Property ItemSalesTaxRef As IQBBaseRef Implements ICreditMemoAdd.ItemSalesTaxRef
        Get
            Return _ItemSalesTaxRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements ICreditMemoAdd.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _IsToBePrinted As New QBBoolValue
    Public ReadOnly Property IsToBePrinted As IQBBoolType Implements ICreditMemoAdd.IsToBePrinted
        Get
            Return _IsToBePrinted
        End Get
    End Property

    Private ReadOnly _IsToBeEmailed As New QBBoolValue
    Public ReadOnly Property IsToBeEmailed As IQBBoolType Implements ICreditMemoAdd.IsToBeEmailed
        Get
            Return _IsToBeEmailed
        End Get
    End Property
End Class

''' <summary>What the front end fills in for CreditMemoMod; every part is there to be set.</summary>
Public Class CreditMemoMod
    Implements ICreditMemoMod

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("CreditMemoMod")
        End Get
    End Property

    Private ReadOnly _TxnID As New QBIDValue
    Public ReadOnly Property TxnID As IQBIDType Implements ICreditMemoMod.TxnID
        Get
            Return _TxnID
        End Get
    End Property

    Private ReadOnly _EditSequence As New QBStringValue
    Public ReadOnly Property EditSequence As IQBStringType Implements ICreditMemoMod.EditSequence
        Get
            Return _EditSequence
        End Get
    End Property

    Private ReadOnly _CustomerRef As New BaseRef
    Public ReadOnly Property CustomerRef As IQBBaseRef Implements ICreditMemoMod.CustomerRef
        Get
            Return _CustomerRef
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements ICreditMemoMod.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements ICreditMemoMod.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements ICreditMemoMod.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _BillAddress As New Address
    Public ReadOnly Property BillAddress As IAddress Implements ICreditMemoMod.BillAddress
        Get
            Return _BillAddress
        End Get
    End Property

    Private ReadOnly _ShipAddress As New Address
    Public ReadOnly Property ShipAddress As IAddress Implements ICreditMemoMod.ShipAddress
        Get
            Return _ShipAddress
        End Get
    End Property

    Private ReadOnly _ItemSalesTaxRef As New BaseRef
    Public ReadOnly Property ItemSalesTaxRef As IQBBaseRef Implements ICreditMemoMod.ItemSalesTaxRef
        Get
            Return _ItemSalesTaxRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements ICreditMemoMod.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _IsToBePrinted As New QBBoolValue
    Public ReadOnly Property IsToBePrinted As IQBBoolType Implements ICreditMemoMod.IsToBePrinted
        Get
            Return _IsToBePrinted
        End Get
    End Property

    Private ReadOnly _IsToBeEmailed As New QBBoolValue
    Public ReadOnly Property IsToBeEmailed As IQBBoolType Implements ICreditMemoMod.IsToBeEmailed
        Get
            Return _IsToBeEmailed
        End Get
    End Property
End Class

''' <summary>What the front end fills in for AppliedToTxnAdd; every part is there to be set.</summary>
Public Class AppliedToTxnAdd
    Implements IAppliedToTxnAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("AppliedToTxnAdd")
        End Get
    End Property

    Private ReadOnly _TxnID As New QBIDValue
    Public ReadOnly Property TxnID As IQBIDType Implements IAppliedToTxnAdd.TxnID
        Get
            Return _TxnID
        End Get
    End Property

    Private ReadOnly _PaymentAmount As New QBAmountValue
    Public ReadOnly Property PaymentAmount As IQBAmountType Implements IAppliedToTxnAdd.PaymentAmount
        Get
            Return _PaymentAmount
        End Get
    End Property

    Private ReadOnly _DiscountAmount As New QBAmountValue
    Public ReadOnly Property DiscountAmount As IQBAmountType Implements IAppliedToTxnAdd.DiscountAmount
        Get
            Return _DiscountAmount
        End Get
    End Property
End Class

''' <summary>What the front end fills in for AppliedToTxnMod; every part is there to be set.</summary>
Public Class AppliedToTxnMod
    Implements IAppliedToTxnMod

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("AppliedToTxnMod")
        End Get
    End Property

    Private ReadOnly _TxnID As New QBIDValue
    Public ReadOnly Property TxnID As IQBIDType Implements IAppliedToTxnMod.TxnID
        Get
            Return _TxnID
        End Get
    End Property

    Private ReadOnly _PaymentAmount As New QBAmountValue
    Public ReadOnly Property PaymentAmount As IQBAmountType Implements IAppliedToTxnMod.PaymentAmount
        Get
            Return _PaymentAmount
        End Get
    End Property

    Private ReadOnly _DiscountAmount As New QBAmountValue
    Public ReadOnly Property DiscountAmount As IQBAmountType Implements IAppliedToTxnMod.DiscountAmount
        Get
            Return _DiscountAmount
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ORApplyPayment; every part is there to be set.</summary>
Public Class ORApplyPayment
    Implements IORApplyPayment

    ''' <summary>
    ''' IsAutoApply and the applied-to list are both kept and can be set together here; the QBFC
    ''' object reports through its ortype property which of the two alternatives was set, and this
    ''' class has no such property.
    ''' </summary>
    Private ReadOnly _IsAutoApply As New QBBoolValue
    Public ReadOnly Property IsAutoApply As IQBBoolType Implements IORApplyPayment.IsAutoApply
        Get
            Return _IsAutoApply
        End Get
    End Property

    Private ReadOnly _AppliedToTxnAddList As New AppliedToTxnAddList
    Public ReadOnly Property AppliedToTxnAddList As IAppliedToTxnAddList Implements IORApplyPayment.AppliedToTxnAddList
        Get
            Return _AppliedToTxnAddList
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ReceivePaymentAdd; every part is there to be set.</summary>
Public Class ReceivePaymentAdd
    Implements IReceivePaymentAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ReceivePaymentAdd")
        End Get
    End Property

    Private ReadOnly _CustomerRef As New BaseRef
    Public ReadOnly Property CustomerRef As IQBBaseRef Implements IReceivePaymentAdd.CustomerRef
        Get
            Return _CustomerRef
        End Get
    End Property

    Private ReadOnly _ARAccountRef As New BaseRef
    Public ReadOnly Property ARAccountRef As IQBBaseRef Implements IReceivePaymentAdd.ARAccountRef
        Get
            Return _ARAccountRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements IReceivePaymentAdd.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements IReceivePaymentAdd.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _TotalAmount As New QBAmountValue
    Public ReadOnly Property TotalAmount As IQBAmountType Implements IReceivePaymentAdd.TotalAmount
        Get
            Return _TotalAmount
        End Get
    End Property

    Private ReadOnly _PaymentMethodRef As New BaseRef
    Public ReadOnly Property PaymentMethodRef As IQBBaseRef Implements IReceivePaymentAdd.PaymentMethodRef
        Get
            Return _PaymentMethodRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements IReceivePaymentAdd.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _DepositToAccountRef As New BaseRef
    Public ReadOnly Property DepositToAccountRef As IQBBaseRef Implements IReceivePaymentAdd.DepositToAccountRef
        Get
            Return _DepositToAccountRef
        End Get
    End Property

    Private ReadOnly _ORApplyPayment As New ORApplyPayment
    Public ReadOnly Property ORApplyPayment As IORApplyPayment Implements IReceivePaymentAdd.ORApplyPayment
        Get
            Return _ORApplyPayment
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ReceivePaymentMod; every part is there to be set.</summary>
Public Class ReceivePaymentMod
    Implements IReceivePaymentMod

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("ReceivePaymentMod")
        End Get
    End Property

    Private ReadOnly _TxnID As New QBIDValue
    Public ReadOnly Property TxnID As IQBIDType Implements IReceivePaymentMod.TxnID
        Get
            Return _TxnID
        End Get
    End Property

    Private ReadOnly _EditSequence As New QBStringValue
    Public ReadOnly Property EditSequence As IQBStringType Implements IReceivePaymentMod.EditSequence
        Get
            Return _EditSequence
        End Get
    End Property

    Private ReadOnly _CustomerRef As New BaseRef
    Public ReadOnly Property CustomerRef As IQBBaseRef Implements IReceivePaymentMod.CustomerRef
        Get
            Return _CustomerRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements IReceivePaymentMod.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements IReceivePaymentMod.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _TotalAmount As New QBAmountValue
    Public ReadOnly Property TotalAmount As IQBAmountType Implements IReceivePaymentMod.TotalAmount
        Get
            Return _TotalAmount
        End Get
    End Property

    Private ReadOnly _PaymentMethodRef As New BaseRef
    Public ReadOnly Property PaymentMethodRef As IQBBaseRef Implements IReceivePaymentMod.PaymentMethodRef
        Get
            Return _PaymentMethodRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements IReceivePaymentMod.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _AppliedToTxnModList As New AppliedToTxnModList
    Public ReadOnly Property AppliedToTxnModList As IAppliedToTxnModList Implements IReceivePaymentMod.AppliedToTxnModList
        Get
            Return _AppliedToTxnModList
        End Get
    End Property
End Class

''' <summary>What the front end fills in for SalesReceiptLineAdd; every part is there to be set.</summary>
Public Class SalesReceiptLineAdd
    Implements ISalesReceiptLineAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("SalesReceiptLineAdd")
        End Get
    End Property

    Private ReadOnly _ItemRef As New BaseRef
    Public ReadOnly Property ItemRef As IQBBaseRef Implements ISalesReceiptLineAdd.ItemRef
        Get
            Return _ItemRef
        End Get
    End Property

    Private ReadOnly _Desc As New QBStringValue
    Public ReadOnly Property Desc As IQBStringType Implements ISalesReceiptLineAdd.Desc
        Get
            Return _Desc
        End Get
    End Property

    Private ReadOnly _Quantity As New QBQuanValue
    Public ReadOnly Property Quantity As IQBQuanType Implements ISalesReceiptLineAdd.Quantity
        Get
            Return _Quantity
        End Get
    End Property

    Private ReadOnly _Rate As New QBPriceValue
    Public ReadOnly Property Rate As IQBPriceType Implements ISalesReceiptLineAdd.Rate
        Get
            Return _Rate
        End Get
    End Property

    Private ReadOnly _Amount As New QBAmountValue
    Public ReadOnly Property Amount As IQBAmountType Implements ISalesReceiptLineAdd.Amount
        Get
            Return _Amount
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements ISalesReceiptLineAdd.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _SalesTaxCodeRef As New BaseRef
    Public ReadOnly Property SalesTaxCodeRef As IQBBaseRef Implements ISalesReceiptLineAdd.SalesTaxCodeRef
        Get
            Return _SalesTaxCodeRef
        End Get
    End Property
End Class

''' <summary>What the front end fills in for ORSalesReceiptLineAdd; every part is there to be set.</summary>
Public Class ORSalesReceiptLineAdd
    Implements IORSalesReceiptLineAdd

    Private ReadOnly _SalesReceiptLineAdd As New SalesReceiptLineAdd
    Public ReadOnly Property SalesReceiptLineAdd As ISalesReceiptLineAdd Implements IORSalesReceiptLineAdd.SalesReceiptLineAdd
        Get
            Return _SalesReceiptLineAdd
        End Get
    End Property
End Class

''' <summary>What the front end fills in for SalesReceiptAdd; every part is there to be set.</summary>
Public Class SalesReceiptAdd
    Implements ISalesReceiptAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("SalesReceiptAdd")
        End Get
    End Property

    Private ReadOnly _CustomerRef As New BaseRef
    Public ReadOnly Property CustomerRef As IQBBaseRef Implements ISalesReceiptAdd.CustomerRef
        Get
            Return _CustomerRef
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements ISalesReceiptAdd.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements ISalesReceiptAdd.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements ISalesReceiptAdd.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _BillAddress As New Address
    Public ReadOnly Property BillAddress As IAddress Implements ISalesReceiptAdd.BillAddress
        Get
            Return _BillAddress
        End Get
    End Property

    Private ReadOnly _ShipAddress As New Address
    Public ReadOnly Property ShipAddress As IAddress Implements ISalesReceiptAdd.ShipAddress
        Get
            Return _ShipAddress
        End Get
    End Property

    Private ReadOnly _CheckNumber As New QBStringValue
    Public ReadOnly Property CheckNumber As IQBStringType Implements ISalesReceiptAdd.CheckNumber
        Get
            Return _CheckNumber
        End Get
    End Property

    Private ReadOnly _PaymentMethodRef As New BaseRef
    Public ReadOnly Property PaymentMethodRef As IQBBaseRef Implements ISalesReceiptAdd.PaymentMethodRef
        Get
            Return _PaymentMethodRef
        End Get
    End Property

    Private ReadOnly _ItemSalesTaxRef As New BaseRef
    Public ReadOnly Property ItemSalesTaxRef As IQBBaseRef Implements ISalesReceiptAdd.ItemSalesTaxRef
        Get
            Return _ItemSalesTaxRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements ISalesReceiptAdd.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _DepositToAccountRef As New BaseRef
    Public ReadOnly Property DepositToAccountRef As IQBBaseRef Implements ISalesReceiptAdd.DepositToAccountRef
        Get
            Return _DepositToAccountRef
        End Get
    End Property

    Private ReadOnly _ORSalesReceiptLineAddList As New ORSalesReceiptLineAddList
    Public ReadOnly Property ORSalesReceiptLineAddList As IORSalesReceiptLineAddList Implements ISalesReceiptAdd.ORSalesReceiptLineAddList
        Get
            Return _ORSalesReceiptLineAddList
        End Get
    End Property
End Class

''' <summary>What the front end fills in for EstimateAdd; every part is there to be set.</summary>
Public Class EstimateAdd
    Implements IEstimateAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("EstimateAdd")
        End Get
    End Property

    Private ReadOnly _CustomerRef As New BaseRef
    Public ReadOnly Property CustomerRef As IQBBaseRef Implements IEstimateAdd.CustomerRef
        Get
            Return _CustomerRef
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements IEstimateAdd.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements IEstimateAdd.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements IEstimateAdd.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _BillAddress As New Address
    Public ReadOnly Property BillAddress As IAddress Implements IEstimateAdd.BillAddress
        Get
            Return _BillAddress
        End Get
    End Property

    Private ReadOnly _ShipAddress As New Address
    Public ReadOnly Property ShipAddress As IAddress Implements IEstimateAdd.ShipAddress
        Get
            Return _ShipAddress
        End Get
    End Property

    Private ReadOnly _IsActive As New QBBoolValue
    Public ReadOnly Property IsActive As IQBBoolType Implements IEstimateAdd.IsActive
        Get
            Return _IsActive
        End Get
    End Property

    Private ReadOnly _PONumber As New QBStringValue
    Public ReadOnly Property PONumber As IQBStringType Implements IEstimateAdd.PONumber
        Get
            Return _PONumber
        End Get
    End Property

    Private ReadOnly _TermsRef As New BaseRef
    Public ReadOnly Property TermsRef As IQBBaseRef Implements IEstimateAdd.TermsRef
        Get
            Return _TermsRef
        End Get
    End Property

    Private ReadOnly _DueDate As New QBDateValue
    Public ReadOnly Property DueDate As IQBDateType Implements IEstimateAdd.DueDate
        Get
            Return _DueDate
        End Get
    End Property

    Private ReadOnly _ItemSalesTaxRef As New BaseRef
    Public ReadOnly Property ItemSalesTaxRef As IQBBaseRef Implements IEstimateAdd.ItemSalesTaxRef
        Get
            Return _ItemSalesTaxRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements IEstimateAdd.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _IsToBeEmailed As New QBBoolValue
    Public ReadOnly Property IsToBeEmailed As IQBBoolType Implements IEstimateAdd.IsToBeEmailed
        Get
            Return _IsToBeEmailed
        End Get
    End Property
End Class

''' <summary>What the front end fills in for TimeTrackingAdd; every part is there to be set.</summary>
Public Class TimeTrackingAdd
    Implements ITimeTrackingAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("TimeTrackingAdd")
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements ITimeTrackingAdd.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _EntityRef As New BaseRef
    Public ReadOnly Property EntityRef As IQBBaseRef Implements ITimeTrackingAdd.EntityRef
        Get
            Return _EntityRef
        End Get
    End Property

    Private ReadOnly _CustomerRef As New BaseRef
    Public ReadOnly Property CustomerRef As IQBBaseRef Implements ITimeTrackingAdd.CustomerRef
        Get
            Return _CustomerRef
        End Get
    End Property

    Private ReadOnly _ItemServiceRef As New BaseRef
    Public ReadOnly Property ItemServiceRef As IQBBaseRef Implements ITimeTrackingAdd.ItemServiceRef
        Get
            Return _ItemServiceRef
        End Get
    End Property

    Private ReadOnly _Duration As New QBDurationValue
    Public ReadOnly Property Duration As IQBDurationType Implements ITimeTrackingAdd.Duration
        Get
            Return _Duration
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements ITimeTrackingAdd.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _Notes As New QBStringValue
    Public ReadOnly Property Notes As IQBStringType Implements ITimeTrackingAdd.Notes
        Get
            Return _Notes
        End Get
    End Property

    Private ReadOnly _BillableStatus As New QBENBillableStatusValue
    Public ReadOnly Property BillableStatus As IQBENBillableStatusType Implements ITimeTrackingAdd.BillableStatus
        Get
            Return _BillableStatus
        End Get
    End Property
End Class

''' <summary>What the front end fills in for PurchaseOrderAdd; every part is there to be set.</summary>
Public Class PurchaseOrderAdd
    Implements IPurchaseOrderAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("PurchaseOrderAdd")
        End Get
    End Property

    Private ReadOnly _VendorRef As New BaseRef
    Public ReadOnly Property VendorRef As IQBBaseRef Implements IPurchaseOrderAdd.VendorRef
        Get
            Return _VendorRef
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements IPurchaseOrderAdd.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _ShipToEntityRef As New BaseRef
    Public ReadOnly Property ShipToEntityRef As IQBBaseRef Implements IPurchaseOrderAdd.ShipToEntityRef
        Get
            Return _ShipToEntityRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements IPurchaseOrderAdd.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements IPurchaseOrderAdd.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _VendorAddress As New Address
    Public ReadOnly Property VendorAddress As IAddress Implements IPurchaseOrderAdd.VendorAddress
        Get
            Return _VendorAddress
        End Get
    End Property

    Private ReadOnly _ShipAddress As New Address
    Public ReadOnly Property ShipAddress As IAddress Implements IPurchaseOrderAdd.ShipAddress
        Get
            Return _ShipAddress
        End Get
    End Property

    Private ReadOnly _TermsRef As New BaseRef
    Public ReadOnly Property TermsRef As IQBBaseRef Implements IPurchaseOrderAdd.TermsRef
        Get
            Return _TermsRef
        End Get
    End Property

    Private ReadOnly _DueDate As New QBDateValue
    Public ReadOnly Property DueDate As IQBDateType Implements IPurchaseOrderAdd.DueDate
        Get
            Return _DueDate
        End Get
    End Property

    Private ReadOnly _ExpectedDate As New QBDateValue
    Public ReadOnly Property ExpectedDate As IQBDateType Implements IPurchaseOrderAdd.ExpectedDate
        Get
            Return _ExpectedDate
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements IPurchaseOrderAdd.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _VendorMsg As New QBStringValue
    Public ReadOnly Property VendorMsg As IQBStringType Implements IPurchaseOrderAdd.VendorMsg
        Get
            Return _VendorMsg
        End Get
    End Property

    Private ReadOnly _IsToBePrinted As New QBBoolValue
    Public ReadOnly Property IsToBePrinted As IQBBoolType Implements IPurchaseOrderAdd.IsToBePrinted
        Get
            Return _IsToBePrinted
        End Get
    End Property

    Private ReadOnly _IsToBeEmailed As New QBBoolValue
    Public ReadOnly Property IsToBeEmailed As IQBBoolType Implements IPurchaseOrderAdd.IsToBeEmailed
        Get
            Return _IsToBeEmailed
        End Get
    End Property
End Class

''' <summary>What the front end fills in for PurchaseOrderMod; every part is there to be set.</summary>
Public Class PurchaseOrderMod
    Implements IPurchaseOrderMod

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("PurchaseOrderMod")
        End Get
    End Property

    Private ReadOnly _TxnID As New QBIDValue
    Public ReadOnly Property TxnID As IQBIDType Implements IPurchaseOrderMod.TxnID
        Get
            Return _TxnID
        End Get
    End Property

    Private ReadOnly _EditSequence As New QBStringValue
    Public ReadOnly Property EditSequence As IQBStringType Implements IPurchaseOrderMod.EditSequence
        Get
            Return _EditSequence
        End Get
    End Property

    Private ReadOnly _VendorRef As New BaseRef
    Public ReadOnly Property VendorRef As IQBBaseRef Implements IPurchaseOrderMod.VendorRef
        Get
            Return _VendorRef
        End Get
    End Property

    Private ReadOnly _ClassRef As New BaseRef
    Public ReadOnly Property ClassRef As IQBBaseRef Implements IPurchaseOrderMod.ClassRef
        Get
            Return _ClassRef
        End Get
    End Property

    Private ReadOnly _ShipToEntityRef As New BaseRef
    Public ReadOnly Property ShipToEntityRef As IQBBaseRef Implements IPurchaseOrderMod.ShipToEntityRef
        Get
            Return _ShipToEntityRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements IPurchaseOrderMod.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements IPurchaseOrderMod.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _VendorAddress As New Address
    Public ReadOnly Property VendorAddress As IAddress Implements IPurchaseOrderMod.VendorAddress
        Get
            Return _VendorAddress
        End Get
    End Property

    Private ReadOnly _ShipAddress As New Address
    Public ReadOnly Property ShipAddress As IAddress Implements IPurchaseOrderMod.ShipAddress
        Get
            Return _ShipAddress
        End Get
    End Property

    Private ReadOnly _TermsRef As New BaseRef
    Public ReadOnly Property TermsRef As IQBBaseRef Implements IPurchaseOrderMod.TermsRef
        Get
            Return _TermsRef
        End Get
    End Property

    Private ReadOnly _DueDate As New QBDateValue
    Public ReadOnly Property DueDate As IQBDateType Implements IPurchaseOrderMod.DueDate
        Get
            Return _DueDate
        End Get
    End Property

    Private ReadOnly _ExpectedDate As New QBDateValue
    Public ReadOnly Property ExpectedDate As IQBDateType Implements IPurchaseOrderMod.ExpectedDate
        Get
            Return _ExpectedDate
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements IPurchaseOrderMod.Memo
        Get
            Return _Memo
        End Get
    End Property

    Private ReadOnly _VendorMsg As New QBStringValue
    Public ReadOnly Property VendorMsg As IQBStringType Implements IPurchaseOrderMod.VendorMsg
        Get
            Return _VendorMsg
        End Get
    End Property

    Private ReadOnly _IsToBePrinted As New QBBoolValue
    Public ReadOnly Property IsToBePrinted As IQBBoolType Implements IPurchaseOrderMod.IsToBePrinted
        Get
            Return _IsToBePrinted
        End Get
    End Property

    Private ReadOnly _IsToBeEmailed As New QBBoolValue
    Public ReadOnly Property IsToBeEmailed As IQBBoolType Implements IPurchaseOrderMod.IsToBeEmailed
        Get
            Return _IsToBeEmailed
        End Get
    End Property
End Class

''' <summary>What the front end fills in for BillAdd; every part is there to be set.</summary>
Public Class BillAdd
    Implements IBillAdd

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("BillAdd")
        End Get
    End Property

    Private ReadOnly _VendorRef As New BaseRef
    Public ReadOnly Property VendorRef As IQBBaseRef Implements IBillAdd.VendorRef
        Get
            Return _VendorRef
        End Get
    End Property

    Private ReadOnly _APAccountRef As New BaseRef
    Public ReadOnly Property APAccountRef As IQBBaseRef Implements IBillAdd.APAccountRef
        Get
            Return _APAccountRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements IBillAdd.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _DueDate As New QBDateValue
    Public ReadOnly Property DueDate As IQBDateType Implements IBillAdd.DueDate
        Get
            Return _DueDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements IBillAdd.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _VendorAddress As New Address
    Public ReadOnly Property VendorAddress As IAddress Implements IBillAdd.VendorAddress
        Get
            Return _VendorAddress
        End Get
    End Property

    Private ReadOnly _TermsRef As New BaseRef
    Public ReadOnly Property TermsRef As IQBBaseRef Implements IBillAdd.TermsRef
        Get
            Return _TermsRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements IBillAdd.Memo
        Get
            Return _Memo
        End Get
    End Property
End Class

''' <summary>What the front end fills in for BillMod; every part is there to be set.</summary>
Public Class BillMod
    Implements IBillMod

    Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
        Get
            Return New ObjectTypeValue("BillMod")
        End Get
    End Property

    Private ReadOnly _TxnID As New QBIDValue
    Public ReadOnly Property TxnID As IQBIDType Implements IBillMod.TxnID
        Get
            Return _TxnID
        End Get
    End Property

    Private ReadOnly _EditSequence As New QBStringValue
    Public ReadOnly Property EditSequence As IQBStringType Implements IBillMod.EditSequence
        Get
            Return _EditSequence
        End Get
    End Property

    Private ReadOnly _VendorRef As New BaseRef
    Public ReadOnly Property VendorRef As IQBBaseRef Implements IBillMod.VendorRef
        Get
            Return _VendorRef
        End Get
    End Property

    Private ReadOnly _APAccountRef As New BaseRef
    Public ReadOnly Property APAccountRef As IQBBaseRef Implements IBillMod.APAccountRef
        Get
            Return _APAccountRef
        End Get
    End Property

    Private ReadOnly _TxnDate As New QBDateValue
    Public ReadOnly Property TxnDate As IQBDateType Implements IBillMod.TxnDate
        Get
            Return _TxnDate
        End Get
    End Property

    Private ReadOnly _DueDate As New QBDateValue
    Public ReadOnly Property DueDate As IQBDateType Implements IBillMod.DueDate
        Get
            Return _DueDate
        End Get
    End Property

    Private ReadOnly _RefNumber As New QBStringValue
    Public ReadOnly Property RefNumber As IQBStringType Implements IBillMod.RefNumber
        Get
            Return _RefNumber
        End Get
    End Property

    Private ReadOnly _VendorAddress As New Address
    Public ReadOnly Property VendorAddress As IAddress Implements IBillMod.VendorAddress
        Get
            Return _VendorAddress
        End Get
    End Property

    Private ReadOnly _TermsRef As New BaseRef
    Public ReadOnly Property TermsRef As IQBBaseRef Implements IBillMod.TermsRef
        Get
            Return _TermsRef
        End Get
    End Property

    Private ReadOnly _Memo As New QBStringValue
    Public ReadOnly Property Memo As IQBStringType Implements IBillMod.Memo
        Get
            Return _Memo
        End Get
    End Property
End Class

End Namespace

Imports System.Xml

Namespace ObraVan.QuickBooks

    ''' <summary>
    ''' Presents a customer element from qbXML as an ICustomerRet. Every child element is read once
    ''' in the constructor. Properties build new wrapper objects on each call from the cached
    ''' values.
    ''' </summary>
    Public Class XmlCustomer
        Implements Interop.QBFC16.ICustomerRet

        ''' <summary>
        ''' Holds the element given to the constructor. After construction, every property reads
        ''' only the two dictionaries and never goes back to this node.
        ''' </summary>
        Private _parentNode As XmlNode

        ''' <summary>
        ''' Holds the text children by element name. Scalar properties look up their values here.
        ''' </summary>
        Private _stringList As Dictionary(Of String, String)
        ''' <summary>
        ''' Holds the Ref, Address and AddressBlock elements, kept as nodes for the ref and address
        ''' wrappers.
        ''' </summary>
        Private _nodeList As Dictionary(Of String, XmlNode)

        ''' <summary>
        ''' Each child element name must be unique. Dictionary.Add throws ArgumentException on a
        ''' repeated name, so the object is never built.
        ''' </summary>
        Public Sub New(ByVal pXmlNode As XmlNode)
            _parentNode = pXmlNode

            ' Both dictionaries use the default comparer, so keys are case-sensitive. A child
            ' spelled "balance" is stored under that spelling, and Balance still falls back to an
            ' empty QBAmount.
            _stringList = New Dictionary(Of String, String)
            _nodeList = New Dictionary(Of String, XmlNode)

            ' ChildNodes lists every direct child node, not only elements, and nested elements
            ' never become keys of their own. A comment child is stored in _stringList under
            ' "#comment", so two comments inside one customer element repeat that key and make the
            ' constructor throw, just as a repeated element does.
            For Each ChildNode As XmlNode In _parentNode.ChildNodes
                ' The Ref test runs first, so any name ending in "Ref" is stored as a node
                ' whatever else it ends with.
                If ChildNode.Name.EndsWith("Ref") Then
                    ' Routing goes by name suffix only, so an element such as CurrencyRef is
                    ' stored here even though its property throws. The dictionary holds the node
                    ' object itself, the same instance that sits in the source document.
                    _nodeList.Add(ChildNode.Name, ChildNode)
                ElseIf ChildNode.Name = "CreditCardInfo" Then
                    ' CreditCardInfo is matched by its exact name because it ends in neither "Ref"
                    ' nor "Address". Without this branch it would fall to the else branch and be
                    ' flattened into one string of its concatenated child texts.
                    _nodeList.Add(ChildNode.Name, ChildNode)
                ElseIf ChildNode.Name.EndsWith("Address") OrElse ChildNode.Name.EndsWith("AddressBlock") Then
                    ' ShipToAddress is dropped completely: it goes into neither dictionary, and
                    ' ShipToAddressList throws. This keeps it out of ShipAddress and
                    ' ShipAddressBlock.
                    If ChildNode.Name <> "ShipToAddress" Then
                        ' BillAddress and BillAddressBlock each end in an accepted suffix and are
                        ' kept as separate nodes. ShipToAddressName ends in "Name", so it skips
                        ' this branch and lands in _stringList as text. Because ShipToAddress is
                        ' filtered out before Add, several ShipToAddress children never trigger
                        ' the duplicate-key exception.
                        _nodeList.Add(ChildNode.Name, ChildNode)
                    End If
                Else
                    ' InnerText resolves escaped markup. Text stored as "A &amp; B" comes back from
                    ' these properties as "A & B".
                    _stringList.Add(ChildNode.Name, ChildNode.InnerText)
                End If
            Next
        End Sub

        ''' <summary>
        ''' String properties never return Nothing. A missing element gives a QBString over "", so
        ''' IsSet is False and IsEmpty is True.
        ''' </summary>
        Public ReadOnly Property AccountNumber As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.AccountNumber
            Get
                ' Each read copies the string cached at construction into a fresh wrapper. Calling
                ' SetValue on the returned QBString changes only that wrapper, and the next read
                ' of AccountNumber starts again from the cached text.
                If _stringList.ContainsKey("AccountNumber") Then
                    Return New QBString(_stringList.Item("AccountNumber"))
                Else
                    ' A present but empty element such as <AccountNumber/> stores "" through
                    ' InnerText. Callers therefore cannot tell it apart from an absent element.
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property AltContact As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.AltContact
            Get
                ' ContainsKey followed by Item is two lookups. The Item call cannot throw here,
                ' because the same key has just passed ContainsKey and the dictionaries are never
                ' changed after construction.
                If _stringList.ContainsKey("AltContact") Then
                    Return New QBString(_stringList.Item("AltContact"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property AltPhone As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.AltPhone
            Get
                ' Text is stored exactly as it appears inside the element. No trimming or format
                ' check happens here, so spaces around a phone number are kept.
                If _stringList.ContainsKey("AltPhone") Then
                    Return New QBString(_stringList.Item("AltPhone"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Amounts are passed through as raw XML text. An absent Balance gives a QBAmount built
        ''' from "".
        ''' </summary>
        Public ReadOnly Property Balance As Interop.QBFC16.IQBAmountType Implements Interop.QBFC16.ICustomerRet.Balance
            Get
                ' The text is not parsed here, so a value such as "1234.50" reaches QBAmount
                ' unchanged. Any conversion is left to QBAmount, and the constructor never fails
                ' on a malformed amount.
                If _stringList.ContainsKey("Balance") Then
                    Return New QBAmount(_stringList.Item("Balance"))
                Else
                    Return New QBAmount(String.Empty)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Unlike the scalar properties, address and ref properties return Nothing when the element
        ''' is absent. Callers must check for Nothing before reading fields.
        ''' </summary>
        Public ReadOnly Property BillAddress As Interop.QBFC16.IAddress Implements Interop.QBFC16.ICustomerRet.BillAddress
            Get
                ' Each read wraps the stored node in a new QBAddress. Two reads therefore return
                ' two distinct objects over the same node, so compare field values rather than
                ' references.
                If _nodeList.ContainsKey("BillAddress") Then
                    Return New QBAddress(_nodeList.Item("BillAddress"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property BillAddressBlock As Interop.QBFC16.IAddressBlock Implements Interop.QBFC16.ICustomerRet.BillAddressBlock
            Get
                ' This is independent of BillAddress. A record may carry either element, both or
                ' neither, and each property checks only its own key.
                If _nodeList.ContainsKey("BillAddressBlock") Then
                    Return New QBAddressBlock(_nodeList.Item("BillAddressBlock"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property CompanyName As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.CompanyName
            Get
                ' The text is read as stored and is not combined with FirstName or LastName. An
                ' element without CompanyName gives an empty wrapper even when the name parts are
                ' present.
                If _stringList.ContainsKey("CompanyName") Then
                    Return New QBString(_stringList.Item("CompanyName"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property Contact As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Contact
            Get
                If _stringList.ContainsKey("Contact") Then
                    Return New QBString(_stringList.Item("Contact"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        ''' <summary>
        ''' The constructor stores CreditCardInfo in the node list, so this property returns
        ''' Nothing only when the element is absent.
        ''' </summary>
        Public ReadOnly Property CreditCardInfo As Interop.QBFC16.ICreditCardInfo Implements Interop.QBFC16.ICustomerRet.CreditCardInfo
            Get
                If _nodeList.ContainsKey("CreditCardInfo") Then
                    Return New QBCreditCardInfo(_nodeList.Item("CreditCardInfo"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property CreditLimit As Interop.QBFC16.IQBAmountType Implements Interop.QBFC16.ICustomerRet.CreditLimit
            Get
                ' CreditLimit is read on its own and is never compared with Balance or
                ' TotalBalance here. Missing and empty elements both reach QBAmount as "".
                If _stringList.ContainsKey("CreditLimit") Then
                    Return New QBAmount(_stringList.Item("CreditLimit"))
                Else
                    Return New QBAmount(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property CustomerTypeRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.CustomerTypeRef
            Get
                ' This lands in _nodeList only because of its Ref suffix. QBBaseRef receives the
                ' whole element, with whatever children it has.
                If _nodeList.ContainsKey("CustomerTypeRef") Then
                    Return New QBBaseRef(_nodeList.Item("CustomerTypeRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Properties that throw QBNotImplementedException must not be touched by generic code that
        ''' walks every ICustomerRet member.
        ''' </summary>
        Public ReadOnly Property DataExtRetList As Interop.QBFC16.IDataExtRetList Implements Interop.QBFC16.ICustomerRet.DataExtRetList
            Get
                ' The constructor still files any data extension children. A DataExtRet child goes
                ' to _stringList as flattened text, so two of them in one customer repeat the key
                ' and throw during construction.
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property DeliveryMethod As Interop.QBFC16.IQBENDeliveryMethodType Implements Interop.QBFC16.ICustomerRet.DeliveryMethod
            Get
                ' This is stored as plain text because its name matches no suffix rule. The enum
                ' text is passed to QBENDeliveryMethod without any mapping here, and an absent
                ' element gives "".
                If _stringList.ContainsKey("DeliveryMethod") Then
                    Return New QBENDeliveryMethod(_stringList.Item("DeliveryMethod"))
                Else
                    Return New QBENDeliveryMethod(String.Empty)
                End If
            End Get
        End Property

        ''' <summary>
        ''' A missing EditSequence gives an empty wrapper with IsSet = False. A caller testing IsSet
        ''' sees this the same way as an SDK record without the field.
        ''' </summary>
        Public ReadOnly Property EditSequence As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.EditSequence
            Get
                If _stringList.ContainsKey("EditSequence") Then
                    Return New QBString(_stringList.Item("EditSequence"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property Email As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Email
            Get
                If _stringList.ContainsKey("Email") Then
                    Return New QBString(_stringList.Item("Email"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property Fax As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Fax
            Get
                If _stringList.ContainsKey("Fax") Then
                    Return New QBString(_stringList.Item("Fax"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property FirstName As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.FirstName
            Get
                If _stringList.ContainsKey("FirstName") Then
                    Return New QBString(_stringList.Item("FirstName"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property FullName As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.FullName
            Get
                ' FullName is read straight from its own element and is not assembled here from
                ' Name and ParentRef. Each of the three comes from a separate key.
                If _stringList.ContainsKey("FullName") Then
                    Return New QBString(_stringList.Item("FullName"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Booleans are passed as the raw XML text, such as "true". An absent element gives a
        ''' QBBool built from "".
        ''' </summary>
        Public ReadOnly Property IsActive As Interop.QBFC16.IQBBoolType Implements Interop.QBFC16.ICustomerRet.IsActive
            Get
                ' No conversion happens here. Text such as "false" or "0" reaches QBBool exactly
                ' as written, and an absent element reaches it as "".
                If _stringList.ContainsKey("IsActive") Then
                    Return New QBBool(_stringList.Item("IsActive"))
                Else
                    Return New QBBool(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property IsStatementWithParent As Interop.QBFC16.IQBBoolType Implements Interop.QBFC16.ICustomerRet.IsStatementWithParent
            Get
                If _stringList.ContainsKey("IsStatementWithParent") Then
                    Return New QBBool(_stringList.Item("IsStatementWithParent"))
                Else
                    Return New QBBool(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property ItemSalesTaxRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.ItemSalesTaxRef
            Get
                ' This returns Nothing when absent, while SalesTaxCountry and the other scalar
                ' properties always return a wrapper, so callers need two different checks.
                If _nodeList.ContainsKey("ItemSalesTaxRef") Then
                    Return New QBBaseRef(_nodeList.Item("ItemSalesTaxRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property JobDesc As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.JobDesc
            Get
                ' Unlike Notes, no line-break conversion is applied here. A multi-line JobDesc
                ' keeps the LF-only breaks that XML parsing produces.
                If _stringList.ContainsKey("JobDesc") Then
                    Return New QBString(_stringList.Item("JobDesc"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Dates are passed as the raw XML text, unparsed. Conversion is left to QBDate, including
        ''' for the empty string used when the element is absent.
        ''' </summary>
        Public ReadOnly Property JobEndDate As Interop.QBFC16.IQBDateType Implements Interop.QBFC16.ICustomerRet.JobEndDate
            Get
                If _stringList.ContainsKey("JobEndDate") Then
                    Return New QBDate(_stringList.Item("JobEndDate"))
                Else
                    Return New QBDate(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property JobProjectedEndDate As Interop.QBFC16.IQBDateType Implements Interop.QBFC16.ICustomerRet.JobProjectedEndDate
            Get
                ' This is read independently of JobStartDate and JobEndDate, and nothing here
                ' checks the order of the three dates.
                If _stringList.ContainsKey("JobProjectedEndDate") Then
                    Return New QBDate(_stringList.Item("JobProjectedEndDate"))
                Else
                    Return New QBDate(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property JobStartDate As Interop.QBFC16.IQBDateType Implements Interop.QBFC16.ICustomerRet.JobStartDate
            Get
                If _stringList.ContainsKey("JobStartDate") Then
                    Return New QBDate(_stringList.Item("JobStartDate"))
                Else
                    Return New QBDate(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property JobStatus As Interop.QBFC16.IQBENJobStatusType Implements Interop.QBFC16.ICustomerRet.JobStatus
            Get
                ' This throws even when a JobStatus element is present. The constructor still
                ' stores that text in _stringList, but no member exposes it.
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property JobTypeRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.JobTypeRef
            Get
                If _nodeList.ContainsKey("JobTypeRef") Then
                    Return New QBBaseRef(_nodeList.Item("JobTypeRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property LastName As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.LastName
            Get
                If _stringList.ContainsKey("LastName") Then
                    Return New QBString(_stringList.Item("LastName"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        ''' <summary>
        ''' ListID has no fallback. A customer element without a ListID child makes this property
        ''' throw KeyNotFoundException.
        ''' </summary>
        Public ReadOnly Property ListID As Interop.QBFC16.IQBIDType Implements Interop.QBFC16.ICustomerRet.ListID
            Get
                ' Unlike the other scalars, this has no ContainsKey guard. An empty <ListID/> is
                ' still a key, so it yields a QBID over "" whose IsSet is False rather than an
                ' exception.
                Return New QBID(_stringList.Item("ListID"))
            End Get
        End Property

        Public ReadOnly Property MiddleName As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.MiddleName
            Get
                If _stringList.ContainsKey("MiddleName") Then
                    Return New QBString(_stringList.Item("MiddleName"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property Mobile As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Mobile
            Get
                If _stringList.ContainsKey("Mobile") Then
                    Return New QBString(_stringList.Item("Mobile"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property Name As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Name
            Get
                ' Name and FullName are separate keys. An element that lacks one does not fall
                ' back to the other, and the missing one comes back as an empty wrapper.
                If _stringList.ContainsKey("Name") Then
                    Return New QBString(_stringList.Item("Name"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property Notes As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Notes
            Get
                ' Only this property converts line breaks. Replace acts on every LF regardless of
                ' what precedes it, so a CR LF pair already in the stored text would become CR CR
                ' LF.
                If _stringList.ContainsKey("Notes") Then
                    ' XML parsing normalizes line breaks to LF, so they are widened back to CRLF.
                    ' For example, "line1" LF "line2" becomes "line1" CR LF "line2".
                    Return New QBString(Replace(_stringList.Item("Notes"), vbLf, vbCrLf))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property Pager As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Pager
            Get
                If _stringList.ContainsKey("Pager") Then
                    Return New QBString(_stringList.Item("Pager"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property ParentRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.ParentRef
            Get
                ' ParentRef is present only when the element has a ParentRef child. Sublevel is
                ' read separately and is never checked against it.
                If _nodeList.ContainsKey("ParentRef") Then
                    Return New QBBaseRef(_nodeList.Item("ParentRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property Phone As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Phone
            Get
                If _stringList.ContainsKey("Phone") Then
                    Return New QBString(_stringList.Item("Phone"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property PreferredPaymentMethodRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.PreferredPaymentMethodRef
            Get
                ' This follows the same rule as the other Ref properties: it returns Nothing when
                ' absent and a fresh QBBaseRef over the stored node otherwise.
                If _nodeList.ContainsKey("PreferredPaymentMethodRef") Then
                    Return New QBBaseRef(_nodeList.Item("PreferredPaymentMethodRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property PriceLevelRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.PriceLevelRef
            Get
                If _nodeList.ContainsKey("PriceLevelRef") Then
                    Return New QBBaseRef(_nodeList.Item("PriceLevelRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property PrintAs As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.PrintAs
            Get
                If _stringList.ContainsKey("PrintAs") Then
                    Return New QBString(_stringList.Item("PrintAs"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property ResaleNumber As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.ResaleNumber
            Get
                If _stringList.ContainsKey("ResaleNumber") Then
                    Return New QBString(_stringList.Item("ResaleNumber"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property SalesRepRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.SalesRepRef
            Get
                If _nodeList.ContainsKey("SalesRepRef") Then
                    Return New QBBaseRef(_nodeList.Item("SalesRepRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property SalesTaxCodeRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.SalesTaxCodeRef
            Get
                If _nodeList.ContainsKey("SalesTaxCodeRef") Then
                    Return New QBBaseRef(_nodeList.Item("SalesTaxCodeRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property SalesTaxCountry As Interop.QBFC16.IQBENSalesTaxCountryType Implements Interop.QBFC16.ICustomerRet.SalesTaxCountry
            Get
                ' Like DeliveryMethod, this is stored as plain text and handed unchanged to its
                ' enum wrapper. An absent element gives a wrapper over "" rather than Nothing.
                If _stringList.ContainsKey("SalesTaxCountry") Then
                    Return New QBENSalesTaxCountry(_stringList.Item("SalesTaxCountry"))
                Else
                    Return New QBENSalesTaxCountry(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property Salutation As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Salutation
            Get
                If _stringList.ContainsKey("Salutation") Then
                    Return New QBString(_stringList.Item("Salutation"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property ShipToAddressName As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.ShipToAddressName
            Get
                ' Its name ends in "Name", so the constructor keeps it as text even though the
                ' ShipToAddress elements themselves are dropped.
                If _stringList.ContainsKey("ShipToAddressName") Then
                    Return New QBString(_stringList.Item("ShipToAddressName"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        ''' <summary>
        ''' ShipAddress is read only from a ShipAddress element. ShipToAddress elements are never
        ''' used here.
        ''' </summary>
        Public ReadOnly Property ShipAddress As Interop.QBFC16.IAddress Implements Interop.QBFC16.ICustomerRet.ShipAddress
            Get
                If _nodeList.ContainsKey("ShipAddress") Then
                    Return New QBAddress(_nodeList.Item("ShipAddress"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ShipAddressBlock As Interop.QBFC16.IAddressBlock Implements Interop.QBFC16.ICustomerRet.ShipAddressBlock
            Get
                ' ShipToAddress elements are not a fallback here either. Only an element named
                ' exactly ShipAddressBlock is returned.
                If _nodeList.ContainsKey("ShipAddressBlock") Then
                    Return New QBAddressBlock(_nodeList.Item("ShipAddressBlock"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Sublevel is raw XML text passed to QBInt. An absent element gives QBInt over "", not 0.
        ''' </summary>
        Public ReadOnly Property Sublevel As Interop.QBFC16.IQBIntType Implements Interop.QBFC16.ICustomerRet.Sublevel
            Get
                If _stringList.ContainsKey("Sublevel") Then
                    ' There is no numeric check here. Text such as "2", or any other string,
                    ' reaches QBInt unchanged.
                    Return New QBInt(_stringList.Item("Sublevel"))
                Else
                    Return New QBInt(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property Suffix As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Suffix
            Get
                If _stringList.ContainsKey("Suffix") Then
                    Return New QBString(_stringList.Item("Suffix"))
                Else
                    Return New QBString(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property TermsRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.TermsRef
            Get
                If _nodeList.ContainsKey("TermsRef") Then
                    Return New QBBaseRef(_nodeList.Item("TermsRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Timestamps keep the XML text, including any offset, for QBDateTime to interpret.
        ''' </summary>
        Public ReadOnly Property TimeCreated As Interop.QBFC16.IQBDateTimeType Implements Interop.QBFC16.ICustomerRet.TimeCreated
            Get
                If _stringList.ContainsKey("TimeCreated") Then
                    Return New QBDateTime(_stringList.Item("TimeCreated"))
                Else
                    Return New QBDateTime(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property TimeModified As Interop.QBFC16.IQBDateTimeType Implements Interop.QBFC16.ICustomerRet.TimeModified
            Get
                ' This is read independently of TimeCreated, and nothing here checks that it is
                ' the later of the two.
                If _stringList.ContainsKey("TimeModified") Then
                    Return New QBDateTime(_stringList.Item("TimeModified"))
                Else
                    Return New QBDateTime(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property TotalBalance As Interop.QBFC16.IQBAmountType Implements Interop.QBFC16.ICustomerRet.TotalBalance
            Get
                ' The value is read directly from its own element and is not computed here from
                ' Balance. The two amounts can differ, and both are passed through as text.
                If _stringList.ContainsKey("TotalBalance") Then
                    Return New QBAmount(_stringList.Item("TotalBalance"))
                Else
                    Return New QBAmount(String.Empty)
                End If
            End Get
        End Property

        Public ReadOnly Property CurrencyRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.CurrencyRef
            Get
                ' This throws even when a CurrencyRef element exists, although the constructor has
                ' already stored that element in _nodeList because of its Ref suffix.
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property ExternalGUID As Interop.QBFC16.IQBGUIDType Implements Interop.QBFC16.ICustomerRet.ExternalGUID
            Get
                ' Any ExternalGUID child matches no suffix rule and is stored in _stringList as
                ' text, but it is never read.
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property TaxRegistrationNumber As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.TaxRegistrationNumber
            Get
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property Type As Interop.QBFC16.IObjectType Implements Interop.QBFC16.IQBBase.Type
            Get
                ' This implements IQBBase.Type rather than an ICustomerRet member. Code that asks
                ' the object for its type gets an exception, not a value.
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property AdditionalContactRefList As Interop.QBFC16.IQBBaseRefList Implements Interop.QBFC16.ICustomerRet.AdditionalContactRefList
            Get
                ' AdditionalContactRef children end in "Ref", so the constructor puts them in
                ' _nodeList. A second one with the same name throws there, before this property
                ' can ever be read.
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property AdditionalNotesRetList As Interop.QBFC16.IAdditionalNotesRetList Implements Interop.QBFC16.ICustomerRet.AdditionalNotesRetList
            Get
                ' AdditionalNotesRet children are flattened into _stringList as concatenated text,
                ' and more than one of them makes the constructor throw on the repeated key.
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property Cc As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.Cc
            Get
                ' A Cc element would be stored as text but is not exposed. Reading the property
                ' throws, even though the value is cached.
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property ClassRef As Interop.QBFC16.IQBBaseRef Implements Interop.QBFC16.ICustomerRet.ClassRef
            Get
                ' ClassRef is implemented, unlike most of its neighbours, and returns Nothing when
                ' absent, as the other Ref properties do.
                If _nodeList.ContainsKey("ClassRef") Then
                    Return New QBBaseRef(_nodeList.Item("ClassRef"))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ContactsRetList As Interop.QBFC16.IContactsRetList Implements Interop.QBFC16.ICustomerRet.ContactsRetList
            Get
                ' ContactsRet children are flattened like the other list items, so two of them in
                ' one customer throw during construction.
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property JobTitle As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICustomerRet.JobTitle
            Get
                Throw New QBNotImplementedException
            End Get
        End Property

        Public ReadOnly Property PreferredDeliveryMethod As Interop.QBFC16.IQBENPreferredDeliveryMethodType Implements Interop.QBFC16.ICustomerRet.PreferredDeliveryMethod
            Get
                Throw New QBNotImplementedException
            End Get
        End Property

        ''' <summary>
        ''' This always throws, because the constructor discards ShipToAddress elements.
        ''' </summary>
        Public ReadOnly Property ShipToAddressList As Interop.QBFC16.IShipToAddressList Implements Interop.QBFC16.ICustomerRet.ShipToAddressList
            Get
                Throw New QBNotImplementedException
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Flattens every child of a ref-style element into name/text pairs. As in XmlCustomer, a
    ''' repeated child name throws ArgumentException.
    ''' </summary>
    Public Class QBXmlRefBase

        ''' <summary>
        ''' This holds the element given to the constructor. Derived classes can read it directly,
        ''' as well as the flattened pairs.
        ''' </summary>
        Protected _parentNode As XmlNode
        Protected _stringList As Dictionary(Of String, String)

        ''' <summary>
        ''' The constructor is Protected, so only derived classes can build this type, and the
        ''' element's own name is never inspected. For example, a ref element with children ListID
        ''' "X" and FullName "Y" gives the two entries ListID→"X" and FullName→"Y".
        ''' </summary>
        Protected Sub New(ByVal pXmlNode As XmlNode)
            _parentNode = pXmlNode
            _stringList = New Dictionary(Of String, String)
            For Each ChildNode As XmlNode In _parentNode.ChildNodes
                ' A child that has nested elements is stored as the concatenation of all its
                ' descendant text. For example, <A><B>1</B><C>2</C></A> stores A → "12".
                _stringList.Add(ChildNode.Name, ChildNode.InnerText)
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Minimal IQBIDType over a String, built for values taken from XML.
    ''' </summary>
    Public Class QBID
        Implements Interop.QBFC16.IQBIDType

        Private _value As String

        ''' <summary>
        ''' Nothing is stored as given, so a QBID built from Nothing starts with both IsSet and
        ''' IsEmpty False.
        ''' </summary>
        Sub New(pValue As String)
            _value = pValue
        End Sub

        ''' <summary>
        ''' True only for "". Nothing is not empty. After Unset, both IsEmpty and IsSet return
        ''' False.
        ''' </summary>
        Public Function IsEmpty() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsEmpty
            Return _value IsNot Nothing AndAlso _value.Length = 0
        End Function

        ''' <summary>
        ''' Both Nothing and "" count as not set. So a QBID over "" has IsEmpty = True and IsSet =
        ''' False.
        ''' </summary>
        Public Function IsSet() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsSet
            ' Worked cases: Nothing gives False, "" gives False, and "abc" gives True.
            Return Not String.IsNullOrEmpty(_value)
        End Function

        Public Sub SetEmpty() Implements Interop.QBFC16.IBasicPropertyType.SetEmpty
            ' After SetEmpty, IsEmpty returns True and IsSet returns False.
            _value = String.Empty
        End Sub

        Public Sub Unset() Implements Interop.QBFC16.IBasicPropertyType.Unset
            ' Unset differs from SetEmpty only in what IsEmpty reports: False after Unset, True
            ' after SetEmpty.
            _value = Nothing
        End Sub

        ''' <summary>
        ''' With no macro support, the macro variants return and store the same plain value.
        ''' </summary>
        Public Function GetValue() As String Implements Interop.QBFC16.IQBIDType.GetValue
            ' GetValue returns Nothing after Unset and "" after SetEmpty.
            Return _value
        End Function

        Public Function GetValueUseMacro() As String Implements Interop.QBFC16.IQBIDType.GetValueUseMacro
            Return _value
        End Function

        ''' <summary>
        ''' These members satisfy the second interface, IQBIDType, which redeclares the same names.
        ''' They forward to the IBasicPropertyType versions so both interfaces behave the same.
        ''' </summary>
        Public Function IsEmpty1() As Boolean Implements Interop.QBFC16.IQBIDType.IsEmpty
            Return IsEmpty()
        End Function

        Public Function IsSet1() As Boolean Implements Interop.QBFC16.IQBIDType.IsSet
            Return IsSet()
        End Function

        Public Function IsSetUseMacro() As Boolean Implements Interop.QBFC16.IQBIDType.IsSetUseMacro
            ' IsSetUseMacro gives the plain IsSet result.
            Return IsSet()
        End Function

        Public Sub SetEmpty1() Implements Interop.QBFC16.IQBIDType.SetEmpty
            SetEmpty()
        End Sub

        Public Sub SetValue(val As String) Implements Interop.QBFC16.IQBIDType.SetValue
            ' SetValue stores any string, including Nothing or "", so it can also leave the object
            ' unset or empty. There is no length or format check.
            _value = val
        End Sub

        Public Sub SetValueUseMacro(val As String) Implements Interop.QBFC16.IQBIDType.SetValueUseMacro
            _value = val
        End Sub

        Public Sub Unset1() Implements Interop.QBFC16.IQBIDType.Unset
            Unset()
        End Sub
    End Class

    ''' <summary>
    ''' Minimal IQBStringType over a String. It follows the same empty and set rules as QBID.
    ''' </summary>
    Public Class QBString
        Implements Interop.QBFC16.IQBStringType

        ''' <summary>
        ''' The initializer runs before the constructor body, which then always replaces it with the
        ''' argument.
        ''' </summary>
        Private _value As String = String.Empty

        ''' <summary>
        ''' The constructor overwrites the String.Empty initializer, so passing Nothing leaves
        ''' _value as Nothing. IsEmpty is then False and IsSet is False.
        ''' </summary>
        Public Sub New(pValue As String)
            _value = pValue
        End Sub

        Public Function IsEmpty() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsEmpty
            ' The VB = operator on strings treats Nothing and "" as equal. IsEmpty therefore
            ' returns True both for "" and for Nothing, including after Unset, whereas QBID's
            ' IsEmpty is False for Nothing.
            Return _value = String.Empty
        End Function

        Public Function IsSet() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsSet
            ' IsSet uses the same test as QBID, so Nothing and "" both count as not set.
            Return Not String.IsNullOrEmpty(_value)
        End Function

        Public Sub SetEmpty() Implements Interop.QBFC16.IBasicPropertyType.SetEmpty
            _value = String.Empty
        End Sub

        Public Sub Unset() Implements Interop.QBFC16.IBasicPropertyType.Unset
            ' After Unset, GetValue returns Nothing, but IsEmpty still returns True because of the
            ' string comparison IsEmpty uses.
            _value = Nothing
        End Sub

        ''' <summary>
        ''' Always reports "1000", whatever the field or edition. It is not a real QuickBooks field
        ''' limit.
        ''' </summary>
        Public Function GetMaxLength() As String Implements Interop.QBFC16.IQBStringType.GetMaxLength
            ' The limit is returned as a string, and SetValue never checks values against it.
            Return "1000"
        End Function

        Public Function GetMaxLengthByEdition(qbEdition As Interop.QBFC16.ENQuickBooksEdition) As String Implements Interop.QBFC16.IQBStringType.GetMaxLengthByEdition
            ' The edition argument is ignored, so every edition gets the same answer as
            ' GetMaxLength.
            Return "1000"
        End Function

        Public Function GetValue() As String Implements Interop.QBFC16.IQBStringType.GetValue
            ' GetValue returns Nothing after Unset or when the wrapper was built from Nothing, so
            ' callers that need a String should check it.
            Return _value
        End Function

        Public Function IsEmpty1() As Boolean Implements Interop.QBFC16.IQBStringType.IsEmpty
            Return IsEmpty()
        End Function

        Public Function IsSet1() As Boolean Implements Interop.QBFC16.IQBStringType.IsSet
            Return IsSet()
        End Function

        Public Sub SetEmpty1() Implements Interop.QBFC16.IQBStringType.SetEmpty
            SetEmpty()
        End Sub

        Public Sub SetValue(val As String) Implements Interop.QBFC16.IQBStringType.SetValue
            ' There is no length check against GetMaxLength. Any string, including Nothing, is
            ' stored as given.
            _value = val
        End Sub

        Public Sub Unset1() Implements Interop.QBFC16.IQBStringType.Unset
            Unset()
        End Sub
    End Class

End Namespace

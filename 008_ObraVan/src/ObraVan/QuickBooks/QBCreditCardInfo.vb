' Exposes card details from an XML node through the QBFC16 ICreditCardInfo interface, reading each
' field by element name from the inherited `_stringList`. Text fields come back as QBString, and
' the expiration month and year as QBInt, with a new object on each read. Absent fields yield an
' empty QBString, or a QBInt built from String.Empty.
Namespace ObraVan.QuickBooks
Public Class QBCreditCardInfo
    Inherits QBXmlRefBase
    Implements Interop.QBFC16.ICreditCardInfo
    Public Sub New(pXmlNode As Xml.XmlNode)
        MyBase.New(pXmlNode)
    End Sub

    Public ReadOnly Property CreditCardAddress As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICreditCardInfo.CreditCardAddress
        Get
            If _stringList.ContainsKey("CreditCardAddress") Then Return New QBString(_stringList.Item("CreditCardAddress"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property CreditCardNumber As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICreditCardInfo.CreditCardNumber
        Get
            If _stringList.ContainsKey("CreditCardNumber") Then Return New QBString(_stringList.Item("CreditCardNumber"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property CreditCardPostalCode As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICreditCardInfo.CreditCardPostalCode
        Get
            If _stringList.ContainsKey("CreditCardPostalCode") Then Return New QBString(_stringList.Item("CreditCardPostalCode"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property ExpirationMonth As Interop.QBFC16.IQBIntType Implements Interop.QBFC16.ICreditCardInfo.ExpirationMonth
        Get
            ' QBInt parses the text. A missing element passes String.Empty, which fails
            ' Integer.TryParse and gives 0, so an absent month reads as empty. A month element
            ' holding 0, or non-numeric text, ends the same way.
            If _stringList.ContainsKey("ExpirationMonth") Then Return New QBInt(_stringList.Item("ExpirationMonth"))
            Return New QBInt(String.Empty)
        End Get
    End Property

    Public ReadOnly Property ExpirationYear As Interop.QBFC16.IQBIntType Implements Interop.QBFC16.ICreditCardInfo.ExpirationYear
        Get
            ' This takes the same path as the month. For example, the text 30 gives GetValue 30
            ' and IsSet True, while a missing element gives 0 and IsEmpty True.
            If _stringList.ContainsKey("ExpirationYear") Then Return New QBInt(_stringList.Item("ExpirationYear"))
            Return New QBInt(String.Empty)
        End Get
    End Property

    Public ReadOnly Property NameOnCard As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.ICreditCardInfo.NameOnCard
        Get
            If _stringList.ContainsKey("NameOnCard") Then Return New QBString(_stringList.Item("NameOnCard"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Type As Interop.QBFC16.IObjectType Implements Interop.QBFC16.IQBBase.Type
        Get
            Throw New QBNotImplementedException
        End Get
    End Property
End Class
End Namespace

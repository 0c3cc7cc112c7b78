' Exposes the five free-form lines of an address block from an XML node through the QBFC16
' IAddressBlock interface. It uses the same lookup as QBAddress: each getter checks `_stringList`
' for its element name and wraps the text, or String.Empty when absent, in a new QBString. Unlike
' QBAddress it has no city, state, postal code, country or note fields.
Namespace ObraVan.QuickBooks
Public Class QBAddressBlock
    Inherits QBXmlRefBase
    Implements Interop.QBFC16.IAddressBlock
    Public Sub New(pXmlNode As Xml.XmlNode)
        MyBase.New(pXmlNode)
    End Sub

    Public ReadOnly Property Addr1 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddressBlock.Addr1
        Get
            ' A missing Addr1 gives an empty QBString rather than Nothing, so a block that has
            ' only some lines still answers for every line.
            If _stringList.ContainsKey("Addr1") Then Return New QBString(_stringList.Item("Addr1"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Addr2 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddressBlock.Addr2
        Get
            If _stringList.ContainsKey("Addr2") Then Return New QBString(_stringList.Item("Addr2"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Addr3 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddressBlock.Addr3
        Get
            If _stringList.ContainsKey("Addr3") Then Return New QBString(_stringList.Item("Addr3"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Addr4 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddressBlock.Addr4
        Get
            If _stringList.ContainsKey("Addr4") Then Return New QBString(_stringList.Item("Addr4"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Addr5 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddressBlock.Addr5
        Get
            If _stringList.ContainsKey("Addr5") Then Return New QBString(_stringList.Item("Addr5"))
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

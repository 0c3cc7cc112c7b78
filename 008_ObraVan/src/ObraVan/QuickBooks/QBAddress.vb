' Exposes an address read from an XML node through the QBFC16 IAddress interface. Each field is
' looked up by element name in the `_stringList` inherited from QBXmlRefBase. Every string getter
' builds a new QBString on each read. A field that is absent yields a QBString over String.Empty
' rather than Nothing, so callers can call methods on any result without a null check.
Namespace ObraVan.QuickBooks
Public Class QBAddress
    Inherits QBXmlRefBase
    Implements Interop.QBFC16.IAddress
    ''' <summary>
    ''' The node goes straight to the base constructor and no field is read here, so lookups happen
    ''' only when a getter is called.
    ''' </summary>
    Public Sub New(pXmlNode As Xml.XmlNode)
        MyBase.New(pXmlNode)
    End Sub

    Public ReadOnly Property Addr1 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.Addr1
        Get
            ' ContainsKey is checked before Item so that a missing element falls through to the
            ' empty default rather than reaching the indexer. Addr2 to Addr5, City, Country, Note,
            ' PostalCode and State repeat this pattern with their own keys.
            If _stringList.ContainsKey("Addr1") Then Return New QBString(_stringList.Item("Addr1"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Addr2 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.Addr2
        Get
            If _stringList.ContainsKey("Addr2") Then Return New QBString(_stringList.Item("Addr2"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Addr3 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.Addr3
        Get
            If _stringList.ContainsKey("Addr3") Then Return New QBString(_stringList.Item("Addr3"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Addr4 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.Addr4
        Get
            If _stringList.ContainsKey("Addr4") Then Return New QBString(_stringList.Item("Addr4"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Addr5 As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.Addr5
        Get
            If _stringList.ContainsKey("Addr5") Then Return New QBString(_stringList.Item("Addr5"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property City As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.City
        Get
            If _stringList.ContainsKey("City") Then Return New QBString(_stringList.Item("City"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Country As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.Country
        Get
            If _stringList.ContainsKey("Country") Then Return New QBString(_stringList.Item("Country"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property Note As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.Note
        Get
            If _stringList.ContainsKey("Note") Then Return New QBString(_stringList.Item("Note"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property PostalCode As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.PostalCode
        Get
            If _stringList.ContainsKey("PostalCode") Then Return New QBString(_stringList.Item("PostalCode"))
            Return New QBString(String.Empty)
        End Get
    End Property

    Public ReadOnly Property State As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IAddress.State
        Get
            If _stringList.ContainsKey("State") Then Return New QBString(_stringList.Item("State"))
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

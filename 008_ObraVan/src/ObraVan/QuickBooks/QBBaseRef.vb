' Wraps a reference element as the QBFC16 IQBBaseRef interface, returning its FullName as a
' QBString and its ListID as a QBID. Each is built anew from `_stringList` on every read.
Namespace ObraVan.QuickBooks
Public Class QBBaseRef
    Inherits QBXmlRefBase
    Implements Interop.QBFC16.IQBBaseRef
    Public Sub New(pXmlNode As Xml.XmlNode)
        MyBase.New(pXmlNode)
    End Sub
    Public ReadOnly Property FullName As Interop.QBFC16.IQBStringType Implements Interop.QBFC16.IQBBaseRef.FullName
        Get
            ' Unlike the address getters, there is no ContainsKey check here, so the lookup relies
            ' on the FullName key being present; ListID below does the same.
            Return New QBString(_stringList.Item("FullName"))
        End Get
    End Property

    Public ReadOnly Property ListID As Interop.QBFC16.IQBIDType Implements Interop.QBFC16.IQBBaseRef.ListID
        Get
            Return New QBID(_stringList.Item("ListID"))
        End Get
    End Property

    Public ReadOnly Property Type As Interop.QBFC16.IObjectType Implements Interop.QBFC16.IQBBaseRef.Type, Interop.QBFC16.IQBBase.Type
        Get
            Throw New QBNotImplementedException
        End Get
    End Property
End Class
End Namespace

' Base for objects that expose an XML node's child elements as string fields keyed by element
' name, with integer and decimal readers that return 0 when the key is missing.
Namespace ObraVan.NetworkCar
    Public MustInherit Class XmlClassBase

        Protected m_StringList As New Dictionary(Of String, String)

        Protected Sub New()

        End Sub
        Friend Sub New(ByVal pXmlNode As System.Xml.XmlNode)
            'Read in the list of strings.
            For Each vXmlNode As System.Xml.XmlNode In pXmlNode.ChildNodes
                ' InnerXml keeps markup, so nested elements and escaped characters such as &amp;
                ' stay as written; a repeated child name makes Add throw ArgumentException.
                m_StringList.Add(vXmlNode.Name, vXmlNode.InnerXml)
            Next
        End Sub

        Default Friend ReadOnly Property Item(ByVal pKey As String) As String
            Get
                If m_StringList.ContainsKey(pKey) Then
                    Return m_StringList(pKey)
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Friend ReadOnly Property ItemAsInteger(ByVal pKey As String) As Integer
            Get
                If m_StringList.ContainsKey(pKey) Then
                    Return CInt(m_StringList(pKey))
                Else
                    Return 0
                End If
            End Get
        End Property

        Friend ReadOnly Property ItemAsDecimal(ByVal pKey As String) As Decimal
            Get
                If m_StringList.ContainsKey(pKey) Then
                    Return CDec(m_StringList(pKey))
                Else
                    Return 0
                End If
            End Get
        End Property

    End Class
End Namespace

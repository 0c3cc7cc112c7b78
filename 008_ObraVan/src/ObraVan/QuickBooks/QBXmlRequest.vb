' Builds a qbXML request document from the template the QBSession supplies and adds one
' CustomerQueryRq element, carrying a fresh GUID requestID, under the document element's first
' child. The two properties return that document and the added request node so callers can fill
' and send them.
Imports System.Xml

Namespace ObraVan.QuickBooks
    Public Class QBXmlRequest
        Public Enum REQUEST_TYPE
            CustomerQueryRq
        End Enum


        Private m_Session As QBSession
        Private m_ReqDoc As XmlDocument

        Public Sub New(ByVal pSession As QBSession, ByVal pRequestType As REQUEST_TYPE)
            Dim node As XmlNode
            Dim attr As XmlAttribute = Nothing
            m_Session = pSession
            m_ReqDoc = m_Session.Get_QB_XML_Request_Object()
            node = m_ReqDoc.CreateNode(XmlNodeType.Element, "CustomerQueryRq", "")

            Select Case pRequestType
                Case REQUEST_TYPE.CustomerQueryRq
                    attr = m_ReqDoc.CreateAttribute("requestID", "")
            End Select

            attr.Value = System.Guid.NewGuid.ToString
            node.Attributes.Append(attr)
            m_ReqDoc.DocumentElement.FirstChild.AppendChild(node)
        End Sub

        Public ReadOnly Property XmlDocument() As XmlDocument
            Get
                Return m_ReqDoc
            End Get
        End Property

        Public ReadOnly Property RequestNode() As XmlNode
            Get
                ' This is the node added in New only if the template's container was empty before
                ' it was added.
                Return m_ReqDoc.DocumentElement.FirstChild.FirstChild
            End Get
        End Property
    End Class
End Namespace

' Wraps a reply's Result element. Error children become ResultError objects, and every other child
' is kept as text under its element name. ErrorCount, OK and ErrorMessage all depend on the
' ErrorCount element's value rather than on how many Error elements were found.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml

Namespace ObraVan.NetworkCar

    <Guid("B2AA1A07-CAD1-4e93-A763-6F26B423594A")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("ObraVan.NetworkCar.Result")> _
    Public Class Result
        Implements IResult

        Private m_OriginalNode As XmlNode
        Private m_ErrorList As New List(Of ResultError)
        Private m_StringList As New Dictionary(Of String, String)

        Friend Sub New(ByVal pXmlNode As XmlNode)
            m_OriginalNode = pXmlNode

            For Each vXmlNode As XmlNode In m_OriginalNode.ChildNodes
                If vXmlNode.Name = "Error" Then
                    m_ErrorList.Add(New ResultError(vXmlNode))
                Else
                    ' Dictionary.Add throws ArgumentException if two non-Error children share a
                    ' name.
                    m_StringList.Add(vXmlNode.Name, vXmlNode.InnerXml)
                End If
            Next
        End Sub


        Public ReadOnly Property ErrorCount() As Integer Implements IResult.ErrorCount
            Get
                ' An absent ErrorCount element counts as zero, which makes OK True.
                If m_StringList.ContainsKey("ErrorCount") Then
                    Return CInt(m_StringList("ErrorCount"))
                Else
                    Return 0
                End If
            End Get
        End Property

        Public ReadOnly Property OK() As Boolean Implements IResult.OK
            Get
                Return Me.ErrorCount = 0
            End Get
        End Property

        Public ReadOnly Property ErrorMessage() As String Implements IResult.ErrorMessage
            Get
                If Me.ErrorCount > 0 Then
                    Dim vStringBuilder As New StringBuilder

                    ' A single error is returned bare; several are numbered from 1, each followed
                    ' by a blank line, e.g. "Error 1:  msg", blank, "Error 2:  msg", blank.
                    If Me.ErrorCount = 1 Then
                        vStringBuilder.AppendLine(m_ErrorList(0).ErrorMessage())
                    Else
                        For vErrorIndex As Integer = 0 To m_ErrorList.Count - 1
                            Dim vResultError As ResultError = CType(m_ErrorList(vErrorIndex), ResultError)

                            vStringBuilder.AppendLine("Error " & CStr(vErrorIndex + 1) & ":  " & vResultError.ErrorMessage())
                            vStringBuilder.AppendLine()
                        Next
                    End If

                    Return vStringBuilder.ToString()
                Else
                    Return "No errors."
                End If
            End Get
        End Property

    End Class

End Namespace

' Reads one Error element of a Result, exposing its ErrorCode and ErrorMessage children, which
' give 0 or an empty string when absent.
Imports System.Runtime.InteropServices

Namespace ObraVan.NetworkCar

    <Guid("1AD69076-6C83-4acc-84E2-88CBA63341A6")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("ObraVan.NetworkCar.ResultError")> _
    Public Class ResultError
        Inherits XmlClassBase
        Implements IResultError

        Friend Sub New(ByVal pXmlNode As System.Xml.XmlNode)
            MyBase.New(pXmlNode)
        End Sub

        Public ReadOnly Property ErrorCode() As Integer Implements IResultError.ErrorCode
            Get
                ' CInt throws InvalidCastException when the text isn't numeric.
                Return Me.ItemAsInteger("ErrorCode")
            End Get
        End Property

        Public ReadOnly Property ErrorMessage() As String Implements IResultError.ErrorMessage
            Get
                Return Me("ErrorMessage")
            End Get
        End Property

    End Class

End Namespace

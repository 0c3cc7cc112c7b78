' Exception thrown when a reply has the wrong root type or action.
Imports System

Namespace ObraVan.NetworkCar

    Public Class NetworkCarException
        Inherits Exception

        Public Sub New(ByVal pMessage As String)
            MyBase.New(pMessage)
        End Sub

    End Class

End Namespace

''' <summary>
''' Serializable exception whose second constructor wraps a message and an inner exception; the
''' parameterless one leaves both at their defaults.
''' </summary>
<Serializable>
Public Class ComRegistrationException
    Inherits Exception

    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class

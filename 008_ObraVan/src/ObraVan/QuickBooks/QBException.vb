' Declares four exception types for the QuickBooks code. A session error can carry an inner
' exception, a not-implemented error has a fixed message, and the not-found and invalid-request
' errors take only a message. All but QBNotImplementedException derive directly from Exception.
Namespace ObraVan.QuickBooks
Public Class QBSessionException
    Inherits Exception
    Public Sub New(ByVal pMessage As String)
        MyBase.New(pMessage)
    End Sub

    Public Sub New(ByVal pMessage As String, ByVal pInnerException As Exception)
        MyBase.New(pMessage, pInnerException)
    End Sub
End Class

Public Class QBNotImplementedException
    Inherits NotImplementedException
    ''' <summary>
    ''' The message is fixed, so every instance carries the same text, and it can still be caught as
    ''' NotImplementedException.
    ''' </summary>
    Public Sub New()
        MyBase.New("Not Implemented.")
    End Sub
End Class

Public Class QBNotFoundException
    Inherits Exception
    Public Sub New(ByVal pMessage As String)
        MyBase.New(pMessage)
    End Sub
End Class

Public Class QBInvalidRequestException
    Inherits Exception
    Public Sub New(ByVal pMessage As String)
        MyBase.New(pMessage)
    End Sub
End Class

End Namespace

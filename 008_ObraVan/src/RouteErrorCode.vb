''' <summary>
''' RouteOutput.ErrorCode of the route optimiser services: zero when the optimisation succeeded.
''' </summary>
Public Enum RouteErrorCode As Integer
    NoError = 0
End Enum

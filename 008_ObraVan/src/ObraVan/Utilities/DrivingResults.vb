' Holds one route's driving minutes and distance.
Namespace ObraVan.Utilities
    Public Class DrivingResults
        Public DrivingMinutes As Integer = 0
        Public DrivingMiles As Decimal = 0.0
    End Class
End Namespace

' Holds a latitude and longitude pair and compares them in two ways: exactly with =, and loosely
' at six decimal places with Like. It also formats the pair for display. Like relies on
' TruncateDecimals, and a value counts as matching when it agrees under any one of three
' reductions to six places.
Namespace ObraVan.Utilities
    Public Class GeoCoordinates
        Public Longitude As Decimal
        Public Latitude As Decimal

        Public ReadOnly Property IsZero() As Boolean
            Get
                Return Longitude = 0 AndAlso Latitude = 0
            End Get
        End Property

        Public Shared Operator =(ByVal gc1 As GeoCoordinates, _
                                 ByVal gc2 As GeoCoordinates) As Boolean

            ' Nothing on either side gives False, even when both sides are Nothing, so <> then
            ' returns True.
            If gc1 Is Nothing OrElse gc2 Is Nothing Then
                Return False
            Else
                If gc1.Latitude <> gc2.Latitude OrElse _
                   gc1.Longitude <> gc2.Longitude Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Operator

        Public Shared Operator <>(ByVal gc1 As GeoCoordinates, _
                                  ByVal gc2 As GeoCoordinates) As Boolean

            Return Not gc1 = gc2
        End Operator

        Public Shared Operator Like(ByVal gc1 As GeoCoordinates, _
                                    ByVal gc2 As GeoCoordinates) As Boolean

            ' A value fails only when away-from-zero rounding, to-even rounding and truncation all
            ' disagree; latitudes 1.0000005 and 1.0000004 round apart away from zero, giving
            ' 1.000001 and 1.000000, but both round to even as 1.000000, so they match.
            If gc1 Is Nothing OrElse gc2 Is Nothing Then
                Return False
            Else
                If Math.Round(gc1.Latitude, 6, MidpointRounding.AwayFromZero) <> Math.Round(gc2.Latitude, 6, MidpointRounding.AwayFromZero) AndAlso _
                   Math.Round(gc1.Latitude, 6, MidpointRounding.ToEven) <> Math.Round(gc2.Latitude, 6, MidpointRounding.ToEven) AndAlso _
                   TruncateDecimals(gc1.Latitude, 6) <> TruncateDecimals(gc2.Latitude, 6) Then

                    Return False
                ElseIf Math.Round(gc1.Longitude, 6, MidpointRounding.AwayFromZero) <> Math.Round(gc2.Longitude, 6, MidpointRounding.AwayFromZero) AndAlso _
                   Math.Round(gc1.Longitude, 6, MidpointRounding.ToEven) <> Math.Round(gc2.Longitude, 6, MidpointRounding.ToEven) AndAlso _
                   TruncateDecimals(gc1.Longitude, 6) <> TruncateDecimals(gc2.Longitude, 6) Then

                    Return False
                Else
                    Return True
                End If
            End If
        End Operator

        Public Overrides Function ToString() As String
            ' A non-negative longitude is wrapped in asterisks, and both values show seven
            ' decimals, e.g. "40.5000000, *3.2500000*".
            If Longitude >= 0 Then
                Return String.Format("{0}, *{1}*", Latitude.ToString("f7"), Longitude.ToString("f7"))
            Else
                Return String.Format("{0}, {1}", Latitude.ToString("f7"), Longitude.ToString("f7"))
            End If
        End Function

        Default Public ReadOnly Property ToStringOrMessage(ByVal msg As String) As String
            Get
                ' Zero means both values are exactly 0, so the caller's message replaces
                ' "0.0000000, *0.0000000*".
                If IsZero Then
                    Return msg
                Else
                    Return ToString()
                End If
            End Get
        End Property

        ''' <summary>
        ''' Truncates a value to the given number of decimal places instead of rounding it.
        ''' 
        ''' Example: 1.0123456 Truncate to 6 places should return  1.012345
        ''' </summary>
        Public Shared Function TruncateDecimals(ByVal val As Decimal, ByVal decimals As Integer) As Decimal

            ' decimals must be 0 to 9, because 10^10 is too large for CInt and throws
            ' OverflowException.
            Dim truncateMultiplier As Integer = CInt(Math.Pow(10, decimals))

            ' At 6 places, -1.0123456 becomes -1012345.6, which Ceiling turns into -1012345,
            ' giving -1.012345.
            If val < 0 Then
                'Floor shifts negative numbers in the wrong direction, when truncating
                Return Math.Ceiling(val * truncateMultiplier) / truncateMultiplier
            Else
                'Ceiling shifts positive numbers in the wrong direction, when truncating
                Return Math.Floor(val * truncateMultiplier) / truncateMultiplier
            End If

        End Function

    End Class
End Namespace

' Maps a non-negative index to a fixed palette of opaque colors, building the Color array from the
' packed integer table on first use and reusing it afterwards.
Option Explicit On
Option Strict On

''' <summary>
''' List of colors.  
''' </summary>
''' <remarks></remarks>
Public Class ColorList

    Private Shared mColorList() As System.Drawing.Color
    Private Shared ColorHex() As Integer = New Integer() {4416472, 16089649, 8388608, 15122175, 16769305, 16432830, 117, _
    15079755, 3978315, 4379892, 15741670, 4626832, 10117924, _
    16775880, 11206595, 9510580, 12578629, 8421376, 16767153}

    'Returns one of the nineteen colors; larger indexes wrap around.
    Public Shared Function GetColor(ByVal idx As Integer) As System.Drawing.Color
        If idx < 0 Then
            Throw New ArgumentOutOfRangeException("idx", idx, "Value must be greater than or equal to zero.")
        Else
            If mColorList Is Nothing Then
                Call BuildColorList()
            End If
            ' Wrapping uses the table length, so 20 Mod 19 gives 1.
            idx = idx Mod ColorHex.Length
            Return mColorList(idx)

        End If
    End Function

    Private Shared Sub BuildColorList()
        ReDim mColorList(ColorHex.GetUpperBound(0))
        For i As Integer = 0 To ColorHex.GetUpperBound(0)
            ' The outer call replaces whatever alpha the packed integer yields with 255, so every
            ' entry is opaque.
            mColorList(i) = System.Drawing.Color.FromArgb(255, System.Drawing.Color.FromArgb(ColorHex(i)))
        Next
    End Sub

    ''' <summary>
    ''' The private constructor prevents instances, so all use goes through shared members.
    ''' </summary>
    Private Sub New()

    End Sub
End Class

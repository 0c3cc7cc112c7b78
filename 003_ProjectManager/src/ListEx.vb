''' <summary>
''' List whose capacity grows in fixed steps. Add raises Capacity by Increment whenever fewer than
''' Pad slots are free. With the defaults 250 and 5, adding the 247th item raises capacity to 500.
''' </summary>
Friend Class ListEx(Of T)
    Inherits System.Collections.Generic.List(Of T)

    Public Property Pad As Integer
    Public Property Increment As Integer

    Public Sub New(Optional ByVal capacityPad As Integer = 5, Optional ByVal capacityIncrement As Integer = 250)
        MyBase.New(capacityIncrement)
        Me.Pad = capacityPad
        Me.Increment = capacityIncrement
    End Sub

    Public Shadows Sub Add(ByRef item As T)
        If (Me.Capacity - Me.Count < Me.Pad) Then
            Me.Capacity += Me.Increment
        End If
        MyBase.Add(item)
    End Sub

End Class

' Keeps a list of BingControlDataCode items with two flags, IsOptimized and
' DrivingResultsAreCurrent, and each mutator shown here resets both flags to False after the base
' list changes. The inherited indexer setter and Sort are not shadowed, so they leave the flags as
' they are. Because these members use Shadows rather than Overrides, a call made through a List(Of
' BingControlDataCode) reference goes straight to the base method.
Imports System.Runtime.CompilerServices

Public Class BingControlDataCodeList
    Inherits List(Of BingControlDataCode)


    Public IsOptimized As Boolean = False
    Public DrivingResultsAreCurrent As Boolean = False

    ''' <summary>
    ''' Compares item by item in order using BingControlDataCode.DataIsEqual, and the flags play no
    ''' part. Either list being Nothing gives False, even when both are, and two empty lists give
    ''' True.
    ''' </summary>
    Shared Function ItemsDataIsEqual(ob1 As BingControlDataCodeList, ob2 As BingControlDataCodeList) As Boolean
        If ob1 Is Nothing OrElse ob2 Is Nothing Then Return False
        If ob1.Count = ob2.Count = False Then Return False
        For i As Integer = 0 To ob1.Count - 1
            If BingControlDataCode.DataIsEqual(ob1(i), ob2(i)) = False Then Return False
        Next
        Return True
    End Function

    Public Sub Dump()
    End Sub

    Public Shadows Sub Add(ByRef item As BingControlDataCode)
        MyBase.Add(item)
        IsOptimized = False
        DrivingResultsAreCurrent = False
    End Sub
    Public Shadows Sub AddRange(items As BingControlDataCodeList)
        MyBase.AddRange(items)
        IsOptimized = False
        DrivingResultsAreCurrent = False
    End Sub
    Public Shadows Sub Clear()
        MyBase.Clear()
        IsOptimized = False
        DrivingResultsAreCurrent = False
    End Sub
    Public Shadows Sub Insert(index As Integer, ByRef item As BingControlDataCode)
        MyBase.Insert(index, item)
        IsOptimized = False
        DrivingResultsAreCurrent = False
    End Sub
    Public Shadows Sub InsertRange(index As Integer, items As BingControlDataCodeList)
        MyBase.InsertRange(index, items)
        IsOptimized = False
        DrivingResultsAreCurrent = False
    End Sub
    Public Shadows Sub Remove(ByRef item As BingControlDataCode)
        MyBase.Remove(item)
        IsOptimized = False
        DrivingResultsAreCurrent = False
    End Sub
    ''' <summary>
    ''' The flags reset only when at least one item was removed, so a predicate that matches nothing
    ''' keeps them. Remove, by contrast, resets them even when the item is not found.
    ''' </summary>
    Public Shadows Function RemoveAll(match As Predicate(Of BingControlDataCode)) As Integer
        Dim iRemovedCount As Integer = MyBase.RemoveAll(match)
        If iRemovedCount > 0 Then
            IsOptimized = False
            DrivingResultsAreCurrent = False
        End If
        Return iRemovedCount
    End Function
    Public Shadows Sub RemoveAt(index As Integer)
        MyBase.RemoveAt(index)
        IsOptimized = False
        DrivingResultsAreCurrent = False
    End Sub
    Public Shadows Sub RemoveRange(index As Integer, count As Integer)
        MyBase.RemoveRange(index, count)
        IsOptimized = False
        DrivingResultsAreCurrent = False
    End Sub
    ''' <summary>
    ''' Reversing keeps the same items but still resets both flags, so the flags track item order as
    ''' well as content.
    ''' </summary>
    Public Shadows Sub Reverse()
        MyBase.Reverse()
        IsOptimized = False
        DrivingResultsAreCurrent = False
    End Sub
End Class

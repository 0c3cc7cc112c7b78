''' <summary>
''' The front end's date block, which Access hands to GarnoLin.CalendarDriver.ChangeDate: the ranges of
''' days to show, the first one shown as a range and the later ones added day by day.
''' Usage: new AccessHost.DateBlock(#2026-12-14#, #2026-12-20#)
''' </summary>
Public Class DateBlock
    Implements GarnoLin.IDateBlock

    Private ReadOnly Blocks As New List(Of Date())

    Public Sub New()
    End Sub

    Public Sub New(startDate As Date, endDate As Date)
        AddDate(startDate, endDate)
    End Sub

    Public Property SchedDate As Date Implements GarnoLin.IDateBlock.SchedDate

    ''' <summary>Adds a range; the first range also sets SchedDate. Gives the number of ranges.</summary>
    Public Function AddDate(startDate As Date, endDate As Date) As Integer Implements GarnoLin.IDateBlock.AddDate
        If Blocks.Count = 0 Then SchedDate = startDate
        Blocks.Add({startDate, endDate})
        Return Blocks.Count
    End Function

    Public ReadOnly Property BlockCount As Integer Implements GarnoLin.IDateBlock.BlockCount
        Get
            Return Blocks.Count
        End Get
    End Property

    Public Function StartDate(Index As Integer) As Date Implements GarnoLin.IDateBlock.StartDate
        Return Blocks(Index)(0)
    End Function

    Public Function EndDate(Index As Integer) As Date Implements GarnoLin.IDateBlock.EndDate
        Return Blocks(Index)(1)
    End Function
End Class

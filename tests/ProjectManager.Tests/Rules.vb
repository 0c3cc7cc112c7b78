Imports ProjectManager

''' <summary>
''' The rules the prerequisite, trigger and edit-mode jobs rest on, through the part's own classes.
''' </summary>
Public Class Rules

    Private Shared Function Holds(item As ItemBase, op As ROperatorType, value As String) As Boolean
        Return New PreReq(Guid.NewGuid, item.Id, 0, op, False, value, Nothing).Evaluate(item)
    End Function

    <Fact>
    Public Sub Prerequisites_compare_by_the_referenced_items_type()
        Dim phase = Guid.NewGuid
        Dim text As New TextItem(Nothing, Guid.NewGuid, phase, "Notes", "Abc", 0, PreReqEvalResult.Indeterminate, False, "", Nothing)
        Dim money As New TextItem(Nothing, Guid.NewGuid, phase, "Cost", "12.5", 1, PreReqEvalResult.Indeterminate, False, "", Nothing) With {.FormatString = "C"}
        Dim day As New DateItem(Nothing, Guid.NewGuid, phase, "Due", "2026-03-01", 2, PreReqEvalResult.Indeterminate, False, Nothing)
        Dim check As New CheckItem(Nothing, Guid.NewGuid, phase, "Done", "True", 3, PreReqEvalResult.Indeterminate, False, Nothing)

        ' Text: EqualTo ignores case, Contains does not.
        Assert.True(Holds(text, ROperatorType.EqualTo, "ABC"))
        Assert.False(Holds(text, ROperatorType.Contains, "a"))
        Assert.True(Holds(text, ROperatorType.HasValue, Nothing))
        ' A currency text item compares as a number, not as text.
        Assert.True(Holds(money, ROperatorType.GreaterThan, "9"))
        Assert.False(Holds(money, ROperatorType.Contains, "12"))
        Assert.True(Holds(day, ROperatorType.LessThan, "2026-03-02"))
        Assert.True(Holds(day, ROperatorType.NotGreaterThan, "2026-03-01"))
        Assert.True(Holds(check, ROperatorType.EqualTo, "true"))
        ' An operator the type doesn't take is never met.
        Assert.False(Holds(check, ROperatorType.HasValue, Nothing))
        ' A missing item is an unmet condition.
        Assert.False(New PreReq(Guid.NewGuid, check.Id, 0, ROperatorType.EqualTo, False, "True", Nothing).Evaluate(Nothing))
    End Sub

End Class

' Emits a scalar function that computes a contract's next automatic billing date from its stored
' next bill date and recurrence options. It maps the billing interval to a recurrence code and
' hands the work to dbo.fnNextMonthlyDate. It then strips the time from the result.
' Create_Table_Sql drops and recreates it from version 1.0.182.
Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnNextContractAutoBillDate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnNextContractAutoBillDate", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.182") Then
            Drop_Object()

            ssql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            ssql.AppendLine("create function dbo.fnNextContractAutoBillDate (@contid uniqueidentifier) returns datetime")
            ssql.AppendLine("as begin")
            ssql.AppendLine("    declare @returnval datetime, @autoBillDate datetime")
            ssql.AppendLine("    declare @monthsBetweenBills int, @recur int, @opt1 int")
            ssql.AppendLine("    declare @opt2 nvarchar(255)")
            ssql.AppendLine("    ")
            ' An unknown @contid leaves every variable NULL, and those NULLs flow into the call
            ' below.
            ssql.AppendLine("    select @monthsBetweenBills = MonthsBetweenBills, @opt1 = SchedRecurOpt1, @opt2 = SchedRecurOpt2, @autoBillDate = NextBillDate")
            ssql.AppendLine("    from tblContract where Id = @contid")
            ssql.AppendLine("    ")
            ' DATEDIFF from day 0 yields a whole-day count; assigning it back to a datetime gives
            ' midnight of the same day.
            ssql.AppendLine("    set @autoBillDate = datediff(day, 0, @autoBillDate) --assure @autoBillDate has no time component")
            ssql.AppendLine("    ")
            ssql.AppendLine("    if (@monthsBetweenBills = 1) begin set @recur = 4 end --Monthly")
            ssql.AppendLine("    else if (@monthsBetweenBills = 3) begin set @recur = 6 end --Quarterly")
            ssql.AppendLine("    else if (@monthsBetweenBills = 6) begin set @recur = 7 end --Semi-Annual")
            ' Any interval other than 1, 3, 6 or 12 months leaves @recur NULL when it is passed
            ' on.
            ssql.AppendLine("    else if (@monthsBetweenBills = 12) begin set @recur = 8 end --Annual")
            ssql.AppendLine("    ")
            ssql.AppendLine("    set @returnval = dbo.fnNextMonthlyDate(@autoBillDate, @recur, @opt1, @opt2)")
            ssql.AppendLine("    ")
            ' The integer day count converts to the datetime return type, which again drops any
            ' time part.
            ssql.AppendLine("    return datediff(day, 0, @returnval)")
            ssql.AppendLine("end")
        End If

        Return ssql.ToString()
    End Function
End Class

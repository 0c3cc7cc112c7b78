''' <summary>
''' Produces a SQL function that describes a customer's next scheduled date. It returns an
''' mm/dd/yyyy string, 'None' or 'Custom', based on SchedRecur and SchedRecurOpt1 in tblCustomer.
''' Below version 1.0.144 the method returns an empty string. Otherwise it calls Drop_Object and
''' returns the script. Lines are indented with vbTab and spaces, which affects only the layout of
''' the stored text.
''' </summary>
Public Class fnSchedRecurGetNextDate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnSchedRecurGetNextDate", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.144") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()

        sb.AppendLine("CREATE function dbo.fnSchedRecurGetNextDate (@CustomerId uniqueidentifier) returns varchar(10)")
        sb.AppendLine("as begin")
        sb.AppendLine(vbTab & "declare @SchedRecur integer, @SchedRecurOpt1 integer, @SchedDate datetime")
        sb.AppendLine(vbTab & "declare @NextDate datetime")
        sb.AppendLine(vbTab & "declare @returnval varchar(10)")
        sb.AppendLine(vbTab)
        ' An unknown @CustomerId leaves all three variables NULL. A NULL @SchedRecur then fails
        ' every equality test and falls into the final else branch.
        sb.AppendLine(vbTab & "select @SchedRecur = SchedRecur, @SchedRecurOpt1 = SchedRecurOpt1, @SchedDate = SchedDate from tblCustomer where CustomerId = @CustomerId")
        sb.AppendLine(vbTab)
        sb.AppendLine(vbTab & "if @SchedRecur = 0  --Non Recurring")
        sb.AppendLine(vbTab & vbTab & "set @returnval = 'None'")
        sb.AppendLine(vbTab & "else if @SchedRecur = 1 begin --Daily")
        sb.AppendLine(vbTab & vbTab & "if @SchedRecurOpt1 = 3 begin ")
        sb.AppendLine(vbTab & vbTab & vbTab & "--NextRecurDateEx may potentially return #2/3/1901# to indicate no next date.")
        ' Only option 3 of the daily recurrence calls dbo.fnNextRecurDateEx. A result equal to the
        ' literal in the next test is shown as 'None'.
        sb.AppendLine("            set @NextDate = dbo.fnNextRecurDateEx(@CustomerId, @SchedDate)")
        sb.AppendLine("            if @NextDate = '1901-02-03' ")
        sb.AppendLine(vbTab & vbTab & vbTab & vbTab & "set @returnval = 'None' ")
        sb.AppendLine(vbTab & vbTab & vbTab & "else ")
        ' Style 101 formats as mm/dd/yyyy, exactly 10 characters, which fills varchar(10).
        sb.AppendLine(vbTab & vbTab & vbTab & vbTab & "set @returnval = convert(varchar(10), @NextDate, 101)")
        sb.AppendLine(vbTab & vbTab & "end else begin")
        ' Other daily options take the earliest row of tblJobCustomDates for the customer, with no
        ' filter against the current date. When there are no rows, @NextDate stays NULL and the
        ' result is 'None'.
        sb.AppendLine(vbTab & vbTab & vbTab & "select top 1 @NextDate = CustomDate from tblJobCustomDates where CustomerId = @CustomerId ORDER BY CustomDate")
        sb.AppendLine("            if @NextDate is null ")
        sb.AppendLine(vbTab & vbTab & vbTab & vbTab & "set @returnval = 'None' ")
        sb.AppendLine(vbTab & vbTab & vbTab & "else")
        sb.AppendLine(vbTab & vbTab & vbTab & vbTab & "set @returnval = convert(varchar(10), @NextDate, 101)")
        sb.AppendLine(vbTab & vbTab & "end ")
        sb.AppendLine(vbTab & "end")
        sb.AppendLine(vbTab & "else if @SchedRecur = 9 --Custom")
        sb.AppendLine(vbTab & vbTab & "set @returnval = 'Custom' ")
        sb.AppendLine(vbTab & "else begin")
        ' This is the same earliest-custom-date lookup as in the daily branch. It serves every
        ' code except 0, 1 and 9, including NULL.
        sb.AppendLine(vbTab & vbTab & "select top 1 @NextDate = CustomDate from tblJobCustomDates where CustomerId = @CustomerId ORDER BY CustomDate")
        sb.AppendLine("        if @NextDate is null ")
        sb.AppendLine(vbTab & vbTab & vbTab & "set @returnval = 'None' ")
        sb.AppendLine(vbTab & vbTab & "else")
        sb.AppendLine(vbTab & vbTab & vbTab & "set @returnval = convert(varchar(10), @NextDate, 101)")
        sb.AppendLine(vbTab & "end")
        sb.AppendLine(vbTab)
        sb.AppendLine(vbTab & "return @returnval")
        sb.AppendLine("end")

        Return sb.ToString()
    End Function

End Class

''' <summary>
''' Builds, for versions at or above 1.0.193, the script for a SQL function that rates a date for a
''' customer using the codes in its embedded comment. The checks run in order and the first one that
''' fits decides. A missing or unknown customer, or a missing date, gives 4. A date past the
''' customer's SchedRecurEnd gives 2. A date inside any of the customer's tblRecurDateExclusions
''' rows, as judged by fnIsDateInExcludedPeriod, gives 3. Anything else gives 1.
''' </summary>
Public Class fnIsAdditionalDateValid
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnIsAdditionalDateValid", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.193") Then
            Drop_Object()
            sb.AppendLine("create function [dbo].[fnIsAdditionalDateValid] (@custId uniqueidentifier, @testDate datetime) returns integer")
            sb.AppendLine("as begin")
            sb.AppendLine("    -- return values: isValid = 1, isAfterEndDate = 2, isInExcludedRange = 3, isInvalid = 4")
            sb.AppendLine("    -- Use the date portion only on all dates.  Test date is not valid if it is greater than SchedRecurEnd from tblCustomer.  Test date is not valid if it matches StartDate or EndDate from tblRecurDateExclusions or is in between them.")
            sb.AppendLine("    declare @end datetime; declare @exists bit;")
            sb.AppendLine("")
            sb.AppendLine("    if @custId is null return 4 --Invalid CustomerId")
            ' @exists is set only when a row is found, so an id with no customer row leaves it
            ' NULL and the next test returns 4.
            sb.AppendLine("    select @exists = 1, @end = SchedRecurEnd from dbo.tblCustomer with(nolock) where CustomerId = @custId")
            sb.AppendLine("    if IsNull(@exists, 0) <> 1 return 4 --Unknown CustomerId")
            sb.AppendLine("    if @testDate is null return 4 --Invalid test date")
            sb.AppendLine("")
            ' Assigning the day count from DateDiff back to a datetime drops the time, so a test
            ' date late on the end day still equals @end and is not rejected.
            sb.AppendLine("    set @testDate = DateDiff(Day, 0, @testDate)")
            ' A NULL SchedRecurEnd skips the upper bound, so only the exclusion rows can reject
            ' the date.
            sb.AppendLine("    if @end is not null")
            sb.AppendLine("    begin")
            sb.AppendLine("        set @end = DateDiff(Day, 0, @end)")
            sb.AppendLine("        if @testDate > @end return 2")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    if exists(  select * from dbo.tblRecurDateExclusions with(nolock) where CustomerId = @custId and dbo.fnIsDateInExcludedPeriod(@testDate, StartDate, EndDate) = 1  ) return 3")
            sb.AppendLine("")
            sb.AppendLine("    return 1")
            sb.AppendLine("end")
        End If

        Return sb.ToString
    End Function

End Class

' Generates a scalar function that returns a customer's next scheduled date as mm/dd/yyyy text, or
' 'None'. Customers on daily recurrence with option 3 go through dbo.fnNextRecurDateEx. All other
' customers take their earliest row in tblJobCustomDates. Create_Table_Sql drops and recreates it
' from version 1.0.195.
Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnNextCustomDate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnNextCustomDate", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.195") Then
            Drop_Object()

            ssql.AppendLine("CREATE function dbo.fnNextCustomDate (@CustomerId uniqueidentifier) returns varchar(10)")
            ssql.AppendLine("as begin")
            ssql.AppendLine(vbTab & "declare @SchedRecur integer, @SchedRecurOpt1 integer, @SchedDate datetime")
            ssql.AppendLine(vbTab & "declare @NextDate datetime")
            ssql.AppendLine(vbTab & "declare @returnval varchar(10)")
            ssql.AppendLine(vbTab)
            ' An unknown id leaves all three variables NULL, so the first test fails and the else
            ' branch runs.
            ssql.AppendLine(vbTab & "select @SchedRecur = SchedRecur, @SchedRecurOpt1 = SchedRecurOpt1, @SchedDate = SchedDate from tblCustomer where CustomerId = @CustomerId")
            ssql.AppendLine(vbTab)
            ssql.AppendLine(vbTab & "if @SchedRecur = 1 and @SchedRecurOpt1 = 3 begin --Daily without additional date")
            ssql.AppendLine(vbTab & vbTab & "--NextRecurDateEx may potentially return #2/3/1901# to indicate no next date.")
            ssql.AppendLine(vbTab & vbTab & "set @NextDate = dbo.fnNextRecurDateEx(@CustomerId, @SchedDate)")
            ' The string converts to midnight, so the sentinel matches only a returned value with
            ' no time part.
            ssql.AppendLine(vbTab & vbTab & "if @NextDate = '1901-02-03' ")
            ssql.AppendLine(vbTab & vbTab & vbTab & "set @returnval = 'None' ")
            ssql.AppendLine(vbTab & vbTab & "else ")
            ' Style 101 formats the date as mm/dd/yyyy, exactly ten characters, which fits
            ' varchar(10).
            ssql.AppendLine(vbTab & vbTab & vbTab & "set @returnval = convert(varchar(10), @NextDate, 101)")
            ssql.AppendLine(vbTab & "end ")
            ssql.AppendLine(vbTab & "else begin")
            ' The earliest CustomDate is taken with no comparison to the current date, so past
            ' dates count too.
            ssql.AppendLine(vbTab & vbTab & "select top 1 @NextDate = CustomDate from tblJobCustomDates where CustomerId = @CustomerId ORDER BY CustomDate")
            ' A missing customer, or one with no custom dates, leaves @NextDate NULL, which gives
            ' 'None'.
            ssql.AppendLine(vbTab & vbTab & "if @NextDate is null ")
            ssql.AppendLine(vbTab & vbTab & vbTab & "set @returnval = 'None' ")
            ssql.AppendLine(vbTab & vbTab & "else")
            ssql.AppendLine(vbTab & vbTab & vbTab & "set @returnval = convert(varchar(10), @NextDate, 101)")
            ssql.AppendLine(vbTab & "end")
            ssql.AppendLine(vbTab)
            ssql.AppendLine(vbTab & "return @returnval")
            ssql.AppendLine("end")
        End If

        Return ssql.ToString()
    End Function
End Class

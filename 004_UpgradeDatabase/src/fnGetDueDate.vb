Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnGetDueDate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnGetDueDate", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        ' The gate here is 1.0.180, later than the bit-flag functions. Older versions get an empty
        ' script.
        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.180") Then
            Drop_Object()

            ' The header embeds Date.Now and the version, so the generated text differs on every
            ' run even when the function body does not.
            ssql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            ssql.AppendLine("CREATE FUNCTION [dbo].[fnGetDueDate]")
            ssql.AppendLine("(")
            ssql.AppendLine(vbTab & "@invoiceDate datetime,")
            ssql.AppendLine(vbTab & "@terms nvarchar(50)")
            ssql.AppendLine(") ")
            ssql.AppendLine("RETURNS datetime")
            ssql.AppendLine("AS")
            ssql.AppendLine("BEGIN")
            ssql.AppendLine(vbTab & "DECLARE @dueDate datetime")
            ssql.AppendLine(vbTab & "DECLARE @termsType smallint")
            ssql.AppendLine(vbTab & "DECLARE @dueDays smallint")
            ssql.AppendLine(vbTab & "DECLARE @dayOfMonthDue smallint")
            ssql.AppendLine(vbTab & "DECLARE @dueNextMonthDays smallint")
            ssql.AppendLine("")
            ' If no tblQBTerms row has this name, the variables stay null. The test @termsType = 0
            ' is then unknown, the ELSE path runs, and every DATEADD gets null, so the function
            ' returns null.
            ssql.AppendLine(vbTab & "SELECT @termsType = TermsType, @dueDays = DueDays, @dayOfMonthDue = DayOfMonthDue, @dueNextMonthDays = DueNextMonthDays ")
            ssql.AppendLine(vbTab & "FROM tblQBTerms")
            ssql.AppendLine(vbTab & "WHERE TermsName = @terms")
            ssql.AppendLine("")
            ssql.AppendLine(vbTab & "IF @termsType = 0 ")
            ssql.AppendLine(vbTab & vbTab & "--Standard")
            ' Standard terms keep the invoice's time of day. For example, 30 days from 2024-01-15
            ' is 2024-02-14.
            ssql.AppendLine(vbTab & vbTab & "SET @dueDate = DATEADD(DAY, @dueDays, @invoiceDate)")
            ssql.AppendLine(vbTab & "ELSE BEGIN")
            ssql.AppendLine(vbTab & vbTab & "--Date Driven")
            ' For date-driven terms, an invoice dated on or before day (@dayOfMonthDue -
            ' @dueNextMonthDays) falls due this month, and later ones next month.
            ssql.AppendLine(vbTab & vbTab & "IF DAY(@invoiceDate) <= (@dayOfMonthDue - @dueNextMonthDays) ")
            ' 22801 is 12 * 1900 + 1, so the month offset counts from January 1900, and day
            ' @dayOfMonthDue - 1 from date zero sets the day. Example: 2024-03-10 with due day 15
            ' gives 1490 months past 1900-01-15, which is 2024-03-15.
            ssql.AppendLine(vbTab & vbTab & vbTab & "SET @dueDate = DATEADD(MONTH, 12 * YEAR(@invoiceDate) + MONTH(@invoiceDate) - 22801, @dayOfMonthDue - 1)")
            ' For example, with due day 15 and DueNextMonthDays 5, invoices dated day 10 or
            ' earlier fall due this month, and those from day 11 onward fall due next month.
            ssql.AppendLine(vbTab & vbTab & "ELSE")
            ' Adding 1 to the month rolls over into the next year correctly because the offset
            ' counts absolute months: 2024-12-20 gives 1500 months past 1900-01-15, which is
            ' 2025-01-15. Date-driven results are always at midnight. DATEADD clamps a due day
            ' past the end of the month, so 31 in a 30-day month becomes the 30th.
            ssql.AppendLine(vbTab & vbTab & vbTab & "SET @dueDate = DATEADD(MONTH, 12 * YEAR(@invoiceDate) + (MONTH(@invoiceDate) + 1) - 22801, @dayOfMonthDue - 1)")
            ssql.AppendLine(vbTab & "END")
            ssql.AppendLine(vbTab)
            ssql.AppendLine(vbTab & "RETURN @dueDate")
            ssql.AppendLine("END")
        End If

        Return ssql.ToString()
    End Function
End Class

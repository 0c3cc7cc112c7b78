''' <summary>
''' Generates the script for a scalar SQL function that renders a datetime as year/month/day plus a
''' zero-padded 12-hour time with AM or PM. The script opens with a header comment holding the
''' current time and the given version.
''' </summary>
Public Class fnFormatDate
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("fnFormatDate", pSource, pTarget)
    Me.IsFunc = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim sbSql As New System.Text.StringBuilder
    MyBase.Drop_Object()
    sbSql.AppendLine("/****** Object:  Function " & Me.TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
    sbSql.AppendLine("Create function [dbo].[fnFormatDate](@Date DateTime) returns Varchar(25)")
    sbSql.AppendLine("as")
    sbSql.AppendLine("begin")
    sbSql.AppendLine("    declare @ResultVar Varchar(25)")
    sbSql.AppendLine("    declare @hourVar int")
    sbSql.AppendLine("    select @hourVar = Convert(int,DatePart(hh,@Date))")
    ' Style 101 gives mm/dd/yyyy, so characters 7 to 10 are the year and 1 to 5 are the month and
    ' day.
    sbSql.AppendLine("    Select @ResultVar = SubString(convert(varchar(25),@Date,101),7,4) +'/' + SubString(convert(varchar(25),@Date,101),1,5) +' ' ")
    sbSql.AppendLine("    if @hourVar> 12")
    ' Adding 100 and keeping the right two characters zero-pads the hour: 15 becomes 103 and then
    ' "03", while 0 becomes 112 and then "12".
    sbSql.AppendLine("         Select @hourVar = @hourVar-12 + 100")
    sbSql.AppendLine("    else")
    sbSql.AppendLine("         Select @hourVar = case when @hourVar = 0 then 12 else @hourVar end + 100")
    ' This statement follows the single-statement ELSE, so it runs for every input, adding
    ' ":mm:ss" from style 108 and AM or PM from style 100.
    sbSql.AppendLine("         Select @ResultVar = @ResultVar + right(convert(varchar(25),@hourVar),2) + right(convert(varchar(25),@Date,108),6) + ' ' + Right(convert(varchar(25),@Date,100),2)")
    sbSql.AppendLine("    return @ResultVar")
    sbSql.AppendLine("end")
    Return sbSql.ToString
  End Function


End Class

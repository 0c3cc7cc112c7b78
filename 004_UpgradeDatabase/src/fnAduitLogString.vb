''' <summary>
''' Produces the T-SQL that recreates dbo.fnAduitLogString, a scalar function that turns a stored
''' value and its field name into display text. The constructor registers the name with TableBase
''' and marks the object as a function. Create_Table_Sql checks the version, calls Drop_Object and
''' builds the CREATE text. In that SQL, numeric values of the listed fields are passed to other dbo
''' functions or mapped to fixed text lists, and all other values come back as plain varchar.
''' </summary>
Public Class fnAduitLogString
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnAduitLogString", pSource, pTarget)

        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        ' System.Version compares each part as a number, so a target of 1.0.57 is below 1.0.201
        ' and yields an empty string, while 1.0.201 or higher produces the script; a string that
        ' is not a valid version makes the Version constructor throw.
        If New Version(pCheckVerision) >= New Version("1.0.201") Then
            ' Drop_Object is reached only inside the version gate, so below the threshold nothing
            ' is dropped and the existing function is left in place.
            Drop_Object()
            sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("Create function [dbo].[fnAduitLogString](@Value nText,@field nvarchar(50)) ")
            sb.AppendLine("  returns Varchar(max)       ")
            sb.AppendLine("as")
            sb.AppendLine("Begin")
            sb.AppendLine(" declare @retValue varchar(max)")
            sb.AppendLine("	set @retValue = convert(varchar(max),@Value)")
            ' The nText value is cast to varchar(8000) only for the ISNUMERIC test; when the test
            ' fails the CASE is skipped and @retValue keeps the full varchar(max) copy made above.
            sb.AppendLine("	if ISNUMERIC(convert(varchar(8000), @Value)) = 1")
            sb.AppendLine("	begin")
            sb.AppendLine("		 set @retValue = case @Field")
            sb.AppendLine("			When 'SchedEnd' then  dbo.fnFormatTime12Hour(CONVERT(int,@retValue))")
            sb.AppendLine("			When 'SchedStart' then  dbo.fnFormatTime12Hour(CONVERT(int,@retValue))")
            sb.AppendLine("			When 'XDueTime' then  dbo.fnFormatTime12Hour(CONVERT(int,@retValue))")
            sb.AppendLine("			When 'XDueEnd' then  dbo.fnFormatTime12Hour(CONVERT(int,@retValue))")
            sb.AppendLine("			when 'CJobStatus' then  dbo.fnJobStatusToString(CONVERT(int,@retValue))")
            sb.AppendLine("		    when 'CJobBillType' then  ")
            sb.AppendLine("				case ")
            ' For example, a CJobBillType value of 2 returns 'Immediate Invoicing for
            ' Customer/Location', and any number outside 0 to 4 returns 'Invalid Invoice Style'.
            sb.AppendLine("					when CONVERT(int,@retValue)= 0 then 'Immediate Invoicing for Job' ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 2 then 'Immediate Invoicing for Customer/Location' ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 3 then 'Batch Invoicing for Job' ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 1 then 'Batch Invoicing for Location' ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 4 then 'Batch Invoicing for Customer' ")
            sb.AppendLine("					else 'Invalid Invoice Style' ")
            sb.AppendLine("				end")
            sb.AppendLine("			When 'SchedUserID' then  dbo.fnGetUser(CONVERT(int,@retValue))")
            sb.AppendLine("			When 'EmployeeId' then  dbo.fnGetUser(CONVERT(int,@retValue))")
            sb.AppendLine("			When 'XAssignedTo' then  dbo.fnGetUser(CONVERT(int,@retValue))")
            sb.AppendLine("			When 'TimeStampEventId' then ")
            sb.AppendLine("				case ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 1 then 'Clock In/Out' ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 2 then 'Lunch' ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 3 then 'Break' ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 4 then 'Production' ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 5 then 'Travel' ")
            sb.AppendLine("					when CONVERT(int,@retValue)= 6 then 'Other' ")
            sb.AppendLine("					else 'Invalid Time Stamp Type'")
            sb.AppendLine("				end")
            ' A numeric value whose field name is not listed falls through to here and is returned
            ' unchanged as text.
            sb.AppendLine("			else")
            sb.AppendLine("			   convert(varchar(max),@Value)")
            sb.AppendLine("			end")
            sb.AppendLine("	end")
            sb.AppendLine("	return @retValue")
            sb.AppendLine("End")
        End If

        Return sb.ToString

    End Function

End Class

''' <summary>
''' Generates the T-SQL for fnIsHandsetNumber, a bit function that accepts only 40-character
''' hexadecimal strings. Drop_Object is called first because the script uses a plain CREATE, which
''' fails in SQL Server when an object of that name already exists.
''' </summary>
Public Class fnIsHandsetNumber
        Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("fnIsHandsetNumber", pSource, pTarget)
           Me.DependentTriggers.Add("trgDeviceSchedule_Update")
           Me.DependentTriggers.Add("trgRtzDeviceSetup_InsertUpdate")
           Me.IsFunc = True
       End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New System.Text.StringBuilder

		Me.Drop_Object()

		sb.AppendLine("--Select dbo.fnIsHandsetNumber('q1234567890123456789012345678901234567890')")
		sb.AppendLine("-- returns 0 if an invalid UUID is passed")
		sb.AppendLine("-- Else returns 1")
		sb.AppendLine("-- parameter must be 40 in length and must have only hex character")
		sb.AppendLine("Create FUNCTION [dbo].[fnIsHandsetNumber](@hexstr varchar(8000))")
		sb.AppendLine("RETURNS bit")
		sb.AppendLine("AS")
		sb.AppendLine("BEGIN     ")
		sb.AppendLine("	DECLARE @hex char(1), @i int, @place bigint, @a bigint , @ret bit   ")
		' LEN ignores trailing spaces, so a 40-character value padded with spaces still passes the
		' length test. Any other length, for example 39, returns 0 without scanning.
		sb.AppendLine("	SET @i = LEN(@hexstr)     ")
		sb.AppendLine("	")
		sb.AppendLine("	if @i <> 40")
		sb.AppendLine("		set @ret = 0")
		sb.AppendLine("	else")
		sb.AppendLine("	begin")
		' Lowering first lets uppercase hex digits match the lowercase list. The loop condition
		' tests @ret, so scanning stops at the first character for which CHARINDEX returns 0, and
		' @ret stays 0.
		sb.AppendLine("		set @hexstr = LOWER(@hexstr) ")
		sb.AppendLine("		set @ret = 1")
		sb.AppendLine("		set @place = 1")
		sb.AppendLine("		while (@ret = 1 and @place < @i)")
		sb.AppendLine("		begin")
		sb.AppendLine("			if CHARINDEX(substring(@hexstr,@place,1),'0123456789abcdef') = 0")
		sb.AppendLine("				set @ret = 0")
		sb.AppendLine("			set @place = @place +1")
		sb.AppendLine("		end ")
		sb.AppendLine("	end")
		sb.AppendLine("	")
		sb.AppendLine("	RETURN  @ret  ")
		sb.AppendLine("END")

		Return sb.ToString

	End Function

End Class

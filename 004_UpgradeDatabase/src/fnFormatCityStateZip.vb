''' <summary>
''' Builds the script for a SQL function that joins city, state and zip into one line. Each part is
''' trimmed, and any part that is NULL or empty is skipped. Drop_Object is called and the script
''' rebuilt on every call, whatever version is passed.
''' </summary>
Public Class fnFormatCityStateZip
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnFormatCityStateZip", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("Create function [dbo].[fnFormatCityStateZip] (@city nvarchar(31), @state nvarchar(21), @zip nvarchar(13)) returns nvarchar(255)")
        sb.AppendLine("as")
        sb.AppendLine("begin")
        sb.AppendLine("	declare @returnVal nvarchar(255)")
        sb.AppendLine("	set @returnVal = ''")
        sb.AppendLine("	if (@city is not null) and (@city <> '')")
        sb.AppendLine("	begin")
        ' The comma is added only after a present city. Example: ' Springfield ', 'IL', '62701'
        ' gives 'Springfield, IL 62701'.
        sb.AppendLine("		set @returnVal = RTRIM(LTRIM(@city)) + ','")
        sb.AppendLine("	end")
        sb.AppendLine("	if (@state is not null) and (@state <> '')")
        sb.AppendLine("	begin")
        sb.AppendLine("		set @returnVal = @returnVal + ' ' + RTRIM(LTRIM(@state))")
        sb.AppendLine("	end")
        sb.AppendLine("	if (@zip is not null) and (@zip <> '')")
        sb.AppendLine("	begin")
        sb.AppendLine("		set @returnVal = @returnVal + ' ' + RTRIM(LTRIM(@zip))")
        sb.AppendLine("	end")
        sb.AppendLine("	")
        ' The outer trim removes the leading space left when the city is missing, so state 'IL'
        ' and zip '62701' give 'IL 62701' rather than ' IL 62701'.
        sb.AppendLine("    return RTRIM(LTRIM(@returnVal))")
        sb.AppendLine("end")

        Return sb.ToString

    End Function

End Class

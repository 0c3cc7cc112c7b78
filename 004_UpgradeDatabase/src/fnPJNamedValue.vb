' Builds the script for fnPJNamedValue, a thin wrapper that calls fnNamedValue with two fixed
' delimiter characters. The script is produced only for check version 1.0.76 or later.
' vwPJProjects is registered as a dependent view.
Imports System.Text
Imports SSDB

Public Class fnPJNamedValue

    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("fnPJNamedValue", pSource, pTarget)

        DependentViews.Add("vwPJProjects")

        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.76") Then

            Drop_Object()

            sb.AppendLine("CREATE function [dbo].[fnPJNamedValue] (")
            sb.AppendLine("      @sourceStr nvarchar(MAX)")
            sb.AppendLine("      , @nameStr nvarchar(256)")
            sb.AppendLine("      , @defaultValueStr nvarchar(1024) = null) ")
            sb.AppendLine("   returns nvarchar(MAX) ")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("   --Calls fnNamedValue using the delimiters established in the Project Manager application.")
            sb.AppendLine("   --Sample field in a SELECT: dbo.fnPJNamedValue(IExtraInfo, 'ISLOCKED', 'False') As IsLocked")

            ' The arguments follow fnNamedValue's parameter order: NCHAR(0xFFFD) is the record
            ' delimiter and NCHAR(0xFFFE) is the field delimiter. fnNamedValue must already exist
            ' when this CREATE runs.
            sb.AppendLine("   return [dbo].[fnNamedValue](@sourceStr, NCHAR(0xFFFD), NCHAR(0xFFFE), @nameStr, @defaultValueStr)")
            sb.AppendLine("end")

        End If

        Return sb.ToString

    End Function

End Class

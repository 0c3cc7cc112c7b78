' Generates a scalar function that indents a colon-separated hierarchical name by its depth and
' keeps only the last segment. Create_Table_Sql drops and recreates it from version 1.0.191.
Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnIndentChildName
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnIndentChildName", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.191") Then
            Drop_Object()

            ssql.AppendLine("create function [dbo].[fnIndentChildName] (@FullName nvarchar(4000)) returns nvarchar(255)")
            ssql.AppendLine("as begin")
            ssql.AppendLine("    declare @ret nvarchar(4000)")
            ssql.AppendLine("    declare @delimiterCount smallint")
            ssql.AppendLine("    declare @indentString nvarchar(50)")
            ssql.AppendLine("    ")
            ' The length difference gives the colon count: 'A:B:C' is 5 long, or 3 without colons,
            ' so the depth is 2.
            ssql.AppendLine("    set @delimiterCount = LEN(@FullName) - LEN(REPLACE(@FullName, ':', ''))")
            ssql.AppendLine("    if @delimiterCount = 0 ")
            ssql.AppendLine("    begin")
            ssql.AppendLine("        set @ret = @FullName")
            ssql.AppendLine("    end else begin")
            ssql.AppendLine("        set @indentString = REPLICATE(' ', @delimiterCount * 6)")
            ' CHARINDEX on the reversed name finds the last colon, so 'A:B:C' becomes twelve
            ' spaces followed by 'C'. The nvarchar(255) return truncates longer results.
            ssql.AppendLine("        set @ret = @indentString + RIGHT(@FullName, CHARINDEX(':', REVERSE(@FullName)) - 1)")
            ssql.AppendLine("    end ")
            ssql.AppendLine("    ")
            ssql.AppendLine("    return @ret")
            ssql.AppendLine("end")

        End If

        Return ssql.ToString()
    End Function
End Class

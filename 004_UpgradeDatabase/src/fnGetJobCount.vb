''' <summary>
''' Generates the T-SQL that recreates the scalar function fnGetJobCount, which counts the
''' raldaVia_Jobs rows for one handset that are not flagged ToBeRemoved. Rows flagged by the
''' tblJobAssigns and tblJobCustomDates triggers in this program therefore drop out of the count.
''' </summary>
Public Class fnGetJobCount
	 Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("fnGetJobCount", pSource, pTarget)
           Me.IsFunc = True
       End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New System.Text.StringBuilder

		Me.Drop_Object()

           ' The header comment holds the current local time and the passed version string, so the
           ' script text differs on every run.
           sb.AppendLine("/****** Object:  Function " & Me.TableName & "    Script Date: " & DateTime.Now.ToString() & "   Version: " & pCheckVerision & " ******/")

           sb.AppendLine("create function [dbo].[fnGetJobCount](@handsetNumber varchar(255)) returns int")
           sb.AppendLine("as")
           sb.AppendLine("begin")
           sb.AppendLine("	 declare @retValue int")
           sb.AppendLine("	 Select @retValue= COUNT(1) from dbo.raldaVia_Jobs where HandsetNumber = @handsetNumber and ToBeRemoved = 0")
           sb.AppendLine("	 if @retValue is null")
           sb.AppendLine("		set @retValue = 0")
           sb.AppendLine("		")
           sb.AppendLine("    return @retValue")
           sb.AppendLine("end")

           Return sb.ToString

       End Function

End Class

''' <summary>
''' Generates, for versions 1.0.70 and later, a procedure that recomputes the group header amounts
''' in tblJobItem for one customer. Older versions get an empty string.
''' </summary>
Public Class uspUpdateGroupItemAmount
	Inherits TableBase


	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspUpdateGroupItemAmount", pSource, pTarget)
		Me.IsProc = True
	End Sub


	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New System.Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.70") Then
			Me.Drop_Object()

			sb.AppendLine("/****** Object:  StoredProcedure " & Me.TableName & "    Script Date: " & DateTime.Now.ToString() & "   Version: " & pCheckVerision & " ******/")

			sb.AppendLine("Create procedure uspUpdateGroupItemAmount(@CustomerId uniqueidentifier)")
			sb.AppendLine("as")
			sb.AppendLine("Begin")
			sb.AppendLine("    /* table to hold the list of group item total */")
			sb.AppendLine("    declare @tmp table (Id uniqueidentifier, JItemAmount decimal(18, 4))")
			sb.AppendLine("")
			sb.AppendLine("	   /* Update group header item amount */")
			sb.AppendLine("	   insert into @tmp (Id, JItemAmount)")
			' Each GroupSub row holds its header's Id in JItemGroup. For example, sub rows of 10
			' and 5.5 in group G set the row whose Id is G to 15.5. A header with no sub rows
			' keeps its old amount, and SUM skips null amounts.
			sb.AppendLine("	   select j.JItemGroup, Sum(j.JItemAmount)")
			sb.AppendLine("	   from tblJobItem j ")
			sb.AppendLine("	   where j.JItemGroupType = 'GroupSub' and j.CustomerId = @CustomerId")
			sb.AppendLine("	   group by j.CustomerId, j.JItemGroup;")
			sb.AppendLine("")
			sb.AppendLine("	   update tblJobItem set JItemAmount = t.JItemAmount")
			sb.AppendLine("	   from tblJobItem as j inner join @tmp as t on j.Id = t.Id")
			sb.AppendLine("")
			sb.AppendLine("End")
		End If

		Return sb.ToString

	End Function

End Class

' Builds the stored procedure uspGetTopCustomerId. It walks up the customer hierarchy from a given
' customer and returns the id of the topmost ancestor. The procedure is created only for check
' version 1.0.180 or later.
Imports System.Text
Imports SSDB

Public Class uspGetTopCustomerId

    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("uspGetTopCustomerId", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.180") Then

            Drop_Object()

            sb.AppendLine("create procedure [dbo].[uspGetTopCustomerId] (@jobcustomerid uniqueidentifier) as")
            sb.AppendLine("begin")
            ' The header comment embeds the object name, the current time and the version, so the
            ' generated text differs on every run.
            sb.AppendLine("/****** Object:  StoredProcedure " & Me.TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")

            sb.AppendLine("    set nocount on;")
            sb.AppendLine("")

            ' The recursive CTE starts at level 1 with the given customer. Each step joins
            ' ParentId to CustomerId and adds 1 to the level. The walk stops when a ParentId
            ' matches no customer. SQL Server's default recursion limit of 100 applies to deep or
            ' cyclic chains.
            sb.AppendLine("	;with cte")
            sb.AppendLine("	as (")
            sb.AppendLine("		select")
            sb.AppendLine("			CustomerId, ParentId, 1 as lvl")
            sb.AppendLine("		from tblCustomer")
            sb.AppendLine("		where CustomerId = @jobcustomerid")
            sb.AppendLine("		union all")
            sb.AppendLine("		select ")
            sb.AppendLine("			c.CustomerId, c.ParentId, lvl + 1 as lvl")
            sb.AppendLine("		from cte as j")
            sb.AppendLine("		inner join tblCustomer c on j.ParentId = c.CustomerId")
            sb.AppendLine("	)")
            ' Given A with parent B and B with parent C, the CTE holds A at level 1, B at 2 and C
            ' at 3, so C is returned. An unknown id returns no rows.
            sb.AppendLine("	select top 1 CustomerId from cte")
            sb.AppendLine("	order by lvl desc")
            sb.AppendLine("")

            sb.AppendLine("end")

        End If

        Return sb.ToString

    End Function

End Class

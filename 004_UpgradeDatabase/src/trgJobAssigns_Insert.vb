''' <summary>
''' Generates, for versions 1.0.158 and later, the insert trigger on tblJobAssigns. The trigger
''' flags the not-yet-removed raldaVia_jobs rows of each customer that appears in the inserted rows.
''' For earlier versions the method returns an empty string without calling Drop_Object.
''' </summary>
Public Class trgJobAssigns_Insert
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("trgJobAssigns_Insert", pSource, pTarget)
		Me.IsTrigger = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New System.Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.158") Then
			Me.Drop_Object()

			sb.AppendLine("Create TRIGGER [dbo].[trgJobAssigns_Insert]")
			sb.AppendLine("    ON  [dbo].[tblJobAssigns]")
			sb.AppendLine("    For Insert")
			sb.AppendLine("AS ")
			sb.AppendLine("BEGIN")
			sb.AppendLine("    set nocount on")
       sb.AppendLine("    update raldaVia_jobs set ToBeRemoved = 1 where CustomerId in (select CustomerId from inserted) and ToBeRemoved = 0")
       sb.AppendLine("END")
     End If

     Return sb.ToString

   End Function

 End Class

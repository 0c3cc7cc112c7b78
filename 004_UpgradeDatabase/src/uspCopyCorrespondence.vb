' Builds the T-SQL for a stored procedure that copies one customer's correspondence rows, apart
' from those with XType 7, to another customer. The script snapshots the source row ids into a
' table variable. It then repeatedly takes one id, removes it and inserts a copy of that row under
' a new id and the destination customer. Create_Table_Sql calls Drop_Object before building the
' script.
Imports SSSettings
Public Class uspCopyCorrespondence
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspCopyCorrespondence", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lRet As New Text.StringBuilder
        Drop_Object()
        lRet.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & (DateTime.Now).ToString & "   Version: " & pCheckVerision & " ******/")
        lRet.AppendLine("Create PROCEDURE uspCopyCorrespondence(")
        lRet.AppendLine("       @SourceCustomerId [uniqueidentifier],")
        lRet.AppendLine("       @DestinCustomerId [uniqueidentifier])")
        lRet.AppendLine("   AS")
        lRet.AppendLine("BEGIN")
        ' NOCOUNT suppresses the row-count message each insert in the loop would otherwise send.
        lRet.AppendLine("  SET NOCOUNT ON;")
        lRet.AppendLine(vbTab & " Declare @Id [uniqueidentifier]")
        lRet.AppendLine(vbTab & " Declare @t table(Id [uniqueidentifier])")
        ' The ids are gathered before any insert, so copies added to the same table are never
        ' picked up by the loop. If no rows match, the loop never runs.
        lRet.AppendLine(vbTab & " insert @t Select id from dbo.tblCorrespondence where CustomerId = @SourceCustomerId and Not [XType]=7")
        lRet.AppendLine(vbTab & " while exists(Select * from @t)")
        lRet.AppendLine("  begin")
        ' Taking one id and deleting it from @t shrinks the snapshot on each pass, which is what
        ' ends the while loop.
        lRet.AppendLine("  Select top 1 @id = id from @t")
        lRet.AppendLine("  Delete @t where id = @id")
        lRet.AppendLine("  INSERT INTO [dbo].[tblCorrespondence]")
        lRet.AppendLine("        ([Id]")
        lRet.AppendLine("         ,[CustomerId]")
        lRet.AppendLine("         ,[XType]")
        lRet.AppendLine("         ,[XAssignedTo]")
        lRet.AppendLine("         ,[XDescription]")
        lRet.AppendLine("         ,[XDueDate]")
        lRet.AppendLine("         ,[XDueTime]")
        lRet.AppendLine("         ,[XDueEnd]")
        lRet.AppendLine("         ,[XComplete]")
        lRet.AppendLine("         ,[XNotes]")
        lRet.AppendLine("         ,[XFileName])")
        ' NewID gives each copy its own key, while every other listed column is copied unchanged.
        lRet.AppendLine("  Select NewID()")
        lRet.AppendLine("         ,@DestinCustomerId")
        lRet.AppendLine("         ,[XType]")
        lRet.AppendLine("         ,[XAssignedTo]")
        lRet.AppendLine("         ,[XDescription]")
        lRet.AppendLine("         ,[XDueDate]")
        lRet.AppendLine("         ,[XDueTime]")
        lRet.AppendLine("         ,[XDueEnd]")
        lRet.AppendLine("         ,[XComplete]")
        lRet.AppendLine("         ,[XNotes]")
        lRet.AppendLine("         ,[XFileName]")
        lRet.AppendLine("   FROM [dbo].[tblCorrespondence] where id = @ID")
        lRet.AppendLine("  End")
        lRet.AppendLine("End")

        Return lRet.ToString
    End Function
End Class

''' <summary>
''' Builds two trigger scripts on tblJobItem that keep tblJobCommission.CTotal in step with each
''' customer's job-item amounts. Each trigger gathers the affected CustomerIds into a keyed table
''' variable and takes them one at a time. For each one it sums the qualifying JItemAmount joined to
''' tblItemList, clamps a negative sum to 0, and writes that sum times CComm into the customer's
''' rows where CActive is -1. Both scripts are built only when pCheckVerision is at least 1.0.90.
''' Otherwise Drop_Object is skipped and an empty string is returned.
''' </summary>
Public Class trgJobItemsDelete
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgJobItemsDelete", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        If New System.Version(pCheckVerision) >= New System.Version("1.0.90") Then
            Drop_Object()

            ' A FOR DELETE trigger runs after the delete, so the removed rows are already gone
            ' from tblJobItem and drop out of the recomputed sum.
            Sql.AppendLine("CREATE TRIGGER [dbo].[trgJobItemsDelete] ")
            Sql.AppendLine("      ON  [dbo].[tblJobItem]")
            Sql.AppendLine("      For Delete")
            Sql.AppendLine("AS ")
            Sql.AppendLine("BEGIN ")
            Sql.AppendLine(" SET NOCOUNT ON;")
            Sql.AppendLine(" Declare @Total decimal(18,4)")
            Sql.AppendLine(" Declare @CustomerId uniqueidentifier")
            ' Every CustomerId in deleted is read, and each customer's totals are
            ' recomputed in turn.
            Sql.AppendLine(" Declare @Ids table (CustomerId uniqueidentifier primary key)")
            ' DISTINCT is needed because @Ids has a primary key. Deleting several items of one
            ' customer would otherwise insert a duplicate key and fail the statement.
            Sql.AppendLine(" insert into @Ids select distinct CustomerId from deleted where CustomerId is not null")
            Sql.AppendLine(" while exists (select 1 from @Ids) begin")
            Sql.AppendLine(" Select top 1 @CustomerId = CustomerId from @Ids")
            ' Removing the chosen id on each pass shrinks @Ids, and that is what ends the loop.
            ' With three customers it runs three times.
            Sql.AppendLine(" delete from @Ids where CustomerId = @CustomerId")
            Sql.AppendLine(" Select @Total = isnull(sum(JItemAmount),0) from dbo.tblJobItem as j join dbo.tblItemList as i on j.JItemRef = i.FullName ")
            ' The inner join leaves out items whose JItemRef matches no tblItemList.FullName.
            ' ListType 7 items and items with JItemPrintOnWO equal to 0 are also excluded.
            Sql.AppendLine(" where CustomerId = @CustomerId and JItemPrintOnWO <> 0 and (JItemGroupType = 'GroupSub' Or JItemGroupType Is Null) and i.ListType <> 7")
            Sql.AppendLine(" -- no negative item total")
            Sql.AppendLine(" if (@Total < 0) begin")
            Sql.AppendLine("     set @Total = 0")
            Sql.AppendLine(" end")
            Sql.AppendLine("if @Total is not null")
            Sql.AppendLine("	update dbo.tblJobCommission set CTotal = @Total * CComm where [CustomerId] = @CustomerId and CActive=-1")
            Sql.AppendLine("else")
            Sql.AppendLine("	update dbo.tblJobCommission set CTotal = 0 where [CustomerId] = @CustomerId and CActive=-1")
            Sql.AppendLine(" end")

            Sql.AppendLine("END;")
        End If
        Return Sql.ToString
    End Function
End Class
Public Class trgJobItemsChange
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgJobItemsChange", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        If New System.Version(pCheckVerision) >= New System.Version("1.0.90") Then
            Drop_Object()

            Sql.AppendLine("CREATE TRIGGER [dbo].[trgJobItemsChange]")
            Sql.AppendLine("    ON [dbo].[tblJobItem]")
            Sql.AppendLine("    For INSERT,UPDATE")
            Sql.AppendLine("AS ")
            Sql.AppendLine("BEGIN")
            Sql.AppendLine("SET NOCOUNT ON;")
            Sql.AppendLine("Declare @Total decimal(18,4)")
            Sql.AppendLine("Declare @CustomerId uniqueidentifier")
            ' Reads inserted and deleted, so every customer the new, updated or previous rows
            ' belong to is recomputed.
            Sql.AppendLine("Declare @Ids table (CustomerId uniqueidentifier primary key)")
            ' UNION rather than UNION ALL removes duplicates, so a customer found in both inserted
            ' and deleted enters the keyed table once. A row moved between customers recomputes
            ' both of them.
            Sql.AppendLine("insert into @Ids select CustomerId from inserted where CustomerId is not null union select CustomerId from deleted where CustomerId is not null")
            Sql.AppendLine("while exists (select 1 from @Ids) begin")
            Sql.AppendLine("Select top 1 @CustomerId = CustomerId from @Ids")
            Sql.AppendLine("delete from @Ids where CustomerId = @CustomerId")

            Sql.AppendLine("Select @Total = isnull(sum(JItemAmount),0) from dbo.tblJobItem as j join dbo.tblItemList as i on j.JItemRef = i.FullName ")
            Sql.AppendLine("where CustomerId = @CustomerId and JItemPrintOnWO <> 0 and (JItemGroupType = 'GroupSub' Or JItemGroupType Is Null) and i.ListType <> 7")
            Sql.AppendLine("-- no negative item total")
            Sql.AppendLine("if (@Total < 0) begin")
            Sql.AppendLine("     set @Total = 0")
            Sql.AppendLine("end")
            Sql.AppendLine("if @Total IS NOT NULL begin")
            ' Only commission rows with CActive = -1 change. For a sum of 200 and a CComm of 0.1,
            ' CTotal becomes 20.
            Sql.AppendLine("update dbo.tblJobCommission set CTotal = @Total * CComm where [CustomerId] = @CustomerId and CActive=-1")
            Sql.AppendLine("end")
            Sql.AppendLine("end")
            Sql.AppendLine("END;")
        End If
        Return Sql.ToString
    End Function
End Class

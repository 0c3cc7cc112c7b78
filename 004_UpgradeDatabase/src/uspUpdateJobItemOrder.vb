' Generates the T-SQL that recreates the uspUpdateJobItemOrder stored procedure, which renumbers
' the line items of one parent record so that UpdateOrder and JItemSortOrder become 1, 2, 3… in
' their current order. Create_Table_Sql is the only method. Once the target version passes the
' gate, it calls Drop_Object and returns the CREATE PROCEDURE text; otherwise it returns nothing.
' Inside the procedure, qb_mode picks a Desktop or Online branch and @Type picks one of four item
' tables. Each branch loads item ids into a numbered table variable and consumes it row by row,
' and the Online branch also moves discount items to the end.
Imports System.Text
Public Class uspUpdateJobItemOrder
    Inherits TableBase
    ''' <summary>
    ''' Registers the object name with TableBase and sets IsProc, where the view classes in this
    ''' project set IsView instead.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspUpdateJobItemOrder", pSource, pTarget)
        IsProc = True
    End Sub
    ''' <summary>
    ''' Builds the script in l_sb. pCheckVerision both gates the output and is stamped into the
    ''' header comment, so it must be a string System.Version can parse, such as 1.0.188; otherwise
    ''' the Version constructor throws before anything is dropped.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim l_sb As New StringBuilder
        ' Version compares numerically part by part, not as text. 1.0.200 passes, while 1.0.99
        ' fails because 99 < 188, even though "1.0.99" sorts after "1.0.188" as a string.
        If New Version(pCheckVerision) >= New Version("1.0.188") Then

            ' Drop_Object runs only inside the gate and before the script is built. The script
            ' uses CREATE rather than ALTER, so it can only run if no procedure of this name is
            ' left in place.
            Drop_Object()

            ' The header is only an SQL comment, and Date.Now.ToString() follows the machine's
            ' culture, so its format varies between hosts.
            l_sb.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            l_sb.AppendLine("Create procedure uspUpdateJobItemOrder(@CustomerId uniqueidentifier, @Type nvarchar(50))")
            l_sb.AppendLine("as")
            l_sb.AppendLine("Begin")
            l_sb.AppendLine("	declare @qbmode int")
            l_sb.AppendLine("	declare @listType int")
            l_sb.AppendLine("	declare @discountFound int")

            ' The IDENTITY column hands out 1, 2, 3… in insertion order, and those numbers become
            ' the new sort positions. Only one branch fills the table per call.
            l_sb.AppendLine("	declare @t table(orderID int IDENTITY(1,1) NOT NULL,id uniqueidentifier)")
            l_sb.AppendLine("	declare @id uniqueidentifier")
            l_sb.AppendLine("	declare @orderID int")

            ' @discountFound is only changed in the Online branch, where it counts discount items
            ' already moved to the end. One call handles a single @Type, so one counter serves the
            ' whole run.
            l_sb.AppendLine("	set @discountFound = 0")
            ' TOP 1 without ORDER BY reads an arbitrary row if USysInfo has several. If USysInfo
            ' is empty, @qbmode stays NULL, the test @qbmode = 0 is not true, and the Online
            ' branch runs; any non-zero qb_mode also means Online.
            l_sb.AppendLine("	select top 1 @qbmode = qb_mode from dbo.USysInfo")
            l_sb.AppendLine("	if @qbmode = 0 begin --QuickBooks Desktop")

            ' @Type is compared against four literals. Any other value, or NULL, matches no branch
            ' and the procedure changes nothing.
            l_sb.AppendLine("		if @Type = 'JobItem' begin")
            ' Inserting with ORDER BY UpdateOrder makes the identity numbers follow the existing
            ' order, e.g. UpdateOrder values 5, 10, 40 become OrderID 1, 2, 3. Rows with equal
            ' UpdateOrder get numbers in no defined order. A parent with no items leaves @t empty,
            ' and the loop never runs.
            l_sb.AppendLine("			insert @t (id) select ID from dbo.tblJobItem  with (nolock) where CustomerId  = @CustomerId order by UpdateOrder")
            l_sb.AppendLine("			while exists(Select * from @t)")
            l_sb.AppendLine("			begin")
            ' Takes the lowest remaining OrderID so items are rewritten front to back.
            l_sb.AppendLine("				Select top 1 @orderid = OrderID,@id=id from @t order by OrderID")
            ' Removing the processed row is what makes the loop end; without it, the same row
            ' would be picked forever.
            l_sb.AppendLine("				Delete @t where id = @id")
            ' Both sort columns receive the same number, so after the loop they are equal and run
            ' without gaps from 1 to the item count.
            l_sb.AppendLine("				update dbo.tblJobItem set UpdateOrder = @orderID, JItemSortOrder = @orderID where id=@id ")
            l_sb.AppendLine("			end")
            l_sb.AppendLine("		end")

            l_sb.AppendLine("		else if @Type = 'ContractItem' begin")
            ' @CustomerId is reused as the parent key for the other item types. Here it is matched
            ' against ContractId, and below against HistoryId and ContractHistoryId.
            l_sb.AppendLine("			insert @t (id) select ID from dbo.tblContractItem  with (nolock) where ContractId  = @CustomerId order by UpdateOrder")
            l_sb.AppendLine("			while exists(Select * from @t)")
            l_sb.AppendLine("			begin")
            l_sb.AppendLine("				Select top 1 @orderid = OrderID,@id=id from @t order by OrderID")
            l_sb.AppendLine("				Delete @t where id = @id")
            l_sb.AppendLine("				update dbo.tblContractItem set UpdateOrder = @orderID, JItemSortOrder = @orderID where id=@id ")
            l_sb.AppendLine("			end ")
            l_sb.AppendLine("		end")

            l_sb.AppendLine("		else if @Type = 'HistoryItem' begin")
            l_sb.AppendLine("			insert @t (id) select ID from dbo.tblHistoryItem  with (nolock) where HistoryId  = @CustomerId order by UpdateOrder")
            l_sb.AppendLine("			while exists(Select * from @t)")
            l_sb.AppendLine("			begin")
            l_sb.AppendLine("				--Cannot modify the sort order with QuickBooks Desktop using invoice mod request, reset TxnLineId so new items can be inserted with the correct order")
            l_sb.AppendLine("				Select top 1 @orderid = OrderID,@id=id from @t order by OrderID")
            l_sb.AppendLine("				Delete @t where id = @id")
            l_sb.AppendLine("				update dbo.tblHistoryItem set UpdateOrder = @orderID, JItemSortOrder = @orderID, TxnLineId = Null where id=@id ")
            l_sb.AppendLine("			end ")
            l_sb.AppendLine("		end")

            l_sb.AppendLine("		else if @Type = 'ContractHistoryItem' begin")
            l_sb.AppendLine("			insert @t (id) select ID from dbo.tblContractHistoryItem  with (nolock) where ContractHistoryId = @CustomerId order by UpdateOrder")
            l_sb.AppendLine("			while exists(Select * from @t)")
            l_sb.AppendLine("			begin")
            l_sb.AppendLine("				--Cannot modify the sort order with QuickBooks Desktop using invoice mod request, reset TxnLineId so new items can be inserted with the correct order")
            l_sb.AppendLine("				Select top 1 @orderid = OrderID,@id=id from @t order by OrderID")
            l_sb.AppendLine("				Delete @t where id = @id")
            l_sb.AppendLine("				update dbo.tblContractHistoryItem set UpdateOrder = @orderID, JItemSortOrder = @orderID, TxnLineId = Null where id=@id ")
            l_sb.AppendLine("			end ")
            l_sb.AppendLine("		end")

            l_sb.AppendLine("	end ")
            l_sb.AppendLine("	else begin --QuickBooks Online")

            l_sb.AppendLine("		if @Type = 'JobItem' begin")
            l_sb.AppendLine("			insert @t (id) select ID from dbo.tblJobItem  with (nolock) where CustomerId  = @CustomerId order by UpdateOrder")
            l_sb.AppendLine("			while exists(Select * from @t)")
            l_sb.AppendLine("			begin")
            l_sb.AppendLine("				Select top 1 @orderid = OrderID,@id=id from @t order by OrderID")
            l_sb.AppendLine("				Delete @t where id = @id")
            l_sb.AppendLine("				--Get item type")
            ' ListType comes from the item list row whose FullName equals the line's JItemRef. The
            ' test below treats value 3 as a discount.
            l_sb.AppendLine("				Select @listType = ListType from dbo.tblJobItem j join dbo.tblItemList i on j.JItemRef = i.FullName where j.Id = @id")
            l_sb.AppendLine("				if @listType = 3 begin --Discount item")
            l_sb.AppendLine("					--Discount item needs to be last item in QuickBooks Online")
            ' Overwrites @orderID with the highest OrderID still in @t, so the discount takes the
            ' last position. Example: with A(1), discount D(2), B(3), C(4), A gets 1, D gets 4 and
            ' @discountFound becomes 1; then B gets 3-1 = 2 and C gets 4-1 = 3, giving A, B, C, D.
            ' If the discount is already last, @t is empty, the SELECT assigns nothing and
            ' @orderID keeps its own number.
            l_sb.AppendLine("					Select top 1 @orderid = OrderID from @t order by OrderID desc")
            l_sb.AppendLine("					set @discountFound = @discountFound + 1")
            l_sb.AppendLine("					update dbo.tblJobItem set UpdateOrder = @orderID, JItemSortOrder = @orderID where id=@id")
            l_sb.AppendLine("				end ")
            l_sb.AppendLine("				else begin")
            ' Items after a moved discount shift up by @discountFound to close the gap it left.
            ' Before any discount is seen, the offset is 0 and the OrderID is used as is.
            l_sb.AppendLine("					update dbo.tblJobItem set UpdateOrder = @orderID - @discountFound, JItemSortOrder = @orderID - @discountFound where id=@id ")
            l_sb.AppendLine("				end ")
            l_sb.AppendLine("			end")
            l_sb.AppendLine("		end")

            l_sb.AppendLine("		else if @Type = 'ContractItem' begin")
            ' The Online branches repeat the Desktop table choice but add the discount step, so a
            ' change to the numbering rule has to be made in all eight copies.
            l_sb.AppendLine("			insert @t (id) select ID from dbo.tblContractItem  with (nolock) where ContractId  = @CustomerId order by UpdateOrder")
            l_sb.AppendLine("			while exists(Select * from @t)")
            l_sb.AppendLine("			begin")
            l_sb.AppendLine("				Select top 1 @orderid = OrderID,@id=id from @t order by OrderID")
            l_sb.AppendLine("				Delete @t where id = @id")
            l_sb.AppendLine("				--Get item type")
            l_sb.AppendLine("				Select @listType = ListType from dbo.tblContractItem j join dbo.tblItemList i on j.JItemRef = i.FullName where j.Id = @id")
            l_sb.AppendLine("				if @listType = 3 begin --Discount item")
            l_sb.AppendLine("					--Discount item needs to be last item in QuickBooks Online")
            l_sb.AppendLine("					Select top 1 @orderid = OrderID from @t order by OrderID desc")
            l_sb.AppendLine("					set @discountFound = @discountFound + 1")
            l_sb.AppendLine("					update dbo.tblContractItem set UpdateOrder = @orderID, JItemSortOrder = @orderID where id=@id")
            l_sb.AppendLine("				end ")
            l_sb.AppendLine("				else begin")
            l_sb.AppendLine("					update dbo.tblContractItem set UpdateOrder = @orderID - @discountFound, JItemSortOrder = @orderID - @discountFound where id=@id ")
            l_sb.AppendLine("				end ")
            l_sb.AppendLine("			end ")
            l_sb.AppendLine("		end")

            l_sb.AppendLine("		else if @Type = 'HistoryItem' begin")
            l_sb.AppendLine("			insert @t (id) select ID from dbo.tblHistoryItem  with (nolock) where HistoryId  = @CustomerId order by UpdateOrder")
            l_sb.AppendLine("			while exists(Select * from @t)")
            l_sb.AppendLine("			begin")
            l_sb.AppendLine("				Select top 1 @orderid = OrderID,@id=id from @t order by OrderID")
            l_sb.AppendLine("				Delete @t where id = @id")
            l_sb.AppendLine("				--Get item type")
            l_sb.AppendLine("				Select @listType = ListType from dbo.tblHistoryItem j join dbo.tblItemList i on j.JItemRef = i.FullName where j.Id = @id")
            l_sb.AppendLine("				if @listType = 3 begin --Discount item")
            l_sb.AppendLine("					--Discount item needs to be last item in QuickBooks Online")
            l_sb.AppendLine("					Select top 1 @orderid = OrderID from @t order by OrderID desc")
            l_sb.AppendLine("					set @discountFound = @discountFound + 1")
            ' In Online mode, the history tables keep their TxnLineId; only the Desktop history
            ' branches clear it.
            l_sb.AppendLine("					update dbo.tblHistoryItem set UpdateOrder = @orderID, JItemSortOrder = @orderID where id=@id")
            l_sb.AppendLine("				end ")
            l_sb.AppendLine("				else begin")
            l_sb.AppendLine("					update dbo.tblHistoryItem set UpdateOrder = @orderID - @discountFound, JItemSortOrder = @orderID - @discountFound where id=@id ")
            l_sb.AppendLine("				end ")
            l_sb.AppendLine("			end ")
            l_sb.AppendLine("		end")

            l_sb.AppendLine("		else if @Type = 'ContractHistoryItem' begin")
            l_sb.AppendLine("			insert @t (id) select ID from dbo.tblContractHistoryItem  with (nolock) where ContractHistoryId  = @CustomerId order by UpdateOrder")
            l_sb.AppendLine("			while exists(Select * from @t)")
            l_sb.AppendLine("			begin")
            l_sb.AppendLine("				Select top 1 @orderid = OrderID,@id=id from @t order by OrderID")
            l_sb.AppendLine("				Delete @t where id = @id")
            l_sb.AppendLine("				--Get item type")
            l_sb.AppendLine("				Select @listType = ListType from dbo.tblContractHistoryItem j join dbo.tblItemList i on j.JItemRef = i.FullName where j.Id = @id")
            l_sb.AppendLine("				if @listType = 3 begin --Discount item")
            l_sb.AppendLine("					--Discount item needs to be last item in QuickBooks Online")
            l_sb.AppendLine("					Select top 1 @orderid = OrderID from @t order by OrderID desc")
            l_sb.AppendLine("					set @discountFound = @discountFound + 1")
            l_sb.AppendLine("					update dbo.tblContractHistoryItem set UpdateOrder = @orderID, JItemSortOrder = @orderID where id=@id")
            l_sb.AppendLine("				end ")
            l_sb.AppendLine("				else begin")
            l_sb.AppendLine("					update dbo.tblContractHistoryItem set UpdateOrder = @orderID - @discountFound, JItemSortOrder = @orderID - @discountFound where id=@id ")
            l_sb.AppendLine("				end ")
            l_sb.AppendLine("			end ")
            l_sb.AppendLine("		end")


            l_sb.AppendLine("	end ")
            l_sb.AppendLine("End")

        End If
        ' Returns an empty string when the version gate is not met, so the caller gets no script
        ' and Drop_Object was never called.
        Return l_sb.ToString
    End Function
End Class

''' <summary>
''' Builds the script for a stored procedure that reprices one customer's job items from
''' tblItemList, then recalculates discount and other-charge lines from the amounts listed above
''' them. Create_Table_Sql drops the existing procedure and returns the script only when the checked
''' version is at least 1.0.177. In the script, fixed-price lines are updated in one statement.
''' Percentage lines are then processed one row at a time, so each sees the amounts already written.
''' uspUpdateGroupItemAmount runs last.
''' </summary>
Public Class uspPricingUpdateItemList
    Inherits TableBase

    ''' <summary>
    ''' The base class receives the procedure name and both databases, and IsProc is set afterwards
    ''' to flag the object as a procedure.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspPricingUpdateItemList", pSource, pTarget)
        Me.IsProc = True
    End Sub

    ''' <summary>
    ''' Version compares each part as a number, so "1.0.99" counts as lower than "1.0.177". A null
    ''' or malformed string throws before anything is dropped, and below the threshold nothing is
    ''' dropped or appended.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.177") Then
            Drop_Object()
            sb.AppendLine("CREATE PROCEDURE dbo.uspPricingUpdateItemList(@CustomerId uniqueidentifier) AS") '1.0.177
            sb.AppendLine("BEGIN")
            sb.AppendLine("	SET NOCOUNT ON")
            sb.AppendLine("	")
            sb.AppendLine("	DECLARE @Id uniqueidentifier")
            sb.AppendLine("	DECLARE @ListType smallint")
            sb.AppendLine("	DECLARE @JItemSortOrder smallint")
            sb.AppendLine("	DECLARE @ApplyToTotal decimal(18, 4)")
            sb.AppendLine("")
            sb.AppendLine("	DECLARE @temp TABLE(")
            sb.AppendLine("		Id uniqueidentifier not null,")
            sb.AppendLine("		JItemRef nvarchar(255) null,")
            sb.AppendLine("		ListType smallint not null,")
            sb.AppendLine("		DiscountPercent decimal(38, 4) not null, ")
            sb.AppendLine("		JItemSortOrder smallint not null")
            sb.AppendLine("	)")
            sb.AppendLine("")
            sb.AppendLine("	--Update all item pricing except for group header, percent discount and percent other charge")
            sb.AppendLine("	UPDATE    j")
            ' Amount is rounded to two places from the raw product: quantity 3 at price 2.125
            ' gives rate 2.125 and amount 6.38.
            sb.AppendLine("	SET              JItemRate = i.Price, JItemAmount = ROUND(j.JItemQuantity * i.Price, 2)")
            sb.AppendLine("	FROM         tblJobItem AS j INNER JOIN")
            sb.AppendLine("						  tblItemList AS i ON j.JItemRef = i.FullName")
            ' Discount (3) and other-charge (5) lines are repriced here only when they have a
            ' nonzero fixed Price, and type 4 or any unlisted type is never changed here.
            sb.AppendLine("	WHERE     ((i.ListType in (0,1,2,6,7)) OR (i.ListType = 3 AND i.Price <> 0) OR (i.ListType = 5 AND i.Price <> 0)) AND (j.CustomerId = @CustomerId)")
            sb.AppendLine("")
            sb.AppendLine("	--Get list of discount and other charge items")
            sb.AppendLine("	INSERT INTO @temp (Id, JItemRef, ListType, DiscountPercent, JItemSortOrder)")
            sb.AppendLine("	SELECT     j.Id, j.JItemRef, i.ListType, i.DiscountPercent, j.JItemSortOrder")
            sb.AppendLine("	FROM         tblJobItem AS j INNER JOIN")
            sb.AppendLine("						  tblItemList AS i ON j.JItemRef = i.FullName")
            ' A type 3 or 5 line with both a Price and a DiscountPercent is repriced above and
            ' then overwritten in the loop.
            sb.AppendLine("	WHERE     (j.CustomerId = @CustomerId) AND (i.ListType = 3 OR i.ListType = 5) AND (i.DiscountPercent <> 0)")
            sb.AppendLine("	ORDER BY j.JItemSortOrder")
            sb.AppendLine("")
            sb.AppendLine("	--Update discount and other charge items")
            ' Each pass writes the line's amount back to tblJobItem, so sums taken for later lines
            ' already include amounts computed in earlier passes.
            sb.AppendLine("	WHILE (SELECT COUNT(1) FROM @temp) > 0")
            sb.AppendLine("	BEGIN ")
            sb.AppendLine("		SELECT TOP 1 @Id = Id, @ListType = ListType, @JItemSortOrder = JItemSortOrder FROM @temp")
            sb.AppendLine("		")
            sb.AppendLine("		IF (@ListType = 3) --Discount")
            sb.AppendLine("		BEGIN")
            sb.AppendLine("			--Sum all the items in the list above this one excluding other discount items but including Other Charges and payments.")
            sb.AppendLine("			SELECT     @ApplyToTotal = SUM(j.JItemAmount) ")
            sb.AppendLine("			FROM         tblJobItem AS j INNER JOIN")
            sb.AppendLine("								  tblItemList AS i ON j.JItemRef = i.FullName")
            ' Discount lines are left out of this sum, so one discount never applies to another,
            ' and only lines printed on the work order count.
            sb.AppendLine("			WHERE     (j.CustomerId = @CustomerId) AND (j.JItemSortOrder < @JItemSortOrder) AND (j.JItemPrintOnWO <> 0) AND (i.ListType IN (0, 1, 2, 5, 6, 7))")
            sb.AppendLine("			GROUP BY j.CustomerId")
            sb.AppendLine("			")
            sb.AppendLine("			UPDATE    j")
            ' Discounts use DiscountPercent as a fraction: 0.1 against a total of 200 gives 20.00,
            ' and the unrounded product is kept in JItemRate.
            sb.AppendLine("			SET              JItemRate = t.DiscountPercent * @ApplyToTotal, JItemAmount = ROUND(t.DiscountPercent * @ApplyToTotal, 2)")
            sb.AppendLine("			FROM         tblJobItem AS j INNER JOIN")
            sb.AppendLine("								  @temp AS t ON j.Id = t.Id")
            sb.AppendLine("			WHERE     (j.Id = @Id)")
            sb.AppendLine("		END")
            sb.AppendLine("		ELSE")
            sb.AppendLine("		BEGIN")
            sb.AppendLine("			--Sum all the items in the list above it including discount items, payments and Other Charges items.")
            sb.AppendLine("			SELECT     @ApplyToTotal = SUM(j.JItemAmount) ")
            sb.AppendLine("			FROM         tblJobItem AS j INNER JOIN")
            sb.AppendLine("								  tblItemList AS i ON j.JItemRef = i.FullName")
            sb.AppendLine("			WHERE     (j.CustomerId = @CustomerId) AND (j.JItemSortOrder < @JItemSortOrder) AND (j.JItemPrintOnWO <> 0) AND (i.ListType IN (0, 1, 2, 3, 5, 6, 7))")
            sb.AppendLine("			GROUP BY j.CustomerId")
            sb.AppendLine("			")
            sb.AppendLine("			UPDATE    j")
            ' Other charges use a whole percentage and include discounts in their base: 5 against
            ' a total of 220 gives 11.00.
            sb.AppendLine("			SET              JItemRate = (t.DiscountPercent / 100) * @ApplyToTotal, JItemAmount = ROUND((t.DiscountPercent / 100) * @ApplyToTotal, 2)")
            sb.AppendLine("			FROM         tblJobItem AS j INNER JOIN")
            sb.AppendLine("								  @temp AS t ON j.Id = t.Id")
            sb.AppendLine("			WHERE     (j.Id = @Id)")
            sb.AppendLine("		END")
            sb.AppendLine("		")
            ' Deleting the handled row is what lets the loop end.
            sb.AppendLine("		DELETE @temp WHERE Id = @Id")
            sb.AppendLine("	END ")
            sb.AppendLine("")
            sb.AppendLine("	--Update group header item amount")
            ' Called after every percentage line is written, so the group header update works from
            ' final amounts.
            sb.AppendLine("	EXECUTE uspUpdateGroupItemAmount @CustomerId")
            sb.AppendLine("")
            sb.AppendLine("END")
        End If

        Return sb.ToString
    End Function

End Class

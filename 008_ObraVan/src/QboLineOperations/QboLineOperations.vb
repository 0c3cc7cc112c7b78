' Turns rows from a SQL data reader into Intuit `Line` objects, making group lines, discount lines
' or sales item lines. `GetLineList` owns a single forward-only reader and shares it with
' `GetGroupLine` and `GetGroupSubLineList`, which advance it themselves, so a group row consumes
' the `GroupSub` rows that follow it. `Setup` supplies the mode flags (batch, contract, credit
' memo) and the mutable `IsCompJobsDescAdded`, which later lines read. `applyTad` is passed by
' reference through every builder, and only discount lines can set it to True.
Imports MiroRia
Imports SSSettings
Imports Intuit.Ipp.Data
Imports System.Data.SqlClient

Namespace QboLineOperations

Public Module QboLineOperations

      ''' <summary>
      ''' Builds the full line list in reader order. For example, rows G, S, S, X, Y become [group
      ''' with two sub lines, X, Y]. The group call reads S, S and then X, so X is handled without
      ''' another `Read`, and the outer `Read` then moves to Y.
      ''' </summary>
      Public Function GetLineList(cmd As SqlCommand, su As Setup, ByRef applyTad As Boolean) As List(Of Line)
            Dim pList As New List(Of Line)
            ' The `Using` block disposes the reader even when a line builder throws, for example
            ' on the group guard in `GetLine`.
            Using sdr As IDataReader = su.Db.Execute_DataReader(cmd, CommandBehavior.Default)
                  Dim dr As New DataReaderHelper(CType(sdr, SqlDataReader))
                  While dr.Read()

                        ' Group rows can come back to back, so this loops: each `GetGroupLine`
                        ' call leaves the reader on the first non-`GroupSub` row, which may itself
                        ' be another group.
                        While dr.LastReadResult AndAlso dr.GetStringOrEmpty("JItemGroupType") = "Group" 'sub lines for group
                              pList.Add(GetGroupLine(su, dr, applyTad))
                        End While

                        ' `LastReadResult` is False when the sub-line loop ran past the last row,
                        ' so no current row is left to build.
                        If Not dr.LastReadResult Then 'End Of line list
                              Exit While
                        End If

                        pList.Add(GetLine(su, dr, applyTad))
                  End While
            End Using
            Return pList
      End Function

      ''' <summary>
      ''' Builds a group line from the current row, then reads its sub lines from the same reader.
      ''' On return the reader has moved past the group's rows.
      ''' </summary>
      Private Function GetGroupLine(su As Setup, dr As DataReaderHelper, ByRef applyTad As Boolean) As Line
            Dim pGroupLine As New Line
            pGroupLine.DetailType = LineDetailTypeEnum.GroupLineDetail
            pGroupLine.DetailTypeSpecified = True

            Dim groupLineDetail As New GroupLineDetail
            dr.AssignStringIfNotWhiteSpace("ListId", groupLineDetail.GroupItemRef.ObjectOrNew.Value)
            ' The Boolean from `AssignFloatIfNotNull` becomes `QuantitySpecified`, so the quantity
            ' is sent only when the helper reports an assignment.
            groupLineDetail.QuantitySpecified = dr.AssignFloatIfNotNull("JItemQuantity", groupLineDetail.Quantity)

            ' Batch mode builds the description from schedule, customer and job fields and takes
            ' the service date from the row. Otherwise the row's own description and the
            ' setup-wide `SchedDate` are used.
            If (su.IsBatch) Then

                  Dim batchItemDescription = QboCommonOperations.BatchItemDescription(su.BatchItemDescType, dr.GetDateTimeOrDateMin("ScheduledStart"), dr.GetDateTimeOrDateMin("ServiceDate"), dr.GetStringOrEmpty("CName"),
                                                                                          dr.GetStringOrEmpty("CJobDesc"), dr.GetStringOrEmpty("JItemDesc"), dr.GetStringOrEmpty("CFullName"))
                  If Not String.IsNullOrWhiteSpace(batchItemDescription) Then
                        pGroupLine.Description = batchItemDescription
                  End If

                  groupLineDetail.ServiceDateSpecified = dr.AssignDateIfNotNull("ServiceDate", groupLineDetail.ServiceDate)

            Else
                  dr.AssignStringIfNotWhiteSpace("JItemDesc", pGroupLine.Description)
                  ' The service date is attached only when `SchedDate` differs from its type's
                  ' default value.
                  If su.SchedDate <> Nothing Then
                        groupLineDetail.ServiceDate = su.SchedDate
                        groupLineDetail.ServiceDateSpecified = True
                  End If
            End If

            ' This advances the shared reader, so every field of the group row must be read before
            ' this call.
            Dim itemLineList As List(Of Line) = GetGroupSubLineList(su, dr, applyTad)
            groupLineDetail.Line = itemLineList.ToArray

            pGroupLine.AnyIntuitObject = groupLineDetail
            Return pGroupLine
      End Function

      ''' <summary>
      ''' `Read` runs before the type check, so the row that ends the loop is already consumed and
      ''' becomes the current row for the caller. A group with no sub rows yields an empty list.
      ''' </summary>
      Private Function GetGroupSubLineList(su As Setup, dr As DataReaderHelper, ByRef applyTad As Boolean) As List(Of Line)
            Dim pItemLineList As New List(Of Line)
            While dr.Read AndAlso dr.GetStringOrEmpty("JItemGroupType") = "GroupSub" ' sub line follows group line
                  pItemLineList.Add(GetLine(su, dr, applyTad))
            End While
            Return pItemLineList
      End Function

      Private Function GetLine(su As Setup, dr As DataReaderHelper, ByRef applyTad As Boolean) As Line
            ' Group rows carry their own sub lines and must go through `GetGroupLine`.
            If dr.GetStringOrEmpty("JItemGroupType") = "Group" Then Throw New Exception("Group is not a valid line type for this method.")

            If IsDiscountLine(dr) Then
                  Return GetDiscountLine(su, dr, applyTad)
            Else
                  Return GetSalesLine(su, dr)
            End If
      End Function

      ''' <summary>
      ''' Builds a fixed-amount discount line. Its tax code is the only thing in this code that sets
      ''' `applyTad` to True.
      ''' </summary>
      Private Function GetDiscountLine(su As Setup, dr As DataReaderHelper, ByRef applyTad As Boolean) As Line
            Dim itemLine As New Line()
            itemLine.DetailType = LineDetailTypeEnum.DiscountLineDetail
            itemLine.DetailTypeSpecified = True

            If (su.IsContract) Then
                  ' A contract amount is split across billing periods. For example, 1200 over 12
                  ' months billed every 3 months gives 1200 / (12 / 3) = 300.00.
                  itemLine.Amount = ContractAmount(dr.GetDecimal("JItemAmount"), su.ContractLengthMonths, su.MonthsBetweenBills)
                  itemLine.AmountSpecified = True
            Else
                  itemLine.AmountSpecified = dr.AssignDecimalIfNotNull("JItemAmount", itemLine.Amount)
                  ' The discount amount is always sent as positive, whatever sign is stored in the
                  ' row.
                  If itemLine.AmountSpecified Then itemLine.Amount = Math.Abs(itemLine.Amount)
            End If

            Dim pDiscount As New DiscountLineDetail()
            pDiscount.PercentBased = False
            pDiscount.PercentBasedSpecified = True

            If (su.IsBatch) Then
                  Dim batchItemDescription = QboCommonOperations.BatchItemDescription(su.BatchItemDescType, dr.GetDateTimeOrDateMin("ScheduledStart"), dr.GetDateTimeOrDateMin("ServiceDate"), dr.GetStringOrEmpty("CName"),
                                                                                          dr.GetStringOrEmpty("CJobDesc"), dr.GetStringOrEmpty("JItemDesc"), dr.GetStringOrEmpty("CFullName"))
                  If Not String.IsNullOrWhiteSpace(batchItemDescription) Then
                        itemLine.Description = batchItemDescription
                  End If
                  pDiscount.ServiceDateSpecified = dr.AssignDateIfNotNull("ServiceDate", pDiscount.ServiceDate)
            Else
                  ' In contract mode, the first top-level line to reach this point gets the
                  ' contract's completed-jobs description. Setting the flag on `su` makes every
                  ' later line, in this call or the next, fall back to `JItemDesc`.
                  If (su.IsContract) AndAlso Not su.IsCompJobsDescAdded AndAlso dr.GetStringOrEmpty("JItemGroupType") <> "GroupSub" Then
                        itemLine.Description = su.ContractCompJobsDesc
                        su.IsCompJobsDescAdded = True
                  Else
                        dr.AssignStringIfNotWhiteSpace("JItemDesc", itemLine.Description)
                  End If

                  If (su.SchedDate <> Nothing) Then
                        pDiscount.ServiceDate = su.SchedDate
                        pDiscount.ServiceDateSpecified = True
                  End If
            End If

            Dim strLevel As String = String.Empty
            Dim id As String
            ' The class name is looked up among the customer-class list entries, with single
            ' quotes doubled to keep the SQL literal intact. When no ID comes back, `ClassRef` is
            ' left unset.
            If (dr.AssignStringIfNotWhiteSpace("JItemClass", strLevel)) Then
                  Dim typeName As String = ((CShort(QB_LIST_TYPE.Cust_Class)).ToString)
                  id = su.Db.Execute_Scalar_String_Fast($"select top 1 QBListID from dbo.tblQBLists where ListType = {typeName} and QBName = '{strLevel.Replace("'", "''")}'")
                  If (Not String.IsNullOrWhiteSpace(id)) Then
                        pDiscount.ClassRef.ObjectOrNew.Value = id
                  End If
            End If

            ' `applyTad` only ever becomes True here. Nothing in this module resets it to False.
            If QboCommonOperations.SetSalesTaxCodeRef(dr.GetStringOrEmpty("JItemSalesTaxCode"), pDiscount.TaxCodeRef) Then applyTad = True

            itemLine.AnyIntuitObject = pDiscount
            Return itemLine
      End Function

      ''' <summary>
      ''' Builds a sales item line. Amounts and rates are negated for credit memos and spread over
      ''' billing periods for contracts.
      ''' </summary>
      Private Function GetSalesLine(su As Setup, dr As DataReaderHelper) As Line
            Dim saleErp As New Line()
            saleErp.DetailType = LineDetailTypeEnum.SalesItemLineDetail
            saleErp.DetailTypeSpecified = True

            Dim saleItemLine As New SalesItemLineDetail()
            dr.AssignStringIfNotWhiteSpace("ListId", saleItemLine.ItemRef.ObjectOrNew.Value)

            Dim listType As Integer = dr.GetInt16orIntMin("ListType")
            ' `Int32.MinValue` marks a missing `ListType`. Quantity is read only for a known type
            ' that is not a payment item.
            If (listType <> Int32.MinValue AndAlso listType <> QB_ITEM_TYPE.Payment_Type) Then
                  saleItemLine.QtySpecified = dr.AssignFloatIfNotNull("JItemQuantity", saleItemLine.Qty)
                  ' For a credit memo, only inventory parts get a negative quantity. Other item
                  ' types keep the row's sign.
                  If su.IsCreditMemo AndAlso listType = QB_ITEM_TYPE.Inventory_Part AndAlso saleItemLine.QtySpecified Then
                        saleItemLine.Qty *= -1D
                  End If
            End If

            Dim price As Decimal = 0D
            If (su.IsContract) Then
                  ' For example, a rate of 100 over 12 months billed every 3 months gives 100 / 4
                  ' = 25. `price` is kept because the contract amount below is computed from it.
                  price = ContractRate(dr.GetDecimal("JItemRate"), su.ContractLengthMonths, su.MonthsBetweenBills)
                  saleItemLine.AnyIntuitObject = price
            ElseIf su.IsCreditMemo Then
                  saleItemLine.AnyIntuitObject = dr.GetDecimal("JItemRate") * -1D
            Else
                  saleItemLine.AnyIntuitObject = dr.GetDecimal("JItemRate")
            End If
            ' This tells the serializer that `AnyIntuitObject` holds the unit price.
            saleItemLine.ItemElementName = ItemChoiceType.UnitPrice

            ' The result is ignored here, so sales lines never change `applyTad`.
            QboCommonOperations.SetSalesTaxCodeRef(dr.GetStringOrEmpty("JItemSalesTaxCode"), saleItemLine.TaxCodeRef)

            If (su.IsContract) Then
                  ' The contract amount is recomputed from the per-period rate, for example 25 × 2
                  ' = 50.00, rather than taken from `JItemAmount`.
                  saleErp.Amount = ContractAmount(price, saleItemLine.Qty)
                  saleErp.AmountSpecified = True
            Else
                  saleErp.AmountSpecified = dr.AssignDecimalIfNotNull("JItemAmount", saleErp.Amount)
                  If su.IsCreditMemo AndAlso saleErp.AmountSpecified Then
                        saleErp.Amount *= -1D
                  End If
            End If

            If (su.IsBatch) Then
                  Dim batchItemDescription = QboCommonOperations.BatchItemDescription(su.BatchItemDescType, dr.GetDateTimeOrDateMin("ScheduledStart"), dr.GetDateTimeOrDateMin("ServiceDate"), dr.GetStringOrEmpty("CName"),
                                                                                          dr.GetStringOrEmpty("CJobDesc"), dr.GetStringOrEmpty("JItemDesc"), dr.GetStringOrEmpty("CFullName"))
                  If Not String.IsNullOrWhiteSpace(batchItemDescription) Then
                        saleErp.Description = batchItemDescription
                  End If

                  saleItemLine.ServiceDateSpecified = dr.AssignDateIfNotNull("ServiceDate", saleItemLine.ServiceDate)
            Else
                  ' This is the same one-time contract description rule as for discount lines, and
                  ' it shares the same `su` flag.
                  If (su.IsContract) AndAlso Not su.IsCompJobsDescAdded AndAlso dr.GetStringOrEmpty("JItemGroupType") <> "GroupSub" Then
                        saleErp.Description = su.ContractCompJobsDesc
                        su.IsCompJobsDescAdded = True
                  Else
                        dr.AssignStringIfNotWhiteSpace("JItemDesc", saleErp.Description)
                  End If

                  If (su.SchedDate <> Nothing) Then
                        saleItemLine.ServiceDate = su.SchedDate
                        saleItemLine.ServiceDateSpecified = True
                  End If
            End If

            Dim strLevel As String = String.Empty
            If (dr.AssignStringIfNotWhiteSpace("JItemClass", strLevel)) Then
                  Dim typeName As String = ((CShort(QB_LIST_TYPE.Cust_Class)).ToString)
                  Dim classListId As String = su.Db.Execute_Scalar_String_Fast($"select top 1 QBListID from dbo.tblQBLists where ListType = {typeName} and QBName = '{strLevel.Replace("'", "''")}'")

                  If (Not String.IsNullOrWhiteSpace(classListId)) Then
                        saleItemLine.ClassRef.ObjectOrNew.Value = classListId
                  End If
            End If

            ' For a CA company using tax-excluded global calculation, the amount and unit price
            ' are handed to `AdjustCAInclusiveAmounts` after all other values are set.
            If QboCommonOperations.IsCA AndAlso su.CAGlobalTaxCalculation = GlobalTaxCalculationEnum.TaxExcluded Then
                  QboCommonOperations.AdjustCAInclusiveAmounts(dr.GetStringOrEmpty("JItemSalesTaxCode"), saleErp, saleItemLine.AnyIntuitObject, saleItemLine.QtySpecified, saleItemLine.Qty)
            End If

            saleErp.AnyIntuitObject = saleItemLine
            Return saleErp
      End Function

      ''' <summary>
      ''' A row counts as a discount when it has no `ListId` and its `JItemRef` begins with
      ''' "Discount". A row with a `ListId` is always treated as a sales line.
      ''' </summary>
      Private Function IsDiscountLine(dr As DataReaderHelper) As Boolean
            Return String.IsNullOrWhiteSpace(dr.GetStringOrEmpty("ListId")) AndAlso dr.GetStringOrEmpty("JItemRef").StartsWith("Discount")
      End Function

      ''' <summary>
      ''' Returns 0 when either month count is zero, which avoids a division by zero. VB's `/`
      ''' yields a Double, so 100 over 12 months billed every 5 gives 100 / 2.4 ≈ 41.6666667,
      ''' rounded to 7 places.
      ''' </summary>
      Private Function ContractRate(pcontractRate As Decimal, contractMonths As Integer, contractMonthsBetween As Integer) As Decimal
            If (contractMonths = 0 OrElse contractMonthsBetween = 0) Then
                  Return 0D
            End If

            Return CDec(CDbl(pcontractRate) / (contractMonths / contractMonthsBetween)).RoundToNearest(0.0000001D, False)
      End Function

      ''' <summary>
      ''' The quantity times the per-period rate, rounded to cents.
      ''' </summary>
      Private Function ContractAmount(contractRate As Decimal, contractQuantity As Decimal) As Decimal
            Return (contractQuantity * contractRate).RoundToNearest(0.01D, False)
      End Function

      ''' <summary>
      ''' This follows the same zero guard and Double division as `ContractRate` but rounds to
      ''' cents. For example, 1000 over 12 months billed every 5 gives 416.67.
      ''' </summary>
      Private Function ContractAmount(contractAmt As Decimal, contractMonths As Integer, contractMonthsBetween As Integer) As Decimal
            If (contractMonths = 0 OrElse contractMonthsBetween = 0) Then
                  Return 0D
            End If

            Return CDec(CDbl(contractAmt) / (contractMonths / contractMonthsBetween)).RoundToNearest(0.01D, False)
      End Function

End Module

End Namespace

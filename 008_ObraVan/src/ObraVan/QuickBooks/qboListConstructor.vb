Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Text
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.DataService
Imports Intuit.Ipp.Exception
Imports Intuit.Ipp.QueryFilter
Imports ObraVan.ObraVan
Imports ObraVan.ObraVan.Utilities
Imports ObraVan.MyTSheets
Imports SSSettings.SSSettings
Imports MiroRia.Data
Imports SSEncrypt
Imports ObraVan.My

Namespace ObraVan.QuickBooks
''' <summary>
''' Pulls lists from QuickBooks Online through the Intuit data and query services and mirrors them
''' into local SQL tables (list names, tax codes, terms, items, users) or into the Access temporary
''' estimate table. Most public methods work the same way. They fill a DataTable through an adapter
''' whose SqlCommandBuilder supplies the write commands, and page through QBO. They then delete rows
''' with no QBO match, update or add the rest, and write back only when a change flag was set.
''' </summary>
Public Class qboListConstructor

    ''' <summary>
    ''' Shared by all instances. Because it is typed Object, the Encrypt calls in UpdateVendorRow
    ''' and UpdateUserRow are late bound. It encrypts the value written to UPassword for new vendor
    ''' and employee rows.
    ''' </summary>
    Private Shared SSEnc As Object = New SSEncryption
    ''' <summary>
    ''' Shared flag that is True when tblSetup.SQBUSorCA holds CA. GetEstimateItems, GetTaxItems and
    ''' GetQBOItems each reload it from tblSetup before doing their work. AddEstimateSalesLineToTmp
    ''' and UpdateItemRow only read it, so they use whatever value the most recent loader left.
    ''' </summary>
    Private Shared IsCA As Boolean = False


#Region "Lists"

    ''' <summary>
    ''' Syncs the customer type rows of tblQBLists (ListType Type_Ref) with the active QBO customer
    ''' types, matching by name. It returns the fetched types keyed by QBO Id. Rows whose name has
    ''' no QBO match are deleted, matched rows get the current Id and parent, and QBO types with no
    ''' row become new rows. A single adapter Update writes everything, and only when something
    ''' changed.
    ''' </summary>
    Public Function GetComboListCustType() As Dictionary(Of String, CustomerType)
        Using cn As New SqlClient.SqlConnection(ConnectionString)
            Dim da As New SqlClient.SqlDataAdapter
            ' Only rows with a non-blank QBName are loaded. Blank-named rows are therefore never
            ' matched, updated or deleted by this method.
            da.SelectCommand = New SqlClient.SqlCommand(String.Format("select * from tblQBLists where ListType = {0} and len(rtrim(ltrim(QBName))) > 0", CShort(QB_LIST_TYPE.Type_Ref).ToString), cn)
            ' The builder derives insert, update and delete commands from this select, and the
            ' final da.Update uses them. The builder has to stay alive until then.
            Dim cb As New SqlClient.SqlCommandBuilder(da)
            cn.Open()

            'update db
            Dim dt As New DataTable
            da.Fill(dt)

            Dim e As Dictionary(Of String, CustomerType)
            Dim StartPos As Integer = 1
            ' QBO queries are paged with a 1-based StartPosition. With 1200 types, the pages start
            ' at 1, 501 and 1001, and the loop ends when the query starting at 1201 comes back
            ' empty.
            Dim PageSize As Integer = 500
            Dim q As String = "select * from CustomerType where Active = true " &
                "StartPosition {0} MaxResults {1}"
            Dim nq As String = String.Format(q, StartPos, PageSize)
            ' One query service is created and reused for every page of the loop.
            Dim service = MyQbo.QboQueryService(Of CustomerType)("75")
            Dim vendors = service.ExecuteIdsQuery(nq)
            Dim dochange As Boolean = False

            e = New Dictionary(Of String, CustomerType)

            'get all the customer types
            Do While vendors.Count > 0

                ' Entries already in the dictionary, or with a blank name, are skipped. An Id
                ' repeated across pages is kept once, and nameless types never reach the table.
                Dim elist = From i In vendors _
                       Where Not e.ContainsKey(i.Id) AndAlso Not String.IsNullOrWhiteSpace(i.Name) _
                       Select i

                For Each v As CustomerType In elist
                    e(v.Id) = v
                Next

                ' The start advances by the number of entries actually returned, not by PageSize.
                ' This keeps the next page starting right after the last entry received, even if
                ' QBO returns a short page.
                StartPos += vendors.Count
                nq = String.Format(q, StartPos, PageSize)
                vendors = service.ExecuteIdsQuery(nq)

            Loop

            ' A row survives only if a fetched type has exactly its QBName. This string comparison
            ' is case-sensitive, so a rename that only changes letter case deletes the old row;
            ' the lookup below then finds no current row and adds a new one.
            Dim delList = From r As DataRow In dt.Rows _
                           Where e.Values.SingleOrDefault(Function(c) c.Name.ToStringEx = r("QBName").ToString) Is Nothing _
                           Select r

            ' delList is a deferred query: Count runs it once, and the loop below runs it again.
            ' Each row is tested just before it is deleted, so both passes select the same rows.
            If (delList.Count > 0) Then
                dochange = True
            End If
            For Each dr As DataRow In delList
                ' Rows that came from Fill are only marked Deleted here. The adapter's delete
                ' command removes them from the database on Update.
                dr.Delete()
            Next

            ' DataTable.Select skips rows marked Deleted and, by default, compares strings
            ' case-insensitively. Single quotes in the name are doubled for the filter syntax, so
            ' O'Neil is searched as O''Neil.
            For Each v As CustomerType In e.Values

                'find the customer type in our list
                Dim rows() As DataRow = dt.Select(String.Format("QBName = '{0}'", v.Name.ToStringEx.Replace("'", "''")))
                If (rows.Count > 0) Then
                    'there is a match so update
                    For Each row As DataRow In rows
                        ' Every row carrying the name is given the same Id and parent. Duplicate
                        ' rows under one name therefore all point at the one QBO type.
                        If row("QBListID").ToString <> v.Id Then
                            row("QBListID") = v.Id
                            dochange = True
                        End If
                        If row("QBParentId").ToString <> v.ParentRef.ValueToStringOrEmpty Then
                            row("QBParentId") = v.ParentRef.ValueToStringOrEmpty
                            dochange = True
                        End If
                        'make sure these are updated
                        If row("OtherData").ToString <> String.Empty Then
                            row("OtherData") = String.Empty
                            dochange = True
                        End If

                    Next row
                Else
                    'does not exist yet so add it
                    Dim dr As DataRow = dt.NewRow
                    dr("QBName") = v.Name.ToStringEx
                    dr("QBListID") = v.Id
                    dr("ListType") = QB_LIST_TYPE.Type_Ref
                    dr("QBParentId") = v.ParentRef.ValueToStringOrEmpty
                    dr("OtherData") = String.Empty
                    dt.Rows.Add(dr)
                    dochange = True
                End If
            Next
            ' When nothing changed, the adapter is not called at all, so an unchanged list costs
            ' no writes.
            If dochange Then
                da.Update(dt)
            End If

            ' Returned whether or not anything was written. The keys are QBO Ids and the values
            ' are the fetched CustomerType objects.
            Return e
        End Using
    End Function

    ''' <summary>
    ''' Reads one company property from QBO, optionally stores it together with the automated-tax
    ''' flag in tblSetup, and returns it. Only "country" is supported, compared through ToLower so
    ''' case does not matter. Any other name throws before anything is written, and infoName must
    ''' not be Nothing.
    ''' </summary>
    Public Function GetCompanyInfo(ByVal infoName As String, Optional ByVal saveBoth As Boolean = False) As String
        Dim q As DataService = MyQbo.QboDataService("75")

        Dim collection As ReadOnlyCollection(Of Company)

        ' FindAll reads up to 500 company records starting at 1. Anything other than exactly one
        ' result is treated as an error, so a failed or empty call stops here.
        collection = q.FindAll(New Company, 1, 500)

        If (collection Is Nothing OrElse collection.Count <> 1) Then
            Throw New System.Exception("Unexpected Company count returned.")
        End If

        Dim kv As String
        Select Case infoName.ToLower
            Case "country"
                kv = collection(0).Country
            Case Else
                Throw New System.Exception("Unknown Company property request")
        End Select

        Dim sqlCmd As String = Nothing
        Using sqlComm As New SqlClient.SqlCommand
            Using db As Database = Get_Database()
                'This is required to get the automated tax flag
                MyQbo.GetPreferences(db, q)
                ' With saveBoth, the country is written, plus the tax flag when the preferences
                ' supplied one. Without saveBoth, only the tax flag is written, and nothing at all
                ' when the flag is Nothing. Each WHERE clause turns the update into a no-op when
                ' tblSetup already holds the values, and IsNull makes a NULL country count as
                ' different.
                If saveBoth Then
                    sqlComm.Parameters.AddWithValue("@c", kv)
                    If (MyQbo.PartnerTaxEnabled Is Nothing) Then
                        sqlCmd = "update dbo.tblSetup set SQBUSorCA = @c where IsNull(SQBUSorCA, N'') <> @c;"
                    Else
                        sqlCmd = "update dbo.tblSetup set SAutomatedTaxEnabled = @a, SQBUSorCA = @c where SAutomatedTaxEnabled <> @a or IsNull(SQBUSorCA, N'') <> @c;"
                        sqlComm.Parameters.AddWithValue("@a", MyQbo.PartnerTaxEnabled.Value)
                    End If
                Else
                    If (MyQbo.PartnerTaxEnabled IsNot Nothing) Then
                        sqlCmd = "update dbo.tblSetup set SAutomatedTaxEnabled = @a where SAutomatedTaxEnabled <> @a;"
                        sqlComm.Parameters.AddWithValue("@a", MyQbo.PartnerTaxEnabled.Value)
                    End If
                End If
                ' sqlCmd is still Nothing only when saveBoth is False and no tax flag was loaded.
                ' In that case no statement runs.
                If (sqlCmd IsNot Nothing) Then
                    sqlComm.CommandText = sqlCmd
                    db.Execute_NonQuery_Fast(sqlComm, False)
                End If
                ' Runs whether or not anything was saved. It receives the country just read and
                ' the same data service used above.
                MyQbo.CheckUsingQboCustType(db, kv, q)
            End Using
        End Using

        Return kv

    End Function

    ''' <summary>
    ''' Rebuilds the Access temporary table tmpEstimateItem from QBO estimates: either all of them,
    ''' or only those of one customer and its descendants. The temp table is cleared first, so an
    ''' early exit leaves it empty. Closed estimates are skipped. Each sales line, and each group
    ''' line with its sales sublines, becomes rows through the two Add helpers, which look names up
    ''' in the SQL database and write to the temp database.
    ''' </summary>
    Public Sub GetEstimateItems(ByVal tmpConnectionString As String, ByVal parentFullName As String)

        Using db As Database = Get_Database(), tmpdb As Database = GetAccessTempDatabase(tmpConnectionString)

            ' IsCA must be set before any line is added, because AddEstimateSalesLineToTmp chooses
            ' the tax code format from it.
            IsCA = db.Execute_Scalar_String_Fast("select top 1 IsNull(SQBUSorCA, '') from dbo.tblSetup").ToUpper = "CA"
            'Clear the detail table
            '
            tmpdb.Execute_NonQuery_Fast("delete from tmpEstimateItem;")
            'get estimate ids
            '
            Dim CustomerIdsString As String = String.Empty
            ' A blank parentFullName means no customer filter, and every estimate is read.
            If Not String.IsNullOrWhiteSpace(parentFullName) Then
                'Get the customer and all of their children, recursively
                '
                Using getIds As New SqlClient.SqlCommand(GetCustomerAndChildrenIdsQueryString())
                    getIds.CommandType = CommandType.Text
                    getIds.Parameters.AddWithValue("@pname", parentFullName)
                    ' The batch returns one string of quoted ids, such as '12', '45', which is
                    ' spliced into the IN clause of the estimate query below.
                    CustomerIdsString = db.Execute_Scalar_String_Fast(getIds)
                    ' If no customer matches, or none has a usable list id, the method ends here
                    ' with the temp table already emptied.
                    If (CustomerIdsString.Length = 0) Then
                        Exit Sub
                    End If
                End Using
            End If

            Dim estimates As Dictionary(Of String, Estimate)
            Dim StartPos As Integer = 1
            Dim PageSize As Integer = 500
            Dim q As String
            If (CustomerIdsString.Length = 0) Then
                q = "select * from Estimate StartPosition {0} MaxResults {1}"
            Else
                ' The customer filter is formatted in first, and the paging part is inserted as
                ' literal text, so {0} and {1} are still there for each page. With ids '12', '45'
                ' the template becomes: select * from Estimate where CustomerRef in ('12', '45')
                ' StartPosition {0} MaxResults {1}.
                q = String.Format("select * from Estimate where CustomerRef in ({0}) {1}", CustomerIdsString, "StartPosition {0} MaxResults {1}")
            End If
            Dim nq As String = String.Format(q, StartPos, PageSize)
            Dim service = MyQbo.QboQueryService(Of Estimate)("75")
            Dim bills = service.ExecuteIdsQuery(nq)

            estimates = New Dictionary(Of String, Estimate)

            'get all the estimates
            Do While bills.Count > 0

                ' Estimates already collected are skipped, so an estimate repeated on a later page
                ' is processed once.
                Dim elist = From i In bills _
                       Where Not estimates.ContainsKey(i.Id) _
                       Select i

                For Each v As Estimate In elist
                    estimates(v.Id) = v
                Next

                StartPos += bills.Count
                nq = String.Format(q, StartPos, PageSize)
                bills = service.ExecuteIdsQuery(nq)

            Loop
            'get estimate items
            '
            For Each est As Estimate In estimates.Values

                ' TxnStatus is compared as text with the name of the Closed enum value. Only
                ' estimates with another status and at least one line are expanded.
                If est.TxnStatus <> QboEstimateStatusEnum.Closed.ToString AndAlso Not est.Line Is Nothing AndAlso est.Line.Count <> 0 Then
                    For Each estlin As Line In est.Line
                        ' A line is used only if it states its detail type and carries a detail
                        ' object. That object is passed on as the typed detail parameter. Lines of
                        ' any other detail type are ignored.
                        If estlin.DetailTypeSpecified AndAlso estlin.DetailType = LineDetailTypeEnum.SalesItemLineDetail AndAlso Not estlin.AnyIntuitObject Is Nothing Then
                            AddEstimateSalesLineToTmp(est, estlin, estlin.AnyIntuitObject, db, tmpdb)
                        ElseIf estlin.DetailTypeSpecified AndAlso estlin.DetailType = LineDetailTypeEnum.GroupLineDetail AndAlso Not estlin.AnyIntuitObject Is Nothing Then
                            AddEstimateGroupLineToTmp(est, estlin, estlin.AnyIntuitObject, db, tmpdb)
                        End If
                    Next
                End If
            Next
        End Using

    End Sub

    ''' <summary>
    ''' Writes one Group row for a QBO group line, then one GroupSub row for each of its sales
    ''' sublines. All of them share a newly generated id in EItemGroup. If the group item is not in
    ''' tblItemList, nothing is written, not even its sublines.
    ''' </summary>
    Private Sub AddEstimateGroupLineToTmp(ByVal est As Estimate, ByVal estLine As Line, ByVal groupLine As GroupLineDetail, ByVal db As Database, ByVal tmpdb As Database)
        'The group line is written first, then each of its sales sublines is written
        'with the same group id.
        '
        Dim allSql As String = String.Format("select top 1 FullName from tblItemList where ListId = '{0}'", If(groupLine.GroupItemRef.Value, String.Empty).Replace("'", "''"))
        ' The item ref is placed in the SQL with its single quotes doubled; a missing ref becomes
        ' an empty string before the lookup. FullName comes back blank when no tblItemList row has
        ' that ListId.
        Dim allText As String = db.Execute_Scalar_String_Fast(allSql)
        If String.IsNullOrWhiteSpace(allText) Then
            Exit Sub
        End If

        allSql = String.Format("select top 1 PrintItemInGroup from tblItemList where ListId = '{0}'", If(groupLine.GroupItemRef.Value, String.Empty).Replace("'", "''"))
        ' PrintItemInGroup is read once and copied to the group row and to every subline row.
        Dim printInGroup As Integer = db.Execute_Scalar_Integer_Fast(allSql)
        ' This one generated id serves as the group row's EItemID and as EItemGroup for the group
        ' and all of its sublines.
        Dim groupItemId As String = GetAccessNewGuid()

        Dim parameters As New List(Of KeyValuePair(Of String, Object))
        Dim allFields As String = " ETxnID,  ENumber,   EItemID,   EItemRef,  EItemDesc,  EItemQuantity,  EItemRate,  EItemAmount,  EItemGroupType,  EItemGroup,  EItemGroupPrint"
        Dim allValues As String = "@ETxnID, @ENumber,  @EItemID,  @EItemRef, @EItemDesc, @EItemQuantity, @EItemRate, @EItemAmount, @EItemGroupType, @EItemGroup, @EItemGroupPrint"

        parameters.Add(New KeyValuePair(Of String, Object)("@ETxnID", est.Id))
        parameters.Add(New KeyValuePair(Of String, Object)("@ENumber", est.DocNumber.ToHtmlDecodeStringOrDBNull))
        '
        'add parameters
        '*** Qbo line number is not the same as Access EItemID, so use GetAccessNewGuid ***
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemID", groupItemId))
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemRef", allText.ToStringEx))
        'passing object, a DBNull, if needed.
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemDesc", estLine.Description.ToHtmlDecodeStringOrDBNull))
        ' QBO gives the line total in Amount. The rate is Amount divided by quantity, rounded to
        ' cents away from zero, and the stored amount is quantity times rate, rounded again. For
        ' example, Amount 100 with quantity 3 gives rate 33.33 and amount 99.99. Amount 50 with no
        ' quantity gives quantity 1, rate 50 and amount 50. A zero quantity or amount forces a
        ' zero rate, which also avoids dividing by zero.
        Dim quantity As Decimal = If(groupLine.QuantitySpecified, groupLine.Quantity, Decimal.One)
        Dim unitPrice As Decimal = If(estLine.AmountSpecified, estLine.Amount, Decimal.Zero)
        Dim lineTotal As Decimal

        If (quantity = Decimal.Zero OrElse unitPrice = Decimal.Zero) Then
            unitPrice = Decimal.Zero
        Else
            unitPrice = Math.Round(unitPrice / quantity, 2, MidpointRounding.AwayFromZero)
        End If
        ' The recomputed total can differ from QBO's Amount by a few cents, as in the 99.99
        ' example above.
        lineTotal = Math.Round(quantity * unitPrice, 2, MidpointRounding.AwayFromZero)
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemQuantity", quantity))
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemRate", unitPrice))
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemAmount", lineTotal))
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemGroupType", "Group"))
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemGroup", groupItemId))
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemGroupPrint", printInGroup))

        Dim sql As String = String.Format("insert into tmpEstimateItem ({0}) values({1});", allFields, allValues)
        tmpdb.Execute_NonQuery_Fast(sql, parameters)

        ' Sublines of other detail types are skipped. The outer estimate line is passed along with
        ' each subline, and the subline supplies its own Amount.
        If groupLine.Line IsNot Nothing AndAlso groupLine.Line.Count <> 0 Then
            For Each subline As Line In groupLine.Line
                If (subline.DetailType = LineDetailTypeEnum.SalesItemLineDetail AndAlso subline.AnyIntuitObject IsNot Nothing) Then
                    AddEstimateSalesLineToTmp(est, estLine, subline.AnyIntuitObject, db, tmpdb, groupLine, subline, groupItemId, printInGroup)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes one sales row to tmpEstimateItem, or nothing if the line has no item or its item is
    ''' not in tblItemList. For a group subline, the caller supplies groupLine, groupSubLine,
    ''' groupId and printInGroup together; for a plain line they keep their defaults. Optional
    ''' columns (class and group fields) are appended to the field and value lists only when they
    ''' have data. The insert therefore names exactly the columns being set.
    ''' </summary>
    Private Sub AddEstimateSalesLineToTmp(ByVal est As Estimate, ByVal estLine As Line, ByVal salesLine As SalesItemLineDetail, ByVal db As Database, ByVal tmpdb As Database, Optional ByVal groupLine As GroupLineDetail = Nothing, Optional ByVal groupSubLine As Line = Nothing, Optional ByVal groupId As String = Nothing, Optional ByVal printInGroup As Integer = 0)
        If salesLine.ItemRef Is Nothing Then
            Exit Sub
        End If
        Dim allSql As String = String.Format("select top 1 FullName from tblItemList where ListId = '{0}'", If(salesLine.ItemRef.Value, String.Empty).Replace("'", "''"))
        Dim allText As String = db.Execute_Scalar_String_Fast(allSql)
        If String.IsNullOrWhiteSpace(allText) Then
            Exit Sub
        End If

        Dim parameters As New List(Of KeyValuePair(Of String, Object))
        Dim allFields As String = " ETxnID,  ENumber,   EItemID,   EItemRef,  EItemDesc,  EItemQuantity,  EItemRate,  EItemAmount,  EItemSalesTaxCode"
        Dim allValues As String = "@ETxnID, @ENumber,  @EItemID,  @EItemRef, @EItemDesc, @EItemQuantity, @EItemRate, @EItemAmount, @EItemSalesTaxCode"
        parameters.Add(New KeyValuePair(Of String, Object)("@ETxnID", est.Id))
        parameters.Add(New KeyValuePair(Of String, Object)("@ENumber", est.DocNumber.ToHtmlDecodeStringOrDBNull))
        '
        'add parameters
        '*** Qbo line number is not the same as Access EItemID, so use GetAccessNewGuid ***
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemID", GetAccessNewGuid()))
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemRef", allText.ToStringEx))
        'passing object, a DBNull, if needed.
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemDesc", estLine.Description.ToHtmlDecodeStringOrDBNull))
        ' A missing Qty counts as 1, so the rate then equals the amount.
        Dim quantity As Decimal = If(salesLine.QtySpecified, salesLine.Qty, Decimal.One)
        Dim unitPrice As Decimal
        ' For a subline, the price comes from the subline itself, because estLine is then the
        ' outer group line. For a plain line it comes from estLine.
        If (groupSubLine IsNot Nothing) Then
            unitPrice = If(groupSubLine.AmountSpecified, groupSubLine.Amount, Decimal.Zero)
        Else
            unitPrice = If(estLine.AmountSpecified, estLine.Amount, Decimal.Zero)
        End If
        Dim lineTotal As Decimal
        If (quantity = Decimal.Zero OrElse unitPrice = Decimal.Zero) Then
            unitPrice = Decimal.Zero
        Else
            unitPrice = Math.Round(unitPrice / quantity, 2, MidpointRounding.AwayFromZero)
        End If
        lineTotal = Math.Round(quantity * unitPrice, 2, MidpointRounding.AwayFromZero)
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemQuantity", quantity))
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemRate", unitPrice))
        parameters.Add(New KeyValuePair(Of String, Object)("@EItemAmount", lineTotal))

        ' CA companies store the QBO tax code id as it is. Other companies store Non only for the
        ' code NON (any letter case), and Tax for everything else, including a line with no tax
        ' code.
        If (IsCA) Then
            If (salesLine.TaxCodeRef IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(salesLine.TaxCodeRef.Value)) Then
                'Use the taxcode listid
                '
                parameters.Add(New KeyValuePair(Of String, Object)("@EItemSalesTaxCode", salesLine.TaxCodeRef.Value))
            End If
        Else
            If (salesLine.TaxCodeRef IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(salesLine.TaxCodeRef.Value) AndAlso salesLine.TaxCodeRef.Value.ToUpper = "NON") Then
                'Non is created by the access side, so call it non.
                '
                parameters.Add(New KeyValuePair(Of String, Object)("@EItemSalesTaxCode", "Non"))
            Else
                'Use tax for anything else
                '
                parameters.Add(New KeyValuePair(Of String, Object)("@EItemSalesTaxCode", "Tax"))
            End If
        End If
        '
        'class
        If (salesLine.ClassRef IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(salesLine.ClassRef.Value)) Then
            ' The QBO class id is turned into the class name held in tblQBLists, the rows that
            ' GetComboListCustClass keeps. If no such row exists, the EItemClass column is left
            ' out of the insert.
            Dim listTypeString As String = CShort(QB_LIST_TYPE.Cust_Class).ToString
            Dim nameString As String = db.Execute_Scalar_String_Fast(String.Format("select top 1 QBName from dbo.tblQBLists where ListType = {0} and QBListID = '{1}'", listTypeString, salesLine.ClassRef.Value.Replace("'", "''")))
            If (Not String.IsNullOrWhiteSpace(nameString)) Then
                allFields &= ",  EItemClass"
                allValues &= ", @EItemClass"
                parameters.Add(New KeyValuePair(Of String, Object)("@EItemClass", nameString))
            End If
        End If

        ' Group columns are added only for sublines. They carry the GroupSub type, the shared
        ' group id, and the group's print flag.
        If (groupLine IsNot Nothing) Then
            'Used in the group
            '
            allFields &= ",  EItemGroupType"
            allValues &= ", @EItemGroupType"
            parameters.Add(New KeyValuePair(Of String, Object)("@EItemGroupType", "GroupSub"))
            allFields &= ",  EItemGroup"
            allValues &= ", @EItemGroup"
            parameters.Add(New KeyValuePair(Of String, Object)("@EItemGroup", groupId))
            allFields &= ",  EItemGroupPrint"
            allValues &= ", @EItemGroupPrint"
            parameters.Add(New KeyValuePair(Of String, Object)("@EItemGroupPrint", printInGroup))
        End If

        ' When both the class and group parts apply, the field list ends with EItemClass,
        ' EItemGroupType, EItemGroup, EItemGroupPrint. The value list ends with the matching
        ' parameter names in the same order.
        Dim sql As String = String.Format("insert into tmpEstimateItem ({0}) values({1});", allFields, allValues)
        tmpdb.Execute_NonQuery_Fast(sql, parameters)

    End Sub

    Private Function GetCustomerAndChildrenIdsQueryString() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SET NOCOUNT ON;")
        sql.AppendLine("declare @custId uniqueidentifier;")
        sql.AppendLine("declare @id nvarchar(255);")
        sql.AppendLine("declare @ids nvarchar(max);")
        ' Drops any #tmp left on the same connection so that SELECT INTO can create it again. The
        ' empty CATCH swallows the error raised when no such table exists.
        sql.AppendLine("begin try drop table #tmp end try begin catch end catch;")
        ' Only one customer is picked, among those with RecordType below 10. Without ORDER BY,
        ' which of several same-named customers is used is not defined.
        sql.AppendLine("select top 1 @custId = CustomerId from tblCustomer where CFullName = @pname and RecordType < 10;")
        ' The anchor is the chosen customer, and each recursive step adds children whose ParentId
        ' points at a row already found. A deleted customer is never added, so its children are
        ' not reached through it either.
        sql.AppendLine("WITH Cursing(CustomerId) AS")
        sql.AppendLine("(")
        sql.AppendLine("   SELECT CustomerId")
        sql.AppendLine("   FROM tblCustomer")
        sql.AppendLine("   WHERE CustomerId = @custId and Deleted = 0")
        sql.AppendLine("   UNION ALL")
        sql.AppendLine("   SELECT c.CustomerId")
        sql.AppendLine("   FROM dbo.tblCustomer c JOIN Cursing p ON c.ParentId = p.CustomerId")
        sql.AppendLine("   WHERE c.Deleted = 0")
        sql.AppendLine(")")  'recursive CTE collects the parent and all of its children
        sql.AppendLine("select CustomerId into #tmp from Cursing; ")
        ' The loop takes one customer from #tmp at a time and removes it, so it ends once every
        ' collected customer has been visited.
        sql.AppendLine("while exists(select * from #tmp)")
        sql.AppendLine("begin")
        sql.AppendLine("   select top 1 @custId = CustomerId from #tmp;")
        sql.AppendLine("   delete #tmp where CustomerId = @custId;")
        ' A list id is kept only if it is a whole number. Appending '.0e0' makes ISNUMERIC accept
        ' plain digits: '123' becomes '123.0e0', which is numeric, while '12.5' becomes
        ' '12.5.0e0', which is not. The CHARINDEX test also rejects any id that contains a dot.
        sql.AppendLine("   set @id = (select top 1 CListID from dbo.tblCustomer where CustomerId = @custId and isnumeric(CListID + '.0e0') = 1 and charindex('.', CListID) = 0);")
        sql.AppendLine("   if len(IsNull(@id, '')) > 0 ")
        sql.AppendLine("   begin")
        ' Ids are joined with a comma and a space, each wrapped in single quotes. Ids 12 and then
        ' 45 give '12' first, then '12', '45'.
        sql.AppendLine("      if len(IsNull(@ids, '')) > 0 set @ids = @ids + ', ';")
        sql.AppendLine("      set @ids = IsNull(@ids, '') + '''' + @id + '''';")
        sql.AppendLine("   end")
        sql.AppendLine("end")
        sql.AppendLine("begin try drop table #tmp end try begin catch end catch;")
        '
        'returns the quoted, comma separated list of ids
        '
        sql.AppendLine("select @ids;")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Appends (c plus the QBO id) to every code name, so GST with id 7 becomes GST(c7). Names then
    ''' stay unique even when QBO repeats them. GetTaxItems uses this when the one-time rename has
    ''' already run.
    ''' </summary>
    Private Sub RenameTaxCodes(ByVal codes As Dictionary(Of String, TaxCode))
        For Each entry As KeyValuePair(Of String, TaxCode) In codes
            entry.Value.Name = String.Format("{0}(c{1})", entry.Value.Name, entry.Key)
        Next
    End Sub

    ''' <summary>
    ''' Renames the codes the same way, and also returns the ids of codes whose name, ignoring case,
    ''' repeats one seen earlier in the sorted order. It returns Nothing when no name repeats.
    ''' </summary>
    Private Function RenameTaxCodesWithOrder(ByVal codes As Dictionary(Of String, TaxCode)) As HashSet(Of String)
        ' Sorting by the upper-cased name, then by creation time descending, puts the newest entry
        ' of each name ahead of the older ones. LINQ's Order By reads every key before yielding
        ' the first entry, so renaming entries inside the loop does not change the order.
        Dim codeList = From c As KeyValuePair(Of String, TaxCode) _
                       In codes _
                       Select c _
                       Order By c.Value.Name.ToUpper, c.Value.MetaData.CreateTime Descending
        'names can be duplicated in Qbo, often with different rates
        'the newest entry of a duplicated name is the preferred one, the others are saved in the list
        '
        Dim dups As New HashSet(Of String)
        Dim curName As String = String.Empty
        For Each code In codeList
            ' curName holds the previous name before its suffix was added, so each entry is
            ' compared with a bare name. Example: HST id 9 (newer) and HST id 3 (older). Id 9
            ' comes first and is not marked; id 3 matches, and its key goes into dups. They end up
            ' as HST(c9) and HST(c3).
            If (String.Compare(code.Value.Name, curName, True) = 0) Then
                'duplicate
                'save list
                dups.Add(code.Key)
            End If
            curName = code.Value.Name
            code.Value.Name = String.Format("{0}(c{1})", code.Value.Name, code.Key)
        Next
        ' Nothing, rather than an empty set, tells GetTaxItems that every code is the preferred
        ' one.
        Return If(dups.Count > 0, dups, Nothing)
    End Function

    ''' <summary>
    ''' Appends (r plus the QBO id) to every rate name, the counterpart of RenameTaxCodes, so a rate
    ''' named GST with id 2 becomes GST(r2).
    ''' </summary>
    Private Sub RenameTaxRates(ByVal rates As Dictionary(Of String, TaxRate))
        For Each entry As KeyValuePair(Of String, TaxRate) In rates
            entry.Value.Name = String.Format("{0}(r{1})", entry.Value.Name, entry.Key)
        Next
    End Sub

    ''' <summary>
    ''' The same ordering and duplicate marking as RenameTaxCodesWithOrder, but for rates with the r
    ''' suffix. The returned set holds the ids of the older rates under a repeated name.
    ''' </summary>
    Private Function RenameTaxRatesWithOrder(ByVal rates As Dictionary(Of String, TaxRate)) As HashSet(Of String)
        Dim codeList = From r As KeyValuePair(Of String, TaxRate) _
                       In rates _
                       Select r Order By r.Value.Name.ToUpper, r.Value.MetaData.CreateTime Descending
        'names can be duplicated in Qbo, often with different rates
        'the newest entry of a duplicated name is the preferred one, the others are saved in the list
        '
        Dim dups As New HashSet(Of String)
        Dim curName As String = String.Empty
        For Each code In codeList
            If (String.Compare(code.Value.Name, curName, True) = 0) Then
                'duplicate
                'save list
                dups.Add(code.Key)
            End If
            curName = code.Value.Name
            code.Value.Name = String.Format("{0}(r{1})", code.Value.Name, code.Key)
        Next
        Return If(dups.Count > 0, dups, Nothing)
    End Function
    '
    'the one time rename of the sales tax refs in the db is flagged by Patch163
    '
    Private Function TaxRefsNeedRenamed(ByVal db As Database) As Boolean
        ' Any value other than 1, including 0, counts as not done. The rename batch sets the flag
        ' to 1 only after its transaction commits.
        Return db.Execute_Scalar_Integer_Fast("select top 1 Patch163 from dbo.USysInfo;") <> 1
    End Function

    ''' <summary>
    ''' Runs the rename batch. The Finally block re-enables three customer triggers even if the
    ''' batch throws, because the batch disables them before its transaction starts.
    ''' </summary>
    Private Sub UpdateSalesTaxRefsInDb(ByVal db As Database)
        Try
            Dim sql As String = UpdateSalesTaxRefsSql
            db.Execute_NonQuery_Fast(sql)
        Finally
            db.Execute_NonQuery_Fast(";enable trigger trgCustomerGeoData_Update on dbo.tblCustomer; enable trigger trgCustomerObsoleteTimeFields on dbo.tblCustomer; enable trigger trgCustomerSchedule_Update on dbo.tblCustomer;")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the one-time T-SQL batch that rewrites stored sales tax refs from bare QBO names to
    ''' suffixed names. It maps each preferred renamed entry in tblSalesTax back to its bare name.
    ''' It then updates tblHistory, tblCustomer and tblSetup in one transaction with several
    ''' customer triggers disabled. Temporary indexes on the two joined columns speed up the updates
    ''' and are dropped at the end.
    ''' </summary>
    Private ReadOnly Property UpdateSalesTaxRefsSql As String
        Get
            Dim sql As New StringBuilder
            'The indexes are only created if they do not exist yet, so a failed run can be repeated.
            '
            sql.AppendLine("if not exists ( select 1 from sys.indexes where object_id = object_id('dbo.tblHistory') and name = 'IX_tblHistory_CItemSalesTaxRef' )")
            sql.AppendLine("create index IX_tblHistory_CItemSalesTaxRef on dbo.tblHistory (CItemSalesTaxRef);")
            sql.AppendLine("if not exists ( select 1 from sys.indexes where object_id = object_id('dbo.tblCustomer') and name = 'IX_tblCustomer_CItemSalesTaxRef' )")
            sql.AppendLine("create index IX_tblCustomer_CItemSalesTaxRef on dbo.tblCustomer (CItemSalesTaxRef);")
            sql.AppendLine("")
            sql.AppendLine("if object_id('tempdb..#SalesTaxMap') is not null drop table #SalesTaxMap;")
            sql.AppendLine("")
            ' OldName is the ref cut at the first '(' that is followed by c or r and a digit. The
            ' pattern must end with ')', so only refs ending in such a suffix match. For example,
            ' HST(c9) gives position 4 and the OldName HST.
            sql.AppendLine("select CItemSalesTaxRef, substring(CItemSalesTaxRef, 1, patindex('%([cr][0-9]%)', CItemSalesTaxRef) - 1) OldName")
            ' Only rows flagged QboDupPref = 1 are mapped, so a bare name shared by several QBO
            ' entries is pointed at the preferred one. The flagged rows must already be saved,
            ' which GetTaxItems does before it runs this batch.
            sql.AppendLine("into #SalesTaxMap from dbo.tblSalesTax where IsNull(QboDupPref, 0) = 1 and patindex('%([cr][0-9]%)', CItemSalesTaxRef) > 0;")
            sql.AppendLine("create index IX_SalesTaxMap_OldName on #SalesTaxMap (OldName);")
            sql.AppendLine("")
            sql.AppendLine("begin try begin transaction")
            sql.AppendLine("--If they have Beldara devices, the effects of the beldara trigger are needed.")
            ' This trigger is disabled only when tblRtzDeviceSetup is empty; otherwise it stays
            ' active during the updates.
            sql.AppendLine("if not exists(select * from dbo.tblRtzDeviceSetup) disable trigger trgCustomerBeldara_Update on dbo.tblCustomer;")
            sql.AppendLine(";disable trigger trgCustomerGeoData_Update on dbo.tblCustomer;")
            sql.AppendLine(";disable trigger trgCustomerObsoleteTimeFields on dbo.tblCustomer;")
            sql.AppendLine(";disable trigger trgCustomerSchedule_Update on dbo.tblCustomer;")
            sql.AppendLine("")

            'replace the old names with the renamed ones
            '
            sql.AppendLine("update h set CItemSalesTaxRef = t.CItemSalesTaxRef from #SalesTaxMap t join dbo.tblHistory h on t.OldName = h.CItemSalesTaxRef")
            ' Each join matches the stored ref against a bare OldName. Rows holding such a name
            ' get the renamed ref, and other rows are untouched.
            sql.AppendLine("update h set CItemSalesTaxRef = t.CItemSalesTaxRef from #SalesTaxMap t join dbo.tblCustomer h on t.OldName = h.CItemSalesTaxRef")
            sql.AppendLine("update h set DCItemSalesTaxRef = t.CItemSalesTaxRef from #SalesTaxMap t join dbo.tblSetup h on t.OldName = h.DCItemSalesTaxRef")
            sql.AppendLine("commit transaction")
            sql.AppendLine(";enable trigger all on dbo.tblCustomer;")
            sql.AppendLine("--Resend the customer list, then flag this one-time rename as complete.")
            '
            sql.AppendLine("exec dbo.uspiFleetLogSetupChange 22;")
            ' Set inside the TRY after the commit, so a failed run leaves the flag unset. The next
            ' GetTaxItems run then repeats the rename.
            sql.AppendLine("update dbo.USysInfo set Patch163 = 1;")
            sql.AppendLine("end try begin catch")
            ' XACT_STATE -1 marks a doomed transaction that can only be rolled back. A value of 1
            ' is still committable and is committed with whatever updates had already run.
            sql.AppendLine("if XACT_STATE() = -1 rollback transaction;")
            sql.AppendLine("if XACT_STATE() = 1 commit transaction;")
            sql.AppendLine(";enable trigger all on dbo.tblCustomer;")
            sql.AppendLine("end catch")
            sql.AppendLine("")
            '
            'remove the indexes again
            sql.AppendLine("if exists ( select 1 from sys.indexes where object_id = object_id('dbo.tblHistory') and name = 'IX_tblHistory_CItemSalesTaxRef' )")
            ' These drops come after the TRY/CATCH, so the temporary indexes and the map table are
            ' removed whether or not the rename succeeded.
            sql.AppendLine("drop index IX_tblHistory_CItemSalesTaxRef on dbo.tblHistory;")
            sql.AppendLine("if exists ( select 1 from sys.indexes where object_id = object_id('dbo.tblCustomer') and name = 'IX_tblCustomer_CItemSalesTaxRef' )")
            sql.AppendLine("drop index IX_tblCustomer_CItemSalesTaxRef on dbo.tblCustomer;")
            sql.AppendLine("if object_id('tempdb..#SalesTaxMap') is not null drop table #SalesTaxMap;")
            Return sql.ToString
        End Get
    End Property

    ''' <summary>
    ''' For CA companies every tax counts as user defined. Otherwise only codes that QBO reports as
    ''' User_Defined do.
    ''' </summary>
    Private Function IsUserDefinedTaxCode(ByVal pIsCa As Boolean, ByVal taxCodeConfigType As GTMConfigTypeEnum) As Boolean
        'all ca sales taxes are treated as user defined
        If (pIsCa) Then
            Return True
        ElseIf (taxCodeConfigType = GTMConfigTypeEnum.User_Defined) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Mirrors active QBO tax codes and rates into tblSalesTax, and codes with more than one rate
    ''' into tblSalesTaxGroup. Codes and rates get (c id) and (r id) suffixes so names are unique; a
    ''' code's rates are stored as component taxes, and the code's percent is their sum. Rows
    ''' missing from QBO are deleted and others updated or added. While Patch163 is unset, the
    ''' duplicate-preference flag is maintained and stored refs are rewritten once. For CA
    ''' companies, tblQBTaxCodes is refreshed last.
    ''' </summary>
    Public Sub GetTaxItems()
        Using cn As New SqlClient.SqlConnection(ConnectionString), db As Database = Get_Database()
            Dim renameTaxes As Boolean = TaxRefsNeedRenamed(db)
            ' The timeout is set here only when no helper timeout is configured elsewhere. The
            ' rename pass gets 3600 seconds and a normal run 300.
            If Not MyExtensions.IsHelperDbCommandTimeoutSecondsConfigured Then
                If (renameTaxes) Then
                    db.CommandTimeoutSeconds = 3600
                Else
                    db.CommandTimeoutSeconds = 300
                End If
            End If
            IsCA = db.Execute_Scalar_String("select top 1 IsNull(SQBUSorCA, '') from dbo.tblSetup").ToUpper = "CA"

            ' Refs that are blank after trimming are not loaded, so they are never matched or
            ' deleted.
            Dim CmdSelect As New SqlClient.SqlCommand("select CItemSalesTaxRef, CQboTaxRefId, CItemSalesTaxPercent, CItemTaxGroup, CQboComponentTax, QboDupPref, IsUserDefined from dbo.tblSalesTax where len(rtrim(ltrim(CItemSalesTaxRef))) > 0", cn)
            ' Both adapters use the same timeout as the database helper, so the rename pass also
            ' gives their reads and writes the longer limit.
            CmdSelect.CommandTimeout = db.CommandTimeoutSeconds
            Dim da As New SqlClient.SqlDataAdapter
            da.SelectCommand = CmdSelect
            Dim bd As New SqlClient.SqlCommandBuilder(da)
            Dim dt As New DataTable

            Dim CmdSelectGrp As New SqlClient.SqlCommand("select Id, CItemSalesTaxGroupRef, CItemSalesTaxRef from dbo.tblSalesTaxGroup where len(rtrim(ltrim(CItemSalesTaxGroupRef))) > 0 and len(rtrim(ltrim(CItemSalesTaxRef))) > 0", cn)
            CmdSelectGrp.CommandTimeout = db.CommandTimeoutSeconds
            Dim d As New SqlClient.SqlDataAdapter
            d.SelectCommand = CmdSelectGrp
            Dim cb As New SqlClient.SqlCommandBuilder(d)
            Dim e As New DataTable

            cn.Open()

            'update db
            da.Fill(dt)
            d.Fill(e)

            'get data
            '
            Dim q As String = "select * from TaxRate where Active = true " &
                "StartPosition {0} MaxResults {1}"
            Dim StartPos As Integer = 1
            Dim PageSize As Integer = 500
            Dim nq As String = String.Format(q, StartPos.ToString, PageSize.ToString)

            ' lookups is the set of Ids already taken. It is used first for rates, then cleared
            ' and reused for codes.
            Dim lookups As New HashSet(Of String)
            Dim rlist As New Dictionary(Of String, TaxRate)
            Dim service = MyQbo.QboQueryService(Of TaxRate)("75")
            Dim rates = service.ExecuteIdsQuery(nq)

            ' Same paging as the other lists: start at 1, advance by the number returned, and stop
            ' at the first empty page.
            Do While rates.Count > 0

                Dim elist = From i In rates
                       Where Not lookups.Contains(i.Id) AndAlso Not String.IsNullOrWhiteSpace(i.Name)
                       Select i

                For Each v As TaxRate In elist
                    lookups.Add(v.Id)
                    rlist(v.Id) = v
                Next

                StartPos += rates.Count
                nq = String.Format(q, StartPos, PageSize)
                rates = service.ExecuteIdsQuery(nq)

            Loop

            ' The paging variables are reset here because the rate loop left StartPos past the
            ' last rate.
            q = "select * from TaxCode where Active = true " &
             "StartPosition {0} MaxResults {1}"
            StartPos = 1
            nq = String.Format(q, StartPos, PageSize)
            lookups.Clear()
            Dim clist = New Dictionary(Of String, TaxCode)
            Dim codeService = MyQbo.QboQueryService(Of TaxCode)("75")
            Dim codes = codeService.ExecuteIdsQuery(nq)

            'get all the tax codes
            Do While codes.Count > 0

                Dim elist = From i In codes _
                       Where Not lookups.Contains(i.Id) AndAlso Not String.IsNullOrWhiteSpace(i.Name) _
                       Select i

                For Each v As TaxCode In elist
                    lookups.Add(v.Id)
                    clist(v.Id) = v
                Next

                StartPos += codes.Count
                nq = String.Format(q, StartPos, PageSize)
                codes = codeService.ExecuteIdsQuery(nq)

            Loop

            'rename the codes and rates so duplicated names become unique
            '
            Dim dups As HashSet(Of String) = Nothing
            Dim rateDups As HashSet(Of String) = Nothing
            If renameTaxes Then
                ' The ordered versions also report duplicates, which only matter when the one-time
                ' rename is due. Otherwise the plain suffixing is enough.
                dups = RenameTaxCodesWithOrder(clist)
                rateDups = RenameTaxRatesWithOrder(rlist)
            Else
                RenameTaxCodes(clist)
                RenameTaxRates(rlist)
            End If

            Dim taxList As New Dictionary(Of String, SalesTax)
            Dim taxGroupList As New List(Of SalesTaxGroup)

            'Only save the tax group codes or the codes other than TAX and NON
            '
            For Each code As TaxCode In clist.Values
                ' Codes flagged TaxGroup are kept whatever their name. Other codes are kept unless
                ' their name is exactly TAX or NON, in any letter case.
                If (code.TaxGroup) OrElse (code.Name.ToUpper <> "TAX" AndAlso code.Name.ToUpper <> "NON") Then
                    Dim t As New SalesTax
                    t.CItemSalesTaxRef = code.Name.ToStringEx
                    t.CQboTaxRefId = code.Id

                    ' Component taxes below inherit this flag from their code.
                    t.IsUserDefined = IsUserDefinedTaxCode(IsCA, code.TaxCodeConfigType)
                    ' QboDupPref is filled only during the rename pass. Otherwise it keeps the
                    ' SalesTax default and is neither compared nor written further down.
                    If renameTaxes Then
                        If dups Is Nothing Then
                            t.QboDupPref = True
                        Else
                            t.QboDupPref = Not dups.Contains(t.CQboTaxRefId)
                        End If
                    End If

                    'the component rates of the code are saved as their own sales taxes,
                    'and a code with more than one rate becomes a tax group
                    '
                    If code.SalesTaxRateList IsNot Nothing AndAlso code.SalesTaxRateList.TaxRateDetail IsNot Nothing AndAlso code.SalesTaxRateList.TaxRateDetail.Count > 0 Then
                        ' Example: a code with rates of 5 and 7 percent gives component taxes of
                        ' 0.05 and 0.07, a group row linking the code to each, and a code percent
                        ' of 0.12. A code with a single rate gets no group rows and keeps
                        ' CItemTaxGroup False.
                        Dim c As Integer = 0
                        Dim taxComponentTop As String = Nothing
                        For Each detail As TaxRateDetail In code.SalesTaxRateList.TaxRateDetail
                            ' A rate not among the fetched active rates, or a detail with no rate
                            ' ref, is skipped. It adds nothing to the code's percent.
                            Dim rate As TaxRate = rlist.Values.FirstOrDefault(Function(n) detail.TaxRateRef IsNot Nothing AndAlso n.Id = detail.TaxRateRef.Value)
                            If (rate IsNot Nothing) Then
                                Dim st As New SalesTax
                                st.CItemSalesTaxRef = rate.Name.ToStringEx
                                st.CQboTaxRefId = rate.Id
                                st.CItemSalesTaxPercent = GetRateValue(rate)
                                st.CQboComponentTax = True
                                st.IsUserDefined = t.IsUserDefined
                                If renameTaxes Then
                                    If rateDups Is Nothing Then
                                        st.QboDupPref = True
                                    Else
                                        st.QboDupPref = Not rateDups.Contains(st.CQboTaxRefId)
                                    End If
                                End If

                                'store tax
                                '
                                taxList(st.CItemSalesTaxRef) = st
                                'build list of grouped taxes
                                'get group ref on first entry
                                'have a group ref on second entry
                                '
                                If (c = 0) Then
                                    taxComponentTop = st.CItemSalesTaxRef
                                End If
                                ' c counts only the rates that were found. The first is held back
                                ' until a second one proves the code is a group. Then the code is
                                ' flagged and rows for both are added, and every later rate adds
                                ' its own row.
                                If (c = 1) Then
                                    t.CItemTaxGroup = True
                                    Dim gt As New SalesTaxGroup With {.CItemSalesTaxGroupRef = t.CItemSalesTaxRef, .CItemSalesTaxRef = taxComponentTop}
                                    taxGroupList.Add(gt)
                                End If
                                c += 1
                                If c > 1 Then
                                    Dim gt As New SalesTaxGroup With {.CItemSalesTaxGroupRef = t.CItemSalesTaxRef, .CItemSalesTaxRef = st.CItemSalesTaxRef}
                                    taxGroupList.Add(gt)
                                End If

                                ' The code's percent accumulates its component percents, starting
                                ' from the SalesTax default.
                                t.CItemSalesTaxPercent += st.CItemSalesTaxPercent
                            End If
                        Next
                    End If
                    ' Keyed by the suffixed name, so a rate shared by several codes is stored
                    ' once. A code cannot collide with a rate because their suffixes differ.
                    taxList(t.CItemSalesTaxRef) = t
                End If
            Next
            Dim dochange As Boolean = False
            Dim dochange2 As Boolean = False

            'remove the taxes that no longer exist
            '
            Dim delList = From r As DataRow In dt.Rows _
                          Where Not taxList.ContainsKey(r("CItemSalesTaxRef").ToString) _
                          Select r
            ' Dictionary lookup is exact and case-sensitive. Any row whose ref is not one of the
            ' suffixed names just built is deleted.
            If delList.Count > 0 Then
                dochange = True
            End If
            For Each dr As DataRow In delList
                dr.Delete()
            Next
            ' During the rename pass the deletions are written immediately, before any updates or
            ' inserts. dochange is reset so the final Update carries only the remaining changes.
            If renameTaxes Then
                If (dochange) Then
                    da.Update(dt)
                    dochange = False
                End If
            End If

            'remove the group lines that no longer exist
            '
            Dim delGroupList = From r As DataRow In e.Rows _
                               Where taxGroupList.FirstOrDefault(Function(g) String.Compare(g.CItemSalesTaxGroupRef, r("CItemSalesTaxGroupRef").ToString, True) = 0 AndAlso String.Compare(g.CItemSalesTaxRef, r("CItemSalesTaxRef").ToString, True) = 0) Is Nothing _
                               Select r
            ' A group row is kept only if the built list holds the same group and component pair,
            ' compared case-insensitively on both columns.
            If delGroupList.Count > 0 Then
                dochange2 = True
            End If
            For Each dr As DataRow In delGroupList
                dr.Delete()
            Next
            If renameTaxes Then
                If (dochange2) Then
                    d.Update(e)
                    dochange2 = False
                End If
            End If

            'update the existing taxes and add the new ones
            For Each tax As SalesTax In taxList.Values
                ' Each existing row with this ref is compared field by field, and only values that
                ' differ are written, so an unchanged tax causes no Update.
                Dim rows() As DataRow = dt.Select(String.Format("CItemSalesTaxRef = '{0}'", tax.CItemSalesTaxRef.Replace("'", "''")))
                If (rows.Count > 0) Then
                    For Each row As DataRow In rows

                        If Not MyExtensions.IsDBObjectStringEqual(row("CQboTaxRefId"), tax.CQboTaxRefId) Then
                            row("CQboTaxRefId") = tax.CQboTaxRefId
                            dochange = True
                        End If
                        If CDec(row("CItemSalesTaxPercent")) <> tax.CItemSalesTaxPercent Then
                            row("CItemSalesTaxPercent") = tax.CItemSalesTaxPercent
                            dochange = True
                        End If
                        If CBool(row("CItemTaxGroup")) <> tax.CItemTaxGroup Then
                            row("CItemTaxGroup") = tax.CItemTaxGroup.ToAccessBoolean
                            dochange = True
                        End If
                        If CBool(row("CQboComponentTax")) <> tax.CQboComponentTax Then
                            row("CQboComponentTax") = tax.CQboComponentTax.ToAccessBoolean
                            dochange = True
                        End If
                        ' QboDupPref is compared and written only during the rename pass, matching
                        ' how it was filled above.
                        If renameTaxes AndAlso MyExtensions.ToBoolean(row("QboDupPref")) <> tax.QboDupPref Then
                            row("QboDupPref") = tax.QboDupPref
                            dochange = True
                        End If
                        If CBool(row("IsUserDefined")) <> tax.IsUserDefined Then
                            row("IsUserDefined") = tax.IsUserDefined.ToAccessBoolean
                            dochange = True
                        End If
                    Next
                Else
                    'missing => add
                    Dim row2 As DataRow
                    row2 = dt.NewRow
                    row2("CItemSalesTaxRef") = tax.CItemSalesTaxRef
                    row2("CQboTaxRefId") = tax.CQboTaxRefId
                    row2("CItemSalesTaxPercent") = tax.CItemSalesTaxPercent
                    row2("CItemTaxGroup") = tax.CItemTaxGroup.ToAccessBoolean
                    row2("CQboComponentTax") = tax.CQboComponentTax.ToAccessBoolean
                    If renameTaxes Then
                        row2("QboDupPref") = tax.QboDupPref
                    End If
                    row2("IsUserDefined") = tax.IsUserDefined.ToAccessBoolean
                    dt.Rows.Add(row2)
                    dochange = True
                End If
            Next

            ' Group rows are only added here. Stale ones were already deleted above, and a pair
            ' that exists needs no update.
            For Each grpCode As SalesTaxGroup In taxGroupList
                'add the group lines that are missing
                Dim rows() As DataRow = e.Select(String.Format("CItemSalesTaxGroupRef = '{0}' and CItemSalesTaxRef = '{1}'", grpCode.CItemSalesTaxGroupRef.Replace("'", "''"), grpCode.CItemSalesTaxRef.Replace("'", "''")))
                If rows.Count = 0 Then
                    'This one needs added
                    Dim row As DataRow = e.NewRow
                    row("CItemSalesTaxGroupRef") = grpCode.CItemSalesTaxGroupRef
                    row("CItemSalesTaxRef") = grpCode.CItemSalesTaxRef
                    e.Rows.Add(row)
                    dochange2 = True
                End If

            Next
            '
            If (dochange) Then
                'taxes
                da.Update(dt)
            End If
            ' Tax rows are saved before group rows, and both before the rename batch below.
            If (dochange2) Then
                'tax groups
                d.Update(e)
            End If
            If renameTaxes Then
                ' This must run after the tax rows are saved, because its map reads the QboDupPref
                ' = 1 rows from tblSalesTax.
                UpdateSalesTaxRefsInDb(db)
            End If
            ' For CA companies, tblQBTaxCodes follows the non-component rows of tblSalesTax, keyed
            ' by QBO id. Stale codes are deleted, changed ones updated and missing ones inserted,
            ' with -1 written for the true flags.
            If IsCA Then
                'CA QBO tax codes are used to populate the dropdowns for taxcodes in access
                '
                'delete the codes that are not taxes any more
                db.Execute_NonQuery("delete c from dbo.tblQBTaxCodes c left join dbo.tblSalesTax t on c.TaxCode = t.CQboTaxRefId where t.CItemSalesTaxRef is null")
                'This one sets the description, istaxable and showinlist flags to match the QBO data.
                '
                db.Execute_NonQuery("update c set Description = IsNull(t.CItemTaxDescription, ''), IsTaxable = -1, ShowInList = -1 from dbo.tblQBTaxCodes c join dbo.tblSalesTax t on c.TaxCode = t.CQboTaxRefId and t.CQboComponentTax = 0 where c.Description <> IsNull(t.CItemTaxDescription, '') or c.IsTaxable <> -1 or c.ShowInList <> -1")
                'This one adds the new rows.
                db.Execute_NonQuery("insert dbo.tblQBTaxCodes(TaxCode, Description, IsTaxable, ShowInList) select t.CQboTaxRefId, IsNull(t.CItemTaxDescription, ''), -1, -1 from dbo.tblSalesTax t left join dbo.tblQBTaxCodes c on c.TaxCode = t.CQboTaxRefId where t.CQboComponentTax = 0 and c.TaxCode is null")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns a rate as a fraction, so a QBO percent of 8.25 becomes 0.0825. A direct RateValue
    ''' wins. Otherwise the effective rate with the latest EffectiveDate, among those that carry
    ''' both a value and a date, is used. With none of these, or for Nothing, the result is 0.
    ''' </summary>
    Private Function GetRateValue(ByVal rate As TaxRate) As Decimal
        If (rate Is Nothing) Then
            Return Decimal.Zero
        ElseIf rate.RateValueSpecified Then
            Return rate.RateValue / 100D
        ElseIf rate.EffectiveTaxRate Is Nothing OrElse rate.EffectiveTaxRate.Count < 1 Then
            Return Decimal.Zero
        Else
            Dim latestRate = (From r In rate.EffectiveTaxRate _
                   Where r.RateValueSpecified And r.EffectiveDateSpecified _
                   Order By r.EffectiveDate Descending Select r).FirstOrDefault
            If Not latestRate Is Nothing Then
                Return latestRate.RateValue / 100D
            Else
                Return Decimal.Zero
            End If
        End If
    End Function

    ''' <summary>
    ''' Shows a progress form over the calling Access window, fetches every QBO vendor, and makes
    ''' sure tblUser has a row for each, matched by UInitial against the vendor's DisplayName.
    ''' Existing matches only get their QBListId refreshed, and new vendors get full rows from
    ''' UpdateVendorRow. Rows are never deleted here. The function returns False whenever it
    ''' completes.
    ''' </summary>
    Public Function GetNewVendors(ByVal pAccessHWnd As Integer) As Boolean
        Using cn As New SqlClient.SqlConnection(ConnectionString), frmSync As New frmQBSync
            Try
                frmSync.StartPosition = FormStartPosition.CenterScreen
                ' The Access window handle is wrapped as the owner window for the progress form.
                frmSync.Show(New HWndToIWin32Window(CType(pAccessHWnd, IntPtr)))
                frmSync.Set_Status("Initializing . . .")
                frmSync.TopMost = True

                Dim da As New SqlClient.SqlDataAdapter
                ' All tblUser rows are loaded, so any row whose UInitial equals a vendor's display
                ' name counts as that vendor's row.
                da.SelectCommand = New SqlClient.SqlCommand("select * from tblUser", cn)
                Dim cb As New SqlClient.SqlCommandBuilder(da)
                cn.Open()

                'update db
                Dim dt As New DataTable
                da.Fill(dt)

                Dim e As Dictionary(Of String, Vendor)
                Dim StartPos As Integer = 1
                Dim PageSize As Integer = 500
                Dim vlook As New Vendor
                frmSync.Set_Status("Getting Vendors from QBO . . .")
                'With a few thousand vendors, this will eat up quite a few meg of memory,
                'but once imported into our database they will be removed.
                '
                Dim service = MyQbo.QboDataService("75")
                ' Vendors come through FindAll on the data service rather than a query string.
                ' Paging still starts at 1 and advances by the number returned.
                Dim Vendors = service.FindAll(vlook, StartPos, PageSize)
                Dim dochange As Boolean = False

                e = New Dictionary(Of String, Vendor)

                'get all the vendors
                Do While Vendors.Count > 0

                    Dim elist = From i In Vendors _
                           Where Not e.ContainsKey(i.Id) _
                           Select i

                    For Each v As Vendor In elist
                        e(v.Id) = v
                    Next

                    StartPos += Vendors.Count
                    Vendors = service.FindAll(vlook, StartPos, PageSize)

                Loop
                dochange = False
                For Each v As Vendor In e.Values
                    ' The display name is the match key, and it is also what UpdateVendorRow
                    ' stores in UInitial. A vendor added in an earlier run is therefore found
                    ' again in the next.
                    Dim rows() As DataRow = dt.Select(String.Format("UInitial = '{0}'", v.DisplayName.ToStringOrEmpty.Replace("'", "''")))
                    If (rows.Count > 0) Then
                        For Each dr As DataRow In rows
                            If Not MyExtensions.IsDBObjectStringEqual(dr("QBListId"), v.Id) Then
                                dr("QBListId") = v.Id
                                dochange = True
                            End If
                        Next
                    Else
                        'new vendor, add it to the db
                        frmSync.Set_Status($"Reading new vendor data for: '{v.DisplayName.ToStringOrEmpty}'")
                        Dim dr = dt.NewRow
                        UpdateVendorRow(dr, v)
                        dt.Rows.Add(dr)
                        dochange = True
                    End If
                Next
                If dochange Then
                    frmSync.Set_Status("Saving new vendors . . .")
                    da.Update(dt)
                End If
            Finally
                ' Errors while closing the form are swallowed so they cannot replace an exception
                ' from the body. DoEvents lets the close be processed before control returns.
                Try
                    frmSync.Close()
                    Application.DoEvents()
                Catch
                End Try
            End Try
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Syncs tblQBNames with the active QBO employees and vendors, matched by display name together
    ''' with NameType. Rows that match neither an employee of type Employee nor a vendor of type
    ''' Vendor are deleted, so rows of any other NameType are removed too. When time tracking is
    ''' active, the saved rows then get the id and last-modified date of the time-tracking users
    ''' matched by name.
    ''' </summary>
    Public Sub GetNamesList()
        Using cn As New SqlClient.SqlConnection(ConnectionString)
            Dim da As New SqlClient.SqlDataAdapter
            da.SelectCommand = New SqlClient.SqlCommand("select * from tblQBNames where len(rtrim(ltrim(QBName))) > 0", cn)
            Dim cb As New SqlClient.SqlCommandBuilder(da)
            cn.Open()

            'update db
            Dim dt As New DataTable
            da.Fill(dt)
            Dim dochange As Boolean = False

            'get employee names
            'just need id and fullname
            '
            Dim Employees As Dictionary(Of String, Employee)
            Dim StartPos As Integer = 1
            Dim PageSize As Integer = 500
            ' Only Id and DisplayName are requested, which is all the table stores.
            Dim q As String = "select Id, DisplayName from Employee where Active = true " &
                "StartPosition {0} MaxResults {1}"
            Dim nq As String = String.Format(q, StartPos, PageSize)
            Dim service = MyQbo.QboQueryService(Of Employee)("75")
            Dim e = service.ExecuteIdsQuery(nq)

            Employees = New Dictionary(Of String, Employee)

            'get all the employees
            Do While e.Count > 0

                Dim elist = From i In e _
                       Where Not Employees.ContainsKey(i.Id) AndAlso Not String.IsNullOrWhiteSpace(i.DisplayName) _
                       Select i

                For Each emp As Employee In elist
                    Employees(emp.Id) = emp
                Next

                StartPos += e.Count
                nq = String.Format(q, StartPos, PageSize)
                e = service.ExecuteIdsQuery(nq)

            Loop

            'get vendor names
            'just need id and fullname
            '
            Dim Vendors As Dictionary(Of String, Vendor)
            StartPos = 1
            q = "select Id, DisplayName from Vendor where Active = true " &
                "StartPosition {0} MaxResults {1}"
            nq = String.Format(q, StartPos, PageSize)
            Dim vendorService = MyQbo.QboQueryService(Of Vendor)("75")
            Dim v = vendorService.ExecuteIdsQuery(nq)

            Vendors = New Dictionary(Of String, Vendor)

            'get all the Vendors
            Do While v.Count > 0

                Dim vlist = From i In v _
                       Where Not Vendors.ContainsKey(i.Id) AndAlso Not String.IsNullOrWhiteSpace(i.DisplayName) _
                       Select i

                For Each V1 As Vendor In vlist
                    Vendors(V1.Id) = V1
                Next

                StartPos += v.Count
                nq = String.Format(q, StartPos, PageSize)
                v = vendorService.ExecuteIdsQuery(nq)

            Loop

            ' A row survives if either check finds its entry. The name test is case-sensitive, and
            ' the NameType test keeps an employee and a vendor with the same name apart.
            Dim delList = From r As DataRow In dt.Rows _
                           Where Employees.Values.SingleOrDefault(Function(c) c.DisplayName.ToStringEx = r("QBName").ToString AndAlso CByte(r("NameType")) = NAME_TYPE.Employee) Is Nothing _
                           AndAlso Vendors.Values.SingleOrDefault(Function(c) c.DisplayName.ToStringEx = r("QBName").ToString AndAlso CByte(r("NameType")) = NAME_TYPE.Vendor) Is Nothing _
                           Select r

            If (delList.Count > 0) Then
                dochange = True
            End If
            For Each dr As DataRow In delList
                dr.Delete()
            Next

            ' The lookup filters on NameType, so an employee and a vendor with the same display
            ' name each get their own row.
            For Each d As Employee In Employees.Values
                'if name is matched
                Dim rows() As DataRow = dt.Select(String.Format("QBName = '{0}' and NameType = {1}", d.DisplayName.ToStringEx.Replace("'", "''"), CByte(NAME_TYPE.Employee).ToString))
                If (rows.Count > 0) Then
                    'so update the listid
                    For Each w As DataRow In rows
                        If w("QBListID").ToString <> d.Id Then
                            w("QBListID") = d.Id
                            dochange = True
                        End If
                    Next
                Else
                    'if name is not matched, add it
                    Dim row As DataRow = dt.NewRow
                    row("QBName") = d.DisplayName.ToStringEx
                    row("QBListID") = d.Id
                    row("NameType") = NAME_TYPE.Employee
                    dt.Rows.Add(row)
                    dochange = True
                End If

            Next
            For Each d As Vendor In Vendors.Values
                'if name is matched
                Dim rows() As DataRow = dt.Select(String.Format("QBName = '{0}' and NameType = {1}", d.DisplayName.ToStringEx.Replace("'", "''"), CByte(NAME_TYPE.Vendor).ToString))
                If (rows.Count > 0) Then
                    'so update the listid
                    For Each w As DataRow In rows
                        If w("QBListID").ToString <> d.Id Then
                            w("QBListID") = d.Id
                            dochange = True
                        End If
                    Next
                Else
                    'if name is not matched, add it
                    Dim row As DataRow = dt.NewRow
                    row("QBName") = d.DisplayName.ToStringEx
                    row("QBListID") = d.Id
                    row("NameType") = NAME_TYPE.Vendor
                    dt.Rows.Add(row)
                    dochange = True
                End If
            Next
            If dochange Then
                da.Update(dt)
            End If
            ' This step runs after the names are saved, so users are matched against the current
            ' rows, including ones just added.
            If (MyQbo.TimeTrackingActivated) Then
                'Get soft deleted TSheetsUsers first
                If (dochange) Then
                    ' Accepting the changes marks every row as unchanged, so the second Update
                    ' carries only the time-tracking edits.
                    dt.AcceptChanges()
                End If
                dochange = False
                ' GetUsers receives the table name. If it returns Nothing, this step ends without
                ' writing.
                Dim tUsers = GetUsers("tblQBNames")
                If (tUsers IsNot Nothing) Then
                    For Each tUser In tUsers
                        Dim dSelStr As String
                        ' A user with a display name is matched by that name. Otherwise the first
                        ' and last names are joined with a space, so Ann and Lee look for QBName
                        ' 'Ann Lee'.
                        If (Not String.IsNullOrWhiteSpace(tUser.display_name)) Then
                            dSelStr = String.Format("QBName = '{0}'", tUser.display_name.Replace("'", "''"))
                        Else
                            dSelStr = String.Format("QBName = '{0} {1}'", tUser.first_name.Replace("'", "''"), tUser.last_name.Replace("'", "''"))
                        End If
                        Dim rows() As DataRow = dt.Select(dSelStr)
                        If rows.Count > 0 Then
                            For Each dr As DataRow In rows
                                ' Only differing values are written, so users that are already up
                                ' to date cause no Update.
                                If Not MyExtensions.IsDBObjectIntEqual(dr("TSheetId"), tUser.id) Then
                                    dr("TSheetId") = tUser.id
                                    dochange = True
                                End If
                                If Not MyExtensions.IsDBObjectDateEqual(dr("TSheetDate"), tUser.LastModifiedAsDate) Then
                                    dr("TSheetDate") = tUser.LastModifiedAsDate
                                    dochange = True
                                End If
                            Next
                        End If
                    Next
                    If dochange Then
                        da.Update(dt)
                    End If
                End If
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Syncs the payment method rows of tblQBLists with the active QBO payment methods by name.
    ''' Matched rows get the current Id and an empty QBParentId and OtherData. QBO methods with no
    ''' row are added, and rows with no QBO match are deleted.
    ''' </summary>
    Public Sub GetComboListPaymentMethod()
        Using cn As New SqlClient.SqlConnection(ConnectionString)
            Dim da As New SqlClient.SqlDataAdapter
            da.SelectCommand = New SqlClient.SqlCommand(String.Format("select * from tblQBLists where ListType = {0} and len(rtrim(ltrim(QBName))) > 0", CShort(QB_LIST_TYPE.Payment_Method).ToString), cn)
            Dim cb As New SqlClient.SqlCommandBuilder(da)
            cn.Open()

            'update db
            Dim dt As New DataTable
            da.Fill(dt)

            'get paymentmethods
            '
            Dim e As Dictionary(Of String, PaymentMethod)
            Dim StartPos As Integer = 1
            Dim PageSize As Integer = 500
            Dim q As String = "select Id, Name from PaymentMethod where Active = true " &
                "StartPosition {0} MaxResults {1}"
            Dim nq As String = String.Format(q, StartPos, PageSize)
            Dim service = MyQbo.QboQueryService(Of PaymentMethod)("75")
            Dim pms = service.ExecuteIdsQuery(nq)
            Dim dochange As Boolean = False

            e = New Dictionary(Of String, PaymentMethod)

            'get all the payment methods
            '
            Do While pms.Count > 0

                ' Methods already collected, or with a blank name, are skipped, the same rule the
                ' other name lists apply.
                Dim elist = From i In pms _
                       Where Not e.ContainsKey(i.Id) AndAlso Not String.IsNullOrWhiteSpace(i.Name) _
                       Select i

                For Each v As PaymentMethod In elist
                    e(v.Id) = v
                Next

                StartPos += pms.Count
                nq = String.Format(q, StartPos, PageSize)
                pms = service.ExecuteIdsQuery(nq)

            Loop

            Dim delList = From r As DataRow In dt.Rows _
                           Where e.Values.SingleOrDefault(Function(c) c.Name.ToStringEx = r("QBName").ToString) Is Nothing _
                           Select r

            If (delList.Count > 0) Then
                dochange = True
            End If
            For Each dr As DataRow In delList
                dr.Delete()
            Next

            For Each v As PaymentMethod In e.Values
                Dim rows() As DataRow = dt.Select(String.Format("QBName = '{0}'", v.Name.ToStringEx.Replace("'", "''")))
                If (rows.Count > 0) Then
                    For Each dr As DataRow In rows
                        If dr("QBListID").ToString <> v.Id Then
                            dr("QBListID") = v.Id
                            dochange = True
                        End If
                        If dr("QBParentId").ToString <> String.Empty Then
                            dr("QBParentId") = String.Empty
                            dochange = True
                        End If
                        If dr("OtherData").ToString <> String.Empty Then
                            dr("OtherData") = String.Empty
                            dochange = True
                        End If
                    Next
                Else
                    Dim dr As DataRow = dt.NewRow
                    dr("QBName") = v.Name.ToStringEx
                    dr("QBListID") = v.Id
                    dr("ListType") = QB_LIST_TYPE.Payment_Method
                    dr("QBParentId") = String.Empty
                    dr("OtherData") = String.Empty
                    dt.Rows.Add(dr)
                    dochange = True
                End If
            Next
            If dochange Then
                da.Update(dt)
            End If

        End Using
    End Sub

    ''' <summary>
    ''' Syncs terms into two tables over the same connection: first the Terms_Ref rows of
    ''' tblQBLists, then tblQBTerms with each term's type and day values. Both are matched by name,
    ''' rows with no QBO term are deleted, and the fetched terms are returned keyed by Id. A term
    ''' rejected by ValidateTermGetData throws, after the tblQBLists changes have already been
    ''' saved.
    ''' </summary>
    Public Function GetComboListTermsRef() As Dictionary(Of String, Term)
        Using cn As New SqlClient.SqlConnection(ConnectionString)
            Dim da As New SqlClient.SqlDataAdapter
            da.SelectCommand = New SqlClient.SqlCommand(String.Format("select * from dbo.tblQBLists where ListType = {0} and len(rtrim(ltrim(QBName))) > 0", CShort(QB_LIST_TYPE.Terms_Ref).ToString), cn)
            Dim cb As New SqlClient.SqlCommandBuilder(da)
            cn.Open()

            'update db

            Dim dt As New DataTable
            da.Fill(dt)

            Dim ToTerms As Dictionary(Of String, Term)
            Dim StartPos As Integer = 1
            Dim PageSize As Integer = 500
            ' Type and the day fields are requested here because the second phase needs them for
            ' tblQBTerms.
            Dim q As String = "select Id, Name, Type, DueDays, DayOfMonthDue, DueNextMonthDays from Term where Active = true " &
                "StartPosition {0} MaxResults {1}"
            Dim nq As String = String.Format(q, StartPos, PageSize)
            Dim service = MyQbo.QboQueryService(Of Term)("75")
            Dim terms = service.ExecuteIdsQuery(nq)
            Dim dochange As Boolean = False

            ToTerms = New Dictionary(Of String, Term)

            'get all the terms
            Do While terms.Count > 0

                Dim colTerms = From i In terms _
                       Where Not ToTerms.ContainsKey(i.Id) AndAlso Not String.IsNullOrWhiteSpace(i.Name) _
                       Select i

                For Each v As Term In colTerms
                    ToTerms(v.Id) = v
                Next

                StartPos += terms.Count
                nq = String.Format(q, StartPos, PageSize)
                terms = service.ExecuteIdsQuery(nq)

            Loop

            Dim TermsRefList = From TermRow As DataRow In dt.Rows _
                Where ToTerms.Values.SingleOrDefault(Function(c) c.Name.ToStringEx = TermRow("QBName").ToString) Is Nothing _
                Select TermRow

            If (TermsRefList.Count > 0) Then
                dochange = True
            End If
            For Each Term As DataRow In TermsRefList
                Term.Delete()
            Next

            For Each term As Term In ToTerms.Values
                Dim rows() As DataRow = dt.Select(String.Format("QBName = '{0}'", term.Name.ToStringEx.Replace("'", "''")))
                If (rows.Count > 0) Then
                    For Each currTerm As DataRow In rows
                        If (currTerm("QBListID").ToString <> term.Id) Then
                            currTerm("QBListID") = term.Id
                            dochange = True
                        End If
                        'make sure these are updated
                        If (currTerm("QBParentId").ToString <> String.Empty) Then
                            currTerm("QBParentId") = String.Empty
                            dochange = True
                        End If
                        If (currTerm("OtherData").ToString <> String.Empty) Then
                            currTerm("OtherData") = String.Empty
                            dochange = True
                        End If
                    Next
                Else
                    Dim row As DataRow
                    row = dt.NewRow
                    row("QBName") = term.Name.ToStringEx
                    row("QBListID") = term.Id
                    row("ListType") = QB_LIST_TYPE.Terms_Ref
                    row("QBParentId") = String.Empty
                    row("OtherData") = String.Empty
                    dt.Rows.Add(row)
                    dochange = True
                End If
            Next
            '
            'terms details
            '
            If dochange Then
                da.Update(dt)
            End If
            dochange = False
            ' A new adapter and builder are created because the first pair's commands target
            ' tblQBLists, not tblQBTerms.
            da = New SqlClient.SqlDataAdapter
            da.SelectCommand = New SqlClient.SqlCommand("select * from dbo.tblQBTerms", cn)
            Dim cb2 As New SqlClient.SqlCommandBuilder(da)

            dt = New DataTable
            da.Fill(dt)

            ' Another deferred query: it is counted once, then run again by the delete loop. Each
            ' row is tested before it is deleted.
            Dim termrows = (From TermRow As DataRow In dt.Rows _
                Where ToTerms.Values.SingleOrDefault(Function(c) c.Name.ToStringEx = TermRow("TermsName").ToString) Is Nothing _
                Select TermRow)

            If (termrows.Count > 0) Then
                dochange = True
            End If
            For Each Term In termrows
                Term.Delete()
            Next

            For Each term As Term In ToTerms.Values
                ' Each value starts at 0, and only the fields that apply to the term's type are
                ' filled. The others are stored as 0.
                Dim termsType As Short = 0
                Dim dueDays As Short = 0
                Dim dayOfMonthDue As Short = 0
                Dim dueNextMonthDays As Short = 0
                ValidateTermGetData(term, termsType, dueDays, dayOfMonthDue, dueNextMonthDays)

                Dim rows() As DataRow = dt.Select(String.Format("TermsName = '{0}'", term.Name.ToStringEx.Replace("'", "''")))
                If (rows.Count > 0) Then
                    For Each row As DataRow In rows
                        If (row("ListId").ToString <> term.Id) Then
                            row("ListId") = term.Id
                            dochange = True
                        End If
                        If row("TermsType") <> termsType Then
                            row("TermsType") = termsType
                            dochange = True
                        End If
                        If row("DueDays") <> dueDays Then
                            row("DueDays") = dueDays
                            dochange = True
                        End If
                        If row("DayOfMonthDue") <> dayOfMonthDue Then
                            row("DayOfMonthDue") = dayOfMonthDue
                            dochange = True
                        End If
                        If row("DueNextMonthDays") <> dueNextMonthDays Then
                            row("DueNextMonthDays") = dueNextMonthDays
                            dochange = True
                        End If
                    Next
                Else
                    Dim row As DataRow
                    row = dt.NewRow
                    row("TermsName") = term.Name.ToStringEx
                    row("ListId") = term.Id
                    row("TermsType") = termsType
                    row("DueDays") = dueDays
                    row("DayOfMonthDue") = dayOfMonthDue
                    row("DueNextMonthDays") = dueNextMonthDays
                    dt.Rows.Add(row)
                    dochange = True
                End If
            Next
            If dochange Then
                da.Update(dt)
            End If

            Return ToTerms

        End Using

    End Function
    '
    'reads the type and the day values of a term
    '
    Private Sub ValidateTermGetData(ByVal o As Term, ByRef termType As Short, ByRef dueDays As Short, ByRef dayOfMonthDue As Short, ByRef dueNextMonthDays As Short)
        ' Fills the ByRef values from a term. STANDARD gives type 0 and dueDays from the first
        ' item. DATE_DRIVEN gives type 1, dayOfMonthDue from the first item, and dueNextMonthDays
        ' from the second if there is one. For example, a date-driven term with items 15 and 5
        ' gives 1, 0, 15, 5. Values not set keep what the caller passed in.
        Try
            If (String.IsNullOrWhiteSpace(o.Type)) Then
                Throw New Exception("Missing Term Type.")
            End If
            If o.Type.Trim.ToUpper = "STANDARD" Then
                termType = 0
            ElseIf o.Type.Trim.ToUpper = "DATE_DRIVEN" Then
                termType = 1
            Else
                Throw New Exception(String.Format("Unexpected Terms Type: {0}", o.Type))
            End If
            ' Both the item values and their element names must be present, even though only the
            ' values are read below.
            If (o.AnyIntuitObjects Is Nothing OrElse o.AnyIntuitObjects.Length < 1) Then
                Throw New Exception("Missing day/days information.")
            End If
            If (o.ItemsElementName Is Nothing OrElse o.ItemsElementName.Length < 1) Then
                Throw New Exception("Missing items choice type information.")
            End If
            If (termType = 0) Then
                ' CType converts the boxed day value to Short. A value that cannot be converted
                ' throws and is reported through the Catch below.
                dueDays = CType(o.AnyIntuitObjects(0), Short)
            Else
                dayOfMonthDue = CType(o.AnyIntuitObjects(0), Short)
                If (o.AnyIntuitObjects.Length > 1) Then
                    dueNextMonthDays = CType(o.AnyIntuitObjects(1), Short)
                End If
            End If
        Catch ex As Exception
            ' Every failure, including the checks above, is rethrown with the term's name and id
            ' so the failing term can be identified.
            Throw New Exception(String.Format("Error: Term Name: {1}, Term Id: {2}, Message: {0}", ex.Message, o.Name, o.Id))
        End Try
    End Sub

    ''' <summary>
    ''' Syncs the AR account rows of tblQBLists with active QBO accounts of type Other Current Asset
    ''' or Accounts Receivable, keyed by FullyQualifiedName. Matched rows get their Id, parent,
    ''' account number (stored in OtherData) and account type refreshed. Accounts with no row are
    ''' added, and rows with no matching account are deleted.
    ''' </summary>
    Public Sub GetComboListARAccount()
        Using cn As New SqlClient.SqlConnection(ConnectionString)
            Dim da As New SqlClient.SqlDataAdapter
            da.SelectCommand = New SqlClient.SqlCommand(String.Format("select * from tblQBLists where ListType = {0} and len(rtrim(ltrim(QBName))) > 0", CShort(QB_LIST_TYPE.AR_Account).ToString), cn)
            Dim cb As New SqlClient.SqlCommandBuilder(da)
            cn.Open()

            'update db
            Dim dt As New DataTable
            da.Fill(dt)

            Dim accountsRef As Dictionary(Of String, Account)
            Dim StartPos As Integer = 1
            Dim PageSize As Integer = 500
            Dim q As String = "select Id, ParentRef, FullyQualifiedName, AcctNum, AccountType from Account where AccountType in ('Other Current Asset', 'Accounts Receivable') and " &
                "Active = true StartPosition {0} MaxResults {1}"
            Dim nq As String = String.Format(q, StartPos, PageSize)
            Dim service = MyQbo.QboQueryService(Of Account)("75")
            Dim accounts = service.ExecuteIdsQuery(nq)
            Dim dochange As Boolean = False

            accountsRef = New Dictionary(Of String, Account)

            Do While accounts.Count > 0

                Dim accountList = From i In accounts _
                       Where Not accountsRef.ContainsKey(i.Id) AndAlso Not String.IsNullOrWhiteSpace(i.FullyQualifiedName) _
                       Select i

                For Each account As Account In accountList
                    accountsRef(account.Id) = account
                Next

                StartPos += accounts.Count
                nq = String.Format(q, StartPos, PageSize)
                accounts = service.ExecuteIdsQuery(nq)

            Loop

            Dim delList = From r As DataRow In dt.Rows _
                           Where accountsRef.Values.SingleOrDefault(Function(c) c.FullyQualifiedName.ToStringEx = r("QBName").ToString) Is Nothing _
                           Select r

            If (delList.Count > 0) Then
                dochange = True
            End If
            For Each dr As DataRow In delList
                dr.Delete()
            Next

            For Each account As Account In accountsRef.Values
                Dim rows() As DataRow = dt.Select(String.Format("QBName = '{0}'", account.FullyQualifiedName.ToStringEx.Replace("'", "''")))
                If (rows.Count > 0) Then
                    For Each dr As DataRow In rows
                        If dr("QBListID").ToString <> account.Id Then
                            dr("QBListID") = account.Id
                            dochange = True
                        End If
                        If dr("QBParentId").ToString <> account.ParentRef.ValueToStringOrEmpty Then
                            dr("QBParentId") = account.ParentRef.ValueToStringOrEmpty
                            dochange = True
                        End If
                        If dr("OtherData").ToString <> account.AcctNum.ToStringOrEmpty Then
                            dr("OtherData") = account.AcctNum.ToStringOrEmpty
                            dochange = True
                        End If
                        ' The account type is stored and compared as the text name of the enum
                        ' value.
                        If dr("AccountType").ToString.ToStringOrEmpty <> account.AccountType.ToString Then
                            dr("AccountType") = account.AccountType.ToString
                            dochange = True
                        End If
                    Next
                Else
                    Dim row As DataRow
                    row = dt.NewRow
                    row("QBName") = account.FullyQualifiedName.ToStringEx
                    row("QBListID") = account.Id
                    row("ListType") = QB_LIST_TYPE.AR_Account
                    row("AccountType") = account.AccountType.ToString
                    row("QBParentId") = account.ParentRef.ValueToStringOrEmpty
                    row("OtherData") = account.AcctNum.ToStringOrEmpty
                    dt.Rows.Add(row)
                    dochange = True
                End If
            Next
            If dochange Then
                da.Update(dt)
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Syncs the class rows (Cust_Class) of tblQBLists with active QBO classes by
    ''' FullyQualifiedName, so a subclass is stored under its full name. AddEstimateSalesLineToTmp
    ''' reads these rows to turn a class id into a name.
    ''' </summary>
    Public Sub GetComboListCustClass()
        Using cn As New SqlClient.SqlConnection(ConnectionString)
            Dim da As New SqlClient.SqlDataAdapter
            da.SelectCommand = New SqlClient.SqlCommand(String.Format("select * from tblQBLists where ListType = {0} and len(rtrim(ltrim(QBName))) > 0", CShort(QB_LIST_TYPE.Cust_Class).ToString), cn)
            Dim cb As New SqlClient.SqlCommandBuilder(da)
            cn.Open()

            'update db
            Dim dt As New DataTable
            da.Fill(dt)

            Dim CustomerClasses As Dictionary(Of String, [Class])

            Dim StartPos As Integer = 1
            Dim PageSize As Integer = 500
            Dim q As String = "select * from Class where Active = true " &
                "StartPosition {0} MaxResults {1}"
            Dim nq As String = String.Format(q, StartPos, PageSize)
            Dim service = MyQbo.QboQueryService(Of [Class])("75")
            Dim CustomerClass = service.ExecuteIdsQuery(nq)
            Dim dochange As Boolean = False

            CustomerClasses = New Dictionary(Of String, [Class])

            'get all the classes
            Do While CustomerClass.Count > 0

                Dim colClass = From i In CustomerClass _
                       Where Not CustomerClasses.ContainsKey(i.Id) AndAlso Not String.IsNullOrWhiteSpace(i.FullyQualifiedName) _
                       Select i

                For Each v As [Class] In colClass
                    CustomerClasses(v.Id) = v
                Next

                StartPos += CustomerClass.Count
                nq = String.Format(q, StartPos, PageSize)
                CustomerClass = service.ExecuteIdsQuery(nq)

            Loop

            Dim deltype = From ct As DataRow In dt.Rows _
                           Where CustomerClasses.Values.SingleOrDefault(Function(c) c.FullyQualifiedName.ToStringEx = ct("QBName").ToString) Is Nothing _
                           Select ct

            If (deltype.Count > 0) Then
                dochange = True
            End If
            For Each dr As DataRow In deltype
                dr.Delete()
            Next

            For Each cc As [Class] In CustomerClasses.Values
                Dim rows() As DataRow = dt.Select(String.Format("QBName = '{0}'", cc.FullyQualifiedName.ToStringEx.Replace("'", "''")))
                If (rows.Count > 0) Then
                    For Each row As DataRow In rows
                        If row("QBListID").ToString <> cc.Id Then
                            row("QBListID") = cc.Id
                            dochange = True
                        End If
                        If row("QBParentId").ToString <> cc.ParentRef.ValueToStringOrEmpty Then
                            row("QBParentId") = cc.ParentRef.ValueToStringOrEmpty
                            dochange = True
                        End If
                        'make sure this is updated
                        If row("OtherData").ToString <> String.Empty Then
                            row("OtherData") = String.Empty
                            dochange = True
                        End If

                    Next
                Else
                    Dim row As DataRow
                    row = dt.NewRow
                    row("QBName") = cc.FullyQualifiedName.ToStringEx
                    row("QBListID") = cc.Id
                    row("ListType") = QB_LIST_TYPE.Cust_Class
                    row("QBParentId") = cc.ParentRef.ValueToStringOrEmpty
                    row("OtherData") = String.Empty
                    dt.Rows.Add(row)
                    dochange = True
                End If
            Next
            If dochange Then
                da.Update(dt)
            End If
        End Using
    End Sub
    '
    '
    '
    Public Function GetQBOItems(ByVal pAccessHWnd As Integer) As Boolean

        ' Loads every active QBO item into tblBulkUpdateItemList page by page behind a progress
        ' form, skipping categories. A group item is written as one row per component line, and
        ' any other item as one row. Rows are only added, never matched against existing ones.
        ' Each page is written and then cleared from the DataTable. Returns True once all pages
        ' are read; an exception still closes the form first.
        Using cn As New SqlClient.SqlConnection(ConnectionString), frmSync As New frmQBSync, db As Database = Get_Database()
            Try
                frmSync.StartPosition = FormStartPosition.CenterScreen
                frmSync.Show(New HWndToIWin32Window(CType(pAccessHWnd, IntPtr)))
                frmSync.Set_Status("Initializing . . .")
                frmSync.TopMost = True
                ' IsCA is set before any row is built because UpdateItemRow reads it to choose the
                ' tax code format.
                IsCA = db.Execute_Scalar_String("select top 1 IsNull(SQBUSorCA, '') from dbo.tblSetup").ToUpper = "CA"

                'use a bulk updates table, because there can be many rows for group items
                '
                Dim da As New SqlClient.SqlDataAdapter
                da.SelectCommand = New SqlClient.SqlCommand("select * from tblBulkUpdateItemList", cn)
                Dim cb As New SqlClient.SqlCommandBuilder(da)
                cn.Open()

                'update db
                Dim dt As New System.Data.DataTable
                ' The existing rows give the DataTable its schema. They stay unchanged, so Update
                ' never writes them, and the first Clear drops them.
                da.Fill(dt)
                Dim ids As New HashSet(Of String)
                Dim StartPos As Integer = 1
                Dim PageSize As Integer = 500
                Dim q As String = "select * from Item " &
                "where Active = true " &
                "StartPosition {0} MaxResults {1}"
                Dim nq As String = String.Format(q, StartPos, PageSize)
                frmSync.Set_Status("Getting Items from QBO . . .")
                Dim service = MyQbo.QboQueryService(Of Item)("75")
                Dim items = service.ExecuteIdsQuery(nq)

                Do While items.Count > 0

                    ' ids holds every item already handled, so an item repeated on a later page is
                    ' not written twice. Categories are never added to it.
                    Dim colItem = From i In items
                       Where Not ids.Contains(i.Id)
                       Select i

                    Dim hasChanged As Boolean = False
                    For Each elist In colItem
                        Dim addGroupItem As Boolean = False
                        ' An item that does not state its type is written as a plain row.
                        If elist.TypeSpecified Then
                            If elist.Type = ItemTypeEnum.Category Then
                                'categories are not items
                                Continue For
                            End If
                            If elist.Type = ItemTypeEnum.Group Then
                                'group items are saved one row per component line
                                frmSync.Set_Status($"Reading new item data for group: '{elist.Name.ToStringOrEmpty}' . . .")
                                SaveGroupItem(dt, elist)
                                addGroupItem = True
                            End If
                        End If

                        If (Not addGroupItem) Then
                            frmSync.Set_Status($"Reading new item data for: '{elist.Name.ToStringOrEmpty}' . . .")
                            Dim dr As DataRow = dt.NewRow
                            UpdateItemRow(dr, elist)
                            dt.Rows.Add(dr)
                        End If

                        ids.Add(elist.Id)
                        hasChanged = True
                    Next
                    If (hasChanged) Then
                        frmSync.Set_Status($"Saving {items.Count.ToString} items . . .")
                        ' Writing each page and then clearing keeps only one page of rows in
                        ' memory. For example, 1200 items mean three writes of up to 500 items
                        ' each, with more rows when group items expand.
                        da.Update(dt)
                        dt.Clear()
                        hasChanged = False
                    End If
                    frmSync.Set_Status($"{ids.Count.ToString} total items saved.  Getting more Items from QBO . . .")

                    StartPos += items.Count
                    nq = String.Format(q, StartPos, PageSize)
                    items = service.ExecuteIdsQuery(nq)

                Loop

                '
                Return True

            Finally
                Try
                    frmSync.Close()
                    Application.DoEvents()
                Catch
                End Try
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Adds one bulk row per component line, numbered 1, 2, 3 and so on in GroupItemOrder. A group
    ''' without component lines adds no row, yet GetQBOItems still counts it as handled.
    ''' </summary>
    Private Sub SaveGroupItem(ByVal bulk As DataTable, ByVal itm As Item)

        If (itm.ItemGroupDetail IsNot Nothing) AndAlso (itm.ItemGroupDetail.Length > 0) Then
            Dim ord As Short = 0
            For Each cline As ItemComponentLine In itm.ItemGroupDetail
                ord += 1S
                Dim row As DataRow = bulk.NewRow
                UpdateGroupItemRow(row, itm, cline, ord)
                bulk.Rows.Add(row)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Fills a bulk row for one component of a group item. The group's own fields (id, name,
    ''' description, price, stock, cost, class) are repeated on every component row. The component's
    ''' name, quantity, order and id go into the GroupItem columns.
    ''' </summary>
    Private Sub UpdateGroupItemRow(ByVal r As DataRow, ByVal i As Item, ByVal cl As ItemComponentLine, ByVal ord As Short)
        r("ListId") = i.Id
        r("FullName") = i.FullyQualifiedName.ToStringOrEmpty
        ' The description is passed through CleanRogueDelimiters first and then HTML-decoded.
        r("Desc") = SSEncrypt.Enc.EncryptionMethods.CleanRogueDelimiters(i.Description).ToHtmlDecodeStringOrDBNull
        ' Active is taken as True when QBO does not state it.
        If (i.ActiveSpecified) Then
            r("IsActive") = i.Active
        Else
            r("IsActive") = True
        End If
        If (i.PrintGroupedItemsSpecified) Then
            ' -1 and 0 are stored for true and false. The column is left unset when QBO does not
            ' state the flag.
            r("PrintItemInGroup") = IIf(i.PrintGroupedItems, -1S, 0S)
        End If
        If (i.UnitPriceSpecified) Then
            'now populating this field when we upload items to the db
            r("Price") = i.UnitPrice
        Else
            'now populating this field when we upload items to the db
            r("Price") = Decimal.Zero
        End If

        'save the fullname
        r("GroupItem") = cl.ItemRef.name.ToStringOrDBNull
        If (cl.QtySpecified) Then
            'uses float format.
            r("GroupItemQty") = cl.Qty
        Else
            ' 0.0! is a Single zero, matching the float format used for QBO quantities above.
            r("GroupItemQty") = 0.0!
        End If

        r("GroupItemOrder") = ord

        'save the group item listid
        r("GroupItemListId") = cl.ItemRef.Value

        ' Group rows always carry Group_Type, whatever type the component items have.
        r("ListType") = QB_ITEM_TYPE.Group_Type
        'treat these the same as services in Access
        r("DiscountPercent") = Decimal.Zero

        r("OnHand") = Convert.ToSingle(i.QtyOnHand)
        r("PurchaseCost") = i.PurchaseCost
        r("PurchaseDesc") = i.PurchaseDesc.ToHtmlDecodeStringOrDBNull
        If (i.ClassRef IsNot Nothing) Then
            r("Class") = i.ClassRef.name.ToStringOrDBNull
        End If

    End Sub

    ''' <summary>
    ''' Fills a bulk row for an item that is not a group. GroupItemQty and GroupItemOrder are set to
    ''' zero for plain items.
    ''' </summary>
    Private Sub UpdateItemRow(ByVal r As DataRow, ByVal i As Item)
        r("FullName") = i.FullyQualifiedName.ToStringOrEmpty

        r("ListId") = i.Id
        r("Desc") = SSEncrypt.Enc.EncryptionMethods.CleanRogueDelimiters(i.Description).ToHtmlDecodeStringOrDBNull
        If (i.UnitPriceSpecified) Then
            'now populating this field when we upload items to the db
            r("Price") = i.UnitPrice
        Else
            'now populating this field when we upload items to the db
            r("Price") = Decimal.Zero
        End If

        If IsCA Then
            ' IIf evaluates both branches, so ?. keeps the Nothing case from throwing. CA rows
            ' store the QBO tax code id or DBNull; other rows store Tax or Non from the Taxable
            ' flag.
            r("SalesTaxCodeRef") = IIf(i.SalesTaxCodeRef IsNot Nothing, i.SalesTaxCodeRef?.Value, DBNull.Value)
        Else
            r("SalesTaxCodeRef") = IIf(i.Taxable, "Tax", "Non")
        End If
        ' An item without a stated type is stored as a service item.
        r("ListType") = IIf(i.TypeSpecified, MyQbo.QboItemTypeToItemType(i.Type), QB_ITEM_TYPE.Service_Item)
        'treat these the same as services in Access
        r("DiscountPercent") = Decimal.Zero
        r("GroupItemQty") = 0.0!
        r("GroupItemOrder") = 0S

        r("OnHand") = Convert.ToSingle(i.QtyOnHand)
        r("PurchaseCost") = i.PurchaseCost
        r("PurchaseDesc") = i.PurchaseDesc.ToHtmlDecodeStringOrDBNull

        r("IsActive") = i.Active

        If (i.ClassRef IsNot Nothing) Then
            r("Class") = i.ClassRef.name.ToStringOrDBNull
        End If


        ' The preferred vendor is stored only when the ref has both a value and a name. Otherwise
        ' the column keeps its default.
        If (i.PrefVendorRef IsNot Nothing) AndAlso Not String.IsNullOrWhiteSpace(i.PrefVendorRef.Value) AndAlso Not String.IsNullOrWhiteSpace(i.PrefVendorRef.name) Then
            r("PreferredVendor") = i.PrefVendorRef.name
        End If
    End Sub
    '
    '
    '
    Public Function GetNewEmployees(ByVal pAccessHWnd As Integer) As Boolean
        ' Shows a progress form, fetches every QBO employee, and makes sure tblUser has a row for
        ' each. An employee is matched first by QBListId, where nothing changes. Failing that, it
        ' is matched by generated initials in UInitial, and that row just gets the id. Otherwise
        ' UpdateUserRow builds a new row. With time tracking active, rows are then linked to
        ' time-tracking users by name. Returns False whenever it completes.
        Using cn As New SqlClient.SqlConnection(ConnectionString), frmSync As New frmQBSync
            Try
                frmSync.StartPosition = FormStartPosition.CenterScreen
                frmSync.Show(New HWndToIWin32Window(CType(pAccessHWnd, IntPtr)))
                frmSync.Set_Status("Initializing . . .")
                frmSync.TopMost = True

                Dim da As New SqlClient.SqlDataAdapter
                da.SelectCommand = New SqlClient.SqlCommand("select * from tblUser", cn)
                Dim cb As New SqlClient.SqlCommandBuilder(da)
                cn.Open()

                'update db
                Dim dt As New DataTable
                da.Fill(dt)

                Dim sqDefaultLocation As String = String.Empty
                Using db As Database = Get_Database()
                    ' The setup city becomes the location of every new user row.
                    sqDefaultLocation = db.Execute_Scalar_String("select top 1 SCity from tblSetup")
                End Using
                Dim uInitials As HashSet(Of String)

                Dim e As Dictionary(Of String, Employee)
                Dim StartPos As Integer = 1
                Dim PageSize As Integer = 500
                Dim vlook As New Employee
                frmSync.Set_Status("Getting Employees from QBO . . .")
                'With a few thousand employees, this will eat up quite a few meg of memory,
                'but once imported into our database they will be removed.
                '
                Dim service = MyQbo.QboDataService("75")
                Dim Employees = service.FindAll(vlook, StartPos, PageSize)
                Dim dochange As Boolean = False

                e = New Dictionary(Of String, Employee)

                'get all the employees
                Do While Employees.Count > 0

                    Dim elist = From i In Employees
                           Where Not e.ContainsKey(i.Id)
                           Select i

                    For Each v As Employee In elist
                        e(v.Id) = v
                    Next

                    StartPos += Employees.Count
                    Employees = service.FindAll(vlook, StartPos, PageSize)

                Loop
                uInitials = New HashSet(Of String)
                dochange = False
                For Each v As Employee In e.Values
                    Dim id As Integer = 0  'Max of ten thousand people with same initials
                    ' Initials are the given name plus the first letter of the family name, so
                    ' Maria Lopez gives MariaL. A repeat within this run gets 1, 2 and so on
                    ' appended (MariaL, MariaL1), up to 10000. The set covers only employees of
                    ' this run, in the order e.Values yields them.
                    Dim uInit As String = $"{v.GivenName.ToStringOrEmpty}{v.FamilyName.ToSubStringOrEmpty(0, 1)}"
                    Dim uInit2 As String = uInit
                    Do While uInitials.Contains(uInit2) And id < 10000
                        id += 1
                        uInit2 = uInit & id.ToString
                    Loop
                    ' Added for every employee, including those already matched by id, so a later
                    ' employee with the same initials still gets a suffix.
                    uInitials.Add(uInit2)
                    ' A row already holding this QBO id is taken as the employee's row and is left
                    ' unchanged.
                    Dim rows() As DataRow = dt.Select(String.Format("QBListId = '{0}'", v.Id))
                    If (rows.Count <= 0) Then
                        'not found by listid, so try the initials
                        '
                        rows = dt.Select(String.Format("UInitial = '{0}'", uInit2.Replace("'", "''")))
                        If (rows.Count > 0) Then
                            For Each dr As DataRow In rows
                                If Not MyExtensions.IsDBObjectStringEqual(dr("QBListId"), v.Id) Then
                                    dr("QBListId") = v.Id
                                    dochange = True
                                End If
                            Next
                        Else
                            'new employee, add it to the db
                            frmSync.Set_Status($"Reading new employee data for: '{v.DisplayName.ToStringOrEmpty}'")
                            Dim dr As DataRow = dt.NewRow
                            UpdateUserRow(dr, v, uInit2, sqDefaultLocation)
                            dt.Rows.Add(dr)
                            dochange = True
                        End If
                    End If
                Next
                If dochange Then
                    frmSync.Set_Status("Saving new employees . . .")
                    da.Update(dt)
                End If
                If (MyQbo.TimeTrackingActivated) Then
                    frmSync.Set_Status("Getting Employees from QuickBooks Time . . .")
                    'Get soft deleted TSheetsUsers first
                    '
                    If (dochange) Then
                        'no need to update anything just found
                        dt.AcceptChanges()
                    End If
                    dochange = False
                    Dim tUsers = GetUsers("tblUser")
                    If (tUsers IsNot Nothing) Then
                        For Each tUser In tUsers
                            Dim dSelStr As String
                            If (Not String.IsNullOrWhiteSpace(tUser.display_name)) Then
                                ' Matched by UFullName when the time-tracking user has a display
                                ' name, otherwise by UFirst and ULast together.
                                dSelStr = String.Format("UFullName = '{0}'", tUser.display_name.Replace("'", "''"))
                            Else
                                dSelStr = String.Format("UFirst = '{0}' and ULast = '{1}'", tUser.first_name.Replace("'", "''"), tUser.last_name.Replace("'", "''"))
                            End If
                            Dim rows() As DataRow = dt.Select(dSelStr)
                            If (rows.Count > 0) Then
                                For Each dr As DataRow In rows
                                    If Not MyExtensions.IsDBObjectIntEqual(dr("TSheetId"), tUser.id) Then
                                        dr("TSheetId") = tUser.id
                                        dochange = True
                                    End If
                                    If Not MyExtensions.IsDBObjectDateEqual(dr("TSheetDate"), tUser.LastModifiedAsDate) Then
                                        dr("TSheetDate") = tUser.LastModifiedAsDate
                                        dochange = True
                                    End If
                                Next
                            End If
                        Next
                        If (dochange) Then
                            frmSync.Set_Status("Saving QuickBooks Time employee data . . .")
                            da.Update(dt)
                        End If
                    End If
                End If
            Finally
                Try
                    frmSync.Close()
                    Application.DoEvents()
                Catch
                End Try
            End Try
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Fills a new tblUser row from a vendor. The display name serves as the initials, the full
    ''' name, and the source of the encrypted password. The bill address fills the address fields
    ''' and ULocation, and UDepartment and UIsVendor mark the row as a vendor.
    ''' </summary>
    Private Sub UpdateVendorRow(ByVal row As DataRow, ByVal vend As Vendor)
        'the initials can change over time
        'but the listid stays fixed
        '
        row("QBListId") = vend.Id
        row("UInitial") = vend.DisplayName.ToStringOrEmpty
        ' The value is encrypted through the shared, late-bound SSEnc object before it is stored.
        row("UPassword") = SSEnc.Encrypt(vend.DisplayName.ToStringOrEmpty)
        row("UFullName") = vend.DisplayName.ToHtmlDecodeStringOrDBNull
        row("UCompany") = vend.CompanyName.ToHtmlDecodeStringOrDBNull
        row("USalutation") = vend.Title.ToHtmlDecodeStringOrDBNull
        row("UFirst") = vend.GivenName.ToHtmlDecodeStringOrDBNull
        row("UMiddle") = vend.MiddleName.ToHtmlDecodeStringOrDBNull
        row("ULast") = vend.FamilyName.ToHtmlDecodeStringOrDBNull

        If (vend.BillAddr IsNot Nothing) Then
            row("UAddress1") = vend.BillAddr.Line1.ToHtmlDecodeStringOrDBNull
            row("UAddress2") = vend.BillAddr.Line2.ToHtmlDecodeStringOrDBNull
            row("UAddress3") = vend.BillAddr.Line3.ToHtmlDecodeStringOrDBNull
            row("UCity") = vend.BillAddr.City.ToHtmlDecodeStringOrDBNull
            row("UState") = vend.BillAddr.CountrySubDivisionCode.ToHtmlDecodeStringOrDBNull
            row("UPostal") = vend.BillAddr.PostalCode.ToHtmlDecodeStringOrDBNull
            'the location defaults to the city of the bill address
            row("ULocation") = vend.BillAddr.City.ToHtmlDecodeStringOrDBNull
        End If

        row("UPhone") = vend.PrimaryPhone.FreeFormNumberToStringOrDBNull
        row("UFax") = vend.Fax.FreeFormNumberToStringOrDBNull
        row("UAltPhone") = vend.AlternatePhone.FreeFormNumberToStringOrDBNull

        row("UEMail") = vend.PrimaryEmailAddr.AddressToStringOrDBNull

        row("UIsActive") = vend.Active.ToAccessBoolean

        'tbluser.UDepartment is a required field
        '
        row("UDepartment") = "Vendor"
        row("UIsVendor") = True.ToAccessBoolean

    End Sub

    ''' <summary>
    ''' Fills a new tblUser row from an employee, using the unique initials and default location
    ''' passed in. UFullName is the given and family names joined and trimmed, so an employee with
    ''' only Ann gives Ann. UIsVendor is 0, UDepartment is Employee, and ULocation is set only when
    ''' a location was supplied.
    ''' </summary>
    Private Sub UpdateUserRow(ByVal row As DataRow, ByVal emp As Employee, ByVal uinitial As String, ByVal location As String)
        row("QBListId") = emp.Id
        row("UInitial") = uinitial

        ' The generated initials, encrypted through SSEnc, are stored in UPassword.
        row("UPassword") = SSEnc.Encrypt(uinitial)
        row("UFullName") = $"{emp.GivenName.ToStringOrEmpty} {emp.FamilyName.ToStringOrEmpty}".Trim
        row("USalutation") = emp.Title.ToHtmlDecodeStringOrDBNull
        row("UFirst") = emp.GivenName.ToHtmlDecodeStringOrDBNull
        row("UMiddle") = emp.MiddleName.ToHtmlDecodeStringOrDBNull
        row("ULast") = emp.FamilyName.ToHtmlDecodeStringOrDBNull

        If (emp.PrimaryAddr IsNot Nothing) Then
            row("UAddress1") = emp.PrimaryAddr.Line1.ToHtmlDecodeStringOrDBNull
            row("UAddress2") = emp.PrimaryAddr.Line2.ToHtmlDecodeStringOrDBNull
            row("UAddress3") = emp.PrimaryAddr.Line3.ToHtmlDecodeStringOrDBNull
            row("UCity") = emp.PrimaryAddr.City.ToHtmlDecodeStringOrDBNull
            row("UState") = emp.PrimaryAddr.CountrySubDivisionCode.ToHtmlDecodeStringOrDBNull
            row("UPostal") = emp.PrimaryAddr.PostalCode.ToHtmlDecodeStringOrDBNull
        End If

        row("UPhone") = emp.PrimaryPhone.FreeFormNumberToStringOrDBNull
        row("UFax") = emp.Fax.FreeFormNumberToStringOrDBNull
        row("UAltPhone") = emp.AlternatePhone.FreeFormNumberToStringOrDBNull

        row("UEMail") = emp.PrimaryEmailAddr.AddressToStringOrDBNull

        row("UIsActive") = emp.Active.ToAccessBoolean
        '
        'A department value is a required field in the user form
        '
        row("UDepartment") = "Employee"
        ' 0 is stored for false here, while UpdateVendorRow writes true through ToAccessBoolean.
        row("UIsVendor") = 0
        If (Not String.IsNullOrWhiteSpace(location)) Then
            row("ULocation") = location
        End If

    End Sub
#End Region


End Class
End Namespace

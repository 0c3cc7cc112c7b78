''' <summary>
''' Builds two view scripts for printing work orders, each after calling Drop_Object.
''' vwtmpPrintWorkOrder lists a customer's own schedule (Scr 0), its custom dates (1), its assigned
''' users on the customer schedule (2) and assigned users on each custom date (3), with the parent's
''' COpenBalance as Balance. vwtmpCustomWorkOrders selects from that view and joins in the customer,
''' its parent, job items, tax and date views. So vwtmpPrintWorkOrder, vwIncludedJobItems,
''' vwJobNextCustomDate and vwLastServiceDate must all exist before its script runs.
''' </summary>
Public Class vwtmpPrintWorkOrder
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpPrintWorkOrder", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        Drop_Object()

        Sql.AppendLine("CREATE view [dbo].[vwtmpPrintWorkOrder]")
        Sql.AppendLine("as")
        Sql.AppendLine("")
        ' The left join to tblUser does not filter, so every tblCustomer row gets a branch-0 row
        ' even when SchedUserId is null. Balance is null when ParentId matches no customer.
        Sql.AppendLine("	select c.CustomerId,c.ParentId, 0 as Scr, c.SchedUserId, c.SchedDate, c.SchedStart, c.SchedEnd,1 as [Include],0 as [Sort],(Select COpenBalance from dbo.tblCustomer p where p.CustomerId = c.ParentId) as Balance")
        Sql.AppendLine("		from tblCustomer as c left join tblUser as u on c.SchedUserId = u.UserId")
        Sql.AppendLine("")
        ' UNION removes duplicate rows, but Scr differs per branch, so only repeats within one
        ' branch collapse.
        Sql.AppendLine("	union")
        ' The inner join to tblUser keeps only custom dates whose CustomUserId exists as a user.
        Sql.AppendLine("	select c.CustomerId,c.ParentId, 1, d.CustomUserId, d.CustomDate, d.CustomStart, d.CustomEnd,1,0,(Select COpenBalance from dbo.tblCustomer p where p.CustomerId = c.ParentId) as Balance")
        Sql.AppendLine("			from (tblCustomer as c inner join tblJobCustomDates as d on c.CustomerId = d.CustomerId)")
        Sql.AppendLine("			  inner join tblUser as u on d.CustomUserId = u.UserId")
        Sql.AppendLine("	")
        Sql.AppendLine("	union")
        Sql.AppendLine("	select c.CustomerId,c.ParentId, 2, j.UserId, c.SchedDate, c.SchedStart, c.SchedEnd,1,0,(Select COpenBalance from dbo.tblCustomer p where p.CustomerId = c.ParentId) as Balance")
        Sql.AppendLine("			from (tblCustomer as c inner join tblJobAssigns as j on c.CustomerId = j.CustomerId)")
        Sql.AppendLine("			  inner join tblUser as u on j.UserId = u.UserId")
        Sql.AppendLine("	")
        Sql.AppendLine("	union")
        ' Every assignment pairs with every custom date of the customer, so two assigned users and
        ' three custom dates yield six rows.
        Sql.AppendLine("	select c.CustomerId,c.ParentId, 3, j.UserId, d.CustomDate, d.CustomStart, d.CustomEnd,1,0,(Select COpenBalance from dbo.tblCustomer p where p.CustomerId = c.ParentId) as Balance")
        Sql.AppendLine("			from ((tblCustomer as c inner join tblJobCustomDates as d on c.CustomerId = d.CustomerId)")
        Sql.AppendLine("			  inner join tblJobAssigns as j on c.CustomerId = j.CustomerId)")
        Sql.AppendLine("			  inner join tblUser as u on j.UserId = u.UserId")
        Return Sql.ToString
    End Function
End Class

Public Class vwtmpCustomWorkOrders
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpCustomWorkOrders", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        Drop_Object()

        Sql.AppendLine("CREATE view [dbo].[vwtmpCustomWorkOrders] AS")
        Sql.AppendLine("SELECT c.CustomerId, c.ParentId, c.CListID, c.CEditSequence,c.Converted,c.CConvertedCListID,")
        Sql.AppendLine("		  c.ConvertedToId,c.CStatus,c.CName, c.CIsActive, c.CClass, c.CCompanyName, c.CSalutation,")
        Sql.AppendLine("		  c.CFirstName, c.CMiddleName, c.CLastName,c.CBAddr1,c.CBAddr2,c.CBAddr3,c.CBAddr4,c.CBCity,")
        Sql.AppendLine("		  c.CBState, c.CBPostalCode, c.CBCountry,c.CSAddr1,c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity,")
        Sql.AppendLine("		  c.CSState, c.CSPostalCode, c.CSCountry, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CContact,")
        Sql.AppendLine("		  c.CAltContact, c.CTypeRef,c.CTermsRef, c.CSalesRepRef, c.COpenBalance,c.CSalesTaxCodeRef,")
        Sql.AppendLine("		  c.CItemSalesTaxRef, c.CResaleNumber, c.CCreditLimit, c.CNote, c.CJobStatus, c.CJobStartDate,")
        Sql.AppendLine("		  c.CJobProjEndDate, c.CJobEndDate, c.CJobPO, c.CJobDesc, c.CJobTypeRef, c.CJobInvoice, c.CJobInstructions,")
        ' SchedDate comes from tmp, so each row carries the date of its branch, while SchedStart
        ' and SchedEnd are still the customer's own.
        Sql.AppendLine("		  c.CTargetPest,c.CMktgAllow, c.MarketingId,c.SchedUserId, tmp.SchedDate, c.SchedStart, c.SchedEnd, c.SchedRecur,")
        Sql.AppendLine("		  c.SchedRecurOpt1,c.SchedRecurOpt2,c.SchedRecurDesc,c.SchedCallAhead,c.SchedConfirmed, c.SchedWaitingList,")
        ' The CUDF columns come from the parent customer and the JUDF columns from the job row
        ' itself.
        Sql.AppendLine("		  c.SchedWaitingListInst, c.SchedColor, parent.CUDF1, parent.CUDF2, parent.CUDF3, parent.CUDF4, parent.CUDF5,")
        Sql.AppendLine("		  parent.CUDF6, parent.CUDF7, parent.CUDF8,parent.CUDF9, parent.CUDF10, parent.CUDF11, parent.CUDF12,")
        Sql.AppendLine("		  c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6,c.JUDF7,c.JUDF8,c.JUDF9,c.JUDF10,c.JUDF11, c.JUDF12,")
        Sql.AppendLine("		  c.CCreateUser, c.CJobBillType,c.CWebLogin,c.CWebPwd,c.RecordType,c.CFullName, c.TmTravelStart,")
        Sql.AppendLine("		  c.TmTravelEnd,c.TmTravelMins,c.TmJobStart, c.TmJobEnd,c.TmJobMins,c.TmOtherStart,c.TmOtherEnd, c.TmOtherMins,")
        Sql.AppendLine("		  c.TmOtherDesc,c.CARAccount, c.CAlertColor, c.CAlertMessage, c.CLocation, c.CMapCode, c.CSignature, c.Deleted,")
        Sql.AppendLine("		  c.CPriceLevel, c.SOTxnID, c.SOEditSequence, c.CLatitude,c.CLongitude,")
        Sql.AppendLine("		  c.CustomerId AS CCounter, parent.CustomerId AS CParentRefID, ")
        Sql.AppendLine("		  tblUser.UInitial AS SchedUser, tblMarketing.MCampaign AS CMktgCampaign, ")
        Sql.AppendLine("		  ji.Id AS JICounter, ji.JItemRef, ji.JItemDesc, ji.JItemQuantity, ji.JItemRate, ")
        Sql.AppendLine("		  ji.JItemAmount, ji.JItemSalesTaxCode, ji.JItemSortOrder, ji.JItemClass, ji.JItemPrintOnWO, ")
        Sql.AppendLine("		  ji.JItemUDF1, ji.JItemUDF2, ji.JItemUDF3, ji.JItemUDF4, ji.JItemUDF5, ji.JItemUDF6, ")
        Sql.AppendLine("		  ji.JItemUDF7, ji.JItemUDF8, ji.JItemUDF9, ji.JItemUDF10, ji.JItemUDF11, ji.JItemUDF12, ")
        Sql.AppendLine("		  tmp.Include AS ckInclude, ")
        ' A null CItemSalesTaxPercent becomes a TaxRate of 0.
        Sql.AppendLine("		  case when [CItemSalesTaxPercent] is null then 0 else [CItemSalesTaxPercent] end AS TaxRate, ")
        Sql.AppendLine("		  case when (tc.TaxCode is null and not ji.JItemSalesTaxCode = 'Non' and tc.IsTaxable=-1)")
        Sql.AppendLine("				then	ji.JItemAmount ")
        Sql.AppendLine("				else 0 end AS TaxableAmount,")
        Sql.AppendLine("		  [tmp].[SchedDate] as JSchedDate,")
        ' DateAdd adds the stored minutes to base date 0, so a SchedStart of 510 gives 08:30 on
        ' that date. Unlike StartTime below, these columns use the branch's times from tmp.
        Sql.AppendLine("		  DateAdd(n,[tmp].[SchedStart],0) AS JStartTime,")
        Sql.AppendLine("		  DateAdd(n,[tmp].[SchedEnd],0) AS JEndTime,")
        ' Style 0 ends with the time as hh:miAM with the hour padded by a space, so for 510
        ' minutes the last seven characters are ' 8:30AM'.
        Sql.AppendLine("		  right(convert(varchar(25),DateAdd(n,c.[SchedStart],0),0) ,7) AS StartTime, ")
        Sql.AppendLine("		  right(convert(varchar(25),DateAdd(n,c.[SchedEnd],0),0) ,7) AS EndTime, ")
        Sql.AppendLine("		   vwJobNextCustomDate.MinOfCustomDate AS NextJobDate, ")
        Sql.AppendLine("		  tmp.Balance AS CustomerBalance, tmp.Sort AS JSortOrder,")
        ' SigFile is always null here, typed as nvarchar(255).
        Sql.AppendLine("		   vwLastServiceDate.MaxOfCompleteDate AS LastServiceDate, Convert(nvarchar(255),Null) as SigFile")
        Sql.AppendLine("		  		  		 ")
        ' The inner joins drop rows whose ParentId matches no customer or whose tmp.SchedUserId is
        ' not a user, including branch-0 rows with a null SchedUserId.
        Sql.AppendLine("			FROM ((((((((((vwtmpPrintWorkOrder AS tmp INNER JOIN tblCustomer AS c ON tmp.CustomerId = c.CustomerId) ")
        Sql.AppendLine("			  INNER JOIN tblCustomer AS parent ON parent.CustomerId = c.ParentId) ")
        Sql.AppendLine("			  INNER JOIN tblUser AS juser ON tmp.SchedUserId = juser.UserId) ")
        Sql.AppendLine("			  LEFT JOIN tblMarketing ON c.MarketingId = tblMarketing.MarketingId) ")
        Sql.AppendLine("			  LEFT JOIN tblUser ON c.SchedUserId = tblUser.UserId) ")
        ' Joining through vwIncludedJobItems yields one row per included job item. A customer with
        ' none still appears once, with null item columns.
        Sql.AppendLine("			  LEFT JOIN vwIncludedJobItems AS iji ON c.CustomerId = iji.CustomerId) ")
        Sql.AppendLine("			  LEFT JOIN tblJobItem AS ji ON iji.Id = ji.Id) ")
        Sql.AppendLine("			  LEFT JOIN tblSalesTax AS tax ON c.CItemSalesTaxRef = tax.CItemSalesTaxRef) ")
        Sql.AppendLine("			  LEFT JOIN vwJobNextCustomDate ON c.CustomerId = vwJobNextCustomDate.CustomerId)")
        Sql.AppendLine("			  LEFT JOIN vwLastServiceDate ON c.ParentId = vwLastServiceDate.ParentId) ")
        Sql.AppendLine("			  LEFT JOIN tblQBTaxCodes AS tc ON ji.JItemSalesTaxCode = tc.TaxCode ")
        Return Sql.ToString
    End Function
End Class

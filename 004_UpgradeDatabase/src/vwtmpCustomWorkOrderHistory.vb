''' <summary>
''' Builds a view of tblHistory rows for each row of vwtmpCustomWorkOrders, matched on ParentId, and
''' adds the work order's SchedDate. Apart from SchedDate, every column comes from the history row,
''' including CListID and CustomerId. vwtmpCustomWorkOrderHistoryItem reads HistoryId,
''' CItemSalesTaxRef, CListID and CustomerID from this view, so those columns must stay and this
''' view must be created first.
''' </summary>
Public Class vwtmpCustomWorkOrderHistory
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpCustomWorkOrderHistory", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        Drop_Object()
        b.AppendLine("CREATE view [dbo].[vwtmpCustomWorkOrderHistory]")
        b.AppendLine("as ")
        ' CCounter, HCounter and CParentRefID repeat CustomerId, HistoryId and ParentId under
        ' second names, so removing either name can break a query that selects it.
        b.AppendLine("SELECT DISTINCT  h.CListID, h.CustomerId AS CCounter, h.HistoryId AS HCounter, h.ParentId AS CParentRefID, h.CName, h.CClass, ")
        b.AppendLine("          h.HistoryId, h.CustomerId, h.ParentId, h.CCompanyName, h.CSalutation, h.CFirstName, h.CMiddleName, h.CLastName, ")
        b.AppendLine("          h.CBAddr1, h.CBAddr2, h.CBAddr3, h.CBAddr4, h.CBCity, h.CBState, h.CBPostalCode, h.CBCountry, ")
        b.AppendLine("          h.CSAddr1, h.CSAddr2, h.CSAddr3, h.CSAddr4, h.CSCity, h.CSState, h.CSPostalCode, h.CSCountry, ")
        b.AppendLine("          h.CPhone, h.CAltPhone, h.CFax, h.CEMail, h.CContact, h.CAltContact, h.CTypeRef, h.CTermsRef, ")
        b.AppendLine("          h.CSalesRepRef, h.CSalesTaxCodeRef, h.CItemSalesTaxRef, h.CResaleNumber, h.CCreditLimit, ")
        b.AppendLine("          h.CJobStatus, h.CJobStartDate, h.CJobProjEndDate, h.CJobEndDate, h.CJobPO, h.CJobDesc, h.CJobTypeRef, ")
        b.AppendLine("          h.CJobInvoice, h.CTargetPest, h.CMktgAllow, h.CMktgCampaign, h.CompleteUser, ")
        b.AppendLine("          h.CompleteDate, h.CompleteStart, h.CompleteEnd, h.CompleteRecur, h.CompleteRecurOpt1, h.CompleteRecurOpt2, h.CompleteRecurDesc, ")
        b.AppendLine("          h.CUDF1, h.CUDF2, h.CUDF3, h.CUDF4, h.CUDF5, h.CUDF6, h.CUDF7, h.CUDF8, h.CUDF9, h.CUDF10, h.CUDF11, h.CUDF12, ")
        b.AppendLine("          h.JUDF1, h.JUDF2, h.JUDF3, h.JUDF4, h.JUDF5, h.JUDF6, h.JUDF7, h.JUDF8, h.JUDF9, h.JUDF10, h.JUDF11, h.JUDF12, ")
        b.AppendLine("          h.CJobBillType, h.CJobBillTypePosted, h.TmTravelStart, h.TmTravelEnd, h.TmTravelMins, h.TmJobStart, h.TmJobEnd, ")
        b.AppendLine("          h.TmJobMins, h.TmOtherStart, h.TmOtherEnd, h.TmOtherMins, h.TmOtherDesc,tmp.SchedDate  ")
        ' Matching on ParentId pulls every history row that shares the work order's ParentId, so
        ' one work order can yield many rows. DISTINCT then removes only rows identical in every
        ' column.
        b.AppendLine("        FROM vwtmpCustomWorkOrders AS tmp INNER JOIN tblHistory AS h ON tmp.ParentId = h.ParentId")
        Return b.ToString()
    End Function
End Class

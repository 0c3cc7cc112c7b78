' Produces stored procedure uspGCalEventInfo, which takes a tblGCalEvents Id and returns details
' of the source row that event stands for, choosing the source by SSEventType. Types 1 to 4 return
' two result sets: a customer-and-schedule row, and the tblJobItem rows marked JItemPrintOnWO.
' These types differ only in where the row comes from and where start and end times are read. Type
' 5 returns one correspondence row. The script and the Drop_Object call happen only when
' pCheckVerision is at least 1.0.168.
Imports System.Text
Imports ObraVan
Public Class uspGCalEventInfo
    Inherits TableBase
    '1.0.168
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGCalEventInfo", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim x As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.168") Then
            Drop_Object()
            x.AppendLine("create procedure [dbo].[uspGCalEventInfo] (@gcalId uniqueidentifier)")
            x.AppendLine("as begin")
            x.AppendLine("    set nocount on;")
            x.AppendLine("    declare @eventType integer")
            x.AppendLine("    declare @refId uniqueidentifier, @refId2 uniqueidentifier")
            x.AppendLine("")
            ' Id is the primary key, so at most one row is read. If none matches, the variables
            ' stay NULL, every branch is skipped and the procedure ends with no result set and the
            ' default return status 0.
            x.AppendLine("    select @eventType = SSEventType, @refId = SSRefId, @refId2 = SSRefId2 from dbo.tblGCalEvents where Id = @gcalId")
            ' SSRefId is required even for type 4, which then reads SSRefId2. Type 4 with a NULL
            ' SSRefId2, and any type outside 1 to 5, also falls through with no result set.
            x.AppendLine("    if @eventType is not null and @refId is not null")
            x.AppendLine("    begin")
            x.AppendLine("        -- see uspGCalEventsNew for an explanation of the event types")
            x.AppendLine("        if @eventType = 1")
            x.AppendLine("        begin")
            x.AppendLine("            select c.CName")
            ' Start and end are minute offsets added to SchedDate. For example, a SchedDate at
            ' midnight with SchedStart 540 and SchedEnd 600 gives 09:00 and 10:00 that day.
            x.AppendLine("            , dateadd(minute, c.SchedStart, c.SchedDate) SchedStartTime")
            x.AppendLine("            , dateadd(minute, c.SchedEnd, c.SchedDate) SchedEndTime ")
            x.AppendLine("            , c.CCompanyName, c.CFirstName, c.CLastName")
            x.AppendLine("            , c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode")
            x.AppendLine("            , c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode")
            x.AppendLine("            , c.CPhone, c.CAltPhone, c.CContact, c.CAltContact")
            x.AppendLine("            , c.CClass, c.CTypeRef, c.CTermsRef, c.CAccountNumber, c.CJobInvoice, c.CJobStatus, cl.CKey")
            x.AppendLine("            , c.CJobTypeRef, c.CJobDesc, c.CJobInstructions, c.CMemo")
            ' The CUDF columns come from p, the parent customer, while the JUDF columns come from
            ' the customer row itself.
            x.AppendLine("            , p.CUDF1, p.CUDF2, p.CUDF3, p.CUDF4, p.CUDF5, p.CUDF6, p.CUDF7, p.CUDF8, p.CUDF9, p.CUDF10, p.CUDF11, p.CUDF12")
            x.AppendLine("            , c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12")
            ' CMktgAllow becomes N'No' only for 0. Any other value, including NULL, reads N'Yes',
            ' because NULL fails the when 0 match.
            x.AppendLine("            , c.CSEmail, case c.CMktgAllow when 0 then N'No' else N'Yes' end CMktgAllow, m.MCampaign, c.raldaViaNote")
            ' The inner join to the parent means a customer whose ParentId finds no tblCustomer
            ' row gives an empty first result set. The item result set is still returned.
            x.AppendLine("            from dbo.tblCustomer c join dbo.tblCustomer p on c.ParentId = p.CustomerId")
            ' Class color and marketing are left joins, so a missing match leaves CKey or
            ' MCampaign NULL instead of dropping the row.
            x.AppendLine("            left join dbo.tblGCalClassColor cl on c.CClass = cl.QBName")
            x.AppendLine("            left join dbo.tblMarketing m on c.MarketingId = m.MarketingId")
            x.AppendLine("            where c.CustomerId = @refId")
            x.AppendLine("")
            ' Type 1 uses SSRefId directly as tblCustomer.CustomerId, and only items with
            ' JItemPrintOnWO other than 0 are returned.
            x.AppendLine("            select * from dbo.tblJobItem where CustomerId = @refId and JItemPrintOnWO <> 0")
            x.AppendLine("")
            x.AppendLine("            return 0")
            x.AppendLine("        end")
            x.AppendLine("        else if @eventType = 2")
            x.AppendLine("        begin")
            x.AppendLine("            select c.CName")
            x.AppendLine("            , dateadd(minute, c.SchedStart, c.SchedDate) SchedStartTime")
            x.AppendLine("            , dateadd(minute, c.SchedEnd, c.SchedDate) SchedEndTime ")
            x.AppendLine("            , c.CCompanyName, c.CFirstName, c.CLastName")
            x.AppendLine("            , c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode")
            x.AppendLine("            , c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode")
            x.AppendLine("            , c.CPhone, c.CAltPhone, c.CContact, c.CAltContact")
            x.AppendLine("            , c.CClass, c.CTypeRef, c.CTermsRef, c.CAccountNumber, c.CJobInvoice, c.CJobStatus, cl.CKey")
            x.AppendLine("            , c.CJobTypeRef, c.CJobDesc, c.CJobInstructions, c.CMemo")
            x.AppendLine("            , p.CUDF1, p.CUDF2, p.CUDF3, p.CUDF4, p.CUDF5, p.CUDF6, p.CUDF7, p.CUDF8, p.CUDF9, p.CUDF10, p.CUDF11, p.CUDF12")
            x.AppendLine("            , c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12")
            x.AppendLine("            , c.CSEmail, case c.CMktgAllow when 0 then N'No' else N'Yes' end CMktgAllow, m.MCampaign, c.raldaViaNote")
            ' Type 2 uses SSRefId as a tblJobAssigns.Id and reaches the customer through its
            ' CustomerId. The select list is identical to type 1.
            x.AppendLine("            from dbo.tblJobAssigns ja join dbo.tblCustomer c on ja.Id = @refid and ja.CustomerId = c.CustomerId join dbo.tblCustomer p on c.ParentId = p.CustomerId")
            x.AppendLine("            left join dbo.tblGCalClassColor cl on c.CClass = cl.QBName")
            x.AppendLine("            left join dbo.tblMarketing m on c.MarketingId = m.MarketingId")
            x.AppendLine("")
            ' Items are matched only on the assignment's CustomerId, so every printable item of
            ' that customer is returned, not just items tied to this assignment.
            x.AppendLine("            select ji.* from dbo.tblJobAssigns ja join dbo.tblJobItem ji on ja.Id = @refId and ja.CustomerId = ji.CustomerId where ji.JItemPrintOnWO <> 0")
            x.AppendLine("")
            x.AppendLine("            return 0")
            x.AppendLine("        end")
            x.AppendLine("        else if @eventType = 3")
            x.AppendLine("        begin")
            x.AppendLine("            select c.CName")
            ' Types 3 and 4 read times from the tblJobCustomDates row, adding CustomStart and
            ' CustomEnd minutes to CustomDate, instead of from the customer's SchedDate.
            x.AppendLine("            , dateadd(minute, cd.CustomStart, cd.CustomDate) SchedStartTime")
            x.AppendLine("            , dateadd(minute, cd.CustomEnd, cd.CustomDate) SchedEndTime ")
            x.AppendLine("            , c.CCompanyName, c.CFirstName, c.CLastName")
            x.AppendLine("            , c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode")
            x.AppendLine("            , c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode")
            x.AppendLine("            , c.CPhone, c.CAltPhone, c.CContact, c.CAltContact")
            x.AppendLine("            , c.CClass, c.CTypeRef, c.CTermsRef, c.CAccountNumber, c.CJobInvoice, c.CJobStatus, cl.CKey")
            x.AppendLine("            , c.CJobTypeRef, c.CJobDesc, c.CJobInstructions, c.CMemo")
            x.AppendLine("            , p.CUDF1, p.CUDF2, p.CUDF3, p.CUDF4, p.CUDF5, p.CUDF6, p.CUDF7, p.CUDF8, p.CUDF9, p.CUDF10, p.CUDF11, p.CUDF12")
            x.AppendLine("            , c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12")
            x.AppendLine("            , c.CSEmail, case c.CMktgAllow when 0 then N'No' else N'Yes' end CMktgAllow, m.MCampaign, c.raldaViaNote")
            ' Type 3 uses SSRefId as a tblJobCustomDates.Id.
            x.AppendLine("            from dbo.tblJobCustomDates cd join dbo.tblCustomer c on cd.Id = @refid and cd.CustomerId = c.CustomerId join dbo.tblCustomer p on c.ParentId = p.CustomerId")
            x.AppendLine("            left join dbo.tblGCalClassColor cl on c.CClass = cl.QBName")
            x.AppendLine("            left join dbo.tblMarketing m on c.MarketingId = m.MarketingId")
            x.AppendLine("")
            x.AppendLine("            select ji.* from dbo.tblJobCustomDates cd join dbo.tblJobItem ji on cd.Id = @refId and cd.CustomerId = ji.CustomerId where ji.JItemPrintOnWO <> 0")
            x.AppendLine("")
            x.AppendLine("            return 0")
            x.AppendLine("        end")
            ' Type 4 runs the same two queries as type 3, but keyed by SSRefId2. SSRefId must
            ' still be non-NULL above, yet it is not used here.
            x.AppendLine("        else if @eventType = 4 and @refId2 is not null")
            x.AppendLine("        begin")
            x.AppendLine("            select c.CName")
            x.AppendLine("            , dateadd(minute, cd.CustomStart, cd.CustomDate) SchedStartTime")
            x.AppendLine("            , dateadd(minute, cd.CustomEnd, cd.CustomDate) SchedEndTime ")
            x.AppendLine("            , c.CCompanyName, c.CFirstName, c.CLastName")
            x.AppendLine("            , c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode")
            x.AppendLine("            , c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode")
            x.AppendLine("            , c.CPhone, c.CAltPhone, c.CContact, c.CAltContact")
            x.AppendLine("            , c.CClass, c.CTypeRef, c.CTermsRef, c.CAccountNumber, c.CJobInvoice, c.CJobStatus, cl.CKey")
            x.AppendLine("            , c.CJobTypeRef, c.CJobDesc, c.CJobInstructions, c.CMemo")
            x.AppendLine("            , p.CUDF1, p.CUDF2, p.CUDF3, p.CUDF4, p.CUDF5, p.CUDF6, p.CUDF7, p.CUDF8, p.CUDF9, p.CUDF10, p.CUDF11, p.CUDF12")
            x.AppendLine("            , c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12")
            x.AppendLine("            , c.CSEmail, case c.CMktgAllow when 0 then N'No' else N'Yes' end CMktgAllow, m.MCampaign, c.raldaViaNote")
            x.AppendLine("            from dbo.tblJobCustomDates cd join dbo.tblCustomer c on cd.Id = @refId2 and cd.CustomerId = c.CustomerId join dbo.tblCustomer p on c.ParentId = p.CustomerId")
            x.AppendLine("            left join dbo.tblGCalClassColor cl on c.CClass = cl.QBName")
            x.AppendLine("            left join dbo.tblMarketing m on c.MarketingId = m.MarketingId")
            x.AppendLine("")
            x.AppendLine("            select ji.* from dbo.tblJobCustomDates cd join dbo.tblJobItem ji on cd.Id = @refId2 and cd.CustomerId = ji.CustomerId where ji.JItemPrintOnWO <> 0")
            x.AppendLine("")
            x.AppendLine("            return 0")
            x.AppendLine("        end")
            x.AppendLine("        else if @eventType = 5")
            x.AppendLine("        begin")
            x.AppendLine("            select r.XDescription, r.XType")
            ' Correspondence times add XDueTime and XDueEnd minutes to XDueDate, the same way as
            ' the schedule times above.
            x.AppendLine("            , dateadd(minute, r.XDueTime, r.XDueDate) SchedStartTime")
            x.AppendLine("            , dateadd(minute, r.XDueEnd, r.XDueDate) SchedEndTime ")
            x.AppendLine("            , c.CName, c.CCompanyName, c.CPhone, c.CAltPhone, c.CContact, c.CAltContact")
            x.AppendLine("            , c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode")
            x.AppendLine("            , r.XNotes, r.XComplete")
            ' Unlike the customer joins above, this is a left join, so a correspondence with no
            ' matching customer still returns its row with NULL customer columns. No tblJobItem
            ' result set follows for this type.
            x.AppendLine("            from dbo.tblCorrespondence r left join dbo.tblCustomer c on r.CustomerId = c.CustomerId")
            x.AppendLine("            where r.Id = @refId")
            x.AppendLine("")
            x.AppendLine("            return 0")
            x.AppendLine("        end")
            x.AppendLine("    end")
            x.AppendLine("end;")
        End If
        Return x.ToString
    End Function

End Class

''' <summary>
''' Defines, for versions 1.0.140 and later, a view of sent, not-removed jobs. Each job joins to its
''' device by handset number, then to the user holding that device and to the customer.
''' JobSchedDateTime adds SchedStart minutes to SchedDate, so 510 gives 08:30. The outer apply sums
''' completed minutes from event 4 (JobTime) and event 5 (TravelTime). It matches j.CreateId to
''' CustomerId, or to CustomDateId when CustomerId is null. With no match, the totals are 0 before
''' fnTimeMath. CNameAndAddress is built with +, so any null part makes the whole value null.
''' </summary>
Public Class vwiFleet_WorkForceDetail
    Inherits TableBase
#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwiFleet_WorkForceDetail", pSource, pTarget)
        IsView = True
    End Sub
#End Region

#Region "Functions"
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.140") Then
            Drop_Object()

            sb.AppendLine("CREATE view [dbo].[vwiFleet_WorkForceDetail]")
            sb.AppendLine("as")
            sb.AppendLine("select u.UInitial,")
            sb.AppendLine("    j.SchedDate, j.SchedStart, j.RecordTimestamp, j.Id, j.CustomerId, j.ParentId, j.CJobTypeRef, j.CSAddr1, j.CSAddr2, j.CSAddr3, j.CSCity, j.CSState, j.CSPostalCode,")
            sb.AppendLine("    dateadd(mi, j.SchedStart, j.SchedDate) JobSchedDateTime,")
            sb.AppendLine("    jt.Total TotalValue, jt.TaxableAmount, jt.NonTaxableAmount, jt.SalesTaxPercent, jt.Payment,")
            sb.AppendLine("    c.CName + Char(13) + Char(10) + j.CSAddr1 + Char(13) + Char(10) + j.CSAddr2 + Char(13) + Char(10) + j.CSCity + ' ' + j.CSState + ' ' + j.CSPostalCode CNameAndAddress,")
            sb.AppendLine("    c.RecordType, c.CListID, convert(nvarchar(max), c.CJobInstructions) JobInstructions,")
            sb.AppendLine("    dbo.fnTimeMath(isnull(times.JobTime, 0)) JobTime, dbo.fnTimeMath(isnull(times.TravelTime, 0)) TravelTime")
            sb.AppendLine("from dbo.raldaVia_Jobs j with (nolock) join dbo.tbliFleetDeviceSetup d with (nolock) on d.HandsetNumber = j.HandsetNumber")
            sb.AppendLine("join dbo.tblUser u with (nolock) on u.raldaViaDevice = d.Id ")
            sb.AppendLine("join dbo.tblCustomer c with (nolock) on c.CustomerId = j.CustomerId ")
            sb.AppendLine("left join dbo.vwJobTotals jt with (nolock) on c.CustomerId = jt.CustomerId ")
            sb.AppendLine("outer apply (")
            sb.AppendLine("    select sum(case when TimeStampEventId = 4 then datediff(minute, StartTime, EndTime) else 0 end) JobTime")
            sb.AppendLine("    , sum(case when TimeStampEventId = 5 then datediff(minute, StartTime, EndTime) else 0 end) TravelTime")
            sb.AppendLine("    from dbo.tblTimestamps with(nolock) where j.CreateId = isnull(CustomerId, CustomDateId) and StartTime is not null and EndTime is not null")
            sb.AppendLine(") times")
            sb.AppendLine("where j.ToBeRemoved = 0 and j.SentTimestamp is not null")
        End If
        Return sb.ToString
    End Function
#End Region

End Class

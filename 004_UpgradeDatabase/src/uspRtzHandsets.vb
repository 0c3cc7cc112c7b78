''' <summary>
''' Generates a procedure that brings tblRtzUpHandset in line with the device setup table. Handsets
''' that are no longer set up are deleted along with their pending uploads, and their contacts,
''' estimates and estimate items that were already uploaded are flagged as removed. Newly set up
''' handsets are inserted. It then returns two result sets: first every set-up handset with its
''' sales rep initials and name, then one row with the added and removed counts.
''' </summary>
Public Class uspRtzHandsets
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspRtzHandsets", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim ret As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.110") Then
            Drop_Object()
            ret.AppendLine("CREATE PROCEDURE [dbo].[uspRtzHandsets] AS")
            ret.AppendLine("BEGIN")
            ret.AppendLine("")
            ret.AppendLine("set nocount on")
            ret.AppendLine("declare @added integer, @removed integer")
            ret.AppendLine("declare @ids table(id uniqueidentifier, hn nvarchar(255))")
            ret.AppendLine("declare @hns table(hn nvarchar(255))")
            ret.AppendLine("")
            ret.AppendLine("--get handset numbers that have been completely removed from setup, then delete them from tblRtzUpHandsets")
            ret.AppendLine("insert @hns(hn)")
            ret.AppendLine("select u.HandsetNumber")
            ' The left join with s.Id is null keeps only handsets that lack any setup row. They
            ' are captured in @hns before the delete so the cleanup steps below can still find
            ' them.
            ret.AppendLine("from dbo.tblRtzUpHandset u left join dbo.tblRtzDeviceSetup s on u.HandsetNumber = s.HandsetNumber where s.Id is null")
            ret.AppendLine("")
            ret.AppendLine("delete u from dbo.tblRtzUpHandset u join @hns h on u.HandsetNumber = h.hn")
            ret.AppendLine("set @removed = (select count(*) from @hns)")
            ret.AppendLine("")
            ' The count is taken before the insert because once the next line runs those rows find
            ' a match and the count would be zero. Example: five setup handsets with four already
            ' present gives @added = 1.
            ret.AppendLine("set @added = (select count(1) from dbo.tblRtzDeviceSetup s left join dbo.tblRtzUpHandset u on s.HandsetNumber = u.HandsetNumber where u.Id is null)")
            ret.AppendLine("insert dbo.tblRtzUpHandset(HandsetNumber) select s.HandsetNumber from dbo.tblRtzDeviceSetup s left join dbo.tblRtzUpHandset u on s.HandsetNumber = u.HandsetNumber where u.Id is null")
            ret.AppendLine("")
            ret.AppendLine("--delete contacts that haven't been uploaded yet for handsets that were removed, then do the same for estimates (estimate items will cascade delete)")
            ' The deletes run before the flag updates, so the updates below reach only rows that
            ' were already uploaded.
            ret.AppendLine("delete u from @hns h join dbo.tblRtzUpContact u on h.hn = u.HandsetNumber where u.UploadCompleteDate is null")
            ret.AppendLine("delete u from @hns h join dbo.tblRtzUpEstimate u on h.hn = u.HandsetNumber where u.UploadCompleteDate is null")
            ret.AppendLine("")
            ret.AppendLine("--flag remaining contacts as remove complete for handsets that were removed, then do the same for estimates and estimate items")
            ret.AppendLine("update u set ToBeRemoved = 1, RemoveCompleteDate = getdate() from @hns h join dbo.tblRtzUpContact u on h.hn = u.HandsetNumber where u.RemoveCompleteDate is null")
            ret.AppendLine("update u set ToBeRemoved = 1, RemoveCompleteDate = getdate() from @hns h join dbo.tblRtzUpEstimate u on h.hn = u.HandsetNumber where u.RemoveCompleteDate is null")
            ' Estimate items are reached through their parent estimate, matching the estimate Id
            ' to UpId.
            ret.AppendLine("update i set ToBeRemoved = 1, RemoveCompleteDate = getdate() from @hns h join dbo.tblRtzUpEstimate u on h.hn = u.HandsetNumber join dbo.tblRtzUpEstimateItem i on u.Id = i.UpId where i.RemoveCompleteDate is null")
            ret.AppendLine("")
            ret.AppendLine("--Return the current list of handset numbers, sales rep info if any and the counts of handsets added and removed.  NT will need to update Sales Rep assignments in tblRtzUpHandset after successful resets.")
            ret.AppendLine("--If a DeviceId has duplicate entries in tblRtzDeviceAssign or a SalesRep Initials has duplicate entries in vwSalesRep, that is a problem.  This temp table will raise an error if so.")
            ret.AppendLine("declare @ret table(HandsetNumber nvarchar(255) not null primary key, SalesRep nvarchar(255), FullName nvarchar(4000))")
            ret.AppendLine("insert @ret(HandsetNumber, SalesRep, FullName)")
            ' The left joins keep set-up handsets that have no assignment or no matching rep, and
            ' return a null SalesRep or FullName for them.
            ret.AppendLine("select s.HandsetNumber, a.SalesRep, v.FullName from dbo.tblRtzDeviceSetup s left join dbo.tblRtzDeviceAssign a on s.Id = a.DeviceId left join vwSalesRep v on a.SalesRep = v.Initials")
            ret.AppendLine("")
            ret.AppendLine("select * from @ret")
            ' Callers read the handset list first and the counts second, so reordering these
            ' selects changes what the caller receives.
            ret.AppendLine("select @added added, @removed removed")
            ret.AppendLine("")
            ret.AppendLine("END")
        End If
        Return ret.ToString
    End Function
End Class

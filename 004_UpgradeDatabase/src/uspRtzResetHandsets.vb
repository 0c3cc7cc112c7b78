''' <summary>
''' Generates a procedure that resets every handset whose DoReset is nonzero. Contacts and estimates
''' not yet uploaded are deleted, while those already uploaded, and their estimate items, are
''' flagged ToBeRemoved with a removal date. The handset row is then cleared for a fresh list
''' upload, and its sales rep is refreshed from the device assignment.
''' </summary>
Public Class uspRtzResetHandsets
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspRtzResetHandsets", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim ret As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.110") Then
            Drop_Object()
            ret.AppendLine("CREATE PROCEDURE [dbo].[uspRtzResetHandsets] AS")
            ret.AppendLine("BEGIN")
            ret.AppendLine("")
            ret.AppendLine("set nocount on")
            ' Deleting first means the flag updates below reach only rows whose upload had
            ' completed.
            ret.AppendLine("delete dbo.tblRtzUpContact")
            ret.AppendLine("from dbo.tblRtzUpHandset h join dbo.tblRtzUpContact c on h.HandsetNumber = c.HandsetNumber")
            ret.AppendLine("where h.DoReset <> 0 and c.UploadCompleteDate is null")
            ret.AppendLine("")
            ret.AppendLine("--will cascade delete tblRtzUpEstimateItem")
            ret.AppendLine("delete dbo.tblRtzUpEstimate")
            ret.AppendLine("from dbo.tblRtzUpHandset h join dbo.tblRtzUpEstimate c on h.HandsetNumber = c.HandsetNumber")
            ret.AppendLine("where h.DoReset <> 0 and c.UploadCompleteDate is null")
            ret.AppendLine("")
            ret.AppendLine("update dbo.tblRtzUpContact set ToBeRemoved = 1, RemoveCompleteDate = getdate()")
            ret.AppendLine("from dbo.tblRtzUpHandset h join dbo.tblRtzUpContact c on h.HandsetNumber = c.HandsetNumber")
            ret.AppendLine("where h.DoReset <> 0 and c.RemoveCompleteDate is null")
            ret.AppendLine("")
            ret.AppendLine("update dbo.tblRtzUpEstimate set ToBeRemoved = 1, RemoveCompleteDate = getdate()")
            ret.AppendLine("from dbo.tblRtzUpHandset h join dbo.tblRtzUpEstimate c on h.HandsetNumber = c.HandsetNumber")
            ret.AppendLine("where h.DoReset <> 0 and c.RemoveCompleteDate is null")
            ret.AppendLine("")
            ' Items are found through their parent estimate by joining its Id to UpId.
            ret.AppendLine("update dbo.tblRtzUpEstimateItem set ToBeRemoved = 1, RemoveCompleteDate = getdate()")
            ret.AppendLine("from dbo.tblRtzUpHandset h join dbo.tblRtzUpEstimate c on h.HandsetNumber = c.HandsetNumber join dbo.tblRtzUpEstimateItem i on c.Id = i.UpId")
            ret.AppendLine("where h.DoReset <> 0 and i.RemoveCompleteDate is null")
            ret.AppendLine("")
            ret.AppendLine("--Finish the handset reset process unsetting DoReset and cause the lists to be uploaded again.  Also update SalesRep value for NT RegisterHandsets which follows.")
            ' This runs last because every earlier statement selects handsets by DoReset <> 0, and
            ' clearing it first would leave them untouched. The left join sets SalesRep to null
            ' when the device has no assignment row. A handset without a setup row is not matched
            ' here, so its DoReset stays set.
            ret.AppendLine("update dbo.tblRtzUpHandset set DoReset = 0, SmallListsUp = 0, ItemListUp = 0, SalesRep = a.SalesRep ")
            ret.AppendLine("from dbo.tblRtzUpHandset h join dbo.tblRtzDeviceSetup s on h.HandsetNumber = s.HandsetNumber left join dbo.tblRtzDeviceAssign a on s.Id = a.DeviceId ")
            ret.AppendLine("where h.DoReset <> 0 ")
            ret.AppendLine("")
            ret.AppendLine("END")
        End If
        Return ret.ToString
    End Function
End Class

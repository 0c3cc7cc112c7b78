''' <summary>
''' Builds the T-SQL that creates a stored procedure which, for a customer and all its child
''' customers, marks the customers deleted and flags their handset contact, estimate and estimate
''' item rows for removal. The constructor registers the object under that name as a procedure.
''' Create_Table_Sql produces the script only when the checked version is 1.0.110 or later, dropping
''' the existing object first.
''' </summary>
Public Class uspRtzRemoveContactEstimate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspRtzRemoveContactEstimate", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim ret As New System.Text.StringBuilder
        ' Version compares each part numerically, so "1.0.99" is below "1.0.110" and gets no
        ' script; a string that is not a valid version throws here.
        If New Version(pCheckVerision) >= New Version("1.0.110") Then
            ' The drop is a direct call made while the script is built, not text in the returned
            ' script.
            Drop_Object()
            ret.AppendLine("CREATE PROCEDURE [dbo].[uspRtzRemoveContactEstimate] (@custId uniqueidentifier, @hn nvarchar(255)) AS")
            ret.AppendLine("BEGIN")
            ret.AppendLine("--This procedure is called by NT RtzActivity when processing a handset queue record to remove a contact or proposal.  ")
            ret.AppendLine("--collect the ids for @custId and all of its children")
            ret.AppendLine("declare @ids table(id uniqueidentifier)")
            ' The parent id is added on its own, so it is covered even when the function returns
            ' no rows.
            ret.AppendLine("insert @ids(id) values(@custId)")
            ret.AppendLine("insert @ids(id) select CustomerId from dbo.fnChildCustomerIds(@custId)")
            ret.AppendLine("")
            ret.AppendLine("--Flag tblCustomer records as deleted while setting NTEditSeq to ensure the trigger doesn't check for individual property value changes.")
            ret.AppendLine("update e set Deleted = -1, NTEditSeq = NTEditSeq + 1")
            ret.AppendLine("from @ids i join dbo.tblCustomer e on i.id = e.CustomerId")
            ' Rows already at -1 are skipped, so a repeated call does not raise NTEditSeq again.
            ret.AppendLine("where e.Deleted <> -1")
            ret.AppendLine("")
            ret.AppendLine("--Flag the contact, if any, that it has been removed from this handset.  If the contact is on any other handsets, uspRtzContacts will set their flags to be notified of the removal.")
            ret.AppendLine("update e set ToBeRemoved = 1, RemoveCompleteDate = getdate()")
            ret.AppendLine("from @ids i join dbo.tblRtzUpContact e on i.id = e.CustomerId")
            ' A row is touched when either flag is still unset, so a row with ToBeRemoved = 1 and
            ' no date gets its date filled in, and a row with ToBeRemoved = 0 gets flagged.
            ret.AppendLine("where e.HandsetNumber = @hn and (e.ToBeRemoved = 0 or e.RemoveCompleteDate is null)")
            ret.AppendLine("")
            ret.AppendLine("--Estimates are presumed to be active on only one handset at a time, flag that they have been removed.")
            ret.AppendLine("update e set ToBeRemoved = 1, RemoveCompleteDate = getdate()")
            ret.AppendLine("from @ids i join dbo.tblRtzUpEstimate e on i.id = e.CustomerId")
            ' Unlike the contact update, this and the item update are not limited to @hn, so
            ' estimates for these customers on any handset are flagged.
            ret.AppendLine("where e.ToBeRemoved = 0 or e.RemoveCompleteDate is null")
            ret.AppendLine("")
            ret.AppendLine("update t set ToBeRemoved = 1, RemoveCompleteDate = getdate()")
            ' Items are reached through their estimate's Id matched to UpId, so only items of
            ' these customers' estimates are flagged.
            ret.AppendLine("from @ids i join dbo.tblRtzUpEstimate e on i.id = e.CustomerId join dbo.tblRtzUpEstimateItem t on e.Id = t.UpId")
            ret.AppendLine("where t.ToBeRemoved = 0 or t.RemoveCompleteDate is null")
            ret.AppendLine("END")
        End If
        ' Below the version threshold the builder is empty, so an empty string is returned.
        Return ret.ToString
    End Function
End Class

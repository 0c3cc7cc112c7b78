''' <summary>
''' Builds, for versions at or above 1.0.147, the script for a SQL function that picks the
''' tblCustomer record an inbound phone number most likely belongs to. It tries three sources in
''' order. First comes a single tblCustomer row whose SMSNumber equals the number. Next comes the
''' customer on the newest tblMessage from that number. Last comes the best-ranked of several
''' matching customers. An empty number, or no match at all, gives NULL.
''' </summary>
Public Class fnSmsCustomerId
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnSmsCustomerId", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.147") Then

            Drop_Object()

            sb.AppendLine("create function [dbo].[fnSmsCustomerId] (@ph nvarchar(30))")
            sb.AppendLine("returns uniqueidentifier as")
            sb.AppendLine("begin")
            sb.AppendLine("    --our algorithm to guess the most likely tblCustomer record an inbound message phone number should be linked with")
            sb.AppendLine("    --returns null if nothing matches")
            sb.AppendLine("    --example: select dbo.fnSmsCustomerId('(123) 456-7890')")
            sb.AppendLine("    declare @ret uniqueidentifier; declare @cnt int;")
            ' Matching is exact text equality on SMSNumber, so '(123) 456-7890' and '+11234567890'
            ' do not match each other; the caller must pass the form that is stored.
            sb.AppendLine("    if IsNull(@ph, '') = '' return null")
            sb.AppendLine("")
            sb.AppendLine("    --if there's only one tblCustomer record with this sender number, use it")
            sb.AppendLine("    set @cnt = (select count(*) from dbo.tblCustomer where SMSNumber = @ph)")
            sb.AppendLine("    if @cnt = 1 return (select CustomerId from dbo.tblCustomer where SMSNumber = @ph)")
            sb.AppendLine("")
            sb.AppendLine("    --use the most recent tblCustomer record used with this sender number")
            ' This runs even when @cnt is 0, so a number known only from past messages still
            ' resolves to that message's customer.
            sb.AppendLine("    select top 1 @ret = CustomerId from dbo.tblMessage where SMSNumber = @ph and CustomerId is not null order by DateSent desc")
            sb.AppendLine("    if @ret is not null return @ret")
            sb.AppendLine("")
            sb.AppendLine("    --the scenario where sender has the inbound number but db has been restored or something and we have no record of sender number anywhere")
            ' Reaching this test with @cnt 0 means neither tblCustomer nor tblMessage produced a
            ' customer.
            sb.AppendLine("    if @cnt = 0 return null")
            sb.AppendLine("")
            sb.AppendLine("    --no record of sender number used in a message and sender number is in 2 or more tblCustomer records")
            ' Descending Deleted puts 0 before -1, and ascending CIsActive puts -1 before 0, so a
            ' live, active row wins. Among rows equal on both, the lowest RecordType wins, and
            ' full ties return one of the tied rows.
            sb.AppendLine("    select top 1 @ret = CustomerId from dbo.tblCustomer where SMSNumber = @ph")
            sb.AppendLine("    order by")
            sb.AppendLine("        Deleted desc --records not deleted first, deleted is -1, not deleted is 0")
            sb.AppendLine("        , CIsActive --active records first, active is -1, inactive is 0")
            sb.AppendLine("        , RecordType --customers, then locations, then jobs, then prospect things")
            sb.AppendLine("")
            sb.AppendLine("    return @ret")
            sb.AppendLine("end")

        End If

        Return sb.ToString
    End Function

End Class

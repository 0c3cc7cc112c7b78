''' <summary>
''' Builds, for versions at or above 1.0.110, the script for a SQL function that returns a
''' customer's RecordType when the record qualifies and 0 otherwise. A record qualifies when
''' RecordType is at least 10 and either its own CSalesRepRef appears in tblRtzDeviceAssign, or, for
''' types below 12, a child of type 12 has a sales rep listed there.
''' </summary>
Public Class fnIsBeldaraCustomer
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnIsBeldaraCustomer", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.110") Then
            Drop_Object()
            sb.AppendLine("CREATE function [dbo].[fnIsBeldaraCustomer] (@custid uniqueidentifier)")
            sb.AppendLine("returns tinyint")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("    --A Beldara customer must have RecordType in (10, 11, 12).")
            sb.AppendLine("    --If RecordType = 12, then customer record must have a CSalesRepRef assigned to a handset to be a Beldara customer.")
            sb.AppendLine("    --If RecordType = 10 or 11, then either customer record must have a CSalesRepRef assigned to a handset OR it must have a child whose RecordType = 12 and whose CSalesRepRef is assigned to a handset.")
            sb.AppendLine("    declare @salesRep nvarchar(5)")
            sb.AppendLine("    declare @recordType tinyint")
            sb.AppendLine("")
            sb.AppendLine("    select @salesRep = CSalesRepRef, @recordType = RecordType from dbo.tblCustomer where CustomerId = @custid")
            ' An unknown customer leaves @recordType NULL, which IsNull maps to 0, so the function
            ' returns 0.
            sb.AppendLine("    if IsNull(@recordType, 0) < 10 return 0")
            sb.AppendLine("")
            sb.AppendLine("    --If RecordType = 12, this next test is the only one that's valid.")
            ' A NULL @salesRep matches no row, because = never matches NULL, so such a record
            ' falls through to the child check.
            sb.AppendLine("    if exists(select * from dbo.tblRtzDeviceAssign where SalesRep = @salesRep) ")
            sb.AppendLine("        return @recordType")
            sb.AppendLine("")
            sb.AppendLine("    if @recordType < 12")
            sb.AppendLine("    begin")
            ' Example: a type 10 parent whose own rep is not device-assigned still returns 10 if
            ' one child with RecordType 12 has a CSalesRepRef listed in tblRtzDeviceAssign.
            sb.AppendLine("        if exists(select *")
            sb.AppendLine("        from dbo.tblCustomer c join dbo.tblRtzDeviceAssign a on c.CSalesRepRef = a.SalesRep")
            sb.AppendLine("        where c.ParentId = @custid and c.RecordType = 12)")
            sb.AppendLine("            return @recordType")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    return 0")
            sb.AppendLine("end")
        End If
        Return sb.ToString
    End Function

End Class

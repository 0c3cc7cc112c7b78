''' <summary>
''' Builds, for versions at or above 1.0.140, the script for a SQL function that gives a record's
''' colon-separated full name with the part belonging to a given parent cut off the front. The
''' record's name is fnParentFullName plus ':' plus CName. The parent's name is built the same way,
''' or is just its CName when the parent's RecordType is 0 or 10. The function then drops that
''' prefix and the separator after it.
''' </summary>
Public Class fnLocationTabName
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnLocationTabName", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.140") Then
            Drop_Object()

            sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("CREATE function [dbo].[fnLocationTabName](@custId uniqueidentifier, @parentId uniqueidentifier) returns nvarchar(4000)")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("    ")
            sb.AppendLine("    --Get CFullName for record")
            sb.AppendLine("    declare @ret nvarchar(4000)")
            sb.AppendLine("    select @ret = dbo.fnParentFullName(CustomerId) + ':' + CName")
            sb.AppendLine("    from dbo.tblCustomer")
            sb.AppendLine("    where CustomerId = @custId")
            sb.AppendLine("    ")
            sb.AppendLine("    --Get record type of the record we are displaying locations/jobs from.")
            sb.AppendLine("    declare @recordType tinyint")
            sb.AppendLine("    select @recordType = RecordType ")
            sb.AppendLine("    from dbo.tblCustomer")
            sb.AppendLine("    where CustomerId = @parentId")
            sb.AppendLine("    ")
            sb.AppendLine("    --Get CFullName for the record that we are displaying locations/jobs in, so we can remove the name from the")
            sb.AppendLine("    --location or job record.  ")
            sb.AppendLine("    declare @parentFullName nvarchar(4000)")
            ' A parent id with no row leaves @recordType NULL, so the test is unknown and the else
            ' branch runs. That branch also finds no row, which leaves @parentFullName NULL, and
            ' LEN of NULL then makes the final result NULL.
            sb.AppendLine("    if (@recordType = 0) or (@recordType = 10) ")
            sb.AppendLine("		select @parentFullName = CName")
            sb.AppendLine("		from dbo.tblCustomer")
            sb.AppendLine("		where CustomerId = @parentId")
            sb.AppendLine("	   else")
            sb.AppendLine("		select @parentFullName = dbo.fnParentFullName(CustomerId) + ':' + CName")
            sb.AppendLine("		from dbo.tblCustomer")
            sb.AppendLine("		where CustomerId = @parentId")
            sb.AppendLine("    ")
            ' Example: @ret 'Cust:Loc:Job' (length 12) under parent 'Cust:Loc' (length 8) starts
            ' at position 10 and takes 4 characters. SUBSTRING stops at the end of the string, so
            ' the result is 'Job'.
            sb.AppendLine("    select @ret = SUBSTRING(@ret, LEN(@parentFullName) + 2, LEN(@ret) - LEN(@parentFullName))")
            sb.AppendLine("    return @ret")
            sb.AppendLine("    ")
            sb.AppendLine("end")

        End If

        Return sb.ToString

    End Function

End Class

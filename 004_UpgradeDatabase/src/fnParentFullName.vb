''' <summary>
''' Builds, for version 1.0.110 or later, a scalar function that walks tblCustomer upward through
''' ParentId with a recursive CTE. It returns the colon-joined names of a customer's ancestors,
''' top-most first.
''' </summary>
Public Class fnParentFullName
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnParentFullName", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder

        ' Below 1.0.110, nothing is dropped and an empty script is returned; a pCheckVerision that
        ' Version cannot parse throws here.
        If New Version(pCheckVerision) >= New Version("1.0.110") Then
            Drop_Object()
            strSql.AppendLine("CREATE function [dbo].[fnParentFullName] (@custId uniqueidentifier)")
            strSql.AppendLine("returns nvarchar(4000)")
            strSql.AppendLine("as")
            strSql.AppendLine("begin")
            strSql.AppendLine("--Builds a parent full name from all the ancestors of the given CustomerId concatenated with a colon.  'Parent' full name means does not include CName of CustomerId")
            strSql.AppendLine("declare @ret nvarchar(4000);")
            strSql.AppendLine("WITH Parents (CustomerId, ParentId, Expression) AS")
            strSql.AppendLine("(")
            strSql.AppendLine("   SELECT CustomerId, ParentId, cast('' as nvarchar(4000))")
            strSql.AppendLine("   FROM dbo.tblCustomer")
            strSql.AppendLine("   WHERE CustomerId = @custId")
            strSql.AppendLine("   UNION ALL")
            ' Each step puts the parent's CName and a colon in front, so for a customer under B
            ' under A the rows carry '', 'B:', then 'A:B:'.
            strSql.AppendLine("   SELECT c.CustomerId, c.ParentId, cast(c.CName as nvarchar(4000)) + ':' + Expression")
            strSql.AppendLine("   FROM dbo.tblCustomer c JOIN Parents p ON c.CustomerId = p.ParentId")
            strSql.AppendLine(")")
            strSql.AppendLine("")
            strSql.AppendLine("select @ret = Expression from Parents")
            ' 'A:B:' is trimmed to 'A:B'. A customer with no parent leaves '' and becomes null,
            ' and an unknown CustomerId yields no rows, so @ret stays null.
            strSql.AppendLine("if len(@ret) > 0 if right(@ret, 1) = ':' select @ret = left(@ret, len(@ret) - 1)")
            strSql.AppendLine("if len(@ret) = 0 select @ret = null")
            strSql.AppendLine("return @ret")
            strSql.AppendLine("end")
        End If

        Return strSql.ToString
    End Function

End Class

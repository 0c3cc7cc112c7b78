''' <summary>
''' Builds, for version 1.0.187 or later, a scalar function that walks tblTSheetJobs upward through
''' ParentId. It returns the colon-joined names from the top ancestor down to the given job.
''' </summary>
Public Class fnTSheetFullName
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnTSheetFullName", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.187") Then
            Drop_Object()
            strSql.AppendLine("CREATE function [dbo].[fnTSheetFullName] (@id integer) returns nvarchar(4000) as")
            strSql.AppendLine("begin")
            strSql.AppendLine("--Builds a full name to emulate CFullName in tblCustomer for record matching.")
            strSql.AppendLine("declare @ret nvarchar(4000);")
            strSql.AppendLine("")
            strSql.AppendLine("with Parents (Id, ParentId, Expression) as")
            strSql.AppendLine("(")
            ' Unlike fnParentFullName, the anchor starts with the job's own Name, so a job C under
            ' B under A yields 'C', 'B:C', then 'A:B:C'.
            strSql.AppendLine("    select Id, ParentId, cast(Name as nvarchar(4000))")
            strSql.AppendLine("    from dbo.tblTSheetJobs where Id = @id")
            strSql.AppendLine("    union all")
            strSql.AppendLine("    select c.Id, c.ParentId, cast(c.Name as nvarchar(4000)) + ':' + Expression")
            strSql.AppendLine("    from dbo.tblTSheetJobs c join Parents p on c.Id = p.ParentId")
            strSql.AppendLine(")")
            strSql.AppendLine("")
            strSql.AppendLine("select @ret = Expression from Parents")
            ' A trailing colon appears only when the starting job's Name is empty. An unknown Id
            ' leaves @ret null, and an empty result is turned into null on the next line.
            strSql.AppendLine("if len(@ret) > 0 if right(@ret, 1) = ':' select @ret = left(@ret, len(@ret) - 1)")
            strSql.AppendLine("if len(@ret) = 0 select @ret = null")
            strSql.AppendLine("")
            strSql.AppendLine("return @ret")
            strSql.AppendLine("end")
        End If

        Return strSql.ToString
    End Function

End Class

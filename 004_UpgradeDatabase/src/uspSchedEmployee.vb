' Builds the CREATE script for uspSchedEmployee, which returns user ID, initials and full name
' ordered by initials. Rows are selected by a list of initials, by a list of user IDs, or, with
' neither, as all active users that have both initials and a full name.
Imports SSSQL
Imports SSMsgBox

Public Class uspSchedEmployee
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspSchedEmployee", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        ' Drop_Object is called unconditionally, with no version check.
        Drop_Object()
        b.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
        b.AppendLine("Create procedure [dbo].[uspSchedEmployee](@Techs nvarchar(max) = null,@EmployeeName nvarchar(max) = null)")
        b.AppendLine("as")
        ' A non-empty @EmployeeName wins over @Techs, and matching by initials ignores UIsActive
        ' and the null checks.
        b.AppendLine("if @EmployeeName is not null and LEN(@EmployeeName)>0")
        b.AppendLine("Begin")
        b.AppendLine("	Declare @N Table(Employee nvarchar(max))")
        b.AppendLine("	insert into @N Select txt_value from dbo.fnParseText2Table(@EmployeeName,',')")
        b.AppendLine("	SELECT UserId, UInitial, UFullName FROM tblUser ")
        b.AppendLine("		where UInitial in (Select Employee from @N)")
        b.AppendLine("		ORDER BY UInitial;")
        b.AppendLine("End")
        ' The default list requires UIsActive = -1 and non-null initials and full name. The two
        ' explicit list modes apply neither condition.
        b.AppendLine("else if @Techs is null or len(@techs) = 0")
        b.AppendLine("	SELECT UserId, UInitial, UFullName FROM tblUser ")
        b.AppendLine("           WHERE (UInitial Is Not Null) And (UFullName Is Not Null) And (UIsActive = -1)")
        b.AppendLine("           ORDER BY UInitial;")
        b.AppendLine("else")
        b.AppendLine("begin")
        b.AppendLine("	Declare @T Table(id int)")
        ' Each comma-separated element must convert to int, and IDs with no matching user are
        ' ignored.
        b.AppendLine("	insert into @T Select convert(int,txt_value) from dbo.fnParseText2Table(@Techs,',')")
        b.AppendLine("	SELECT UserId, UInitial, UFullName FROM tblUser ")
        b.AppendLine("		where UserId in (Select ID from @T)")
        b.AppendLine("		ORDER BY UInitial;")
        b.AppendLine("end          ")


        Return b.ToString
    End Function

End Class

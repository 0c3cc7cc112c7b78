' Generates the T-SQL for uspSearchCustomer. That procedure returns the non-deleted tblCustomer
' rows of one RecordType whose name, address, phone or contact fields match a PATINDEX pattern,
' together with a computed CSAddress column. Unlike the version-gated generators, Create_Table_Sql
' always calls Drop_Object and always returns the script.
Imports System.Text
Public Class uspSearchCustomer
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspSearchCustomer", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim strSql As New StringBuilder

        Drop_Object()
        ' The header embeds the current time and the checked version, so the generated text
        ' differs on every run.
        strSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        strSql.AppendLine("CREATE PROCEDURE [dbo].[uspSearchCustomer] (@searchfor nvarchar(255), @recordtype tinyint, @showinactive int)")
        strSql.AppendLine("AS")

        strSql.AppendLine("BEGIN")
        strSql.AppendLine("    -- SET NOCOUNT ON added to prevent extra result sets from")
        strSql.AppendLine("    -- interfering with SELECT statements.")
        strSql.AppendLine("    SET NOCOUNT ON;")

        ' Trimming removes only outer spaces. City 'Reno', a null state and '89501' give 'Reno
        ' 89501' with two inner spaces, and three nulls give ''.
        strSql.AppendLine("    select *, CSAddress = rtrim(ltrim(isnull(CSCity,'') + ' ' + isnull(CSState,'') + ' ' + isnull(CSPostalCode,''))) from tblCustomer")
        ' With @showinactive 0, only rows with CIsActive -1 are kept. Any other value compares the
        ' column with itself, which still drops rows whose CIsActive is null.
        strSql.AppendLine("    where Deleted = 0 and RecordType = @recordtype and CIsActive = (case @showinactive when 0 then -1 else CIsActive end)")
        ' The fields are joined with '|' between them and at both ends, and @searchfor must supply
        ' its own wildcards. '%smith%' matches anywhere, '%|smith|%' matches only a whole field,
        ' and a pattern without '%' must match the entire joined string.
        strSql.AppendLine("        and patindex(@searchfor, '|' + ")
        strSql.AppendLine("            coalesce(CName,'') + '|' + coalesce(CCompanyName,'') + '|' + coalesce(CLastName,'') + '|' + ")
        strSql.AppendLine("            coalesce(CBAddr1,'') + '|' + coalesce(CBAddr2,'') + '|' + coalesce(CBAddr3,'') + '|' + coalesce(CBAddr4,'') + '|' + coalesce(CBCity,'') + '|' + coalesce(CBState,'') + '|' + coalesce(CBPostalCode,'') + '|' +")
        strSql.AppendLine("            coalesce(CSAddr1,'') + '|' + coalesce(CSAddr2,'') + '|' + coalesce(CSAddr3,'') + '|' + coalesce(CSAddr4,'') + '|' + coalesce(CSCity,'') + '|' + coalesce(CSState,'') + '|' + coalesce(CSPostalCode,'') + '|' +")
        strSql.AppendLine("            coalesce(CPhone,'') + '|' + coalesce(CAltPhone,'') + '|' + coalesce(CContact,'') + '|' + coalesce(CAltContact,'') + '|'")
        strSql.AppendLine("        ) > 0")
        strSql.AppendLine("END;")

        Return strSql.ToString()
    End Function

End Class

''' <summary>
''' Builds tblTSheetJobs: job rows with a parent link, an optional customer, a name, an active flag
''' and a last-modified time. Create_Table_Sql calls Drop_Object and returns a single script. That
''' script creates the table and then three nonclustered indexes on ParentId, CustomerId and
''' LastModified.
''' </summary>
Public Class tblTSheetJobs
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE dbo.tblTSheetJobs ( ")
        ' Id has no IDENTITY or default, so every insert must supply it; ParentId, Name, Active
        ' and LastModified are likewise NOT NULL without defaults.
        sbSql.AppendLine("Id int not null,")
        sbSql.AppendLine("ParentId int not null,")
        sbSql.AppendLine("CustomerId uniqueidentifier null,")
        sbSql.AppendLine("Name nvarchar(64) not null,")
        sbSql.AppendLine("Active smallint not null,")
        sbSql.AppendLine("LastModified datetime not null,")
        sbSql.AppendLine("CONSTRAINT PK_tblTSheetJobs PRIMARY KEY CLUSTERED (Id ASC) ) ON [PRIMARY];")
        ' The indexes are in the same script as the table, so each rebuild recreates them;
        ' ParentId and CustomerId get no foreign keys here.
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX IX_tblTSheetJobs_ParentId ON dbo.tblTSheetJobs (ParentId Asc) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX IX_tblTSheetJobs_CustomerId ON dbo.tblTSheetJobs (CustomerId Asc) ON [PRIMARY];")
		sbSql.AppendLine("CREATE NONCLUSTERED INDEX IX_tblTSheetJobs_LastModified ON dbo.tblTSheetJobs (LastModified Asc) ON [PRIMARY];")

		Return sbSql.ToString()

	End Function

End Class

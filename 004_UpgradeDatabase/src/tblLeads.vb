''' <summary>
''' Describes the tblLeads table for the upgrade. Create_Table_Sql emits the CREATE TABLE script,
''' and Indexes_And_Foreign_Keys emits the unique index on DLLeadId. The constructor sets
''' IsNewTable. Drop_Object runs before the script text is built, as in the other TableBase
''' subclasses here. Neither method looks at the version argument, so the same text is produced for
''' any version.
''' </summary>
Public Class tblLeads
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("tblLeads", pSource, pTarget)
		Me.IsNewTable = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New System.Text.StringBuilder

		Me.Drop_Object()

		sb.AppendLine("SET ANSI_NULLS ON; ")
		sb.AppendLine("SET QUOTED_IDENTIFIER ON; ")
		sb.AppendLine("")
		sb.AppendLine("CREATE TABLE [dbo].[tblLeads]( ")
		' LeadId is the clustered primary key and is filled by newid() when an insert omits it.
		' RowVer is a timestamp column, which SQL Server sets itself on every insert and update,
		' so inserts must not supply it.
		sb.AppendLine("    [LeadId] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblLeads_LeadId]  DEFAULT (newid()), ")
		sb.AppendLine("    [DLLeadId] [int] NOT NULL, ")
		sb.AppendLine("    [FirstName] [nvarchar](25) NULL, ")
		sb.AppendLine("    [LastName] [nvarchar](25) NULL, ")
		sb.AppendLine("    [Organization] [nvarchar](41) NULL, ")
		sb.AppendLine("    [Address1] [nvarchar](41) NULL, ")
		sb.AppendLine("    [Address2] [nvarchar](41) NULL, ")
		sb.AppendLine("    [City] [nvarchar](31) NULL, ")
		sb.AppendLine("    [State] [nvarchar](21) NULL, ")
		sb.AppendLine("    [ZipCode] [nvarchar](13) NULL, ")
		sb.AppendLine("    [PhoneNumber] [nvarchar](21) NULL, ")
		sb.AppendLine("    [EmailAddress] [nvarchar](99) NULL, ")
		sb.AppendLine("    [BestTime] [nvarchar](41) NULL, ")
		sb.AppendLine("    [HearAboutUs] [nvarchar](41) NULL, ")
		sb.AppendLine("    [AreasOfService] [nvarchar](255) NULL, ")
		sb.AppendLine("    [Description] [nvarchar](255) NULL, ")
		sb.AppendLine("    [Notes] [nvarchar](max) NULL, ")
		sb.AppendLine("    [RequestDate] [datetime] NOT NULL, ")
		sb.AppendLine("    [LinkedToId] [uniqueidentifier] NULL, ")
		sb.AppendLine("    [LinkedToType] [nvarchar](21) NULL, ")
		sb.AppendLine("    [IsNew] [smallint] NULL CONSTRAINT [DF_tblLeads_IsNew]  DEFAULT ((-1)), ")
		sb.AppendLine("    [LinkedToNew] [smallint] NULL CONSTRAINT [DF_tblLeads_LinkedToNew]  DEFAULT ((0)), ")
		sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
		sb.AppendLine("")
		sb.AppendLine("CONSTRAINT [PK_tblLeads] PRIMARY KEY CLUSTERED ")
		sb.AppendLine("    ( [LeadId] ASC ) ")
		sb.AppendLine("    WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
		sb.AppendLine("    ON [PRIMARY] ) ON [PRIMARY]; ")

		Return sb.ToString

	End Function

	Protected Overrides Function Indexes_And_Foreign_Keys() As String

		Dim sb As New System.Text.StringBuilder

		' The index is dropped by name first so the script can be run again. CREATE UNIQUE then
		' fails if existing rows share a DLLeadId, and later inserts with a duplicate DLLeadId are
		' rejected.
		sb.AppendLine("if exists(Select * from sysindexes where name ='IX_tblLeads')")
		sb.AppendLine("begin")
		sb.AppendLine("	DROP INDEX IX_tblLeads ON dbo.tblLeads")
		sb.AppendLine("end;")
		sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblLeads] ON [dbo].[tblLeads] ([DLLeadId] Asc) ON [PRIMARY];")

		Return sb.ToString

	End Function

End Class

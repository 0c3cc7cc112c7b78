Imports System.Text

''' <summary>
''' Route plans sit under books. tblLogisticsVehicle references RoutePlanId, and tblLogisticsItem
''' references vehicles, so both are listed as dependents.
''' </summary>
Public Class tblLogisticsRoutePlan
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("tblLogisticsRoutePlan", pSource, pTarget)
        Me.DependentTables.Add("tblLogisticsItem")
        Me.DependentTables.Add("tblLogisticsVehicle")
        Me.IsNewTable = True
    End Sub


    ''' <summary>
    ''' Builds the whole script as one string of semicolon-terminated statements for the caller to
    ''' run, creating the table, then its index, then the foreign key.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim vSQL As New StringBuilder

        ' Runs now, while the SQL is only being built, so its effect comes before the returned
        ' script executes.
        Me.Drop_Object()
        vSQL.AppendLine("SET ANSI_NULLS ON;")
        vSQL.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSQL.AppendLine("CREATE TABLE [dbo].[tblLogisticsRoutePlan](")
        ' Seeded at 1 and stepping by 1, so the server supplies each RoutePlanId and inserts leave
        ' it out.
        vSQL.AppendLine("    [RoutePlanId] [int] IDENTITY(1,1) NOT NULL,")
        ' Required. The foreign key below rejects any BookId that is not in tblLogisticsBook.
        vSQL.AppendLine("    [BookId] [int] NOT NULL,")
        ' Columns with a default of '' store an empty string, not NULL, when an insert omits them.
        vSQL.AppendLine("    [RoutePlanName] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblLogisticsRoutePlan_RoutePlanName] DEFAULT (''),")
        vSQL.AppendLine("    [CreateDate] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsRoutePlan_CreateDate] DEFAULT (getdate()),")
        vSQL.AppendLine("    [CreatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsRoutePlan_CreatedBy] DEFAULT (''),")
        ' getdate() fills this only at insert; nothing in this script refreshes it on update.
        vSQL.AppendLine("    [LastUpdated] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsRoutePlan_LastUpdated] DEFAULT (getdate()),")
        vSQL.AppendLine("    [LastUpdatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsRoutePlan_LastUpdatedBy] DEFAULT (''),")
        vSQL.AppendLine("    CONSTRAINT [PK_tblLogisticsRoutePlan] PRIMARY KEY CLUSTERED ([RoutePlanId] ASC)) ON [PRIMARY];")
        ' Speeds lookups of plans by book, including the check made when a book row is deleted.
        vSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblLogisticsRoutePlan_BookId] ON [dbo].[tblLogisticsRoutePlan] ([BookId] ASC) ON [PRIMARY];")
        ' tblLogisticsBook must exist before this statement runs.
        vSQL.AppendLine("ALTER TABLE [dbo].[tblLogisticsRoutePlan] WITH CHECK ADD CONSTRAINT [FK_tblLogisticsRoutePlan_tblLogisticsBook] FOREIGN KEY([BookId]) REFERENCES [dbo].[tblLogisticsBook] ([BookId]);")
        ' On a freshly created, empty table the WITH CHECK above has no rows to reject.
        vSQL.AppendLine("ALTER TABLE [dbo].[tblLogisticsRoutePlan] CHECK CONSTRAINT [FK_tblLogisticsRoutePlan_tblLogisticsBook];")

        Return vSQL.ToString
    End Function


End Class

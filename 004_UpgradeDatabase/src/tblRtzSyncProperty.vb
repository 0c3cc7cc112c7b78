' Returns the T-SQL that creates tblRtzSyncProperty, which attaches named properties to a
' tblRtzSync row, after calling Drop_Object. tblRtzSync must already exist when this script runs,
' because the foreign key is added in the same batch.
Imports SSSQL.Database

Public Class tblRtzSyncProperty
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzSyncProperty", pSource, pTarget)
        Me.DependentTriggers.Add("trgCustomerBeldara_Update")
        Me.DependentProcs.Add("uspRtzContacts")
        Me.DependentProcs.Add("uspRtzEstimates")
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblRtzSyncProperty](")
        sb.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblRtzSyncProperty_Id]  DEFAULT (newid()),")
        sb.AppendLine("[SyncId] [uniqueidentifier] NOT NULL,")
        sb.AppendLine("[PropertyName] [nvarchar](50) NOT NULL,")
        sb.AppendLine("CONSTRAINT [PK_tblRtzSyncProperty] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        ' WITH CHECK validates any existing rows against the key. The cascade deletes a sync row's
        ' properties along with it, and the CHECK CONSTRAINT line leaves the key enabled.
        sb.AppendLine("ALTER TABLE [dbo].[tblRtzSyncProperty] WITH CHECK ADD CONSTRAINT [FK_tblRtzSyncProperty_tblRtzSync] FOREIGN KEY([SyncId])")
        sb.AppendLine("REFERENCES [dbo].[tblRtzSync] ([Id])")
        sb.AppendLine("ON DELETE CASCADE")
        sb.AppendLine("ALTER TABLE [dbo].[tblRtzSyncProperty] CHECK CONSTRAINT [FK_tblRtzSyncProperty_tblRtzSync]")

        Return sb.ToString
    End Function

End Class

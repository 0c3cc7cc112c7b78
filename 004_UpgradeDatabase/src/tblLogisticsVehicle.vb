' Creates the new tblLogisticsVehicle table, linking each vehicle to a route plan through
' RoutePlanId and to an asset through AssetId. The script indexes RoutePlanId and adds a foreign
' key to tblLogisticsRoutePlan, so that table must exist first. tblLogisticsItem, which references
' VehicleId, is listed as a dependent table.
Imports System.Text

Public Class tblLogisticsVehicle
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("tblLogisticsVehicle", pSource, pTarget)
        ' tblLogisticsItem has a foreign key on this table's VehicleId, which is why it is listed
        ' here.
        Me.DependentTables.Add("tblLogisticsItem")
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim vSQL As New StringBuilder

        Me.Drop_Object()
        vSQL.AppendLine("SET ANSI_NULLS ON;")
        vSQL.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSQL.AppendLine("CREATE TABLE [dbo].[tblLogisticsVehicle](")
        vSQL.AppendLine("    [VehicleId] [int] IDENTITY(1,1) NOT NULL,")
        vSQL.AppendLine("    [RoutePlanId] [int] NOT NULL,")
        ' AssetId is neither indexed nor checked by a foreign key.
        vSQL.AppendLine("    [AssetId] [int] NOT NULL,")
        vSQL.AppendLine("    [CreateDate] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsVehicle_CreateDate] DEFAULT (getdate()),")
        vSQL.AppendLine("    [CreatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsVehicle_CreatedBy] DEFAULT (''),")
        vSQL.AppendLine("    [LastUpdated] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsVehicle_LastUpdated] DEFAULT (getdate()),")
        vSQL.AppendLine("    [LastUpdatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsVehicle_LastUpdatedBy] DEFAULT (''),")
        vSQL.AppendLine("    CONSTRAINT [PK_tblLogisticsVehicle] PRIMARY KEY CLUSTERED ([VehicleId] ASC)) ON [PRIMARY]")
        vSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblLogisticsVehicle_RoutePlanId] ON [dbo].[tblLogisticsVehicle] ([RoutePlanId] ASC) ON [PRIMARY];")
        ' WITH CHECK validates the existing rows, and the new table has none. The following CHECK
        ' CONSTRAINT leaves the key enabled.
        vSQL.AppendLine("ALTER TABLE [dbo].[tblLogisticsVehicle] WITH CHECK ADD CONSTRAINT [FK_tblLogisticsVehicle_tblLogisticsRoutePlan] FOREIGN KEY([RoutePlanId]) REFERENCES [dbo].[tblLogisticsRoutePlan] ([RoutePlanId]);")
        vSQL.AppendLine("ALTER TABLE [dbo].[tblLogisticsVehicle] CHECK CONSTRAINT [FK_tblLogisticsVehicle_tblLogisticsRoutePlan];")

        Return vSQL.ToString
    End Function


End Class

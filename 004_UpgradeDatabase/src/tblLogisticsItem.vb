' Creates the new tblLogisticsItem table, where each row is tied to a vehicle through VehicleId
' and to a setup through SetupId. The script builds the table, indexes both keys and adds a
' foreign key to tblLogisticsVehicle, so that table must already exist when the script runs.
' tblLogisticsVehicle lists this table among its dependents.
Imports System.Text

Public Class tblLogisticsItem
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("tblLogisticsItem", pSource, pTarget)
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim vSQL As New StringBuilder

        Me.Drop_Object()
        vSQL.AppendLine("SET ANSI_NULLS ON;")
        vSQL.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSQL.AppendLine("CREATE TABLE [dbo].[tblLogisticsItem](")
        vSQL.AppendLine("    [ItemId] [int] IDENTITY(1,1) NOT NULL,")
        ' VehicleId carries the foreign key added below. SetupId is only indexed, so nothing
        ' checks it against another table.
        vSQL.AppendLine("    [VehicleId] [int] NOT NULL,")
        vSQL.AppendLine("    [SetupId] [int] NOT NULL,")
        vSQL.AppendLine("    [ItemType] [tinyint] NOT NULL CONSTRAINT [DF_tblLogisticsItem_ItemType] DEFAULT ((0)),")
        ' StartTime and Duration are smallint, which holds -32768 to 32767, and both default to 0.
        vSQL.AppendLine("    [StartTime] [smallint] NOT NULL CONSTRAINT [DF_tblLogisticsItem_StartTime] DEFAULT ((0)),")
        vSQL.AppendLine("    [Duration] [smallint] NOT NULL CONSTRAINT [DF_tblLogisticsItem_Duration] DEFAULT ((0)),")
        vSQL.AppendLine("    [CreateDate] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsEmployee_CreateDate] DEFAULT (getdate()),")
        vSQL.AppendLine("    [CreatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsEmployee_CreatedBy] DEFAULT (''),")
        vSQL.AppendLine("    [LastUpdated] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsEmployee_LastUpdated] DEFAULT (getdate()),")
        vSQL.AppendLine("    [LastUpdatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsEmployee_LastUpdatedBy] DEFAULT (''),")
        vSQL.AppendLine("    CONSTRAINT [PK_tblLogisticsItem] PRIMARY KEY CLUSTERED ([ItemId] ASC)) ON [PRIMARY];")
        vSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblLogisticsItem_SetupId] ON [dbo].[tblLogisticsItem] ([SetupId] ASC) ON [PRIMARY];")
        vSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblLogisticsItem_VehicleId] ON [dbo].[tblLogisticsItem] ([VehicleId] ASC) ON [PRIMARY];")
        ' WITH CHECK tests the existing rows, and a freshly created table has none. The next line
        ' enables the constraint.
        vSQL.AppendLine("ALTER TABLE [dbo].[tblLogisticsItem] WITH CHECK ADD CONSTRAINT [FK_tblLogisticsItem_tblLogisticsVehicle] FOREIGN KEY([VehicleId]) REFERENCES [dbo].[tblLogisticsVehicle] ([VehicleId]);")
        vSQL.AppendLine("ALTER TABLE [dbo].[tblLogisticsItem] CHECK CONSTRAINT [FK_tblLogisticsItem_tblLogisticsVehicle];")
        Return vSQL.ToString
    End Function


End Class

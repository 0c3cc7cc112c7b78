' Creates the new tblLogisticsMiscItemSetup table: an identity key, a name, a tinyint type and a
' smallint duration, plus created and updated audit columns. Every column other than the key has a
' default, so a row can be inserted with no values at all. The table has no indexes or foreign
' keys beyond its primary key.
Imports System.Text

Public Class tblLogisticsMiscItemSetup
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("tblLogisticsMiscItemSetup", pSource, pTarget)
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim vSQL As New StringBuilder

        Me.Drop_Object()
        vSQL.AppendLine("SET ANSI_NULLS ON;")
        vSQL.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSQL.AppendLine("CREATE TABLE [dbo].[tblLogisticsMiscItemSetup](")
        vSQL.AppendLine("    [ItemSetupId] [int] IDENTITY(1,1) NOT NULL,")
        vSQL.AppendLine("    [ItemName] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblLogisticsMiscItemSetup_ItemName] DEFAULT (''),")
        ' ItemType as tinyint holds 0 to 255, and Duration as smallint holds -32768 to 32767.
        vSQL.AppendLine("    [ItemType] [tinyint] NOT NULL CONSTRAINT [DF_tblLogisticsMiscItemSetup_ItemType] DEFAULT ((0)),")
        vSQL.AppendLine("    [Duration] [smallint] NOT NULL CONSTRAINT [DF_tblLogisticsMiscItemSetup_Duration] DEFAULT ((0)),")
        vSQL.AppendLine("    [CreateDate] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsMiscItemSetup_CreateDate] DEFAULT (getdate()),")
        vSQL.AppendLine("    [CreatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsMiscItemSetup_CreatedBy] DEFAULT (''),")
        vSQL.AppendLine("    [LastUpdated] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsMiscItemSetup_LastUpdated] DEFAULT (getdate()),")
        vSQL.AppendLine("    [LastUpdatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsMiscItemSetup_LastUpdatedBy] DEFAULT (''),")
        vSQL.AppendLine("    CONSTRAINT [PK_tblLogisticsMiscItemSetup] PRIMARY KEY CLUSTERED ([ItemSetupId] ASC)) ON [PRIMARY];")

        Return vSQL.ToString
    End Function


End Class

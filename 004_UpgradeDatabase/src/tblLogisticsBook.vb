' Creates the new tblLogisticsBook table, with an identity BookId key and audit columns that
' default to the current time and to empty strings. It marks itself as a new table and lists
' tblLogisticsRoutePlan as a dependent table in the base class. It overrides no source select or
' field map.
Imports System.Text

Public Class tblLogisticsBook
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("tblLogisticsBook", pSource, pTarget)
        Me.DependentTables.Add("tblLogisticsRoutePlan")
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim vSQL As New StringBuilder

        Me.Drop_Object()
        vSQL.AppendLine("SET ANSI_NULLS ON;")
        vSQL.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSQL.AppendLine("CREATE TABLE [dbo].[tblLogisticsBook](")
        vSQL.AppendLine("    [BookId] [int] IDENTITY(1,1) NOT NULL,")
        vSQL.AppendLine("    [BookName] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblLogisticsBook_LogisticName] DEFAULT (''),")
        ' BookDate has no default, so every insert must supply it.
        vSQL.AppendLine("    [BookDate] [datetime] NOT NULL,")
        vSQL.AppendLine("    [CreateDate] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsBook_CreateDate] DEFAULT (getdate()),")
        vSQL.AppendLine("    [CreatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsBook_CreatedBy] DEFAULT (''),")
        vSQL.AppendLine("    [LastUpdated] [datetime] NOT NULL CONSTRAINT [DF_tblLogisticsBook_LastUpdated] DEFAULT (getdate()),")
        vSQL.AppendLine("    [LastUpdatedBy] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblLogisticsBook_LastUpdatedBy] DEFAULT (''),")
        vSQL.AppendLine("CONSTRAINT [PK_tblLogistics] PRIMARY KEY CLUSTERED ([BookId] ASC)) ON [PRIMARY];")

        Return vSQL.ToString
    End Function


End Class

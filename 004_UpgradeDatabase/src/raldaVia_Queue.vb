''' <summary>
''' Produces the CREATE TABLE script for the queue of handset messages that uspGetFleetQueue reads,
''' and registers that procedure as a dependent. The table is keyed by a GUID, while an identity Seq
''' with its own unique index gives a stable insertion order.
''' </summary>
Public Class raldaVia_Queue
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("raldaVia_Queue", pSource, pTarget)
    Me.DependentProcs.Add("uspGetFleetQueue")
    MyBase.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim sbSql As New System.Text.StringBuilder
    MyBase.Drop_Object()
    sbSql.AppendLine("SET ANSI_NULLS ON;")
    sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sbSql.AppendLine("CREATE TABLE [dbo].[raldaVia_Queue](")
    ' This Id is reused as the Id of the matching raldaVia_Activity row.
    sbSql.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_raldaVia_Queue_Id]  DEFAULT (newid()),")
    sbSql.AppendLine("[CustomerId] [nvarchar](50) NULL,")
    sbSql.AppendLine("[HandsetNumber] [nvarchar](255) NULL,")
    sbSql.AppendLine("[FormName] [nvarchar](50) NULL,")
    ' uspGetFleetQueue maps 0 to 'D', 1 to 'I' and anything else, NULL included, to 'U'.
    sbSql.AppendLine("[Action] [int] NULL,")
    sbSql.AppendLine("[RecordData] [nvarchar](max) NULL,")
    sbSql.AppendLine("[Latitude] [decimal](18, 15) NULL,")
    sbSql.AppendLine("[Longitude] [decimal](18, 15) NULL,")
    sbSql.AppendLine("[Timestamp] [datetime] NULL,")
    sbSql.AppendLine("[PostedDate] [datetime] NULL,")
    ' New rows start at 0, which is the state uspGetFleetQueue hands out, and it sets 1 once the
    ' caller acknowledges the row.
    sbSql.AppendLine("[IsRecordPosted] [bit] NOT NULL CONSTRAINT [DF_raldaVia_Queue_IsRecordPosted] DEFAULT ((0)),")
    sbSql.AppendLine("ActionDesc nvarchar(255) NULL,")
    sbSql.AppendLine("ExtraInfo nvarchar(max) NULL,")
    ' Seq is the last tiebreaker after ReceivedTimestamp and Timestamp when the queue is read in
    ' order.
    sbSql.AppendLine("Seq bigint IDENTITY,")
    sbSql.AppendLine("[ReceivedTimestamp] [datetime] NULL CONSTRAINT [DF_raldaVia_Queue_ReceivedTimestamp] DEFAULT (getdate()),")
    sbSql.AppendLine("ActivityId uniqueidentifier null,")
    sbSql.AppendLine("CONSTRAINT [PK_raldaVia_Queue] PRIMARY KEY CLUSTERED ([Id] ASC)WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]) ON [PRIMARY];")
    sbSql.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX IX_raldaVia_Queue_Seq ON dbo.raldaVia_Queue (Seq ASC) ON [PRIMARY];")
    Return sbSql.ToString
  End Function

End Class

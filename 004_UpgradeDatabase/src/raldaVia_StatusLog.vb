''' <summary>
''' Produces the T-SQL script that recreates the raldaVia_StatusLog table, which holds status
''' records keyed by a server-generated uniqueidentifier. The constructor passes the table name and
''' both databases to TableBase and adds one entry to DependentProcs. Create_Table_Sql calls
''' Drop_Object first and then returns the script as text rather than running it. It never reads
''' pCheckVerision, so every version receives the same layout.
''' </summary>
Public Class raldaVia_StatusLog
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("raldaVia_StatusLog", pSource, pTarget)
        Me.DependentProcs.Add("uspiFleetStatusLogInsertUpdate")
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        ' Drop_Object runs as a side effect while the script is being built, and nothing in the
        ' returned string drops anything, so calling this method is not free of effects.
        Me.Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON; ")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        sb.AppendLine("CREATE TABLE [dbo].[raldaVia_StatusLog]( ")
        sb.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_raldaVia_StatusLog_Id]  DEFAULT (newid()), ")
        sb.AppendLine("[MachineName] [nvarchar](50) NOT NULL, ")
        sb.AppendLine("[DatabaseId] [uniqueidentifier] NOT NULL, ")
        sb.AppendLine("[DbSource] [nvarchar](255) NOT NULL, ")
        sb.AppendLine("[DbCatalog] [nvarchar](255) NOT NULL, ")
        sb.AppendLine("[LastDbConnectTime] [datetime] NOT NULL, ")
        ' The server fills a timestamp column and changes it on every insert and update, so
        ' inserts must not supply a value for it.
        sb.AppendLine("[RowVer] [timestamp] NOT NULL, ")

        sb.AppendLine("[ServiceVersion] [nvarchar](50) NULL, ")
        sb.AppendLine("[SyncIntervalMinutes] [int] NULL, ")
        sb.AppendLine("[LastValidationRootUrl] [nvarchar](max) NULL, ")
        sb.AppendLine("[LastValidationTime] [datetime] NULL, ")
        sb.AppendLine("[LicensedDeviceCount] [int] NULL, ")
        sb.AppendLine("[LicenseExpirationDate] [datetime] NULL, ")
        sb.AppendLine("[LastActivitesQueuedTime] [datetime] NULL, ")
        sb.AppendLine("[LastQueueProcessedTime] [datetime] NULL, ")
        sb.AppendLine("[LastHandsetUploadTime] [datetime] NULL, ")
        sb.AppendLine("[LastSetupUploadTime] [datetime] NULL, ")
        sb.AppendLine("[LastJobUploadTime] [datetime] NULL, ")
        sb.AppendLine("[LastImageDownloadTime] [datetime] NULL, ")
        ' IsQueueError falls back to 0 when an insert omits it, and it is the only NOT NULL column
        ' from ServiceVersion onward.
        sb.AppendLine("[IsQueueError] [smallint] NOT NULL CONSTRAINT [DF_raldaVia_StatusLog_IsQueueError] DEFAULT ((0)), ")
        sb.AppendLine("[QueueStatusMessage] [nvarchar](max) NULL, ")

        sb.AppendLine("CONSTRAINT [PK_raldaVia_StatusLog] PRIMARY KEY CLUSTERED ")
        sb.AppendLine("( [Id] ASC ) ")
        sb.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
        sb.AppendLine("ON [PRIMARY] ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]; ")

        Return sb.ToString()
    End Function
End Class

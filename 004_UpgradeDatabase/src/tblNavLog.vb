' Creates the new tblNavLog table, which records one row per logged action with the code version,
' object name and action, workstation and user details, and timestamps. The GUID key defaults to
' newid() and NavigationTimestamp to getdate(), so inserts can leave out both.
Imports System.Text

Public Class tblNavLog
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("tblNavLog", pSource, pTarget)
        Me.IsNewTable = True
    End Sub


    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim vSQL As New StringBuilder

        Me.Drop_Object()
        vSQL.AppendLine("SET ANSI_NULLS ON;")
        vSQL.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSQL.AppendLine("CREATE TABLE [dbo].[tblNavLog](")
        vSQL.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblNavLog_ID] DEFAULT (newid()),")
        vSQL.AppendLine("    [CodeVersion] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblNavLog_CodeVersion] DEFAULT (''),")
        vSQL.AppendLine("    [ObjectName] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblNavLog_ObjectName] DEFAULT (''),")
        vSQL.AppendLine("    [ObjectAction] [int] NOT NULL CONSTRAINT [DF_tblNavLog_ObjectAction] DEFAULT ((0)),")
        ' WID is int here, while tblLicense declares its WID as smallint.
        vSQL.AppendLine("    [WID] [int] NOT NULL CONSTRAINT [DF_tblNavLog_WID] DEFAULT ((0)),")
        vSQL.AppendLine("    [UInitial] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblNavLog_UInitial] DEFAULT (''),")
        vSQL.AppendLine("    [ComputerName] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblNavLog_ComputerName] DEFAULT (''),")
        vSQL.AppendLine("    [LogonUser] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblNavLog_LogonUser] DEFAULT (''),")
        vSQL.AppendLine("    [NavigationTimestamp] [datetime] NOT NULL CONSTRAINT [DF_tblNavLog_NavigationTimestamp] DEFAULT (getdate()),")
        ' SentTimestamp is the only nullable column and the only one without a default, so it
        ' stays null until something writes it.
        vSQL.AppendLine("    [SentTimestamp] [datetime] NULL,")
        vSQL.AppendLine("    CONSTRAINT [PK_tblNavLog] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Return vSQL.ToString
    End Function

End Class

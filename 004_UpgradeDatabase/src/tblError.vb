' Builds the T-SQL that creates a new tblError table on the target database for logged errors. It
' stores an error description, call stack, source, version, user, computer and timestamps. Every
' column except SentTimestamp is NOT NULL, and most have empty-string or zero defaults. The
' constructor marks the table as new and lists vwErrorLog as a dependent view.
Imports System.Text

Public Class tblError
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblError", pSource, pTarget)
        Me.DependentViews.Add("vwErrorLog")
        IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim xSql As New StringBuilder

        Drop_Object()

        xSql.AppendLine("SET ANSI_NULLS ON;")
        xSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        xSql.AppendLine("CREATE TABLE [dbo].[tblError](")
        ' ID has no default, so every insert must supply its own key of up to 40 characters.
        xSql.AppendLine("    [ID] [varchar](40) NOT NULL,")
        ' ParentID defaults to an empty string rather than null, so rows without a parent all
        ' share that value in the ParentID index.
        xSql.AppendLine("    [ParentID] [varchar](40) NOT NULL CONSTRAINT [DF_tblError_ParentID] DEFAULT (''),")
        xSql.AppendLine("    [CodeVersion] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblError_CodeVersion] DEFAULT (''),")
        xSql.AppendLine("    [StackSequence] [smallint] NOT NULL CONSTRAINT [DF_tblError_StackSequence] DEFAULT ((0)),")
        xSql.AppendLine("    [Source] [varchar](50) NOT NULL CONSTRAINT [DF_tblError_Source] DEFAULT (''),")
        xSql.AppendLine("    [ErrNumber] [int] NOT NULL CONSTRAINT [DF_tblError_ErrNumber] DEFAULT ((0)),")
        xSql.AppendLine("    [ErrDescription] [nvarchar](max) NOT NULL CONSTRAINT [DF_tblError_ErrDescription] DEFAULT (''),")
        xSql.AppendLine("    [CallStack] [nvarchar](max) NOT NULL CONSTRAINT [DF_tblError_CallStack] DEFAULT (''),")
        xSql.AppendLine("    [WID] [int] NOT NULL CONSTRAINT [DF_tblError_WID] DEFAULT ((0)),")
        xSql.AppendLine("    [UInitial] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblError_UInitial] DEFAULT (''),")
        xSql.AppendLine("    [ComputerName] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblError_UInitial1] DEFAULT (''),")
        xSql.AppendLine("    [LogonUser] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblError_UInitial2] DEFAULT (''),")
        ' ErrorTimestamp defaults to the server clock, while SentTimestamp stays null until
        ' something sets it.
        xSql.AppendLine("    [ErrorTimestamp] [datetime] NOT NULL CONSTRAINT [DF_tblError_ErrorTimestamp] DEFAULT (getdate()),")
        xSql.AppendLine("    [SentTimestamp] [datetime] NULL,")
        xSql.AppendLine("    CONSTRAINT [PK_tblError] PRIMARY KEY CLUSTERED ([ID] ASC)) ON [PRIMARY];")
        ' ANSI_PADDING is captured when a column is created, so switching it off here affects
        ' later statements in the session, not tblError's columns.
        xSql.AppendLine("SET ANSI_PADDING OFF;")

        ' Indexes ParentID so rows under one parent can be found without scanning the table.
        xSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblError_ParentID] ON [dbo].[tblError] ([ParentID] ASC) ON [PRIMARY];")

        Return xSql.ToString

    End Function
End Class

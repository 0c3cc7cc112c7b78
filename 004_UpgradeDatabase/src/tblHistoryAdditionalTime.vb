Imports System.Text
Imports SSDB

''' <summary>
''' Creates tblHistoryAdditionalTime as a new table. Its index and foreign key are added in
''' Indexes_And_Foreign_Keys.
''' </summary>
Public Class tblHistoryAdditionalTime

    Inherits TableBase

    ''' <summary>
    ''' Both databases and the table name go straight to the base constructor; this class keeps no
    ''' fields of its own.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("tblHistoryAdditionalTime", pSource, pTarget)

        ' Runs after MyBase.New, so the base constructor still sees IsNewTable's earlier value.
        IsNewTable = True

    End Sub

    ''' <summary>
    ''' pCheckVerision is never read, so every call returns the same CREATE TABLE text.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder

        ' Drops and re-creates regardless of pCheckVerision.
        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON; ")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        sb.AppendLine("CREATE TABLE [dbo].[tblHistoryAdditionalTime]( ")
        ' The named default lets inserts omit Id and get a newid() value, and the constraint can
        ' be dropped by its name.
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblHistoryAdditionalTime_Id]  DEFAULT (newid()), ")
        sb.AppendLine("    [HistoryId] [uniqueidentifier] NOT NULL, ")
        ' AddTmDate is required while AddTmStart and AddTmEnd may be null, so a row can hold
        ' minutes without start or end times.
        sb.AppendLine("    [AddTmDate] [datetime] NOT NULL, ")
        sb.AppendLine("    [AddTmStart] [datetime] NULL, ")
        sb.AppendLine("    [AddTmEnd] [datetime] NULL, ")
        ' smallint caps AddTmMins at 32767 minutes, about 546 hours.
        sb.AppendLine("    [AddTmMins] [smallint] NOT NULL, ")
        sb.AppendLine("    [CustomUInitial] [nvarchar](50) NOT NULL, ")
        sb.AppendLine("    [AddTmPayrollItem] [nvarchar](255) NULL, ")
        sb.AppendLine("    [AddTmServiceItem] [nvarchar](255) NULL, ")
        sb.AppendLine("    [AddTmType] [nvarchar](50) NOT NULL, ")
        sb.AppendLine("    [AddTmDesc] [nvarchar](255) NULL, ")
        ' SQL Server sets a timestamp column itself on each insert and update, so inserts must not
        ' supply RowVer.
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL, ")
        ' The random GUID Id is the clustered key; lookups by HistoryId rely on the nonclustered
        ' index built in Indexes_And_Foreign_Keys.
        sb.AppendLine("CONSTRAINT [PK_tblHistoryAdditionalTime] PRIMARY KEY CLUSTERED ")
        sb.AppendLine("    ( [Id] ASC ) ")
        sb.AppendLine("    WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
        sb.AppendLine("    ON [PRIMARY] ) ON [PRIMARY]; ")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Dropping the index first makes this rerunnable. The WITH CHECK foreign key fails if any
    ''' HistoryId has no matching tblHistory row.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String

        Dim sb As New StringBuilder

        sb.AppendLine("if exists(Select * from sysindexes where name ='IX_tblHistoryAdditionalTime_HistoryId')")
        sb.AppendLine("begin")
        sb.AppendLine("	DROP INDEX IX_tblHistoryAdditionalTime_HistoryId ON dbo.tblHistoryAdditionalTime")
        sb.AppendLine("end;")

        ' Each statement ends with a semicolon, so the whole string can run as one batch.
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryAdditionalTime_HistoryId] ON [dbo].[tblHistoryAdditionalTime] ([HistoryId] ASC) ON [PRIMARY];")
        sb.AppendLine("ALTER TABLE [dbo].[tblHistoryAdditionalTime] WITH CHECK ADD CONSTRAINT [FK_tblHistoryAdditionalTime_tblHistory] FOREIGN KEY([HistoryId])")
        sb.AppendLine("    REFERENCES [dbo].[tblHistory]([HistoryId]);")
        ' This enables the constraint, so later inserts and updates are checked against tblHistory
        ' too.
        sb.AppendLine("ALTER TABLE [dbo].[tblHistoryAdditionalTime] CHECK CONSTRAINT [FK_tblHistoryAdditionalTime_tblHistory];")

        Return sb.ToString

    End Function

End Class

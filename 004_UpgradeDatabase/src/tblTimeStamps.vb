''' <summary>
''' Builds tblTimeStamps, one row per employee time entry. Each row has start and end times, billing
''' and posting stamps, payroll and service items, and regular, overtime and double-time minutes.
''' Create_Table_Sql calls Drop_Object and returns one script that creates the table, adds five
''' foreign keys, then adds seven indexes. tblUser, tblCustomer, tblJobCustomDates,
''' tblTimeStampEvents and tblHistory must already exist when the script runs.
''' </summary>
Public Class tblTimeStamps
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sbSql.AppendLine("CREATE TABLE [dbo].[tblTimeStamps](")
        sbSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblTimeStamps_Id]  DEFAULT (newid()),")
        ' EmployeeId defaults to 0 yet references tblUser.UserId, so an insert that omits it
        ' succeeds only if a user with UserId 0 exists.
        sbSql.AppendLine("    [EmployeeId] [int] NOT NULL CONSTRAINT [DF_tblTimeStamps_EmployeeId]  DEFAULT ((0)),")
        sbSql.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        sbSql.AppendLine("    [CustomDateId] [uniqueidentifier] NULL,")
        ' TimeStampEventId also defaults to 0, but the seed data in tblTimeStampEvents holds only
        ' Ids 1 to 7, so omitting it fails the foreign key unless an Id 0 event is added.
        sbSql.AppendLine("    [TimeStampEventId] [int] NOT NULL CONSTRAINT [DF_tblTimeStamps_TimeStampEventId]  DEFAULT ((0)),")
        sbSql.AppendLine("    [HistoryId] [uniqueidentifier] NULL,")
        sbSql.AppendLine("    [SplitId] [uniqueidentifier] NULL,")
        sbSql.AppendLine("    [StartTime] [datetime] NULL,")
        sbSql.AppendLine("    [EndTime] [datetime] NULL,")
        sbSql.AppendLine("    [BilledDate] [datetime] NULL,")
        sbSql.AppendLine("    [BilledBy] [nvarchar](255) NULL,")
        sbSql.AppendLine("    [PostedDate] [datetime] NULL,")
        sbSql.AppendLine("    [PostedBy] [nvarchar](255) NULL,")
        ' UInitial is the only text column declared NOT NULL, and it has no default, so every
        ' insert must provide it.
        sbSql.AppendLine("    [UInitial] [nvarchar](255) NOT NULL,")
        sbSql.AppendLine("    [UFullName] [nvarchar](255) NULL,")
        sbSql.AppendLine("    [Description] [nvarchar](255) NULL,")
        sbSql.AppendLine("    [PayrollItem] [nvarchar](255) NULL,")
        sbSql.AppendLine("    [ServiceItem] [nvarchar](255) NULL,")
        ' The three minute counters default to 0, so a new entry starts with no regular, overtime
        ' or double-time minutes unless values are supplied.
        sbSql.AppendLine("    [RegularMins] [int] NOT NULL CONSTRAINT [DF_tblTimeStamps_RegularMins]  DEFAULT ((0)),")
        sbSql.AppendLine("    [OvertimeMins] [int] NOT NULL CONSTRAINT [DF_tblTimeStamps_OvertimeMins]  DEFAULT ((0)),")
        sbSql.AppendLine("    [DoubleTimeMins] [int] NOT NULL CONSTRAINT [DF_tblTimeStamps_DoubleTimeMins]  DEFAULT ((0)),")
        sbSql.AppendLine("    [OvertimePayrollItem] [nvarchar](255) NULL,")
        sbSql.AppendLine("    [DoubleTimePayrollItem] [nvarchar](255) NULL,")
        sbSql.AppendLine("    [EditedBy] [nvarchar](255) NULL,")
        sbSql.AppendLine("    [LastEdited] [datetime] NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_tblTimeStamps] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        ' WITH CHECK validates existing rows when the key is added, and the CHECK CONSTRAINT line
        ' after it leaves the key enabled for later inserts and updates.
        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps]  WITH CHECK ADD CONSTRAINT [FK_tblTimeStamps_tblUser] FOREIGN KEY([EmployeeId])")
        sbSql.AppendLine("REFERENCES [dbo].[tblUser] ([UserId]);")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps] CHECK CONSTRAINT [FK_tblTimeStamps_tblUser];")

        ' CustomerId, CustomDateId and HistoryId are nullable, and a NULL in a foreign key column
        ' is not checked, so entries without a customer, custom date or history row are allowed.
        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps]  WITH CHECK ADD CONSTRAINT [FK_tblTimeStamps_tblCustomer] FOREIGN KEY([CustomerId])")
        sbSql.AppendLine("REFERENCES [dbo].[tblCustomer] ([CustomerId]);")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps] CHECK CONSTRAINT [FK_tblTimeStamps_tblCustomer];")

        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps]  WITH CHECK ADD CONSTRAINT [FK_tblTimeStamps_tblJobCustomDates] FOREIGN KEY([CustomDateId])")
        sbSql.AppendLine("REFERENCES [dbo].[tblJobCustomDates] ([Id]);")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps] CHECK CONSTRAINT [FK_tblTimeStamps_tblJobCustomDates];")

        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps]  WITH CHECK ADD CONSTRAINT [FK_tblTimeStamps_tblTimeStampEvents] FOREIGN KEY([TimeStampEventId])")
        sbSql.AppendLine("REFERENCES [dbo].[tblTimeStampEvents] ([Id]);")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps] CHECK CONSTRAINT [FK_tblTimeStamps_tblTimeStampEvents];")

        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps]  WITH CHECK ADD CONSTRAINT [FK_tblTimeStamps_tblHistory] FOREIGN KEY([HistoryId])")
        sbSql.AppendLine("REFERENCES [dbo].[tblHistory] ([HistoryId]);")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblTimeStamps] CHECK CONSTRAINT [FK_tblTimeStamps_tblHistory];")

        ' These indexes cover the foreign key columns and the two time columns, supporting lookups
        ' by employee, customer, custom date or history and searches on start or end time.
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_EmployeeId ON dbo.tblTimeStamps (EmployeeId ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_CustomerId ON dbo.tblTimeStamps (CustomerId ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_CustomDateId ON dbo.tblTimeStamps (CustomDateId ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_HistoryId ON dbo.tblTimeStamps (HistoryId ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_StartTime ON dbo.tblTimeStamps (StartTime ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_EndTime ON dbo.tblTimeStamps (EndTime ASC) ON [PRIMARY];")
        ' The filtered unique index lets any number of rows have a NULL SplitId while each
        ' non-null SplitId appears at most once; filtered indexes require the ANSI_NULLS and
        ' QUOTED_IDENTIFIER settings switched on at the top of the script.
        sbSql.AppendLine("create unique nonclustered index IX_tblTimeStamps_SplitId ON dbo.tblTimeStamps (SplitId ASC) where SplitId is not null ON [PRIMARY];")

        Return sbSql.ToString()
    End Function

End Class

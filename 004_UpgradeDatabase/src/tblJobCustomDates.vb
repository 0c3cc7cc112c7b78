' Migrates custom job dates into a rebuilt table that identifies the customer by Guid and the
' scheduled user by int id, instead of by list id and initials. Select_Data_Sql joins each source
' row to its customer and user and appends OldCustomerId and CustomUserId. Get_Field_List maps
' those, together with every other column that survives, onto same-named targets, and
' UseDefaultIfNull is set for the base class's null handling. Finally_Do_This then resolves
' OldCustomerId to CustomerId, and only after that does Indexes_And_Foreign_Keys drop
' OldCustomerId, make CustomerId required and add the indexes and foreign keys.
Imports System.Text

Public Class tblJobCustomDates
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblJobCustomDates", pSource, pTarget)

        Me.DependentProcs.Add("uspCustomDatesAdd")
        Me.DependentViews.Add("vwJobNextCustomDate")
        Me.DependentViews.Add("vwScheduledDates")
        Me.DependentProcs.Add("uspRescheduleRecurringService")

        ' if a source value is null then use the default.
        Me.UseDefaultIfNull = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim crtTable As New StringBuilder

        ' Drop this table.
        Me.Drop_Object()

        ' create the table.
        crtTable.AppendLine("SET ANSI_NULLS ON;")
        crtTable.AppendLine("SET QUOTED_IDENTIFIER ON;")
        crtTable.AppendLine("CREATE TABLE [dbo].[tblJobCustomDates](")
        ' change customer id to a guid and set to nulls for now.
        crtTable.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblJobCustomDates_Id] DEFAULT (newid()),")
        crtTable.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        ' CustomUserId and CustomDate have no default, so every copied row must supply them.
        ' Select_Data_Sql fills CustomUserId from the user join and keeps only rows that have a
        ' CustomDate.
        crtTable.AppendLine("    [CustomUserId] [int] NOT NULL,")
        crtTable.AppendLine("    [CustomDate] [datetime] NOT NULL,")
        crtTable.AppendLine("    [CustomStart] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_CustomStart] DEFAULT ((0)),")
        crtTable.AppendLine("    [CustomEnd] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_CustomEnd] DEFAULT ((0)),")
        crtTable.AppendLine("    [SchedColor] [int] NOT NULL CONSTRAINT [DF_tblJobCustomDates_SchedColor] DEFAULT ((16777215)),")
        crtTable.AppendLine("    [TmTravelStart] [datetime] NULL,")
        crtTable.AppendLine("    [TmTravelEnd] [datetime] NULL,")
        ' smallint caps each minute count at 32767, which is about 22 days.
        crtTable.AppendLine("    [TmTravelMins] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_TmTravelMins] DEFAULT ((0)),")
        crtTable.AppendLine("    [TmTravelDesc] [nvarchar](50) NULL,")
        crtTable.AppendLine("    [TmJobStart] [datetime] NULL,")
        crtTable.AppendLine("    [TmJobEnd] [datetime] NULL,")
        crtTable.AppendLine("    [TmJobMins] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_TmJobMins] DEFAULT ((0)),")
        crtTable.AppendLine("    [TmJobDesc] [nvarchar](50) NULL,")
        crtTable.AppendLine("    [TmOtherStart] [datetime] NULL,")
        crtTable.AppendLine("    [TmOtherEnd] [datetime] NULL,")
        crtTable.AppendLine("    [TmOtherMins] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_TmOtherMins] DEFAULT ((0)),")
        crtTable.AppendLine("    [TmOtherDesc] [nvarchar](50) NULL,")
        crtTable.AppendLine("    [TmTravelPosted] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_TmTravelPosted] DEFAULT ((0)),")
        crtTable.AppendLine("    [TmJobPosted] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_TmJobPosted] DEFAULT ((0)),")
        crtTable.AppendLine("    [TmOtherPosted] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_TmOtherPosted] DEFAULT ((0)),")
        crtTable.AppendLine("    [SchedJobReminderEmailDate] [datetime] NULL,")
        crtTable.AppendLine("    [SchedJobReminderMessageDate] [datetime] NULL,")
        crtTable.AppendLine("    [ReminderEmailed] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_ReminderEmailed] DEFAULT ((0)),")
        crtTable.AppendLine("    [ReminderMessaged] [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_ReminderMessaged] DEFAULT ((0)),")
        crtTable.AppendLine("    [JobExceptionId] [uniqueidentifier] NULL,")
        crtTable.AppendLine("    CompletedDate datetime NULL,")
        crtTable.AppendLine("    CompletedBy int NOT NULL CONSTRAINT DF_tblJobCustomDates_CompletedBy DEFAULT ((0)),")
        crtTable.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        crtTable.AppendLine("    [OldCustomerId] [int] NULL,") ' set to nulls for now.
        crtTable.AppendLine("    CONSTRAINT [PK_tblJobCustomDates] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        ' add the new indexes needed
        crtTable.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobCustomDates_OldCustomerId] ON [dbo].[tblJobCustomDates] ([OldCustomerId] ASC) ON [PRIMARY];")

        Return crtTable.ToString

    End Function

    ''' <summary>
    ''' Reads only the schema, because 1 = 2 matches no rows. The constant CustomUserId and
    ''' OldCustomerId columns give the map entries for the aliased columns that Select_Data_Sql
    ''' appends, and both fall to Case Else.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim rtn As New Hashtable
        Dim sql As String

        sql = "select top 1 *, 0 as CustomUserId, 0 as OldCustomerId from [" & Me.TableName & "] where 1 = 2"

        Using dt As DataTable = m_Source.Execute_DataTable(sql)

            For Each col As DataColumn In dt.Columns
                Select Case col.ColumnName
                    ' Both columns are still read as join keys in Select_Data_Sql, but the new
                    ' table has no columns with these names, so they get an empty target.
                    Case "CustomSched", "CListID"
                        ' these have been moved to new fields or are no longer used.
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))

                    Case Else
                        ' a 1 to 1 mapping.
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, col.ColumnName))

                End Select
            Next
        End Using

        Return rtn

    End Function

    ''' <summary>
    ''' The UNION ALL halves are disjoint: the first needs a non-null CParentRefID that matches a
    ''' customer, and the second needs a null one. A row is copied by neither half if its CListID or
    ''' CustomSched finds no match, its parent is missing, or its CustomDate is null. No counter
    ''' window is applied here, unlike tblJobCommission.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT j.*, c.CCounter as OldCustomerId, u.UCounter as CustomUserId")
        sql.AppendLine("FROM ((tblJobCustomDates AS j INNER JOIN tblCustomer c on j.CListID = c.CListID)")
        sql.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID)")
        sql.AppendLine("    INNER JOIN tblUser AS u ON j.CustomSched = u.UInitial")
        sql.AppendLine("WHERE j.CustomDate is not null")
        sql.AppendLine("union all")
        sql.AppendLine("SELECT j.*, c.CCounter as OldCustomerId, u.UCounter as CustomUserId")
        sql.AppendLine("FROM (tblJobCustomDates AS j INNER JOIN tblCustomer c on j.CListID = c.CListID)")
        sql.AppendLine("    INNER JOIN tblUser AS u ON j.CustomSched = u.UInitial")
        sql.AppendLine("WHERE c.CParentRefID is null and j.CustomDate is not null")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Matches each row's OldCustomerId with tblCustomer.OldCustomerId, so tblCustomer must already
    ''' be migrated with that column. Unmatched rows keep a null CustomerId and then block the NOT
    ''' NULL change that follows.
    ''' </summary>
    Public Overrides Function Finally_Do_This() As String
        ' This is run after the Insert Into statement in case there is other work to be done.

        Dim sql As New StringBuilder

        ' need to update the current record with the customer id.
        sql.AppendLine("update tblJobCustomDates set CustomerId = cu.CustomerId")
        sql.AppendLine("from tblJobCustomDates as co inner join tblCustomer as cu on co.OldCustomerId = cu.OldCustomerId;")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The index on OldCustomerId is dropped first because SQL Server will not drop a column that
    ''' an index depends on. WITH CHECK makes both foreign keys validate every copied row, so each
    ''' CustomerId must exist in tblCustomer and each CustomUserId must match a tblUser.UserId.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DROP INDEX IX_tblJobCustomDates_OldCustomerId ON tblJobCustomDates;")
        sql.AppendLine("alter table tblJobCustomDates drop column OldCustomerId;")
        sql.AppendLine("alter table tblJobCustomDates alter column CustomerId [uniqueidentifier] NOT NULL;")

        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobCustomDates_CustomerId] ON [dbo].[tblJobCustomDates] ([CustomerId] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobCustomDates_CustomDate] ON [dbo].[tblJobCustomDates] ([CustomDate] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobCustomDates_CustomUserId] ON [dbo].[tblJobCustomDates] ([CustomUserId] ASC) ON [PRIMARY];")

        sql.AppendLine("ALTER TABLE [dbo].[tblJobCustomDates]  WITH CHECK ADD  CONSTRAINT [FK_tblJobCustomDates_tblCustomer] FOREIGN KEY([CustomerId])")
        sql.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblJobCustomDates] CHECK CONSTRAINT [FK_tblJobCustomDates_tblCustomer];")

        sql.AppendLine("ALTER TABLE [dbo].[tblJobCustomDates]  WITH CHECK ADD  CONSTRAINT [FK_tblJobCustomDates_tblUser] FOREIGN KEY([CustomUserId])")
        sql.AppendLine("REFERENCES [dbo].[tblUser]([UserId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblJobCustomDates] CHECK CONSTRAINT [FK_tblJobCustomDates_tblUser];")

        Return sql.ToString

    End Function

End Class

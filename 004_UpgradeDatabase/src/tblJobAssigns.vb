' Migrates job assignment rows into a rebuilt table that links to the customer by Guid instead of
' by the source's list id. Create_Table_Sql makes the table with a temporary nullable int
' OldCustomerId. Select_Data_Sql reads source rows joined to users and customers, so each row
' carries UCounter and CCounter, and Get_Field_List maps those onto UserId and OldCustomerId.
' Finally_Do_This then fills CustomerId from tblCustomer, and Indexes_And_Foreign_Keys drops
' OldCustomerId, so the update has to run first.
Imports System.Text

Public Class tblJobAssigns
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblJobAssigns", pSource, pTarget)

        ' DependentViews is set up the same way dependent procedures are set up.
        Me.DependentViews.Add("vwScheduledDates")
        Me.DependentProcs.Add("uspAppendHistory")
        Me.DependentProcs.Add("uspRescheduleRecurringService")

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim crtTable As New StringBuilder

        ' Drop this table.
        Me.Drop_Object()

        ' create the table.
        crtTable.AppendLine("SET ANSI_NULLS ON;")
        crtTable.AppendLine("SET QUOTED_IDENTIFIER ON;")
        crtTable.AppendLine("CREATE TABLE [dbo].[tblJobAssigns](")
        crtTable.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblJobAssigns_Id] DEFAULT (newid()),")
        crtTable.AppendLine("    [CustomerId] [uniqueidentifier] NULL,") ' set to nulls for now.
        crtTable.AppendLine("    [UserId] [int] NOT NULL CONSTRAINT [DF_tblJobAssigns_UserId] DEFAULT ((0)),")
        crtTable.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        ' add any field that only exists on the source, but will be needed for the where clause.
        crtTable.AppendLine("    [OldCustomerId] [int] NULL,") ' set to nulls for now.
        crtTable.AppendLine("    CONSTRAINT [PK_tblJobAssigns] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        ' add the new indexes needed
        crtTable.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobAssigns_OldCustomerId] ON [dbo].[tblJobAssigns] ([OldCustomerId] ASC) ON [PRIMARY];")

        Return crtTable.ToString

    End Function

    ''' <summary>
    ''' Reads only the source schema, because 1 = 2 matches no rows. The two constant columns give
    ''' the map entries for the UCounter and CCounter columns that Select_Data_Sql appends to ja.*.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim rtn As New Hashtable
        Dim sql As String

        sql = "select top 1 *, 0 as UCounter, 0 as CCounter from [" & Me.TableName & "] where 1 = 2"

        Using dt As DataTable = m_Source.Execute_DataTable(sql)

            For Each col As DataColumn In dt.Columns
                ' SchedUser and CListID get an empty target because the new table has no columns
                ' with those names, though Select_Data_Sql still joins on them.
                Select Case col.ColumnName
                    Case "CCounter"
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, "OldCustomerId"))

                    Case "UCounter"
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, "UserId"))

                    Case "SchedUser"
                        ' is no longer used.
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))

                    Case "CListID"
                        ' is no longer used.
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))

                    Case Else
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, col.ColumnName))

                End Select
            Next
        End Using

        Return rtn

    End Function

    ''' <summary>
    ''' The UNION ALL halves are disjoint: the first needs a parent that is present in tblCustomer,
    ''' and the second needs a null CParentRefID. A row whose SchedUser or CListID finds no match,
    ''' or whose parent is missing, is in neither half.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ja.*, u.UCounter, c.CCounter")
        sql.AppendLine("FROM ((tblJobAssigns AS ja INNER JOIN tblUser AS u ON ja.SchedUser = u.UInitial)")
        sql.AppendLine("    INNER JOIN tblCustomer c on ja.CListID = c.CListID)")
        sql.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        sql.AppendLine("union all")
        sql.AppendLine("SELECT ja.*, u.UCounter, c.CCounter")
        sql.AppendLine("FROM (tblJobAssigns AS ja INNER JOIN tblUser AS u ON ja.SchedUser = u.UInitial)")
        sql.AppendLine("  INNER JOIN tblCustomer c on ja.CListID = c.CListID")
        sql.AppendLine("WHERE c.CParentRefID is null;")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Matches OldCustomerId against tblCustomer.OldCustomerId, so tblCustomer must already be
    ''' migrated with that column still in place. Rows without a match keep a null CustomerId, and
    ''' that blocks the later NOT NULL change.
    ''' </summary>
    Public Overrides Function Finally_Do_This() As String
        ' This is run after the Insert Into statement in case there is other work to be done.

        Dim sql As New StringBuilder

        ' need to update the current record with the customer id.
        sql.AppendLine("update tblJobAssigns set CustomerId = cu.CustomerId")
        sql.AppendLine("from tblJobAssigns as co inner join tblCustomer as cu on co.OldCustomerId = cu.OldCustomerId;")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The index goes before its column because SQL Server will not drop a column that an index
    ''' uses. WITH CHECK makes the new foreign key validate the rows that were already copied.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DROP INDEX IX_tblJobAssigns_OldCustomerId ON tblJobAssigns;")
        sql.AppendLine("alter table tblJobAssigns drop column OldCustomerId;")
        sql.AppendLine("alter table tblJobAssigns alter column CustomerId [uniqueidentifier] NOT NULL;")

        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobAssigns_CustomerId] ON [dbo].[tblJobAssigns] ([CustomerId] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobAssigns_UserId] ON [dbo].[tblJobAssigns] ([UserId] ASC) ON [PRIMARY];")

        sql.AppendLine("ALTER TABLE [dbo].[tblJobAssigns]  WITH CHECK ADD  CONSTRAINT [FK_tblJobAssigns_tblCustomer] FOREIGN KEY([CustomerId])")
        sql.AppendLine("    REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblJobAssigns] CHECK CONSTRAINT [FK_tblJobAssigns_tblCustomer];")

        Return sql.ToString

    End Function

End Class

' Migrates job commission rows into a rebuilt Guid-keyed table, replacing user initials and the
' customer list id with an int user id and a Guid customer id. Source rows are read within a
' window of their own CCounter values and mapped through Get_Field_List. Each field then passes
' through Build_Sql_For_Field, which turns the text CType into 0 or 1. After the insert,
' Finally_Do_This resolves the temporary OldCustomerId to CustomerId, and Indexes_And_Foreign_Keys
' then drops OldCustomerId and adds the indexes and the foreign keys to tblCustomer and tblUser.
Imports System.Text

Public Class tblJobCommission
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblJobCommission", pSource, pTarget)

        Me.DependentProcs.Add("uspAppendHistory")
        Me.DependentProcs.Add("uspRescheduleRecurringService")

        ' Names the column that Select_Data_Sql compares with m_CounterStart and m_CounterStop. It
        ' is this table's own CCounter, not the customer's.
        Me.m_CounterField = "CCounter"

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim crtTable As New StringBuilder

        Drop_Object()

        ' create the table.
        crtTable.AppendLine("SET ANSI_NULLS ON;")
        crtTable.AppendLine("SET QUOTED_IDENTIFIER ON;")
        crtTable.AppendLine("CREATE TABLE [dbo].[tblJobCommission](")
        crtTable.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblJobCommission_Id] DEFAULT (newid()),")
        crtTable.AppendLine("    [CustomerId] [uniqueidentifier] NULL,") ' set to nulls for now.
        crtTable.AppendLine("    [UserID] [int] NOT NULL CONSTRAINT [DF_tblJobCommission_UserID] DEFAULT ((0)),")
        crtTable.AppendLine("    [CType] [tinyint] NOT NULL CONSTRAINT [DF_tblJobCommission_CType] DEFAULT ((0)),")
        ' decimal(9, 7) leaves two digits before the point, so CComm can reach at most 99.9999999.
        crtTable.AppendLine("    [CComm] [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblJobCommission_CComm] DEFAULT ((0)),")
        crtTable.AppendLine("    [CTotal] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblJobCommission_CTotal] DEFAULT ((0)),")
        crtTable.AppendLine("    [CActive] [smallint] NOT NULL CONSTRAINT [DF_tblJobCommission_CActive] DEFAULT ((0)),")
        crtTable.AppendLine("    [COneTime] [smallint] NOT NULL CONSTRAINT [DF_tblJobCommission_COneTime] DEFAULT ((0)),")
        crtTable.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        crtTable.AppendLine("    [OldCustomerId] [int] NULL,") ' set to nulls for now.
        crtTable.AppendLine("    CONSTRAINT [PK_tblJobCommission] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        ' add the new indexes needed
        crtTable.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobCommission_OldCustomerId] ON [dbo].[tblJobCommission] ([OldCustomerId] ASC) ON [PRIMARY];")

        Return crtTable.ToString

    End Function

    ''' <summary>
    ''' Reads only the schema, since 1 = 2 returns no rows. The constant UCounter and OldCustomerId
    ''' columns give the map entries for the columns that Select_Data_Sql appends, and OldCustomerId
    ''' falls to Case Else and maps to itself.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim rtn As New Hashtable
        Dim sql As String

        sql = "select top 1 *, 0 as UCounter, 0 as OldCustomerId from [" & Me.TableName & "] where 1 = 2"

        Using dt As DataTable = m_Source.Execute_DataTable(sql)

            For Each col As DataColumn In dt.Columns
                Select Case col.ColumnName
                    Case "UCounter"
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, "UserId"))

                    ' The row's own CCounter and the CListID and CUser join keys have no column in
                    ' the new table, so each gets an empty target.
                    Case "CCounter"
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))

                    Case "CListID"
                        rtn.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))

                    Case "CUser"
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
    ''' Both halves use the same inclusive window: start 1 and stop 500 give "between 1 and 500",
    ''' which keeps CCounter values 1 through 500. c.CCounter is aliased so that it does not collide
    ''' with jc.CCounter from jc.*. Rows with an unmatched CUser, an unmatched CListID or a missing
    ''' parent are in neither half.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT jc.*, u.UCounter, c.CCounter as OldCustomerId")
        sql.AppendLine("FROM ((tblJobCommission AS jc INNER JOIN tblUser AS u ON jc.CUser = u.UInitial)")
        sql.AppendLine("  INNER JOIN tblCustomer c on jc.CListID = c.CListID)")
        sql.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        sql.AppendLine("where jc.[" & m_CounterField & "] between " & CStr(m_CounterStart) & " and " & CStr(m_CounterStop) & "")
        sql.AppendLine("union all")
        sql.AppendLine("SELECT jc.*, u.UCounter, c.CCounter as OldCustomerId")
        sql.AppendLine("FROM (tblJobCommission AS jc INNER JOIN tblUser AS u ON jc.CUser = u.UInitial)")
        sql.AppendLine("  INNER JOIN tblCustomer c on jc.CListID = c.CListID")
        sql.AppendLine("WHERE c.CParentRefID is null and jc.[" & m_CounterField & "] between " & CStr(m_CounterStart) & " and " & CStr(m_CounterStop) & ";")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Only CType is converted: null and "Production" give 0, and any other value, such as
    ''' "Service", gives 1. A DBNull value is never handed to the base builder, so no SQL is built
    ''' for it. CType is never skipped this way because every branch sets it.
    ''' </summary>
    Protected Overrides Sub Build_Sql_For_Field(ByRef pTxFld As TxField, pSourceValue As Object)
        ' build the sql statement to be used in the insert statement.

        Dim newValue As Object = DBNull.Value

        Select Case pTxFld.TargetFieldName
            Case "CType"
                If IsDBNull(pSourceValue) Then
                    newValue = 0

                ElseIf pSourceValue = "Production" Then
                    newValue = 0

                Else
                    newValue = 1

                End If

            Case Else
                newValue = pSourceValue

        End Select

        If Not IsDBNull(newValue) Then
            MyBase.Build_Sql_For_Field(pTxFld, newValue)

        End If

    End Sub

    ''' <summary>
    ''' Needs tblCustomer already migrated with its OldCustomerId column still present. Rows without
    ''' a match keep a null CustomerId.
    ''' </summary>
    Public Overrides Function Finally_Do_This() As String
        ' This is run after the Insert Into statement in case there is other work to be done.

        Dim sql As New StringBuilder

        ' need to update the current record with the customer id.
        sql.AppendLine("update tblJobCommission set CustomerId = cu.CustomerId")
        sql.AppendLine("from tblJobCommission as co inner join tblCustomer as cu on co.OldCustomerId = cu.OldCustomerId;")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' OldCustomerId is dropped only here, after Finally_Do_This has used it, and its index goes
    ''' first. WITH CHECK validates existing rows, so every CustomerId must exist in tblCustomer and
    ''' every UserID must exist in tblUser.UserId.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DROP INDEX IX_tblJobCommission_OldCustomerId ON tblJobCommission;")
        sql.AppendLine("alter table tblJobCommission drop column OldCustomerId;")
        sql.AppendLine("alter table tblJobCommission alter column CustomerId [uniqueidentifier] NOT NULL;")

        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobCommission_CustomerId] ON [dbo].[tblJobCommission] ([CustomerId] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobCommission_UserID] ON [dbo].[tblJobCommission] ([UserID] ASC) ON [PRIMARY];")

        sql.AppendLine("ALTER TABLE [dbo].[tblJobCommission]  WITH CHECK ADD  CONSTRAINT [FK_tblJobCommission_tblCustomer] FOREIGN KEY([CustomerId])")
        sql.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblJobCommission] CHECK CONSTRAINT [FK_tblJobCommission_tblCustomer];")

        sql.AppendLine("ALTER TABLE [dbo].[tblJobCommission]  WITH CHECK ADD  CONSTRAINT [FK_tblJobCommission_tblUser] FOREIGN KEY([UserId])")
        sql.AppendLine("REFERENCES [dbo].[tblUser]([UserId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblJobCommission] CHECK CONSTRAINT [FK_tblJobCommission_tblUser];")

        Return sql.ToString

    End Function

End Class

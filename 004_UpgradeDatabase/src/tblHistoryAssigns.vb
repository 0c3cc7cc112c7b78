' Migrates tblHistoryAssigns rows into a GUID-keyed target and links each one to its history
' record. Source HCounter lands in a temporary OldHistoryId column, and Finally_Do_This turns it
' into HistoryId by joining tblHistory. Indexes_And_Foreign_Keys then removes the temporary column
' and adds the foreign key, so the update must come first.
Imports System.Text
''' <summary>Handle tblHistoryAssigns</summary>
Public Class tblHistoryAssigns
    Inherits TableBase

#Region "Constructor"

    ''' <summary>
    ''' Registers uspAppendHistory with the base class and sets its UseDefaultIfNull flag.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblHistoryAssigns", pSource, pTarget)
        DependentProcs.Add("uspAppendHistory")
        UseDefaultIfNull = True
    End Sub

#End Region

#Region "Method Overrides"

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New StringBuilder

        ' Remove the table and all associated indexes and constraints
        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sql.AppendLine("CREATE TABLE [dbo].[tblHistoryAssigns](")
        sql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblHistoryAssigns_Id] DEFAULT (newid()),")
        sql.AppendLine("    [HistoryId] [uniqueidentifier] NULL,")
        ' SchedUser can never be NULL; an insert that omits it gets the column's DEFAULT.
        sql.AppendLine("    [SchedUser] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblHistoryAssigns_SchedUser] DEFAULT (''),")
        sql.AppendLine("    [OldHistoryId] [int] NULL,")
        sql.AppendLine("    CONSTRAINT [PK_tblHistoryAssigns] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryAssigns_OldHistoryId] ON [dbo].[tblHistoryAssigns] ([OldHistoryId] ASC) ON [PRIMARY];")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the column map from the source schema through a query that returns no rows. HCounter
    ''' becomes OldHistoryId, CListID gets an empty target name, and every other column keeps its
    ''' own name.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        ' called after the target table has been created
        ' we use the target column properties to complete the object properties
        Dim rv As New Hashtable
        Dim sql As String = "select top 1 * from [" & TableName & "] where 1 = 2"
        Using ds As DataTable = m_Source.Execute_DataTable(sql)
            For Each c As DataColumn In ds.Columns
                Select Case c.ColumnName
                    Case "HCounter"
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, "OldHistoryId"))
                    Case "CListID"
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, ""))
                    Case Else
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, c.ColumnName))
                End Select
            Next
        End Using
        Return rv
    End Function

    ''' <summary>
    ''' Uses the same customer split as tblHistory and tblHistoryAssetUsage, over all rows with no
    ''' HCounter range: it reads assignments of history rows whose customer has a matched parent or
    ''' has no CParentRefID.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ha.*")
        sql.AppendLine("FROM ((tblHistory AS h INNER JOIN tblHistoryAssigns AS ha ON h.HCounter = ha.HCounter)")
        sql.AppendLine("    INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter)")
        sql.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        sql.AppendLine("union all")
        sql.AppendLine("SELECT ha.*")
        sql.AppendLine("FROM (tblHistory AS h INNER JOIN tblHistoryAssigns AS ha ON h.HCounter = ha.HCounter)")
        sql.AppendLine("    INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter")
        sql.AppendLine("WHERE c.CParentRefID is null;")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Fills HistoryId from the tblHistory row with the same OldHistoryId. It depends on tblHistory
    ''' still having that column, so it must run before tblHistory's Indexes_And_Foreign_Keys.
    ''' </summary>
    Public Overrides Function Finally_Do_This() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("update tblHistoryAssigns set HistoryId = h.HistoryId")
        sb.AppendLine("from tblHistoryAssigns as x inner join tblHistory as h on h.OldHistoryId = x.OldHistoryId;")
        Return sb.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        ' The index is dropped before its column because SQL Server will not drop an indexed
        ' column. The NOT NULL change that follows fails if Finally_Do_This left any HistoryId
        ' NULL.
        sql.AppendLine("DROP INDEX IX_tblHistoryAssigns_OldHistoryId ON tblHistoryAssigns;")
        sql.AppendLine("alter table tblHistoryAssigns drop column OldHistoryId;")
        sql.AppendLine("alter table tblHistoryAssigns alter column HistoryId [uniqueidentifier] NOT NULL;")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryAssigns_HistoryId] ON [dbo].[tblHistoryAssigns] ([HistoryId] ASC) ON [PRIMARY];")
        sql.AppendLine("ALTER TABLE [dbo].[tblHistoryAssigns]  WITH CHECK ADD  CONSTRAINT [FK_tblHistoryAssigns_tblHistory] FOREIGN KEY([HistoryId])")
        sql.AppendLine("    REFERENCES [dbo].[tblHistory]([HistoryId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblHistoryAssigns] CHECK CONSTRAINT [FK_tblHistoryAssigns_tblHistory];")

        Return sql.ToString
    End Function
#End Region

End Class

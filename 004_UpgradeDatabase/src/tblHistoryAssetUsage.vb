' Migrates tblHistoryAssetUsage rows into a GUID-keyed target and links each row to its history
' record through a temporary OldHistoryId column. Get_Field_List maps HCounter into that column
' and AssetID into AssetName, and Select_Data_Sql reads the rows. Finally_Do_This sets HistoryId
' by matching OldHistoryId against tblHistory. Indexes_And_Foreign_Keys then drops the temporary
' column and adds the key to tblHistory, so it must come after that update.
Imports System.Text
''' <summary>Handle tblHistoryAssetUsage</summary>
Public Class tblHistoryAssetUsage
    Inherits TableBase

#Region "Constructor"

    ''' <summary>
    ''' Registers uspAppendHistory with the base class. Unlike tblHistory and tblHistoryAssigns,
    ''' this class leaves UseDefaultIfNull unset.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblHistoryAssetUsage", pSource, pTarget)
        DependentProcs.Add("uspAppendHistory")
    End Sub

#End Region

#Region "Method Overrides"

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New StringBuilder

        ' Remove the table and all associated indexes and constraints
        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sql.AppendLine("CREATE TABLE [dbo].[tblHistoryAssetUsage](")
        sql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblHistoryAssetUsage_Id] DEFAULT (newid()),")
        sql.AppendLine("    [HistoryId] [uniqueidentifier] NULL,")
        sql.AppendLine("    [AssetName] [nvarchar](50) NULL,")
        sql.AppendLine("    [ULocation] [nvarchar](50) NULL,")
        sql.AppendLine("    [UNotes] [nvarchar](max) NULL,")
        sql.AppendLine("    [UServiced] [smallint] NOT NULL CONSTRAINT [DF_tblHistoryAssetUsage_UServiced] DEFAULT ((0)),")
        ' Adds AUUDF1 through AUUDF12 as twelve nullable nvarchar(255) columns.
        For i As Integer = 1 To 12
            sql.AppendLine("    [AUUDF" & i.ToString & "] [nvarchar](255) NULL,")
        Next
        sql.AppendLine("    [OldHistoryId] [int] NULL,")
        sql.AppendLine("    CONSTRAINT [PK_tblHistoryAssetUsage] PRIMARY KEY CLUSTERED ([Id] Asc)) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryAssetUsage_OldHistoryId] ON [dbo].[tblHistoryAssetUsage] ([OldHistoryId] ASC) ON [PRIMARY];")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Maps source columns to target columns using the source table's schema, read through a query
    ''' whose WHERE clause never matches, so no rows come back. HCounter feeds OldHistoryId, AssetID
    ''' is renamed to AssetName, CListID and UCounter get empty target names, and every other column
    ''' keeps its own name.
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
                    Case "AssetID"
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, "AssetName"))
                    Case "CListID", "UCounter"
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, ""))
                    Case Else
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, c.ColumnName))
                End Select
            Next
        End Using
        Return rv
    End Function

    ''' <summary>
    ''' Reads every usage row, with no HCounter range, whose history row's customer either has a
    ''' parent matched by CListID or has no CParentRefID at all; this is the same customer split
    ''' tblHistory uses. Rows that fail both tests, or that have no history or customer row, are not
    ''' read.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT hu.*")
        sql.AppendLine("FROM ((tblHistory AS h INNER JOIN tblHistoryAssetUsage AS hu ON h.HCounter = hu.HCounter)")
        sql.AppendLine("    INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter)")
        sql.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        sql.AppendLine("union all")
        sql.AppendLine("SELECT hu.*")
        sql.AppendLine("FROM (tblHistory AS h INNER JOIN tblHistoryAssetUsage AS hu ON h.HCounter = hu.HCounter)")
        sql.AppendLine("    INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter")
        sql.AppendLine("WHERE c.CParentRefID is null;")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Joins on tblHistory.OldHistoryId, so it must run before tblHistory's
    ''' Indexes_And_Foreign_Keys drops that column. A usage row whose history row was not migrated
    ''' keeps a NULL HistoryId.
    ''' </summary>
    Public Overrides Function Finally_Do_This() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("update tblHistoryAssetUsage set HistoryId = h.HistoryId")
        sb.AppendLine("from tblHistoryAssetUsage as x inner join tblHistory as h on h.OldHistoryId = x.OldHistoryId;")
        Return sb.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        ' The index goes before its column because SQL Server will not drop an indexed column.
        sql.AppendLine("DROP INDEX IX_tblHistoryAssetUsage_OldHistoryId ON tblHistoryAssetUsage;")
        sql.AppendLine("alter table tblHistoryAssetUsage drop column OldHistoryId;")
        ' Setting HistoryId NOT NULL fails while any row still has a NULL HistoryId, and the
        ' foreign key added below needs every value to exist in tblHistory.HistoryId.
        sql.AppendLine("alter table tblHistoryAssetUsage alter column HistoryId [uniqueidentifier] NOT NULL;")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryAssetUsage_HistoryId] ON [dbo].[tblHistoryAssetUsage] ([HistoryId] ASC) ON [PRIMARY];")
        sql.AppendLine("ALTER TABLE [dbo].[tblHistoryAssetUsage]  WITH CHECK ADD  CONSTRAINT [FK_tblHistoryAssetUsage_tblHistory] FOREIGN KEY([HistoryId])")
        sql.AppendLine("    REFERENCES [dbo].[tblHistory]([HistoryId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblHistoryAssetUsage] CHECK CONSTRAINT [FK_tblHistoryAssetUsage_tblHistory];")

        Return sql.ToString
    End Function
#End Region

End Class

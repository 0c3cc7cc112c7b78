''' <summary>
''' Builds the SQL Server definition of the marketing campaign table and supplies the column map
''' used when its rows are copied from the source database. The constructor registers the table
''' name, plus the tables, procedure, view and trigger listed as dependents, in the base class
''' lists. Create_Table_Sql drops the existing object while it builds the script. Get_Field_List
''' first purges blank-campaign rows from the source, then reads the source column names and pairs
''' each with a target column.
''' </summary>
Public Class tblMarketing
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblMarketing", pSource, pTarget)
        DependentTables.Add("tblCustomer")
        DependentTables.Add("tblProspect")
        DependentProcs.Add("uspAppendHistory")
        DependentViews.Add("vwOutlookContacts")
        DependentTriggers.Add("trgMarketing")
        UseDefaultIfNull = True
    End Sub

    ''' <summary>
    ''' The version argument is never consulted, so the table script is produced on every call,
    ''' unlike the version-gated procedure builders.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        ' The drop happens here, when the text is built, not when the returned script runs; the
        ' returned SQL holds no drop statement of its own.
        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblMarketing](")
        sb.AppendLine("    [MarketingId] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblMarketing_MarketingId] DEFAULT (newid()),")
        sb.AppendLine("    [MCampaign] [nvarchar](50) NULL,")
        sb.AppendLine("    [MType] [smallint] NOT NULL CONSTRAINT [DF_tblMarketing_MType] DEFAULT ((0)),")
        sb.AppendLine("    [MCategory] [nvarchar](50) NULL,")
        sb.AppendLine("    [MDescription] [nvarchar](max) NULL,")
        sb.AppendLine("    [MStartDate] [datetime] NULL,")
        sb.AppendLine("    [MEndDate] [datetime] NULL,")
        sb.AppendLine("    [MLetterPostCard] [nvarchar](50) NULL,")
        sb.AppendLine("    [MCorrespondence] [smallint] NOT NULL CONSTRAINT [DF_tblMarketing_MCorrespondence] DEFAULT ((1)),")
        sb.AppendLine("    [MCostDesign] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblMarketing_MCostDesign] DEFAULT ((0)),")
        sb.AppendLine("    [MCostPaper] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblMarketing_MCostPaper] DEFAULT ((0)),")
        sb.AppendLine("    [MCostPrinting] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblMarketing_MCostPrinting] DEFAULT ((0)),")
        sb.AppendLine("    [MCostPostage] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblMarketing_MCostPostage] DEFAULT ((0)),")
        sb.AppendLine("    [MCostLabor] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblMarketing_MCostLabor] DEFAULT ((0)),")
        sb.AppendLine("    [MCostOther] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblMarketing_MCostOther] DEFAULT ((0)),")
        sb.AppendLine("    [MCostTotal] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblMarketing_MCostTotal] DEFAULT ((0)),")
        sb.AppendLine("    [MCostNotes] [nvarchar](max) NULL,")
        sb.AppendLine("    [MIsActive] [smallint] NOT NULL CONSTRAINT [DF_tblMarketing_MIsActive] DEFAULT ((-1)),")
        sb.AppendLine("    [MFilter] [nvarchar](max) NULL,")
        sb.AppendLine("    [MSort] [nvarchar](max) NULL,")
        sb.AppendLine("    [MMailMergeTemplate] [nvarchar](255) NULL,")
        ' SQL Server fills a timestamp column on each write, and an insert cannot give it a value.
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblMarketing] PRIMARY KEY CLUSTERED ([MarketingId] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        ' The unique index forbids repeated campaign names and lets at most one row have a NULL
        ' campaign.
        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblMarketing_MCampaign] ON [dbo].[tblMarketing] ([MCampaign] Asc) ON [PRIMARY];")

        Return sb.ToString()

    End Function

    Protected Overrides Function Get_Field_List() As Hashtable
        ' Runs against the source before its columns are read and deletes the rows whose MCampaign
        ' passes this blank test, so they are never copied and cannot collide under the target's
        ' unique campaign index.
        Dim sql As String = "delete from [" & TableName & "] where MCampaign & '' = ''"
        m_Source.Execute_Sql(sql)
        Dim htFields As New Hashtable
        ' The always-false condition returns no rows, only the column schema.
        sql = "select top 1 * from [" & TableName & "] where 1 = 2"
        Using dt As DataTable = m_Source.Execute_DataTable(sql)
            For Each clm As DataColumn In dt.Columns
                ' Every column maps to a target column of the same name except MCounter, which is
                ' given String.Empty; DataTable column names are unique, so Hashtable.Add never
                ' meets a duplicate key.
                Select Case clm.ColumnName
                    Case "MCounter"
                        htFields.Add(clm.ColumnName, New TxField(clm.ColumnName, String.Empty))
                    Case Else
                        htFields.Add(clm.ColumnName, New TxField(clm.ColumnName, clm.ColumnName))
                End Select
            Next
        End Using

        Return htFields
    End Function

End Class

' Builds the SQL that moves QA survey question rows into a new table and links each one to a
' migrated correspondence row. The source query reads questions through their customer's CListID.
' Finally_Do_This turns that CListID into a CorrespondenceId, relying on
' tblCorrespondence.CustomerId having been set first. Indexes_And_Foreign_Keys then drops CListID,
' makes CorrespondenceId required and adds the cascading foreign key.
Imports System.Data
Imports System.Text
Imports MiroRia.Database.ConnectionProvider

Public Class tblCorrespondenceQASurveyQuestions
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblCorrespondenceQASurveyQuestions", pSource, pTarget)
        ' Turns on the base class's UseDefaultIfNull option for this table.
        UseDefaultIfNull = True
    End Sub


    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New StringBuilder
        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sql.AppendLine("CREATE TABLE [dbo].[tblCorrespondenceQASurveyQuestions](")
        sql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblCorrespondenceQASurveyQuestions_Id]  DEFAULT (newid()),")
        sql.AppendLine("    [CorrespondenceId] [uniqueidentifier] NULL,")
        sql.AppendLine("    [QAQuestion] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblCorrespondenceQASurveyQuestions_QAQuestion]  DEFAULT (''),")
        sql.AppendLine("    [QAScore] [smallint] NOT NULL CONSTRAINT [DF_tblCorrespondenceQASurveyQuestions_QAScore]  DEFAULT ((0)),")
        sql.AppendLine("    [QuestionTimestamp] [datetime] NOT NULL CONSTRAINT [DF_tblCorrespondenceQASurveyQuestions_QuestionTimestamp] DEFAULT (getdate()),")
        sql.AppendLine("    [CListID] [nvarchar](50) NULL,")
        sql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sql.AppendLine("    CONSTRAINT [PK_tblCorrespondenceQASurveyQuestions] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCorrespondenceQASurveyQuestions_CListId] ON [dbo].[tblCorrespondenceQASurveyQuestions] ([CListID] Asc) ON [PRIMARY];")

        Return sql.ToString
    End Function


    Protected Overrides Function Get_Field_List() As Hashtable
        Dim fields As New Hashtable
        ' The false WHERE clause returns only the schema, and the literal QuestionTimestamp column
        ' adds that field to the list even though the source has no such column.
        Dim sql As String = "select top 1 *, 0 as QuestionTimestamp from [" & TableName & "] where 1 = 2"
        Using readerTable As DataTable = m_Source.Execute_DataTable(sql)
            For Each dc As DataColumn In readerTable.Columns
                Select Case dc.ColumnName
                    Case "QAQID"
                        ' QAQID gets an empty target name, so its value is not mapped to any
                        ' target column and the new Id comes from newid().
                        fields.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
                    Case Else
                        fields.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using


        Return fields
    End Function


    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder
        ' QuestionTimestamp is built as QAQID seconds after 1900-01-01, so the order of the old
        ' IDs is kept. For example, QAQID 90 gives 1900-01-01 00:01:30.
        sql.AppendLine("SELECT q.QAQID, DateAdd('s',q.[QAQID],'1900-01-01') AS QuestionTimestamp, q.CListID, q.QAQuestion, q.QAScore")
        sql.AppendLine("FROM (tblCorrespondenceQASurveyQuestions AS q INNER JOIN tblCustomer AS cu ON q.CListID = cu.CListID) ")
        ' The join to tblCorrespondence keeps only questions whose customer has at least one
        ' correspondence row. The GROUP BY then folds the repeated rows this join produces back to
        ' one row per question.
        sql.AppendLine("    INNER JOIN tblCorrespondence AS c ON cu.CListID = c.CListID")
        sql.AppendLine("GROUP BY q.QAQID, q.CListID, q.QAQuestion, q.QAScore")
        sql.AppendLine("ORDER BY q.QAQID;")

        Return sql.ToString
    End Function


    Public Overrides Function Finally_Do_This() As String
        Dim sql As New StringBuilder

        ' Matches each question to correspondence through the customer: CListId finds the
        ' tblCustomer row, and its CustomerId finds tblCorrespondence rows.
        sql.AppendLine("update tblCorrespondenceQASurveyQuestions set CorrespondenceId = c.Id")
        sql.AppendLine("from (tblCorrespondenceQASurveyQuestions as q inner join tblCustomer as cu on q.CListId = cu.CListId)")
        sql.AppendLine("    inner join tblCorrespondence as c on cu.CustomerId = c.CustomerId")

        Return sql.ToString
    End Function


    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DROP INDEX IX_tblCorrespondenceQASurveyQuestions_CListId ON tblCorrespondenceQASurveyQuestions;")
        sql.AppendLine("alter table tblCorrespondenceQASurveyQuestions drop column CListID;")
        ' Making CorrespondenceId NOT NULL succeeds only if Finally_Do_This gave every remaining
        ' row a CorrespondenceId.
        sql.AppendLine("alter table tblCorrespondenceQASurveyQuestions alter column CorrespondenceId [uniqueidentifier] NOT NULL;")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCorrespondenceQASurveyQuestions_CorrespondenceId] ON [dbo].[tblCorrespondenceQASurveyQuestions] ([CorrespondenceId] Asc) ON [PRIMARY];")
        ' ON DELETE CASCADE removes a correspondence row's survey questions when that row is
        ' deleted.
        sql.AppendLine("ALTER TABLE [dbo].[tblCorrespondenceQASurveyQuestions] WITH CHECK ADD CONSTRAINT [FK_tblCorrespondenceQASurveyQuestions_tblCorrespondence] FOREIGN KEY([CorrespondenceId]) REFERENCES [dbo].[tblCorrespondence] ([Id]) ON DELETE CASCADE;")
        sql.AppendLine("ALTER TABLE [dbo].[tblCorrespondenceQASurveyQuestions] CHECK CONSTRAINT [FK_tblCorrespondenceQASurveyQuestions_tblCorrespondence]")

        Return sql.ToString
    End Function

End Class

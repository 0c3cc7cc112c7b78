' Rebuilds the survey question table and copies the question text from the source. Get_Field_List
' gives an empty target name to the identity column, so the target numbers its own rows.
' Select_Data_Sql reads only QQuestion, in alphabetical order. Insert_Initial_Data writes two
' placeholder questions straight to the target.
Imports System.Text
Public Class tblQASurveyQuestions
    Inherits TableBase

    Public Sub New(ByRef pSource As Database,
                   ByRef pTarget As Database)

        MyBase.New("tblQASurveyQuestions", pSource, pTarget)

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder

        Drop_Object()
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblQASurveyQuestions](")
        ' IDENTITY(1,1) numbers the rows 1, 2, 3 and so on in the target. The column cannot be
        ' given values in an ordinary insert.
        strSql.AppendLine("    [QID] [int] IDENTITY(1,1) NOT NULL,")                            '  1  QID
        strSql.AppendLine("    [QQuestion] [nvarchar](255) NULL,")                             '  2  QQuestion
        strSql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        strSql.AppendLine("    CONSTRAINT [PK_tblQASurveyQuestions] PRIMARY KEY CLUSTERED ([QID] ASC)) ON [PRIMARY]")
        Return strSql.ToString
    End Function

    Protected Overrides Function Get_Field_List() As Hashtable
        Dim blnQIDFound As Boolean = True
        Dim htFieldList As New Hashtable
        Dim strSql As String = "select top 1 * from [" & TableName & "] where 1 = 2"
        Using dt = m_Source.Execute_DataTable(strSql)
            For Each col As DataColumn In dt.Columns
                ' The comparison reads True = Contains("QID"), so any column whose name contains
                ' "QID" gets an empty target name. For example, QID gets an empty target, while
                ' QQuestion maps to QQuestion. Contains is case-sensitive, so a column named "qid"
                ' would not match.
                If blnQIDFound = col.ColumnName.Contains("QID") Then
                    Dim tf As New TxField(col.ColumnName, "")
                    htFieldList.Add(col.ColumnName, tf)
                Else
                    Dim tf As New TxField(col.ColumnName, col.ColumnName)
                    htFieldList.Add(col.ColumnName, tf)
                End If
            Next
        End Using

        Return htFieldList
    End Function

    Protected Overrides Function Select_Data_Sql() As String
        Dim strSql As New StringBuilder

        ' Only QQuestion is selected, and there is no counter range, so every source question is
        ' read in a single pass sorted by text.
        strSql.AppendLine("SELECT QQuestion ")
        strSql.AppendLine("FROM tblQASurveyQuestions")
        strSql.AppendLine("ORDER BY QQuestion")
        Return strSql.ToString
    End Function

    Public Overrides Sub Insert_Initial_Data()
        Dim strSql As New StringBuilder
        '   Insert two sample questions
        strSql.AppendLine("insert into tblQASurveyQuestions (QQuestion) values ('1.) Type quality assurance survey question #1 here.');")
        strSql.AppendLine("insert into tblQASurveyQuestions (QQuestion) values ('2.) Type quality assurance survey question #2 here.');")
        ' Both inserts are sent to the target as one batch. On a freshly created table, the
        ' identity column numbers them 1 and 2.
        m_Target.Execute_Sql(strSql.ToString)

    End Sub

End Class

''' <summary>
''' Moves to-do rows from the source tblToDo into a new schema that links each row to a user by
''' integer id. Create_Table_Sql builds a table keyed by GUID, with a UserId index and a foreign key
''' to tblUser. Select_Data_Sql resolves each row's login to a user through a join. Get_Field_List
''' maps the source columns plus a computed UserId to target columns, and it maps the two old login
''' and counter columns with an empty second argument.
''' </summary>
Public Class tblToDo
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblToDo", pSource, pTarget)
        UseDefaultIfNull = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder

        ' Drop_Object is called before the script text exists, so it runs even if the returned
        ' script is never executed.
        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblToDo](")
        ' New rows get a GUID from newid(), and RowVer is filled in by the server as a timestamp,
        ' so neither needs a value from the copy.
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblToDo_Id] DEFAULT (newid()),")
        sb.AppendLine("    [UserId] [int] NOT NULL CONSTRAINT [DF_tblToDo_UserId]  DEFAULT ((0)),")
        sb.AppendLine("    [TDueDate] [datetime] NOT NULL CONSTRAINT [DF_tblToDo_TDueDate]  DEFAULT (getdate()),")
        sb.AppendLine("    [TDescription] [nvarchar](max) NULL,")
        sb.AppendLine("    [TPriority] [tinyint] NOT NULL CONSTRAINT [DF_tblToDo_TPriority]  DEFAULT ((0)),")
        sb.AppendLine("    [TComplete] [smallint] NOT NULL CONSTRAINT [DF_tblToDo_TComplete]  DEFAULT ((0)),")
        sb.AppendLine("    [TCreateLogin] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblToDo_TCreateLogin]  DEFAULT (''),")
        sb.AppendLine("    [TCreateDateTime] [datetime] NOT NULL CONSTRAINT [DF_tblToDo_TCreateDateTime]  DEFAULT (getdate()),")
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblToDo] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblToDo_UserId] ON [dbo].[tblToDo] ([UserId] ASC) ON [PRIMARY];")
        
        ' The script creates the foreign key WITH CHECK and then enables it with CHECK CONSTRAINT.
        ' Every copied UserId must therefore already exist in tblUser.UserId, or the later inserts
        ' fail.
        sb.AppendLine("ALTER TABLE [dbo].[tblToDo]  WITH CHECK ADD  CONSTRAINT [FK_tblToDo_tblUser] FOREIGN KEY([UserId])")
        sb.AppendLine("REFERENCES [dbo].[tblUser] ([UserId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblToDo] CHECK CONSTRAINT [FK_tblToDo_tblUser];")

        Create_Table_Sql = sb.ToString

    End Function

    Protected Overrides Function Get_Field_List() As Hashtable
        Dim fields As New Hashtable

        ' The condition 1 = 2 returns no rows, only the schema. The constant "0 as UserId" adds a
        ' UserId column that the source table lacks, matching the alias in Select_Data_Sql.
        Dim sql As String = "select top 1 *, 0 as UserId from [" & TableName & "] where 1 = 2"
        Using dt As DataTable = m_Source.Execute_DataTable(sql)
            For Each col As DataColumn In dt.Columns
                Select Case col.ColumnName
                    ' TCounter and TLoginID are given String.Empty instead of their own name as
                    ' the second TxField argument. Every other column is mapped to the same name.
                    Case "TCounter"
                        fields.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))
                    Case "TLoginID"
                        fields.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))
                    Case Else
                        fields.Add(col.ColumnName, New TxField(col.ColumnName, col.ColumnName))
                End Select
            Next
        End Using

        Return fields

    End Function

    Protected Overrides Function Select_Data_Sql() As String

        Dim sb As New System.Text.StringBuilder

        ' UCounter is aliased to UserId so it matches the extra column named in Get_Field_List.
        sb.AppendLine("SELECT t.*, u.UCounter as UserId")
        ' The inner join drops any to-do whose TLoginID matches no UInitial. If two users share an
        ' initial, each such to-do appears once per matching user.
        sb.AppendLine("FROM tblToDo AS t INNER JOIN tblUser AS u on t.TLoginID = u.UInitial;")

        Select_Data_Sql = sb.ToString

    End Function

End Class

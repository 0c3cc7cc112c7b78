''' <summary>
''' Defines two tables for a user's saved search setup. tblUserSearchSetup holds a user and search
''' type. tblUserSearchSetupColumns holds that setup's named, ordered columns, linked by SetupId.
''' Both constructors mark their tables as new, and the parent lists the child in DependentTables.
''' Each Create_Table_Sql calls Drop_Object and returns its create statement, then a foreign key,
''' then an Id default added by ALTER.
''' </summary>
Public Class tblUserSearchSetup
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)
        ' Registered because tblUserSearchSetupColumns holds a foreign key on SetupId that
        ' references this table's Id.
        DependentTables.Add("tblUserSearchSetupColumns")

        ' CREATE NEW TABLE
        Me.IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sbSql.AppendLine("CREATE TABLE [dbo].[tblUserSearchSetup](")
        ' Id is declared without a default here; the newid() default is attached by the separate
        ' ALTER at the end of the script, which has the same effect as an inline default.
        sbSql.AppendLine("[Id] [uniqueidentifier] NOT NULL,")
        sbSql.AppendLine("[UserId] [int] NOT NULL,")
        sbSql.AppendLine("[SearchType] [nvarchar](255) NOT NULL,")
        sbSql.AppendLine("[RowVer] [timestamp] NOT NULL,")
        sbSql.AppendLine("CONSTRAINT [PK_tblUserSearchSetup] PRIMARY KEY CLUSTERED ")
        sbSql.AppendLine("(")
        sbSql.AppendLine("[Id] Asc")
        ' These WITH options are SQL Server's own defaults written out; IGNORE_DUP_KEY = OFF makes
        ' an insert with a duplicate Id fail instead of being skipped.
        sbSql.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
        sbSql.AppendLine(") ON [PRIMARY];")

        ' UserId must match an existing tblUser.UserId, so search setups can only be saved for
        ' existing users.
        sbSql.AppendLine("ALTER TABLE [dbo].[tblUserSearchSetup]  WITH CHECK ADD  CONSTRAINT [FK_tblUserSearchSetup_tblUser] FOREIGN KEY([UserId])")
        sbSql.AppendLine("REFERENCES [dbo].[tblUser]([UserId]);")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblUserSearchSetup] CHECK CONSTRAINT [FK_tblUserSearchSetup_tblUser];")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblUserSearchSetup] ADD  CONSTRAINT [DF_tblUserSearchSetup_Id]  DEFAULT (newid()) FOR [Id];")

        Return sbSql.ToString()

    End Function

End Class

''' <summary>
''' Child table of tblUserSearchSetup; its script can only succeed once the parent exists, since its
''' foreign key references tblUserSearchSetup.Id.
''' </summary>
Public Class tblUserSearchSetupColumns
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)

        ' CREATE NEW TABLE
        Me.IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sbSql.AppendLine("CREATE TABLE [dbo].[tblUserSearchSetupColumns](")
        sbSql.AppendLine("[Id] [uniqueidentifier] NOT NULL,")
        ' SetupId is NOT NULL, so every column row must belong to an existing setup; SortOrder has
        ' no default and must be supplied on insert.
        sbSql.AppendLine("[SetupId] [uniqueidentifier] NOT NULL,")
        sbSql.AppendLine("[ColumnName] [nvarchar](255) NOT NULL,")
        sbSql.AppendLine("[ColumnDisplayName] [nvarchar](255) NOT NULL,")
        sbSql.AppendLine("[SortOrder] [int] NOT NULL,")
        sbSql.AppendLine("[RowVer] [timestamp] NOT NULL,")
        sbSql.AppendLine("CONSTRAINT [PK_tblUserSearchSetupColumns] PRIMARY KEY CLUSTERED ")
        sbSql.AppendLine("(")
        sbSql.AppendLine("[Id] Asc")
        sbSql.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
        sbSql.AppendLine(") ON [PRIMARY];")

        sbSql.AppendLine("ALTER TABLE [dbo].[tblUserSearchSetupColumns]  WITH CHECK ADD  CONSTRAINT [FK_tblUserSearchSetupColumns_tblUserSearchSetup] FOREIGN KEY([SetupId])")
        sbSql.AppendLine("REFERENCES [dbo].[tblUserSearchSetup]([Id]);")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblUserSearchSetupColumns] CHECK CONSTRAINT [FK_tblUserSearchSetupColumns_tblUserSearchSetup];")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblUserSearchSetupColumns] ADD  CONSTRAINT [DF_tblUserSearchSetupColumns_Id]  DEFAULT (newid()) FOR [Id];")

        Return sbSql.ToString()

    End Function

End Class

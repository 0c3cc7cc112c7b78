''' <summary>
''' Builds tblSetupUDFFormatType: an identity key plus seven groups of twelve format columns, 84 in
''' all, each NOT NULL with a default of 'Text'. The table is also seeded with a single row.
''' Create_Table_Sql calls Drop_Object and returns the CREATE text. Insert_Initial_Data executes its
''' insert directly on the target, so it needs the table to exist already.
''' </summary>
Public Class tblSetupUDFFormatType
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sbSql.AppendLine("CREATE TABLE [dbo].[tblSetupUDFFormatType](")
        sbSql.AppendLine("    [Id] [int] IDENTITY(1,1) NOT NULL,")

        ' Each loop emits twelve columns for one prefix; i = 1 here yields CUDFFormatType1 with
        ' constraint DF_tblSetupUDFFormatType_CUDFFormatType1. The prefixes must stay distinct so
        ' column and constraint names do not collide.
        For i As Integer = 1 To 12
            sbSql.AppendLine("    [CUDFFormatType" & i.ToString & "] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetupUDFFormatType_CUDFFormatType" & i.ToString & "] DEFAULT ('Text'),")
        Next
        For i As Integer = 1 To 12
            sbSql.AppendLine("    [JUDFFormatType" & i.ToString & "] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetupUDFFormatType_JUDFFormatType" & i.ToString & "] DEFAULT ('Text'),")
        Next
        For i As Integer = 1 To 12
            sbSql.AppendLine("    [PUDFFormatType" & i.ToString & "] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetupUDFFormatType_PUDFFormatType" & i.ToString & "] DEFAULT ('Text'),")
        Next
        For i As Integer = 1 To 12
            sbSql.AppendLine("    [EUDFFormatType" & i.ToString & "] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetupUDFFormatType_EUDFFormatType" & i.ToString & "] DEFAULT ('Text'),")
        Next
        For i As Integer = 1 To 12
            sbSql.AppendLine("    [AUUDFFormatType" & i.ToString & "] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetupUDFFormatType_AUUDFFormatType" & i.ToString & "] DEFAULT ('Text'),")
        Next
        For i As Integer = 1 To 12
            sbSql.AppendLine("    [JItemUDFFormatType" & i.ToString & "] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetupUDFFormatType_JItemUDFFormatType" & i.ToString & "] DEFAULT ('Text'),")
        Next
        For i As Integer = 1 To 12
            sbSql.AppendLine("    [PJItemUDFFormatType" & i.ToString & "] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetupUDFFormatType_PJItemUDFFormatType" & i.ToString & "] DEFAULT ('Text'),")
        Next

        sbSql.AppendLine("    CONSTRAINT [PK_tblSetupUDFFormatType] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        Return sbSql.ToString()
    End Function

    ''' <summary>
    ''' Unlike Create_Table_Sql, which returns text, this runs its SQL immediately through
    ''' m_Target.Execute_Sql.
    ''' </summary>
    Public Overrides Sub Insert_Initial_Data()

        Dim sbSql As New System.Text.StringBuilder

        ' Only CUDFFormatType1 is named, so the other 83 format columns take their 'Text' default;
        ' on a freshly created table IDENTITY(1,1) gives this row Id 1.
        sbSql.AppendLine("insert into tblSetupUDFFormatType (CUDFFormatType1)")
        sbSql.AppendLine("values ('Text')")

        m_Target.Execute_Sql(sbSql.ToString)

    End Sub

End Class

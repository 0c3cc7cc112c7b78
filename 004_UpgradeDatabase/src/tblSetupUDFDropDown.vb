''' <summary>
''' Produces the script for tblSetupUDFDropDown, which stores dropdown item text per UDF with a sort
''' order. The constructor marks the table as new. Create_Table_Sql calls Drop_Object and returns
''' only the CREATE TABLE statement.
''' </summary>
Public Class tblSetupUDFDropDown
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

        sbSql.AppendLine("CREATE TABLE [dbo].[tblSetupUDFDropDown](")
        sbSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupUDFDropDown_Id]  DEFAULT (newid()),")
        sbSql.AppendLine("    [UDF] [nvarchar](50) NOT NULL,")
        ' UDFByTypeId is nullable and this script declares no foreign key for it, so rows are not
        ' tied to tblSetupUDFByType by the database.
        sbSql.AppendLine("    [UDFByTypeId] [uniqueidentifier] NULL,")
        sbSql.AppendLine("    [DropDownItem] [nvarchar](255) NOT NULL,")
        sbSql.AppendLine("    [SortOrder] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDFDropDown_SortOrder] DEFAULT ((0)),")
        ' A timestamp column is SQL Server rowversion: the server sets it on every insert and
        ' update, and inserts must not supply it.
        sbSql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_tblSetupUDFDropDown] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Return sbSql.ToString()

    End Function

End Class

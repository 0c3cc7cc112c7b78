' Builds the script for tblSetupMessageShortcut, which holds shortcut text with an integer sort
' position. Create_Table_Sql calls Drop_Object first and returns the CREATE text.
Option Explicit On
Option Strict On

Public Class tblSetupMessageShortcut
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblSetupMessageShortcut", pSource, pTarget)
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON;")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON;")

    Str.AppendLine("CREATE TABLE [dbo].[tblSetupMessageShortcut](")
    Str.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupMessageShortcut_Id] DEFAULT (newid()),")
    Str.AppendLine("    [ShortcutText] [nvarchar](255) NULL,")
    ' SortOrder defaults to 0, so shortcuts inserted without it all share order 0 and tie with one
    ' another.
    Str.AppendLine("    [SortOrder] [int] NOT NULL CONSTRAINT [DF_tblSetupMessageShortcut_SortOrder] DEFAULT ((0)),")
    Str.AppendLine("    [RowVer] [timestamp] NOT NULL,")
    Str.AppendLine("    CONSTRAINT [PK_tblSetupMessageShortcut] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

    Return Str.ToString
  End Function
End Class

' Returns the script that recreates tblSetupJobException after calling Drop_Object. Unlike
' tblSetupEquipmentType, its unique index is part of the same string, so the table and its index
' are created together in one execution.
Option Explicit On
Option Strict On

Public Class tblSetupJobException
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblSetupJobException", pSource, pTarget)
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON;")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON;")

    Str.AppendLine("CREATE TABLE [dbo].[tblSetupJobException](")
    Str.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupJobException_Id]  DEFAULT (newid()),")
    Str.AppendLine("    [JobException] [nvarchar](40) NOT NULL,")
    Str.AppendLine("    [Active] [smallint] NOT NULL CONSTRAINT [DF_tblSetupJobException_Active] DEFAULT ((0)),")
    Str.AppendLine("    [RowVer] [timestamp] NOT NULL,")
    Str.AppendLine("    CONSTRAINT [PK_tblSetupJobException] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

    ' Placed after the CREATE TABLE because it references the new table. A second row with the
    ' same JobException text is rejected, and since the column is NOT NULL no NULL case arises.
    Str.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblSetupJobException] ON [dbo].[tblSetupJobException] ([JobException] Asc) ON [PRIMARY];")

    Return Str.ToString
  End Function
End Class

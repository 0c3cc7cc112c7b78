' Builds tblSetupEquipmentType in two scripts. Create_Table_Sql invokes Drop_Object and returns
' the table definition, while Indexes_And_Foreign_Keys returns the unique index on Type. The index
' script references the table, so it can only be executed after the table exists.
Option Explicit On
Option Strict On

Public Class tblSetupEquipmentType
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblSetupEquipmentType", pSource, pTarget)
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON;")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON;")

    Str.AppendLine("CREATE TABLE [dbo].[tblSetupEquipmentType](")
    Str.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEquipmentType_Id]  DEFAULT (newid()),")
    Str.AppendLine("    [Type] [nvarchar](50) NULL,")
    ' IsActive is a smallint defaulting to 0, so rows inserted without a value for it start at 0.
    Str.AppendLine("    [IsActive] [smallint] NOT NULL CONSTRAINT [DF_tblSetupEquipmentType_IsActive] DEFAULT ((0)),")
    Str.AppendLine("    [RowVer] [timestamp] NOT NULL,")
    Str.AppendLine("    CONSTRAINT [PK_tblSetupEquipmentType] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

    Return Str.ToString
  End Function
  Protected Overrides Function Indexes_And_Foreign_Keys() As String
    Dim Str As New System.Text.StringBuilder
    ' Type is nullable, so this unique index lets at most one row hold NULL in Type. Inserting a
    ' Type value that is already present fails.
    Str.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblSetupEquipmentType_Type] ON [dbo].[tblSetupEquipmentType] ([Type] Asc) ON [PRIMARY];")
    Return Str.ToString
  End Function
End Class

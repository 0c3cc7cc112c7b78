' Builds the T-SQL that recreates the tblGCalClassColor table. Create_Table_Sql calls the
' inherited Drop_Object, then returns the CREATE script as text without running it.
Option Explicit On
Option Strict On

Public Class tblGCalClassColor
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblGCalClassColor", pSource, pTarget)
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    ' Drop_Object is called for its effect before any SQL text is built. It therefore runs even if
    ' the returned script is never executed.
    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON;")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON;")

    Str.AppendLine("CREATE TABLE dbo.tblGCalClassColor(")
    Str.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblGCalClassColor_Id DEFAULT (newid()),")
    Str.AppendLine("QBName nvarchar(255) NOT NULL,")
    Str.AppendLine("QBListId nvarchar(255) NOT NULL,")
    Str.AppendLine("CKey nvarchar(255) NULL,")
    Str.AppendLine("RowVer timestamp NOT NULL,")
    Str.AppendLine("CONSTRAINT PK_tblGCalClassColor PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")

    Return Str.ToString
  End Function
End Class

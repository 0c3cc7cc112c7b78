' Describes the target's per-user, per-form settings table. The constructor sets the table name
' and base flags, and Create_Table_Sql calls Drop_Object and then returns the create script.
Imports System.Text
Imports MiroRia.SSTable

Public Class tblUserSettings
    Inherits TableBase

#Region "Constructor"

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        ' set table name in base 
        MyBase.New("tblUserSettings", pSource, pTarget)
        UseDefaultIfNull = True
        IsNewTable = True

    End Sub
#End Region

#Region "Public Methods"

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New StringBuilder

        ' drop the table
        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblUserSettings](")
        sb.AppendLine("    [UserId] [int] NOT NULL CONSTRAINT [DF_tblUserSettings_UserId] DEFAULT ((0)),")
        sb.AppendLine("    [FormName] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblUserSettings_FormName] DEFAULT (''),")
        sb.AppendLine("    [Settings] [nvarchar](max) NOT NULL CONSTRAINT [DF_tblUserSettings_Settings] DEFAULT (''),")
        ' The key is the pair of UserId and FormName, so each user has at most one Settings row
        ' per form, and a duplicate pair fails the insert.
        sb.AppendLine("    CONSTRAINT [PK_tblUserSettings] PRIMARY KEY CLUSTERED ([UserId] ASC, [FormName] ASC)) ON [PRIMARY];")

        Return sb.ToString

    End Function

#End Region

End Class

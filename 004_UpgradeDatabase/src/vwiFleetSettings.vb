''' <summary>
''' Creates an indexed view over dbo.raldaVia_Settings in two steps. The CREATE VIEW text is
''' executed immediately through m_Target.Execute_Sql, and only the unique clustered index script on
''' Id is returned. The index can only be built once the view exists, so the returned script must
''' run after this method completes.
''' </summary>
Public Class vwiFleetSettings
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwiFleetSettings", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        Drop_Object()

        ' SCHEMABINDING is required before the unique clustered index below can be built, and it
        ' in turn requires the two-part name dbo.raldaVia_Settings.
        sql.AppendLine("CREATE VIEW [dbo].[vwiFleetSettings] WITH SCHEMABINDING AS")
        sql.AppendLine("    SELECT Id, SyncIntervalMinutes, NumberOfDays")
        sql.AppendLine("    FROM dbo.raldaVia_Settings")

        m_Target.Execute_Sql(sql.ToString)

        'Create index
        sql = New System.Text.StringBuilder
        ' SQL Server requires these session settings when an index is created on a view. With any
        ' of them set differently, the CREATE INDEX fails.
        sql.AppendLine("SET ARITHABORT ON;")
        sql.AppendLine("SET CONCAT_NULL_YIELDS_NULL ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET ANSI_PADDING ON;")
        sql.AppendLine("SET ANSI_WARNINGS ON;")
        sql.AppendLine("SET NUMERIC_ROUNDABORT OFF;")
        sql.AppendLine("CREATE UNIQUE CLUSTERED INDEX [idx_vwiFleetSettings_Id] ON [dbo].[vwiFleetSettings] ([Id] ASC) ON [PRIMARY];")
        Return sql.ToString()
    End Function

End Class

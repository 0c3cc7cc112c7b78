Public Class vwiFleetActivity
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwiFleetActivity", pSource, pTarget)
    Me.IsView = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim sbSql As New System.Text.StringBuilder
    MyBase.Drop_Object()
    ' Schema binding is required for the clustered index, and it blocks changes to these
    ' raldaVia_Activity columns.
    sbSql.AppendLine("CREATE VIEW [dbo].[vwiFleetActivity] WITH SCHEMABINDING AS")
    sbSql.AppendLine("    SELECT Id, CustomerId, HandsetNumber, UInitial, FormName, ActionCode, ActivityData, ActivityTimestamp, Latitude, Longitude, ReceivedTimestamp")
    sbSql.AppendLine("    FROM dbo.raldaVia_Activity")
    ' This is executed here so the view exists before the returned index script runs.
    m_Target.Execute_Sql(sbSql.ToString)

    sbSql = New System.Text.StringBuilder
    ' Creating an index on a view fails unless these session settings are in effect.
    sbSql.AppendLine("SET ARITHABORT ON;")
    sbSql.AppendLine("SET CONCAT_NULL_YIELDS_NULL ON;")
    sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sbSql.AppendLine("SET ANSI_NULLS ON;")
    sbSql.AppendLine("SET ANSI_PADDING ON;")
    sbSql.AppendLine("SET ANSI_WARNINGS ON;")
    sbSql.AppendLine("SET NUMERIC_ROUNDABORT OFF;")
    ' Id must stay unique in raldaVia_Activity. uspGetFleetQueue relies on it to avoid inserting a
    ' queue row twice.
    sbSql.AppendLine("CREATE UNIQUE CLUSTERED INDEX [idx_vwiFleetActivity_Id] ON [dbo].[vwiFleetActivity] ([Id] ASC) ON [PRIMARY];")
    Return sbSql.ToString
  End Function

End Class

''' <summary>
''' For pCheckVerision 1.0.70 or later, creates an indexed view of per-customer job-item totals in
''' two steps. It runs the CREATE VIEW on m_Target itself, then returns the SET options and the
''' unique clustered index for the caller to run once the view exists. Below that version it runs
''' nothing and returns an empty string.
''' </summary>
Public Class vwJobTotalsOnly
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwJobTotalsOnly", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        If New System.Version(pCheckVerision) >= New System.Version("1.0.70") Then
            Drop_Object()
            Sql.AppendLine("CREATE VIEW [dbo].[vwJobTotalsOnly] WITH SCHEMABINDING AS")
            ' Indexed views need SCHEMABINDING, two-part names, COUNT_BIG(*) with GROUP BY, and a
            ' non-nullable SUM argument, hence isnull(JItemAmount,0).
            Sql.AppendLine("SELECT CustomerId, SUM(isnull(JItemAmount,0)) AS Total, COUNT_BIG(*) AS CountOf ")
            Sql.AppendLine("FROM dbo.tblJobItem ")
            Sql.AppendLine("WHERE (JItemPrintOnWO = - 1) AND (JItemGroupType = 'GroupSub' Or JItemGroupType Is Null)")
            Sql.AppendLine("GROUP BY CustomerId;")
            ' CREATE VIEW must be the only statement in its batch, so it runs here alone before
            ' the index script is built.
            m_Target.Execute_Sql(Sql.ToString)
            Sql = New Text.StringBuilder()
            Sql.AppendLine("SET ARITHABORT ON;")
            Sql.AppendLine("SET CONCAT_NULL_YIELDS_NULL ON;")
            Sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
            Sql.AppendLine("SET ANSI_NULLS ON;")
            Sql.AppendLine("SET ANSI_PADDING ON;")
            Sql.AppendLine("SET ANSI_WARNINGS ON;")
            Sql.AppendLine("SET NUMERIC_ROUNDABORT OFF;")
            Sql.AppendLine("CREATE UNIQUE CLUSTERED INDEX [idx_vwJobTotalsOnly_CustomerId] ON [dbo].[vwJobTotalsOnly] ([CustomerId] ASC) ON [PRIMARY];")
        End If
        Return Sql.ToString
    End Function
End Class

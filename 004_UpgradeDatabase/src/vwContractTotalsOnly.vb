' Creates an indexed view with one row per contract, holding the sum and count of its printable
' tblContractItem rows that are sub items or ungrouped. Create_Table_Sql runs the CREATE VIEW
' itself on m_Target and returns only the SET options and index script, so the view already exists
' when that script runs.
Option Strict Off
Option Explicit On

Imports System.Text
Imports SSSettings.AppSettings
Imports ObraVan.Validate


Public Class vwContractTotalsOnly
    Inherits TableBase

#Region "Public Interface"

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("vwContractTotalsOnly", pSource, pTarget)

        IsView = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder()

        If New Version(pCheckVerision) >= New Version("1.0.78") Then

            Drop_Object()

            sb.AppendLine("CREATE VIEW [dbo].[vwContractTotalsOnly] WITH SCHEMABINDING AS")
            ' SQL Server indexed views need SCHEMABINDING, COUNT_BIG(*) alongside GROUP BY, and
            ' SUM over a non-null expression, hence the isnull.
            sb.AppendLine("SELECT ContractId, SUM(isnull(JItemAmount,0)) AS Total, COUNT_BIG(*) AS CountOf ")
            sb.AppendLine("FROM dbo.tblContractItem ")
            sb.AppendLine("WHERE (JItemPrintOnWO = - 1) AND (JItemGroupType = 'GroupSub' Or JItemGroupType Is Null)")
            sb.AppendLine("GROUP BY ContractId;")

            m_Target.Execute_Sql(sb.ToString)

            sb = New StringBuilder

            sb.AppendLine("SET ARITHABORT ON;")
            sb.AppendLine("SET CONCAT_NULL_YIELDS_NULL ON;")
            sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
            sb.AppendLine("SET ANSI_NULLS ON;")
            sb.AppendLine("SET ANSI_PADDING ON;")
            sb.AppendLine("SET ANSI_WARNINGS ON;")
            sb.AppendLine("SET NUMERIC_ROUNDABORT OFF;")

            ' GROUP BY ContractId makes ContractId unique in the view, which a unique clustered
            ' index requires.
            sb.AppendLine("CREATE UNIQUE CLUSTERED INDEX [idx_vwContractTotalsOnly_ContractId] ON [dbo].[vwContractTotalsOnly] ([ContractId] ASC) ON [PRIMARY];")

        End If

        Return sb.ToString

    End Function

#End Region

End Class

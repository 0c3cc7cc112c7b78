' Defines tblSetupRequired, a table of smallint flags, and carries their values over from the
' older tblSetup and tblSetup2 tables. Select_Data_Sql reads nine flags from tblSetup and
' ReqCARAccount from tblSetup2 when both column sets exist; otherwise it returns a query yielding
' no rows. Get_Field_List maps each returned column to the same name in the target. ReqCEMail and
' ReqCSEMail are not read from the source.
Imports System.Text

Public Class tblSetupRequired
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("tblSetupRequired", pSource, pTarget)

		DependentProcs.Add("uspCheckRequiredFields")
		Me.UseDefaultIfNull = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New StringBuilder

		Drop_Object()

		sb.AppendLine("SET ANSI_NULLS ON;")
		sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
		sb.AppendLine("CREATE TABLE [dbo].[tblSetupRequired](")
		sb.AppendLine("    [SCounter] [int] IDENTITY(1,1) NOT NULL,")
		' Every flag is NOT NULL with a default of 0, so an insert naming only some columns, as
		' Insert_Initial_Data does, fills the rest with 0.
		sb.AppendLine("    [ReqCClass] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCClass] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCARAccount] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCARAccount] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCTypeRef] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCTypeRef] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCTermsRef] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCTermsRef] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCSalesRepRef] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCSalesRepRef] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCSalesTaxRef] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCSalesTaxRef] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCMktgCampaign] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCMktgCampaign] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCJobTypeRef] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCJobTypeRef] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCJobDesc] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCJobDesc] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCJobInvoice] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCJobInvoice] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCEMail] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCEMail] DEFAULT ((0)),")
		sb.AppendLine("    [ReqCSEMail] [smallint] NOT NULL CONSTRAINT [DF_tblSetupRequired_ReqCSEMail] DEFAULT ((0)),")
		sb.AppendLine("    CONSTRAINT [PK_tblSetupRequired] PRIMARY KEY CLUSTERED ([SCounter] ASC)) ON [PRIMARY];")

		Return sb.ToString
	End Function


	Protected Overrides Function Select_Data_Sql() As String
		If m_Source.Field_Exists("tblSetup", "ReqCClass") AndAlso m_Source.Field_Exists("tblSetup2", "ReqCARAccount") Then
			Dim sb As New StringBuilder
			sb.AppendLine("SELECT s.ReqCClass, s.ReqCTypeRef, s.ReqCTermsRef, s.ReqCSalesRepRef, s.ReqCSalesTaxRef,")
			sb.AppendLine("  s.ReqCMktgCampaign, s.ReqCJobTypeRef, s.ReqCJobDesc, s.ReqCJobInvoice, s2.ReqCARAccount")
			' The comma join is a cross join, so the row count is the product of both tables'
			' rows: one row each gives one row, and an empty tblSetup2 gives none.
			sb.AppendLine("FROM tblSetup AS s, tblSetup2 AS s2;")
			Return sb.ToString
		Else
			' 1 = 2 is never true, so this returns tblSetup's columns with zero rows and nothing
			' is copied.
			Return "select * from tblSetup where 1 = 2"
		End If
	End Function

	Protected Overrides Function Get_Field_List() As Hashtable
		Dim ht As New Hashtable
		Dim cmd As New StringBuilder

		cmd.AppendLine("SELECT s.ReqCClass, s.ReqCTypeRef, s.ReqCTermsRef, s.ReqCSalesRepRef, s.ReqCSalesTaxRef,")
		cmd.AppendLine("  s.ReqCMktgCampaign, s.ReqCJobTypeRef, s.ReqCJobDesc, s.ReqCJobInvoice, s2.ReqCARAccount")
		cmd.AppendLine("FROM tblSetup AS s, tblSetup2 AS s2;")

		' The field list is built from the columns this query returns, so it must stay identical
		' to the SELECT in Select_Data_Sql.
		Using dt As DataTable = m_Source.Execute_DataTable(cmd.ToString)
			For Each column As DataColumn In dt.Columns
				ht.Add(column.ColumnName, New TxField(column.ColumnName, column.ColumnName))
			Next
		End Using

		Return ht
	End Function

	Public Overrides Sub Insert_Initial_Data()
		Dim cmd As New StringBuilder

		' SCounter comes from the identity and every other flag from its default. This runs
		' directly against m_Target rather than returning SQL.
		cmd.AppendLine("insert into tblSetupRequired (ReqCClass)")
		cmd.AppendLine("values (0)")
		m_Target.Execute_Sql(cmd.ToString)
	End Sub

End Class

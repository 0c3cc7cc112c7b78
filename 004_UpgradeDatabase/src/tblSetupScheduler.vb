' Creates tblSetupScheduler and moves scheduler settings into it from columns of tblSetup and
' tblSetup2, then drops those columns. With a source, Indexes_And_Foreign_Keys inserts the
' settings row and copies SchedField1 to SchedField9 at once, then returns the drop script, so the
' copy always precedes the drop. Without a source, Insert_Initial_Data_SQL supplies the row with
' fixed field names, and the drop script is still returned.
Imports System.Text

Public Class tblSetupScheduler
Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("tblSetupScheduler", pSource, pTarget)
		IsNewTable = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New StringBuilder
		Drop_Object()

		sb.AppendLine("SET ANSI_NULLS ON;")
		sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

		sb.AppendLine("CREATE TABLE [dbo].[tblSetupScheduler](")
		sb.AppendLine("    [Id] [int] IDENTITY(1,1) NOT NULL,")
		' Each generated line ends with a comma because more columns follow SchedField1 through
		' SchedField9.
		For i As Integer = 1 To 9
			sb.AppendLine("    [SchedField" & i.ToString & "] [nvarchar](50) NULL,")
		Next
		sb.AppendLine("    [DSchedBegin] [smallint] NOT NULL CONSTRAINT [DF_tblSetupScheduler_DSchedBegin] DEFAULT ((480)),")
		sb.AppendLine("    [DSchedEnd] [smallint] NOT NULL CONSTRAINT [DF_tblSetupScheduler_DSchedEnd] DEFAULT ((1080)),")
		sb.AppendLine("    [DSchedPrimeBegin] [smallint] NOT NULL CONSTRAINT [DF_tblSetupScheduler_DSchedPrimeBegin] DEFAULT ((480)),")
		sb.AppendLine("    [DSchedPrimeEnd] [smallint] NOT NULL CONSTRAINT [DF_tblSetupScheduler_DSchedPrimeEnd] DEFAULT ((1020)),")
		sb.AppendLine("    [DSchedRefreshRate] [int] NOT NULL CONSTRAINT [DF_tblSetupScheduler_DSchedRefreshRate] DEFAULT ((60)),")
		sb.AppendLine("    [ShowHistory] [smallint] NOT NULL CONSTRAINT [DF_tblSetupScheduler_ShowHistory] DEFAULT ((-1)),")
		sb.AppendLine("    [ShowHistoryBy] [smallint] NOT NULL CONSTRAINT [DF_tblSetupScheduler_ShowHistoryBy] DEFAULT ((0)),")
		sb.AppendLine("    [ShowSummaryJobTotal] [smallint] NOT NULL CONSTRAINT [DF_tblSetupScheduler_ShowSummaryJobTotal] DEFAULT ((0)),")
		For i As Integer = 1 To 9
			sb.AppendLine("    [WaitingList" & i.ToString & "] [nvarchar](50) NULL,")
		Next
		sb.AppendLine("    SqlCmdTimeoutSec smallint NOT NULL CONSTRAINT DF_tblSetupScheduler_SqlCmdTimeoutSec DEFAULT ((60)),")
		sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
		sb.AppendLine("    CONSTRAINT [PK_tblSetupScheduler] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

		Return sb.ToString
	End Function

	Protected Overrides Function Indexes_And_Foreign_Keys() As String
		Dim sb As StringBuilder
		'Fill in the data
		If m_Source IsNot Nothing Then
			sb = New StringBuilder
			sb.AppendLine("insert into tblSetupScheduler (DSchedBegin, DSchedEnd, DSchedPrimeBegin, DSchedPrimeEnd, DSchedRefreshRate)")
			' The settings are read from tblSetup in the target itself. When it has no rows, the
			' literal values below equal this table's column defaults.
			Dim i As Integer = m_Target.Execute_Scalar_Integer("select count(*) from tblSetup")
			If i = 0 Then
				sb.AppendLine("values (480, 1080, 480, 1020, 60)")
			Else
				' top 1 keeps this to a single row even if tblSetup holds several.
				' tblSetup's default of 0 becomes this table's default of 60, as the calendar refreshes
				' every DSchedRefreshRate seconds.
				sb.AppendLine("select top 1 DSchedBegin, DSchedEnd, DSchedPrimeBegin, DSchedPrimeEnd, case DSchedRefreshRate when 0 then 60 else DSchedRefreshRate end")
				sb.AppendLine("from tblSetup")
			End If
			m_Target.Execute_Sql(sb.ToString)

			i = m_Target.Execute_Scalar_Integer("select count(*) from tblSetup2")
			' count(*) is never negative, so the update runs whenever this branch does. An empty
			' tblSetup2 makes the cross join empty and leaves the SchedField columns NULL.
			If i >= 0 Then
				sb = New StringBuilder
				sb.Append("update tblSetupScheduler set ")
				For i = 1 To 9
					' The last assignment omits the comma so the text reads "SchedField9 =
					' s2.SchedField9 from ...".
					If i = 9 Then
						sb.Append("SchedField" & i.ToString & " = s2.SchedField" & i.ToString & " ")
					Else
						sb.Append("SchedField" & i.ToString & " = s2.SchedField" & i.ToString & ", ")
					End If
				Next
				' If tblSetup2 holds several rows, SQL Server's UPDATE ... FROM does not define
				' which one supplies the values.
				sb.Append("from tblSetupScheduler, tblSetup2 as s2;")
				m_Target.Execute_Sql(sb.ToString)
			End If
		End If

		' This script is returned with or without a source and can only run after this method
		' returns, when the values have already been copied.
		sb = New StringBuilder
		' The default constraints go first because SQL Server will not drop a column that a
		' default constraint is bound to.
		sb.AppendLine("alter table tblSetup drop constraint DF_tblSetup_DSchedBegin;")
		sb.AppendLine("alter table tblSetup drop constraint DF_tblSetup_DSchedEnd;")
		sb.AppendLine("alter table tblSetup drop constraint DF_tblSetup_DSchedPrimeBegin;")
		sb.AppendLine("alter table tblSetup drop constraint DF_tblSetup_DSchedPrimeEnd;")
		sb.AppendLine("alter table tblSetup drop constraint DF_tblSetup_DSchedRefreshRate;")
		sb.AppendLine("alter table tblSetup drop column DSchedBegin;")
		sb.AppendLine("alter table tblSetup drop column DSchedEnd;")
		sb.AppendLine("alter table tblSetup drop column DSchedPrimeBegin;")
		sb.AppendLine("alter table tblSetup drop column DSchedPrimeEnd;")
		sb.AppendLine("alter table tblSetup drop column DSchedRefreshRate;")

		For i As Integer = 1 To 9
			sb.AppendLine("alter table tblSetup2 drop column [SchedField" & i.ToString & "];")
		Next

		Return sb.ToString
	End Function

	Protected Overrides Function Insert_Initial_Data_SQL() As String
		' Only one path inserts the settings row: the copy in Indexes_And_Foreign_Keys when there
		' is a source, otherwise this insert, whose other columns take their defaults.
		If m_Source Is Nothing Then
			Dim cmd As New StringBuilder
			cmd.AppendLine("insert into tblSetupScheduler (SchedField1, SchedField2, SchedField3, SchedField4, SchedField5, SchedField6, SchedField7, SchedField8, SchedField9)")
			cmd.AppendLine("values ('CSCity', 'CSPostalCode', 'CName', 'CContact', 'CJobTypeRef', 'CJobDesc', 'CClass', 'CSalesRepRef', 'JUDF1')")
			Return cmd.ToString
		Else
			Return String.Empty
		End If
	End Function

End Class

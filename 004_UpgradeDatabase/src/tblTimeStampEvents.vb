''' <summary>
''' Creates the tblTimeStampEvents lookup table and fills it with seven fixed event types.
''' Create_Table_Sql calls Drop_Object and returns the CREATE text. Insert_Initial_Data then runs
''' the seed insert straight against the target.
''' </summary>
Public Class tblTimeStampEvents
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sbSql.AppendLine("CREATE TABLE [dbo].[tblTimeStampEvents](")
        ' Id defaults to 0 but is the primary key, so at most one row could rely on the default;
        ' the seed rows always set Id explicitly.
        sbSql.AppendLine("    [Id] [int] NOT NULL CONSTRAINT [DF_tblTimeStampEvents_Id]  DEFAULT ((0)),")
        sbSql.AppendLine("    [Type] [nvarchar](50) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_tblTimeStampEvents] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Return sbSql.ToString()

    End Function

    Public Overrides Sub Insert_Initial_Data()
        ' Ids 1 to 7 are fixed here, and tblTimeStamps.TimeStampEventId references them through a
        ' foreign key, so the numbering must not change once time stamps exist.
        m_Target.Execute_Sql("insert dbo.tblTimeStampEvents(Id, Type) select 1, 'ClockInOut' union select 2, 'Lunch' union select 3, 'Break' union select 4, 'Production' union select 5, 'Travel' union select 6, 'Other' union select 7, 'Unaccounted'")
    End Sub

End Class

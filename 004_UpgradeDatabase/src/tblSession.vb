''' <summary>
''' Produces the script for a new session table in which each row is keyed by a uniqueidentifier and
''' records a user, a workstation, a start time and an optional end time. Create_Table_Sql drops the
''' existing object first and then returns the CREATE text.
''' </summary>
Public Class tblSession
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblSession", pSource, pTarget)
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder()
        '
        Me.Drop_Object()
        '
        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        '
        sql.AppendLine("CREATE TABLE [dbo].[tblSession](")
        sql.AppendLine("    [SessionId] [uniqueidentifier] NOT NULL,")
        sql.AppendLine("    [UserId] [int] NOT NULL,")
        sql.AppendLine("    [WorkstationId] [int] NOT NULL,")
        ' getdate() fills in the server's current date and time only when an insert leaves this
        ' column out.
        sql.AppendLine("    [SessionStart] [datetime] NOT NULL CONSTRAINT [DF_tblSession_CreateDate]  DEFAULT (getdate()),")
        sql.AppendLine("    [SessionEnd] [datetime] NULL,")
        sql.AppendLine("    CONSTRAINT [PK_tblSession] PRIMARY KEY CLUSTERED ([SessionId] ASC)) ON [PRIMARY];")

        '
        Return (sql.ToString)
    End Function

End Class

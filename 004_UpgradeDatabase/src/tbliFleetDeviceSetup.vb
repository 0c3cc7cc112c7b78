''' <summary>
''' Generates a new table of device handset rows, each with a creation timestamp defaulting to
''' server time and a ReminderListUploaded bit.
''' </summary>
Public Class tbliFleetDeviceSetup
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tbliFleetDeviceSetup", pSource, pTarget)
        IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder

        Drop_Object()
        result.AppendLine("SET ANSI_NULLS ON;")
        result.AppendLine("SET QUOTED_IDENTIFIER ON;")

        result.AppendLine("CREATE TABLE [dbo].[tbliFleetDeviceSetup](")
        ' Constraint names must be unique within the schema, so the DF_ and PK_ names here cannot
        ' be reused by any other table.
        result.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblRaldaViaDevice_Id]  DEFAULT (newid()),")
        result.AppendLine("[HandsetNumber] [nvarchar](255) NOT NULL,")
        result.AppendLine("[RecordTimestamp] [datetime] NOT NULL CONSTRAINT [DF_tblRaldaViaDevice_RecordTimestamp]  DEFAULT (getdate()),")
        ' New rows get 0 in this bit unless the insert sets it.
        result.AppendLine("ReminderListUploaded bit not null constraint DF_tbliFleetDeviceSetup_ReminderListUploaded default (0),")
        result.AppendLine("[RowVer] [timestamp] NOT NULL,")
        result.AppendLine("CONSTRAINT [PK_tblRaldaViaDevice] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Return result.ToString
    End Function
End Class

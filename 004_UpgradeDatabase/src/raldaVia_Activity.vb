''' <summary>
''' Generates the CREATE TABLE script for a new table of activity records, each tied to a handset
''' number, form name and one-character action code, with a device timestamp, a position and a
''' server receipt time.
''' </summary>
Public Class raldaVia_Activity
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("raldaVia_Activity", pSource, pTarget)
        IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder

        Drop_Object()
        ' Both settings are emitted before CREATE TABLE so the table is created while they are on.
        result.AppendLine("SET ANSI_NULLS ON;")
        result.AppendLine("SET QUOTED_IDENTIFIER ON;")

        result.AppendLine("CREATE TABLE [dbo].[raldaVia_Activity](")
        ' Id, Latitude, Longitude and ReceivedTimestamp have defaults, so an insert need supply
        ' only HandsetNumber, FormName, ActionCode and ActivityTimestamp.
        result.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_raldaVia_Activity_Id]  DEFAULT (newid()),")
        result.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        result.AppendLine("    [HandsetNumber] [nvarchar](255) NOT NULL,")
        result.AppendLine("    [UInitial] [nvarchar](50) NULL,")
        result.AppendLine("    [FormName] [nvarchar](50) NOT NULL,")
        result.AppendLine("    [ActionCode] [nchar](1) NOT NULL,")
        result.AppendLine("    [ActivityData] [nvarchar](max) NULL,")
        result.AppendLine("    [ActivityTimestamp] [datetime] NOT NULL,")
        ' decimal(18,15) leaves three digits before the point, enough for longitudes up to ±180; a
        ' missing position is stored as 0, 0.
        result.AppendLine("    [Latitude] [decimal](18, 15) NOT NULL CONSTRAINT [DF_raldaVia_Activity_Latitude]  DEFAULT ((0)),")
        result.AppendLine("    [Longitude] [decimal](18, 15) NOT NULL CONSTRAINT [DF_raldaVia_Activity_Longitude]  DEFAULT ((0)),")
        result.AppendLine("    [ReceivedTimestamp] [datetime] NOT NULL CONSTRAINT [DF_raldaVia_Activity_ReceivedTimestamp]  DEFAULT (getdate()),")
        result.AppendLine("    CONSTRAINT [PK_raldaVia_Activity] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Return result.ToString
    End Function
End Class

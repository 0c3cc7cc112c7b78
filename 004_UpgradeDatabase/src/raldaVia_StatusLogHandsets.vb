''' <summary>
''' Produces the script that recreates raldaVia_StatusLogHandsets, where each handset is stored once
''' per database under a composite clustered key of DatabaseId and HandsetNumber. Create_Table_Sql
''' calls Drop_Object before building the text and ignores pCheckVerision.
''' </summary>
Public Class raldaVia_StatusLogHandsets
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("raldaVia_StatusLogHandsets", pSource, pTarget)
        '' No dependentprocs required - records are added to this table as handsets check in.
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Me.Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON; ")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        sb.AppendLine("CREATE TABLE [dbo].[raldaVia_StatusLogHandsets]( ")
        sb.AppendLine("[DatabaseId] [uniqueidentifier] NOT NULL, ")
        sb.AppendLine("[HandsetNumber] [nvarchar](255) NOT NULL, ")
        sb.AppendLine("[HandsetReceived] [datetime] NOT NULL, ")
        sb.AppendLine("[CYLEREXUserName] [varchar](50) NULL, ")
        ' Sync, DeviceName, Model, SystemVersion and SystemName are NOT NULL without defaults, so
        ' every insert must supply them.
        sb.AppendLine("[Sync] [int] NOT NULL, ")
        sb.AppendLine("[DeviceName] [nvarchar](50) NOT NULL, ")
        sb.AppendLine("[Model] [nvarchar](50) NOT NULL, ")
        sb.AppendLine("[SystemVersion] [nvarchar](50) NOT NULL, ")
        sb.AppendLine("[SystemName] [nvarchar](50) NOT NULL, ")
        sb.AppendLine("[raldaViaVersion] [nvarchar](50) NULL, ")
        sb.AppendLine("[RowVer] [timestamp] NOT NULL, ")
        sb.AppendLine("CONSTRAINT [PK_raldaVia_StatusLogHandsets] PRIMARY KEY CLUSTERED ")
        ' Because IGNORE_DUP_KEY is OFF, a second insert with the same DatabaseId and
        ' HandsetNumber fails instead of being skipped, so writers must update the existing pair.
        sb.AppendLine("( [DatabaseId] ASC, [HandsetNumber] ASC ) ")
        sb.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
        sb.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

        Return sb.ToString()
    End Function
End Class

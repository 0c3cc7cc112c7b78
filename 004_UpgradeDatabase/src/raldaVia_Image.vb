''' <summary>
''' Builds the CREATE TABLE script for raldaVia_Image after calling Drop_Object, and returns it for
''' the caller to run. Each row is keyed by a uniqueidentifier that defaults to newid(), so an
''' insert may omit Id. ReceivedTimestamp likewise defaults to getdate() at insert time.
''' TEXTIMAGE_ON places the varbinary(max) ZSignature data on the PRIMARY filegroup.
''' </summary>
Public Class raldaVia_Image
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("raldaVia_Image", pSource, pTarget)
        Me.IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        Drop_Object()
        Sql.AppendLine("SET ANSI_NULLS ON;")
        Sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        Sql.AppendLine("CREATE TABLE [dbo].[raldaVia_Image](")
        Sql.AppendLine("	[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_raldaVia_Image_Id] DEFAULT (newid()),")
        Sql.AppendLine("	[CustomerId] [uniqueidentifier] NOT NULL,")
        Sql.AppendLine("	[HandsetNumber] [nvarchar](255) NOT NULL,")
        Sql.AppendLine("	[UserId] [int] NULL,")
        Sql.AppendLine("	[ZSignature] [varbinary](max) NULL,")
        Sql.AppendLine("	[SignedBy] [nvarchar](255) NULL,")
        Sql.AppendLine("	[PDFFile] [nvarchar](255) NULL,")
        Sql.AppendLine("	[TemplateName] [nvarchar](255) NULL,")
        Sql.AppendLine("	[SchedDate] [datetime] NULL,")
        Sql.AppendLine("	[SchedStart] [smallint] NULL,")
        Sql.AppendLine("	[SchedEnd] [smallint] NULL,")
        Sql.AppendLine("	[ActivityTimestamp] [datetime] NOT NULL,")
        ' decimal(18, 15) leaves three digits before the point and fifteen after it, which is
        ' enough for coordinates between -180 and 180. Both Latitude and Longitude default to 0
        ' when not supplied.
        Sql.AppendLine("	[Latitude] [decimal](18, 15) NOT NULL CONSTRAINT [DF_raldaVia_Image_Latitude] DEFAULT ((0)),")
        Sql.AppendLine("	[Longitude] [decimal](18, 15) NOT NULL CONSTRAINT [DF_raldaVia_Image_Longitude] DEFAULT ((0)),")
        Sql.AppendLine("	[ReceivedTimestamp] [datetime] NOT NULL CONSTRAINT [DF_raldaVia_Image_ReceivedTimestamp] DEFAULT (getdate()),")
        Sql.AppendLine("	CONSTRAINT [PK_raldaVia_Image] PRIMARY KEY CLUSTERED ([Id] ASC)")
        Sql.AppendLine("     WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY])")
        Sql.AppendLine("     ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]")
        Return Sql.ToString
    End Function
End Class

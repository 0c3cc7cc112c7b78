' Builds the T-SQL that creates tblCustomerGeoData on the target database, keyed by CustomerId. It
' holds one row per customer with longitude, latitude, an information-source label and a creation
' time. These default to zero, empty text and the server clock. The constructor marks the table as
' new, and Create_Table_Sql calls Drop_Object before assembling the script.
Imports System.Text

Public Class tblCustomerGeoData
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblCustomerGeoData", pSource, pTarget)
        IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim xSql As New StringBuilder

        Drop_Object()

        xSql.AppendLine("SET ANSI_NULLS ON;")
        xSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        xSql.AppendLine("CREATE TABLE [dbo].[tblCustomerGeoData](")
        xSql.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
        ' decimal(18, 15) leaves three digits before the point, enough for longitudes from -180 to
        ' 180.
        xSql.AppendLine("    [Longitude] [decimal](18, 15) NOT NULL CONSTRAINT [DF_tblCustomerGeoData_Longitude]  DEFAULT ((0)),")
        xSql.AppendLine("    [Latitude] [decimal](18, 15) NOT NULL CONSTRAINT [DF_tblCustomerGeoData_Latitude]  DEFAULT ((0)),")
        xSql.AppendLine("    [InfoSource] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblCustomerGeoData_InfoSource]  DEFAULT (''),")
        xSql.AppendLine("    [CreateDateTime] [datetime] NOT NULL CONSTRAINT [DF_tblCustomerGeoData_CreateDateTime]  DEFAULT (getdate()),")
        xSql.AppendLine("    CONSTRAINT [PK_tblCustomerGeoData] PRIMARY KEY CLUSTERED ([CustomerId] ASC)) ON [PRIMARY];")

        Return xSql.ToString

    End Function
End Class

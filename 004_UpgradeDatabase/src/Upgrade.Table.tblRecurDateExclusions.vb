' Builds the CREATE script for tblRecurDateExclusions, which stores a start date and an end date
' under a customer id. The constructor marks the table as new. The GUID key's default comes from a
' trailing ALTER, not from an inline constraint.
Imports SSSettings
Imports ObraVan

Public Class tblRecurDateExclusions
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRecurDateExclusions",
                   pSource, pTarget)
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        Drop_Object()
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("SET ANSI_NULLS ON;")
        bSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        bSql.AppendLine("CREATE TABLE [dbo].[tblRecurDateExclusions](")
        bSql.AppendLine("[ID] [uniqueidentifier] NOT NULL,")
        ' This script gives CustomerId no foreign key and no index.
        bSql.AppendLine("[CustomerId] [uniqueidentifier] NOT NULL,")
        bSql.AppendLine("[StartDate] [datetime] NOT NULL,")
        bSql.AppendLine("[EndDate] [datetime] NOT NULL,")
        bSql.AppendLine("CONSTRAINT [PK_tblRecurDateExclusions] PRIMARY KEY CLUSTERED ")
        bSql.AppendLine("(")
        bSql.AppendLine("[ID] Asc")
        bSql.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
        bSql.AppendLine(") ON [PRIMARY]")
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("ALTER TABLE [dbo].[tblRecurDateExclusions] ADD  CONSTRAINT [DF_tblRecurDateExclusions_ID]  DEFAULT (newid()) FOR [ID]")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class

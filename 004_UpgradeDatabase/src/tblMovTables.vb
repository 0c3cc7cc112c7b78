' Builds the SQL Server script for a small settings table with one row per table name, holding
' record and batch limits, a reset flag and a schema version, all defaulting to zero.
' Create_Table_Sql calls Drop_Object and returns the statements.
Imports System.Text

Public Class tblMovTables
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblMovTables", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblMovTables ( ")
        sb.AppendLine("TableName nvarchar(255) NOT NULL,")
        ' MaxRecords, BatchSize, Reset and SchemaVer default to 0, so a row inserted with only
        ' TableName gets zero for each of them.
        sb.AppendLine("MaxRecords int not null constraint DF_tblMovTables_MaxRecords default (0),")
        sb.AppendLine("BatchSize int not null constraint DF_tblMovTables_BatchSize default (0),")
        sb.AppendLine("Reset smallint not null constraint DF_tblMovTables_Reset default (0),")
        sb.AppendLine("SchemaVer smallint not null constraint DF_tblMovTables_SchemaVer default (0),")
        ' With TableName as the clustered primary key, inserting a second row for the same table
        ' name fails.
        sb.AppendLine("CONSTRAINT PK_tblMovTables PRIMARY KEY CLUSTERED (TableName ASC) ) ON [PRIMARY];")

        Return sb.ToString

    End Function

End Class

' Generates the script for a lookup table that maps a text key to a background string and a
' foreground string. Drop_Object is called, then the table and a unique index on CKey are returned
' together. The identifiers are unbracketed, which works because none of them is a reserved word.
Imports MiroRia
Imports System.Text

Public Class tblGCalColor
    Inherits TableBase

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="pSource">Existing database</param>
    ''' <param name="pTarget">Target database</param>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' Table name
        MyBase.New("tblGCalColor", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lsb As New StringBuilder()
        Me.Drop_Object()

        lsb.AppendLine("SET ANSI_NULLS ON;")
        lsb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        lsb.AppendLine("CREATE TABLE dbo.tblGCalColor(")
        lsb.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblGCalColor_Id DEFAULT (newid()),")
        ' The three text columns have no defaults, so every insert must supply all of them.
        lsb.AppendLine("CKey nvarchar(255) NOT NULL,")
        lsb.AppendLine("CBackground nvarchar(255) NOT NULL,")
        lsb.AppendLine("CForeground nvarchar(255) NOT NULL,")
        lsb.AppendLine("RowVer timestamp NOT NULL,")
        lsb.AppendLine("CONSTRAINT PK_tblGCalColor PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")

        ' UNIQUE makes any second row with an existing CKey fail, so each key maps to exactly one
        ' pair of colors.
        lsb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX IX_tblGCalColor_CKey ON dbo.tblGCalColor (CKey ASC) ON [PRIMARY];")

        Return lsb.ToString()
    End Function

End Class

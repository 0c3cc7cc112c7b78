' Returns the T-SQL that creates tblRtzDSArchive, which holds a sales rep and a user id for each
' handset. The constructor records trgRtzDeviceAssign_InsertUpdate as a dependent trigger, and
' Drop_Object runs before the script is built.
Imports SSSQL.Database

Public Class tblRtzDSArchive
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzDSArchive", pSource, pTarget)
        Me.DependentTriggers.Add("trgRtzDeviceAssign_InsertUpdate")
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON; ")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        sb.AppendLine("CREATE TABLE tblRtzDSArchive(")
        sb.AppendLine("[HandsetNumber] [nvarchar](255) NOT NULL,")
        sb.AppendLine("SalesRep nvarchar(255) NOT NULL,")
        sb.AppendLine("UserId int NOT NULL,")
        sb.AppendLine(" CONSTRAINT PK_tblRtzDSArchive PRIMARY KEY CLUSTERED ")
        ' HandsetNumber alone is the clustered key, and with IGNORE_DUP_KEY OFF a second row for
        ' the same handset raises an error instead of being skipped.
        sb.AppendLine("(HandsetNumber ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]")

        Return sb.ToString
    End Function

End Class

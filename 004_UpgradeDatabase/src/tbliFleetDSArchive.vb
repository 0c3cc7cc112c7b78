' Builds the CREATE TABLE script for tbliFleetDSArchive, which maps each HandsetNumber to a
' UserId. Create_Table_Sql ignores pCheckVerision and calls Drop_Object before returning the text.
Imports System.Text

Public Class tbliFleetDSArchive
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tbliFleetDSArchive", pSource, pTarget)
        Me.DependentTriggers.Add("trgUserSchedule_Update")
        Me.DependentProcs.Add("uspGetFleetQueue")
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim x As New StringBuilder
        Drop_Object()
        x.AppendLine("SET ANSI_NULLS ON; ")
        x.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        x.AppendLine("CREATE TABLE tbliFleetDSArchive(")
        x.AppendLine("[HandsetNumber] [nvarchar](255) NOT NULL,")
        x.AppendLine("UserId int NOT NULL,")
        ' The clustered key on HandsetNumber allows one UserId per handset, while one UserId may
        ' appear on many handsets.
        x.AppendLine(" CONSTRAINT PK_tbliFleetDSArchive PRIMARY KEY CLUSTERED ")
        x.AppendLine("(HandsetNumber ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]")
        Return x.ToString
    End Function

End Class

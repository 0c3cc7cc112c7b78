' Builds the CREATE TABLE script for tblGCalRefreshToken, which holds a RefreshToken and its
' RefreshTokenDate for each GCalEMail. The clustered key on GCalEMail allows at most one row per
' address. The constructor records a dependent trigger and procedure by name, and Create_Table_Sql
' ignores pCheckVerision and calls Drop_Object before returning the text.
Imports System.Text

Public Class tblGCalRefreshToken
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblGCalRefreshToken", pSource, pTarget)
        Me.DependentTriggers.Add("trgUserSchedule_Update")
        Me.DependentProcs.Add("uspUserGCalAuth")
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim x As New StringBuilder
        Drop_Object()
        x.AppendLine("SET ANSI_NULLS ON; ")
        x.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        x.AppendLine("CREATE TABLE tblGCalRefreshToken(")
        x.AppendLine("GCalEMail nvarchar(255) NOT NULL,")
        x.AppendLine("RefreshToken nvarchar(512) NOT NULL,")
        x.AppendLine("RefreshTokenDate datetime NOT NULL,")
        x.AppendLine(" CONSTRAINT PK_tblGCalRefreshToken PRIMARY KEY CLUSTERED ")
        x.AppendLine("(GCalEMail ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]")
        Return x.ToString
    End Function

End Class

' Builds the CREATE TABLE script for tblUserCalAuthArchive, which stores per-user rows of
' GCalEMail, RefreshToken, CalendarId, an optional CalendarName and RefreshTokenDate. The
' constructor registers a trigger and a procedure by name, and Create_Table_Sql ignores
' pCheckVerision and calls Drop_Object before returning the text.
Imports System.Text

Public Class tblUserCalAuthArchive
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblUserCalAuthArchive", pSource, pTarget)
        Me.DependentTriggers.Add("trgUserSchedule_Update")
        Me.DependentProcs.Add("uspUserGCalAuth")
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim x As New StringBuilder
        Drop_Object()
        x.AppendLine("SET ANSI_NULLS ON; ")
        x.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        x.AppendLine("CREATE TABLE tblUserCalAuthArchive(")
        ' The key is a new GUID rather than UserId or GCalEMail. Unlike tblGCalRefreshToken, this
        ' table can therefore hold several rows for the same user or address.
        x.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblUserCalAuthArchive_Id  DEFAULT (newid()),")
        x.AppendLine("UserId int NOT NULL,")
        x.AppendLine("GCalEMail nvarchar(255) NOT NULL,")
        x.AppendLine("RefreshToken nvarchar(512) NOT NULL,")
        x.AppendLine("CalendarId nvarchar(512) NOT NULL,")
        x.AppendLine("CalendarName nvarchar(1024) NULL,")
        x.AppendLine("RefreshTokenDate datetime NOT NULL,")
        x.AppendLine(" CONSTRAINT PK_tblUserCalAuthArchive PRIMARY KEY CLUSTERED ")
        x.AppendLine("(Id ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]")
        Return x.ToString
    End Function

End Class

' Returns the T-SQL that creates tblRtzDeviceAssign, which ties a tblRtzDeviceSetup row to a
' tblUser user and a sales rep, and adds its two foreign keys. The constructor records one trigger
' and one function as dependents, and Drop_Object runs first. Both referenced tables must already
' exist when the script runs, or the ALTER TABLE statements fail.
Imports SSSQL.Database

Public Class tblRtzDeviceAssign
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzDeviceAssign", pSource, pTarget)
        Me.DependentTriggers.Add("trgCustomerBeldara_Update")
        Me.DependentFunctions.Add("fnIsBeldaraCustomer")
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblRtzDeviceAssign(")
        sb.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblRtzDeviceAssign_Id  DEFAULT (newid()),")
        sb.AppendLine("SalesRep nvarchar(255) NOT NULL,")
        sb.AppendLine("DeviceId uniqueidentifier NOT NULL,")
        sb.AppendLine("UserId int NOT NULL,")
        ' A timestamp column is the rowversion type: the server sets it and changes it on every
        ' insert and update, so inserts must not supply a value.
        sb.AppendLine("RowVer timestamp NOT NULL,")
        sb.AppendLine("CONSTRAINT PK_tblRtzDeviceAssign PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")
        ' ON DELETE CASCADE removes a device's assignments when its tblRtzDeviceSetup row is
        ' deleted. The tblUser key has no cascade, so deleting a user who still has assignments is
        ' refused.
        sb.AppendLine("ALTER TABLE dbo.tblRtzDeviceAssign WITH CHECK ADD CONSTRAINT FK_tblRtzDeviceAssign_tblRtzDeviceSetup FOREIGN KEY(DeviceId)")
        sb.AppendLine("REFERENCES dbo.tblRtzDeviceSetup (Id)")
        sb.AppendLine("ON DELETE CASCADE")
        sb.AppendLine("ALTER TABLE dbo.tblRtzDeviceAssign CHECK CONSTRAINT FK_tblRtzDeviceAssign_tblRtzDeviceSetup;")
        sb.AppendLine("ALTER TABLE dbo.tblRtzDeviceAssign WITH CHECK ADD  CONSTRAINT FK_tblRtzDeviceAssign_tblUser FOREIGN KEY(UserId)")
        sb.AppendLine("REFERENCES dbo.tblUser (UserId);")
        sb.AppendLine("ALTER TABLE dbo.tblRtzDeviceAssign CHECK CONSTRAINT FK_tblRtzDeviceAssign_tblUser;")

        Return sb.ToString
    End Function

End Class

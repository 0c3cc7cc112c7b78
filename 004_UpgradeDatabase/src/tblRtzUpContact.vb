Imports SSSQL.Database

''' <summary>
''' Describes the tblRtzUpContact table for the upgrade: the constructor passes the table name and
''' both databases to TableBase and lists one dependent trigger and one dependent procedure, while
''' Create_Table_Sql returns a script that rebuilds the table.
''' </summary>
Public Class tblRtzUpContact
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzUpContact", pSource, pTarget)
        Me.DependentTriggers.Add("trgRtzUpContact_Update")
        Me.DependentProcs.Add("uspRtzContacts")
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        ' Drop_Object runs now, while the script is being built, so the drop happens when this
        ' method is called and is not part of the returned SQL.
        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblRtzUpContact(")
        ' Id defaults to newid(). CustomerId has no foreign key or index.
        sb.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblRtzUpContact_Id  DEFAULT (newid()),")
        sb.AppendLine("CustomerId uniqueidentifier NOT NULL,")
        sb.AppendLine("HandsetNumber nvarchar(255) NOT NULL,")
        sb.AppendLine("UploadCompleteDate datetime NULL,")
        ' ToBeRemoved defaults to 0. The three dates stay null until set.
        sb.AppendLine("ToBeRemoved bit NOT NULL CONSTRAINT DF_tblRtzUpContact_ToBeRemoved  DEFAULT ((0)),")
        sb.AppendLine("ToBeRemovedDate datetime NULL,")
        sb.AppendLine("RemoveCompleteDate datetime NULL,")
        ' Only Id is keyed, so nothing here stops two rows from sharing the same CustomerId and
        ' HandsetNumber.
        sb.AppendLine("CONSTRAINT PK_tblRtzUpContact PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")

        Return sb.ToString
    End Function

End Class

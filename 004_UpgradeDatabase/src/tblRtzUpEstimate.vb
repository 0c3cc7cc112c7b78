''' <summary>
''' Supplies the upgrade framework's TableBase with the definition of the tblRtzUpEstimate table and
''' returns a script that recreates it. The constructor registers one trigger and one stored
''' procedure as dependents of the table. Each row links a customer to a handset number.
''' </summary>
Public Class tblRtzUpEstimate
    Inherits UpgradeDatabase.TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzUpEstimate", pSource, pTarget)

        With Me.DependentTriggers
            .Add("trgRtzUpEstimate_Update")
        End With
        With Me.DependentProcs
            .Add("uspRtzEstimates")
        End With
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim pSB As New Text.StringBuilder

        ' Drop_Object is called before any text is built. It is therefore a side effect of
        ' requesting the script and is not part of the returned SQL.
        Drop_Object()

        pSB.AppendLine("SET ANSI_NULLS ON;")
        pSB.AppendLine("SET QUOTED_IDENTIFIER ON;")

        pSB.AppendLine("CREATE TABLE dbo.tblRtzUpEstimate(")
        pSB.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblRtzUpEstimate_Id  DEFAULT (newid()),")
        pSB.AppendLine("CustomerId uniqueidentifier NOT NULL,")
        pSB.AppendLine("HandsetNumber nvarchar(255) NOT NULL,")
        pSB.AppendLine("UploadCompleteDate datetime NULL,")
        ' ToBeRemoved defaults to 0, so a new row is not flagged for removal until this bit is
        ' set.
        pSB.AppendLine("ToBeRemoved bit NOT NULL CONSTRAINT DF_tblRtzUpEstimate_ToBeRemoved  DEFAULT ((0)),")
        pSB.AppendLine("ToBeRemovedDate datetime NULL,")
        pSB.AppendLine("RemoveCompleteDate datetime NULL,")
        pSB.AppendLine("CONSTRAINT PK_tblRtzUpEstimate PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")

        Return pSB.ToString
    End Function
End Class

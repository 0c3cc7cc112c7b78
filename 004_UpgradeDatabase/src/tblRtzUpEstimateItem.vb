' Returns the T-SQL that creates tblRtzUpEstimateItem, whose rows link a parent tblRtzUpEstimate
' row, through UpId, to a JobItemId. Drop_Object is called first, and the constructor records one
' trigger and one stored procedure as dependents.
Imports SSSQL.Database

Public Class tblRtzUpEstimateItem
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzUpEstimateItem", pSource, pTarget)
        Me.DependentTriggers.Add("trgJobItemBeldara_Update")
        Me.DependentProcs.Add("uspRtzEstimates")
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblRtzUpEstimateItem(")
        sb.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblRtzUpEstimateItem_Id DEFAULT (newid()),")
        sb.AppendLine("UpId uniqueidentifier NOT NULL,")
        sb.AppendLine("JobItemId uniqueidentifier NOT NULL,")
        sb.AppendLine("UploadCompleteDate datetime NULL,")
        ' IsModified and ToBeRemoved both default to 0 and the three date columns start NULL, so a
        ' row inserted with only UpId and JobItemId carries no flags.
        sb.AppendLine("IsModified bit NOT NULL CONSTRAINT DF_tblRtzUpEstimateItem_IsModified  DEFAULT ((0)),")
        sb.AppendLine("ToBeRemoved bit NOT NULL CONSTRAINT DF_tblRtzUpEstimateItem_ToBeRemoved  DEFAULT ((0)),")
        sb.AppendLine("ToBeRemovedDate datetime NULL,")
        sb.AppendLine("RemoveCompleteDate datetime NULL,")
        sb.AppendLine("CONSTRAINT PK_tblRtzUpEstimateItem PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX IX_tblRtzUpEstimateItem_JobItemId ON dbo.tblRtzUpEstimateItem (JobItemId ASC) ON [PRIMARY];")
        ' The foreign key cascades deletes, so removing a tblRtzUpEstimate row removes its items;
        ' that table must already exist when this script runs.
        sb.AppendLine("ALTER TABLE dbo.tblRtzUpEstimateItem WITH CHECK ADD CONSTRAINT FK_tblRtzUpEstimateItem_tblRtzUpEstimate FOREIGN KEY(UpId)")
        sb.AppendLine("REFERENCES dbo.tblRtzUpEstimate (Id) ON DELETE CASCADE;")
        sb.AppendLine("ALTER TABLE dbo.tblRtzUpEstimateItem CHECK CONSTRAINT FK_tblRtzUpEstimateItem_tblRtzUpEstimate;")

        Return sb.ToString
    End Function

End Class

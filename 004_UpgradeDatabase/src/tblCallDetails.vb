' Moves call records into a GUID-keyed table and relinks each call to its correspondence.
' Select_Data_Sql reads calls joined to their correspondence and user, and Get_Field_List maps the
' aliased columns so the old correspondence number lands in OldCorrespondenceId. Finally_Do_This
' then fills CorrespondenceId by matching that number against tblCorrespondence.
' Indexes_And_Foreign_Keys drops the temporary column and adds the real keys, so it must run after
' the update, whose join depends on that column.
Imports MiroRia

Public Class tblCallDetails
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblCallDetails", pSource, pTarget)

        Me.UseDefaultIfNull = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSection As New System.Text.StringBuilder

        Drop_Object()

        vSection.AppendLine("SET ANSI_NULLS ON;")
        vSection.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSection.AppendLine("CREATE TABLE [dbo].[tblCallDetails](")
        vSection.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblCallDetails_Id] DEFAULT (newid()),")
        vSection.AppendLine("    [CorrespondenceId] [uniqueidentifier] NULL,")
        vSection.AppendLine("    [UserId] [int] NOT NULL,")
        vSection.AppendLine("    [CStart] [datetime] NOT NULL,")
        vSection.AppendLine("    [CEnd] [datetime] NOT NULL,")
        vSection.AppendLine("    [CResult] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblCallDetails_CResult]  DEFAULT (''),")
        vSection.AppendLine("    [OldCorrespondenceId] [int] NULL,")
        vSection.AppendLine("    CONSTRAINT [PK_tblCallDetails] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]")
        ' This index serves the join in Finally_Do_This and is dropped again once CorrespondenceId
        ' is filled.
        vSection.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCallDetails_OldCorrespondenceId] ON [dbo].[tblCallDetails] ([OldCorrespondenceId] Asc) ON [PRIMARY];")

        Return vSection.ToString

    End Function

    Protected Overrides Function Get_Field_List() As Hashtable

        ' Keys are the column names produced by Select_Data_Sql and values the target columns.
        ' CorrespondenceId is absent, so it stays null until Finally_Do_This.
        Return New Hashtable From {
            {"XCounter", New TxField("XCounter", "OldCorrespondenceId")},
            {"UserId", New TxField("UserId", "UserId")},
            {"CStart1", New TxField("CStart1", "CStart")},
            {"CEnd1", New TxField("CEnd1", "CEnd")},
            {"CResult", New TxField("CResult", "CResult")}
        }

    End Function

    Protected Overrides Function Select_Data_Sql() As String

        Dim vSelectStmt As New System.Text.StringBuilder

        ' Adding the date column to each time column yields one combined start and one combined
        ' end value.
        vSelectStmt.AppendLine("SELECT d.XCounter, u.UCounter AS UserId, [CDate]+[CStart] AS CStart1, [CDate]+[CEnd] AS CEnd1, d.CResult")
        ' The inner joins leave out any call with no matching correspondence row, or whose
        ' CLogonID matches no user's UInitial.
        vSelectStmt.AppendLine("FROM (tblCallDetails AS d INNER JOIN tblCorrespondence AS c ON d.XCounter = c.XCounter)")
        vSelectStmt.AppendLine("    INNER JOIN tblUser AS u ON d.CLogonID = u.UInitial")
        ' Only calls whose correspondence has no CListID, or one present in tblCustomer or
        ' tblProspect, are read.
        vSelectStmt.AppendLine("WHERE c.CListID IS NULL")
        vSelectStmt.AppendLine("    OR c.CListID IN (SELECT CListID FROM tblCustomer)")
        vSelectStmt.AppendLine("    OR c.CListID IN (SELECT CListID FROM tblProspect)")

        Return vSelectStmt.ToString

    End Function

    Public Overrides Function Finally_Do_This() As String

        Dim vSection As New System.Text.StringBuilder

        vSection.AppendLine("update tblCallDetails set CorrespondenceId = c.Id")
        ' A call whose OldCorrespondenceId matches no tblCorrespondence row keeps a null
        ' CorrespondenceId. That makes the NOT NULL change in Indexes_And_Foreign_Keys fail.
        vSection.AppendLine("from tblCallDetails as d inner join tblCorrespondence as c on d.OldCorrespondenceId = c.OldCorrespondenceId")

        Return vSection.ToString

    End Function


    Protected Overrides Function Indexes_And_Foreign_Keys() As String

        Dim vSection As New System.Text.StringBuilder

        ' The index has to go before its column can be dropped.
        vSection.AppendLine("DROP INDEX IX_tblCallDetails_OldCorrespondenceId ON tblCallDetails;")
        vSection.AppendLine("alter table tblCallDetails drop column OldCorrespondenceId;")

        vSection.AppendLine("alter table tblCallDetails alter column CorrespondenceId [uniqueidentifier] NOT NULL;")
        vSection.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCallDetails_CorrespondenceId] ON [dbo].[tblCallDetails] ([CorrespondenceId] Asc) ON [PRIMARY];")
        vSection.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCallDetails_UserId] ON [dbo].[tblCallDetails] ([UserId] Asc) ON [PRIMARY];")
        vSection.AppendLine("ALTER TABLE [dbo].[tblCallDetails]  WITH CHECK ADD  CONSTRAINT [FK_tblCallDetails_tblCorrespondence] FOREIGN KEY([CorrespondenceId])")
        vSection.AppendLine("REFERENCES [dbo].[tblCorrespondence] ([Id])")
        vSection.AppendLine("ALTER TABLE [dbo].[tblCallDetails] CHECK CONSTRAINT [FK_tblCallDetails_tblCorrespondence]")
        ' UserId holds the source UCounter value, so it must match a tblUser.UserId on the target
        ' for this key to be added.
        vSection.AppendLine("ALTER TABLE [dbo].[tblCallDetails]  WITH CHECK ADD  CONSTRAINT [FK_tblCallDetails_tblUser] FOREIGN KEY([UserId])")
        vSection.AppendLine("REFERENCES [dbo].[tblUser] ([UserId])")
        vSection.AppendLine("ALTER TABLE [dbo].[tblCallDetails] CHECK CONSTRAINT [FK_tblCallDetails_tblUser]")

        Return vSection.ToString

    End Function

End Class

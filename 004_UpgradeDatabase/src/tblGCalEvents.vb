' Builds the SQL Server script that creates tblGCalEvents. Each row links a UserId and CalendarId
' to a GCEventId and to a source row, named by SSEventType and SSRefId, and carries flag columns
' that the correspondence triggers here update. The constructor registers the related triggers and
' procedures by name. Create_Table_Sql calls Drop_Object and returns the CREATE TABLE text, and
' Indexes_And_Foreign_Keys supplies the secondary indexes separately.
Imports System.Text

Public Class tblGCalEvents
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblGCalEvents", pSource, pTarget)
        Me.DependentTriggers.Add("trgUserSchedule_Update")
        Me.DependentTriggers.Add("trgJobCustomDates_Update")
        Me.DependentTriggers.Add("trgJobCustomDates_Delete")
        Me.DependentTriggers.Add("trgJobAssigns_Update")
        Me.DependentTriggers.Add("trgJobAssigns_Delete")
        Me.DependentTriggers.Add("trgCustomerSchedule_Update")

        Me.DependentProcs.Add("uspGCalEventsNew")
        Me.DependentProcs.Add("uspGCalEventInfo")
        Me.DependentProcs.Add("uspUserGCalAuth")
    End Sub
    ''' <summary>
    ''' pCheckVerision is never read, so the table script is produced for every version. Drop_Object
    ''' is invoked on each call, before any text is built.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim x As New StringBuilder
        Drop_Object()
        x.AppendLine("SET ANSI_NULLS ON; ")
        x.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        x.AppendLine("CREATE TABLE tblGCalEvents(")
        x.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblGCalEvents_Id DEFAULT (newid()),")
        x.AppendLine("UserId int NOT NULL,")
        x.AppendLine("CalendarId nvarchar(512) NOT NULL,")
        x.AppendLine("GCEventId nvarchar(40) NULL,")
        x.AppendLine("SSEventType int NOT NULL,")
        ' As uspGCalEventInfo reads it, SSRefId points to a different table for each SSEventType:
        ' 1 is tblCustomer.CustomerId, 2 is tblJobAssigns.Id, 3 is tblJobCustomDates.Id and 5 is
        ' tblCorrespondence.Id. Type 4 takes its tblJobCustomDates.Id from SSRefId2 instead.
        x.AppendLine("SSRefId uniqueidentifier NOT NULL,")
        x.AppendLine("SSRefId2 uniqueidentifier NULL,")
        x.AppendLine("EventCompleted smallint NOT NULL CONSTRAINT DF_tblGCalEvents_EventCompleted DEFAULT ((0)),")
        ' EventModified defaults to 1, so a new row starts flagged as changed. The correspondence
        ' triggers only raise EventModified and EventDeleted from 0 to 1, and they skip rows that
        ' have EventCompleted set.
        x.AppendLine("EventModified smallint NOT NULL CONSTRAINT DF_tblGCalEvents_EventModified DEFAULT ((1)),")
        x.AppendLine("EventDeleted smallint NOT NULL CONSTRAINT DF_tblGCalEvents_EventDeleted DEFAULT ((0)),")
        x.AppendLine("RecordModified datetime NOT NULL CONSTRAINT DF_tblGCalEvents_RecordModified DEFAULT (getdate()),")
        x.AppendLine("ErrorCount int NOT NULL CONSTRAINT DF_tblGCalEvents_ErrorCount DEFAULT (0),")
        x.AppendLine(" CONSTRAINT PK_tblGCalEvents PRIMARY KEY CLUSTERED ")
        x.AppendLine("(")
        x.AppendLine("Id ASC")
        x.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
        x.AppendLine(") ON [PRIMARY]")
        Return x.ToString
    End Function
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim x As New StringBuilder
        ' Each index is guarded by a name lookup in sysindexes, so rerunning the script skips
        ' indexes that already exist instead of failing.
        x.AppendLine("if not exists(Select 1 from sysindexes where name ='IX_tblGCalEvents_SSRefId')")
        x.AppendLine("   CREATE NONCLUSTERED INDEX IX_tblGCalEvents_SSRefId ON tblGCalEvents (SSRefId Asc) ON [PRIMARY];")
        x.AppendLine("if not exists(Select 1 from sysindexes where name ='IX_tblGCalEvents_SSRefId2')")
        x.AppendLine("   CREATE NONCLUSTERED INDEX IX_tblGCalEvents_SSRefId2 ON tblGCalEvents (SSRefId2 Asc) ON [PRIMARY];")
        x.AppendLine("if not exists(Select 1 from sysindexes where name ='IX_tblGCalEvents_UserId')")
        x.AppendLine("   CREATE NONCLUSTERED INDEX IX_tblGCalEvents_UserId ON tblGCalEvents (UserId Asc) ON [PRIMARY];")
        x.AppendLine("if not exists(Select 1 from sysindexes where name ='IX_tblGCalEvents_CalendarId')")
        x.AppendLine("   CREATE NONCLUSTERED INDEX IX_tblGCalEvents_CalendarId ON tblGCalEvents (CalendarId Asc) ON [PRIMARY];")
        Return x.ToString
    End Function
End Class

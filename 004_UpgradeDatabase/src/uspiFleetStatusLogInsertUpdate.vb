' Generates a stored procedure that keeps one status row per service connection in
' raldaVia_StatusLog, updating a matching row or inserting a new one. A row matches on machine
' name, source and catalog (ignoring case), exact DatabaseId, and the validation URL rule below.
' On update, the last-success time columns only move forward, while licence and queue fields are
' overwritten as given. Below version 1.0.79, Create_Table_Sql returns an empty string without
' calling Drop_Object.
Option Strict Off
Option Explicit On

Imports SSSettings.AppSettings
Imports MiroRia.Database
Imports ObraVan.Validate
Imports System.Data.SqlClient


''' <summary>
''' Summary description for uspiFleetStatusLogInsertUpdate
''' </summary>
Public Class uspiFleetStatusLogInsertUpdate
    Inherits TableBase

#Region "Public Interface"

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("uspiFleetStatusLogInsertUpdate", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New Text.StringBuilder

        ' Version parts compare as numbers, so "1.0.100" qualifies while "1.0.9" does not.
        If New Version(pCheckVerision) >= New Version("1.0.79") Then

            Drop_Object()

            sb.AppendLine("CREATE procedure [dbo].[uspiFleetStatusLogInsertUpdate]")
            sb.AppendLine("(")
            sb.AppendLine("     @MachineName nvarchar(50)")
            sb.AppendLine("   , @DatabaseId uniqueidentifier")
            sb.AppendLine("   , @DbSource nvarchar(255)")
            sb.AppendLine("   , @DbCatalog nvarchar(255)")
            sb.AppendLine("   , @LastDbConnectTime datetime")
            sb.AppendLine("   , @ServiceVersion nvarchar(50)")
            sb.AppendLine("   , @SyncIntervalMinutes int")
            sb.AppendLine("   , @LastValidationRootUrl nvarchar(max)")
            sb.AppendLine("   , @LastValidationTime datetime")
            sb.AppendLine("   , @LicensedDeviceCount int")
            sb.AppendLine("   , @LicenseExpirationDate datetime")
            sb.AppendLine("   , @LastActivitesQueuedTime datetime")
            sb.AppendLine("   , @LastQueueProcessedTime datetime")
            sb.AppendLine("   , @LastHandsetUploadTime datetime")
            sb.AppendLine("   , @LastSetupUploadTime datetime")
            sb.AppendLine("   , @LastJobUploadTime datetime")
            sb.AppendLine("   , @LastImageDownloadTime datetime")
            sb.AppendLine("   , @IsQueueError smallint")
            sb.AppendLine("   , @QueueStatusMessage nvarchar(max)")
            sb.AppendLine(")")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            ' With NOCOUNT left off, the row counts of the statements below are sent back to the
            ' caller.
            sb.AppendLine("   -- set nocount on; May want to know if one was successfully inserted / updated.")
            sb.AppendLine("   declare @logId uniqueidentifier;")
            sb.AppendLine("   declare @minTime datetime;")
            ' A stored null is compared as this fixed value, so any non-null incoming time is
            ' treated as newer and replaces it.
            sb.AppendLine("   set @minTime = cast(0 as datetime);")
            sb.AppendLine("")
            sb.AppendLine("   --uspiFleetStatusLogInsertUpdate tries to maintain unique records based on a logical key that is relevant to what service connected to what")
            sb.AppendLine("   --database with what databaseId and synced with what web service.  If we don't have a @LastValidationRootUrl when this is called and there")
            sb.AppendLine("   --is an existing record with a LastValidationRootUrl, use that one.  It's not expected to change much and the LastDbConnectTime is still relevant.")
            ' If no row matches, @logId stays null and the INSERT branch runs instead of the
            ' UPDATE.
            sb.AppendLine("   select @logId = Id from raldaVia_StatusLog ")
            sb.AppendLine("   where UPPER(MachineName) = UPPER(@MachineName)")
            sb.AppendLine("      and DatabaseId = @DatabaseId")
            sb.AppendLine("      and UPPER(DbSource) = UPPER(@DbSource)")
            sb.AppendLine("      and UPPER(DbCatalog) = UPPER(@DbCatalog)")
            sb.AppendLine("      and (")
            ' LEN of a null parameter is null, so this branch is false for both null and empty
            ' URLs. When a URL is given it must equal the stored one ignoring case, so a changed
            ' URL starts a new row.
            sb.AppendLine("         (   ( LEN(@LastValidationRootUrl) > 0 ) and ( UPPER(LastValidationRootUrl) = UPPER(@LastValidationRootUrl) )   )")
            sb.AppendLine("         or")
            ' With no URL passed, any row that already has a non-empty URL matches. A stored row
            ' whose URL is empty or null never matches here, so calls without a URL and no prior
            ' URL row each insert a new row.
            sb.AppendLine("         (   ( LEN(ISNULL(@LastValidationRootUrl, '')) = 0 ) and ( LEN(LastValidationRootUrl) > 0 )   )")
            sb.AppendLine("      )")
            sb.AppendLine("")
            sb.AppendLine("   if not (@logId is null)")
            sb.AppendLine("   begin")
            ' The key columns, LastValidationRootUrl included, are not in the SET list, so their
            ' stored values and casing stay as first inserted.
            sb.AppendLine("      UPDATE raldaVia_StatusLog")
            sb.AppendLine("      SET LastDbConnectTime = @LastDbConnectTime")
            sb.AppendLine("      , ServiceVersion = @ServiceVersion")
            sb.AppendLine("      , SyncIntervalMinutes = @SyncIntervalMinutes")
            sb.AppendLine("")
            sb.AppendLine("      --If we couldn't read validation info, preserve the time we read it last.")
            ' Worked case for each guarded time column: stored 10:05 with incoming 10:00 keeps
            ' 10:05. Incoming null keeps the stored value. A stored null with any incoming time
            ' takes the incoming time.
            sb.AppendLine("      , LastValidationTime = case when @LastValidationTime is null then LastValidationTime")
            sb.AppendLine("            else (case when @LastValidationTime >= IsNull(LastValidationTime, @minTime) then @LastValidationTime else LastValidationTime end) end")
            sb.AppendLine("")
            sb.AppendLine("      --LicensedDeviceCount defaults to -1 if it can't be read - indicates unknown.")
            ' Unlike the guarded time columns, this field, LicenseExpirationDate and the two queue
            ' fields are written straight from the parameters, so a null or -1 replaces a value
            ' known before.
            sb.AppendLine("      , LicensedDeviceCount = @LicensedDeviceCount")
            sb.AppendLine("")
            sb.AppendLine("      --If we couldn't read the expiration date, indicate that by displaying nothing - it's unknown.")
            sb.AppendLine("      , LicenseExpirationDate = @LicenseExpirationDate")
            sb.AppendLine("")
            sb.AppendLine("      --These last time entries should always preserve the latest success time.  Don't overwrite them with nulls.  Don't overwrite then with older success times either, i.e. a long-running queue thread.")
            sb.AppendLine("      , LastActivitesQueuedTime = case when @LastActivitesQueuedTime is null then LastActivitesQueuedTime")
            sb.AppendLine("            else (case when @LastActivitesQueuedTime >= IsNull(LastActivitesQueuedTime, @minTime) then @LastActivitesQueuedTime else LastActivitesQueuedTime end) end")
            sb.AppendLine("      , LastQueueProcessedTime = case when @LastQueueProcessedTime is null then LastQueueProcessedTime")
            sb.AppendLine("            else (case when @LastQueueProcessedTime >= IsNull(LastQueueProcessedTime, @minTime) then @LastQueueProcessedTime else LastQueueProcessedTime end) end")
            sb.AppendLine("      , LastHandsetUploadTime = case when @LastHandsetUploadTime is null then LastHandsetUploadTime")
            sb.AppendLine("            else (case when @LastHandsetUploadTime >= IsNull(LastHandsetUploadTime, @minTime) then @LastHandsetUploadTime else LastHandsetUploadTime end) end")
            sb.AppendLine("      , LastSetupUploadTime = case when @LastSetupUploadTime is null then LastSetupUploadTime")
            sb.AppendLine("            else (case when @LastSetupUploadTime >= IsNull(LastSetupUploadTime, @minTime) then @LastSetupUploadTime else LastSetupUploadTime end) end")
            sb.AppendLine("      , LastJobUploadTime = case when @LastJobUploadTime is null then LastJobUploadTime")
            sb.AppendLine("            else (case when @LastJobUploadTime >= IsNull(LastJobUploadTime, @minTime) then @LastJobUploadTime else LastJobUploadTime end) end")
            sb.AppendLine("      , LastImageDownloadTime = case when @LastImageDownloadTime is null then LastImageDownloadTime")
            sb.AppendLine("            else (case when @LastImageDownloadTime >= IsNull(LastImageDownloadTime, @minTime) then @LastImageDownloadTime else LastImageDownloadTime end) end")
            sb.AppendLine("")
            sb.AppendLine("      --QueueStatusMessage should always be one of: Empty String - we didn't get that far, success message or error message.")
            ' IsQueueError and QueueStatusMessage are written together from the same call, so the
            ' flag and message always come from one report.
            sb.AppendLine("      , IsQueueError = @IsQueueError, QueueStatusMessage = @QueueStatusMessage")
            sb.AppendLine("")
            sb.AppendLine("      where Id = @logId")
            sb.AppendLine("")
            sb.AppendLine("   end")
            sb.AppendLine("   else")
            sb.AppendLine("   begin")
            sb.AppendLine("")
            ' The INSERT stores every parameter as passed, nulls included, since there is no
            ' earlier value to keep.
            sb.AppendLine("      INSERT INTO raldaVia_StatusLog (")
            sb.AppendLine("         MachineName, DatabaseId, DbSource, DbCatalog, LastDbConnectTime, ServiceVersion, SyncIntervalMinutes")
            sb.AppendLine("         , LastValidationRootUrl, LastValidationTime, LicensedDeviceCount, LicenseExpirationDate")
            sb.AppendLine("         , LastActivitesQueuedTime, LastQueueProcessedTime, LastHandsetUploadTime, LastSetupUploadTime, LastJobUploadTime, LastImageDownloadTime")
            sb.AppendLine("         , IsQueueError, QueueStatusMessage ")
            sb.AppendLine("      )")
            sb.AppendLine("      VALUES (")
            sb.AppendLine("         @MachineName, @DatabaseId, @DbSource, @DbCatalog, @LastDbConnectTime, @ServiceVersion, @SyncIntervalMinutes")
            sb.AppendLine("         , @LastValidationRootUrl, @LastValidationTime, @LicensedDeviceCount, @LicenseExpirationDate")
            sb.AppendLine("         , @LastActivitesQueuedTime, @LastQueueProcessedTime, @LastHandsetUploadTime, @LastSetupUploadTime, @LastJobUploadTime, @LastImageDownloadTime")
            sb.AppendLine("         , @IsQueueError, @QueueStatusMessage")
            sb.AppendLine("      )")
            sb.AppendLine("")
            sb.AppendLine("   end")
            sb.AppendLine("end")

        End If

        Return sb.ToString

    End Function

#End Region

End Class

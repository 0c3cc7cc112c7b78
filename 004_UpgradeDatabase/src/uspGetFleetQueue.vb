''' <summary>
''' Builds the script for the procedure that hands queued handset messages out one at a time and
''' later posts them into raldaVia_Activity.
''' </summary>
Public Class uspGetFleetQueue
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("uspGetFleetQueue", pSource, pTarget)
    Me.IsProc = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim sbSql As New System.Text.StringBuilder
    ' System.Version compares part by part, so 1.0.178 and 1.0.200 build the procedure, while
    ' 1.0.99 or 0.9.500 return an empty string and drop nothing. A version string it cannot parse
    ' throws.
    If New System.Version(pCheckVerision) >= New System.Version("1.0.178") Then
      MyBase.Drop_Object()
      ' With @PostActivities = 0 the procedure acknowledges one row and hands out the next one,
      ' and with 1 it moves every acknowledged row into raldaVia_Activity.
      sbSql.AppendLine("CREATE PROCEDURE uspGetFleetQueue(@PostedID uniqueidentifier = NULL, @PostActivities bit = 0)")
      sbSql.AppendLine("AS")
      sbSql.AppendLine("")
      sbSql.AppendLine("DECLARE @UInitial nvarchar(50)")
      sbSql.AppendLine("DECLARE @HandsetNumber nvarchar(255)")
      sbSql.AppendLine("DECLARE @id uniqueidentifier")
      sbSql.AppendLine("DECLARE @errCount integer, @errMsg nvarchar(max)")
      sbSql.AppendLine("DECLARE @tmp table(msg nvarchar(max))")
      sbSql.AppendLine("DECLARE @frmName nvarchar(50)")
      sbSql.AppendLine("")
      sbSql.AppendLine("BEGIN TRY")
      sbSql.AppendLine("    IF @PostActivities = 0")
      sbSql.AppendLine("    BEGIN")
      ' A caller that passes the Id returned by its previous call acknowledges that row before the
      ' next one is chosen, so that row is not returned again.
      sbSql.AppendLine("        IF @PostedID IS NOT NULL")
      sbSql.AppendLine("            UPDATE dbo.raldaVia_Queue SET IsRecordPosted = 1")
      ' ZPDF rows drop their RecordData as soon as they are acknowledged, and other forms keep it.
      sbSql.AppendLine("                , RecordData = case FormName when 'ZPDF' then null else RecordData end")
      sbSql.AppendLine("            WHERE Id = @PostedID")
      sbSql.AppendLine("")
      ' Returns at most one row, the oldest unacknowledged one, and an empty result means the
      ' queue is drained.
      sbSql.AppendLine("        SELECT TOP 1 Id, CustomerId, HandsetNumber, FormName, [Action], RecordData, Latitude, Longitude, [Timestamp], PostedDate, ReceivedTimestamp, ActivityId")
      sbSql.AppendLine("        FROM dbo.raldaVia_Queue WHERE (PostedDate IS NULL) AND (IsRecordPosted = 0) ORDER BY ReceivedTimestamp, [Timestamp], Seq")
      sbSql.AppendLine("    END ELSE BEGIN")
      ' Only acknowledged rows without a PostedDate are posted, oldest first, using the same
      ' ordering as the fetch.
      sbSql.AppendLine("        SET @id = (SELECT TOP 1 Id FROM dbo.raldaVia_Queue WHERE (PostedDate IS NULL) AND (IsRecordPosted = 1) ORDER BY ReceivedTimestamp, [Timestamp], Seq)")
      sbSql.AppendLine("        WHILE @id IS NOT NULL")
      sbSql.AppendLine("        BEGIN")
      sbSql.AppendLine("")
      sbSql.AppendLine("            --Block on uspUpdateWorkForce errors - do not delete the relevant raldaVia_Queue record, keep trying to process it with uspUpdateWorkForce until something is fixed.")
      ' This check lets a retry skip a second insert of a row that already reached
      ' raldaVia_Activity.
      sbSql.AppendLine("            IF NOT EXISTS(SELECT 1 FROM raldaVia_Activity WHERE Id = @id)")
      sbSql.AppendLine("            BEGIN")
      sbSql.AppendLine("                set @UInitial = null")
      sbSql.AppendLine("                set @HandsetNumber = null")
      ' Both variables are reset first so that a value left from the previous row cannot be reused
      ' when this row's lookups find nothing.
      sbSql.AppendLine("                SELECT @HandsetNumber = HandsetNumber FROM dbo.raldaVia_Queue WHERE Id = @id")
      ' If several archive rows match the handset, one of them supplies the UInitial.
      sbSql.AppendLine("                Select @UInitial = u.UInitial from tblUser u join tbliFleetDSArchive a on u.UserId = a.UserId where a.HandsetNumber = @HandsetNumber")
      sbSql.AppendLine("")
      sbSql.AppendLine("                --If HandsetNumber is not assigned, do not insert a null UInitial into raldaVia_Activity or more bad things will happen in uspUpdateWorkForce.")
      sbSql.AppendLine("                if @UInitial is null")
      sbSql.AppendLine("                begin")
      sbSql.AppendLine("                    set @errMsg = 'Unassigned/unknown handset number: ' + COALESCE(@HandsetNumber, 'N/A')")
      ' Severity 16 transfers control to the CATCH block and ends the loop, and state 3 sets this
      ' case apart from states 1 and 2 below.
      sbSql.AppendLine("                    RAISERROR(@errMsg, 16, 3)")
      sbSql.AppendLine("                end")
      sbSql.AppendLine("")
      sbSql.AppendLine("                INSERT INTO raldaVia_Activity (Id, CustomerId, HandsetNumber, UInitial, FormName, ActionCode, ActivityData, ActivityTimestamp, Latitude, Longitude, ReceivedTimestamp)")
      sbSql.AppendLine("                    SELECT Id")
      ' Only a 36-character CustomerId is converted to a GUID, and any other length is stored as
      ' NULL.
      sbSql.AppendLine("                        , CASE WHEN LEN(CustomerId) = 36 THEN CONVERT(uniqueidentifier, CustomerId) ELSE NULL END")
      sbSql.AppendLine("                        , HandsetNumber, @UInitial, FormName")
      sbSql.AppendLine("                        , CASE WHEN [Action] = 0 THEN 'D' WHEN [Action] = 1 THEN 'I' ELSE 'U' END")
      sbSql.AppendLine("                        , RecordData, [Timestamp], Latitude, Longitude, ReceivedTimestamp")
      sbSql.AppendLine("                    FROM dbo.raldaVia_Queue WHERE Id = @id")
      sbSql.AppendLine("")
      ' Any row uspUpdateWorkForce returns is treated as an error message. @tmp is never cleared,
      ' but any row raises an error, so each later pass starts with it empty.
      sbSql.AppendLine("                INSERT @tmp EXECUTE uspUpdateWorkForce @id")
      sbSql.AppendLine("                SET @errCount = (SELECT COUNT(1) FROM @tmp)")
      sbSql.AppendLine("                IF @errCount > 0")
      sbSql.AppendLine("                BEGIN")
      sbSql.AppendLine("                    SELECT TOP 1 @errMsg = msg FROM @tmp")
      ' State 1 marks a failure right after the first insert, and state 2 marks a failure on a
      ' retry.
      sbSql.AppendLine("                    RAISERROR(@errMsg, 16, 1)")
      sbSql.AppendLine("                END")
      sbSql.AppendLine("            END ELSE BEGIN")
      sbSql.AppendLine("                --This raldaVia_Queue record has already been inserted into raldaVia_Activity but something threw an error in uspUpdateWorkForce and prevented deleting the raldaVia_Queue record.")
      sbSql.AppendLine("                --Keep trying until something is fixed - do not lose the data.  This error will show up in the status form, will block PostActivity but will not block RecordData.")
      sbSql.AppendLine("                INSERT @tmp EXECUTE uspUpdateWorkForce @id")
      sbSql.AppendLine("                SET @errCount = (SELECT COUNT(1) FROM @tmp)")
      sbSql.AppendLine("                IF @errCount > 0")
      sbSql.AppendLine("                BEGIN")
      sbSql.AppendLine("                    SELECT TOP 1 @errMsg = msg FROM @tmp")
      sbSql.AppendLine("                    RAISERROR(@errMsg, 16, 2)")
      sbSql.AppendLine("                END")
      sbSql.AppendLine("            END")
      sbSql.AppendLine("")
      ' Stamping PostedDate removes the row from the next selection, which moves the loop forward,
      ' and ZPDF rows also lose their RecordData here.
      sbSql.AppendLine("            SET @frmName = (SELECT FormName FROM dbo.raldaVia_Queue WHERE Id = @id)")
      sbSql.AppendLine("            if IsNull(@frmName, '') = 'ZPDF' UPDATE dbo.raldaVia_Queue SET PostedDate = getdate(), RecordData = NULL WHERE Id = @id")
      sbSql.AppendLine("                ELSE UPDATE dbo.raldaVia_Queue SET PostedDate = getdate() WHERE Id = @id")
      sbSql.AppendLine("")
      ' When no row qualifies, the subquery yields NULL and the loop stops.
      sbSql.AppendLine("            SET @id = (SELECT TOP 1 Id FROM dbo.raldaVia_Queue WHERE (PostedDate IS NULL) AND (IsRecordPosted = 1) ORDER BY ReceivedTimestamp, [Timestamp], Seq)")
      sbSql.AppendLine("        END")
      sbSql.AppendLine("")
      ' DATEDIFF counts day boundaries, so a row posted 61 days ago is deleted and one posted 60
      ' days ago stays.
      sbSql.AppendLine("        DELETE dbo.raldaVia_Queue WHERE IsRecordPosted = 1 AND Datediff(day, PostedDate, getDate()) > 60")
      sbSql.AppendLine("    END")
      sbSql.AppendLine("END TRY")
      sbSql.AppendLine("BEGIN CATCH")
      sbSql.AppendLine("    --If a record with only one column is returned to ActivityQueue.DoWork, it will use this ErrorText to throw an error.")
      sbSql.AppendLine("    --If an error occurs in uspUpdateWorkForce called above, it rethrows the error which will be caught here.")
      ' In fetch mode @HandsetNumber is never set, so the text shows N/A there.
      sbSql.AppendLine("    SELECT 'Handset number: ' + COALESCE(@HandsetNumber, 'N/A') + ' ' + ERROR_MESSAGE() + ' Severity ' + Cast(ERROR_SEVERITY() as nvarchar(5))  + ' State ' + Cast(ERROR_STATE()  as nvarchar(5)) + ' in uspGetFleetQueue' AS ErrorText")
      sbSql.AppendLine("END CATCH")
    End If
    Return sbSql.ToString
  End Function

End Class

-- Offline fleet database (SSOfflineFleet on <machine name>\cylaren): the objects that the sync job
-- (ClientRequest.Send_Request) reads and writes and that 004's blank schema (New_Fleet_Db) does not
-- create. Run it once in that database after the tables exist; batches are separated by GO lines.

-- The change log: one row for each record of an uploadable table that was inserted (I), updated (U)
-- or deleted (D) since the last sync. The front end writes it; a sync empties it.
CREATE TABLE [dbo].[USysChangedRecords](
    [Id] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [TableName] [nvarchar](128) NOT NULL,
    [RecordId] [uniqueidentifier] NOT NULL,
    [Action] [nvarchar](1) NOT NULL,
    [ChangeDate] [datetime] NOT NULL DEFAULT (getdate()));
GO
-- When the last sync finished (one row).
CREATE TABLE [dbo].[tblLastSync](
    [LastSync] [datetime] NULL);
GO
-- The changes of one table since the last sync, in two result sets:
--   the inserted or updated rows: Action, key column name, table name, then the table's columns;
--   the deleted rows: Action (D), key column name, table name, key value.
-- The client takes its file header from the first row of the first set, so the set that has rows
-- comes first.
CREATE PROCEDURE [dbo].[uspGetOfflineChanges] @TableName nvarchar(128), @IdField nvarchar(128)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @changed nvarchar(max);
    DECLARE @deleted nvarchar(max);
    DECLARE @sql nvarchar(max);
    SET @changed = N'select c.Action, @IdField as IdField, @TableName as TableName, t.* from [' + @TableName + N']'
        + N' as t inner join (select RecordId, min(Action) as Action from USysChangedRecords where TableName = @TableName'
        + N' and Action <> ''D'' group by RecordId) as c on t.[' + @IdField + N'] = c.RecordId';
    SET @deleted = N'select distinct ''D'' as Action, @IdField as IdField, @TableName as TableName, RecordId'
        + N' from USysChangedRecords where TableName = @TableName and Action = ''D''';
    SET @sql = N'if exists (' + @changed + N') begin ' + @changed + N'; ' + @deleted + N'; end'
        + N' else begin ' + @deleted + N'; ' + @changed + N'; end';
    EXEC sp_executesql @sql, N'@TableName nvarchar(128), @IdField nvarchar(128)', @TableName = @TableName, @IdField = @IdField;
END
GO

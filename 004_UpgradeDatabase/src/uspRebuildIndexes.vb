''' <summary>
''' Builds the T-SQL for a run-once procedure that walks information_schema.tables with a cursor to
''' rebuild the indexes of every base table, then records completion in dbo.USysInfo.
''' </summary>
Public Class uspRebuildIndexes
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("uspRebuildIndexes", pSource, pTarget)

        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim pStr As New System.Text.StringBuilder

        Select Case New Version(pCheckVerision)
            ' Only versions 1.0.135 and later get the script; earlier versions get an empty
            ' string.
            Case >= New Version("1.0.135")

                Drop_Object()

                pStr.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Now.ToString & "   Version: " & pCheckVerision & " ******/")
                pStr.AppendLine("create procedure dbo.uspRebuildIndexes as")
                pStr.AppendLine("set nocount on;")
                pStr.AppendLine("if (select top 1 IndexesRebuilt from dbo.USysInfo) = 1 return;")
                pStr.AppendLine("DECLARE @TableName varchar(255);")
                pStr.AppendLine("DECLARE TableCursor CURSOR FOR")
                pStr.AppendLine("SELECT table_name FROM information_schema.tables")
                pStr.AppendLine("WHERE table_type = 'base table'")
                pStr.AppendLine("OPEN TableCursor")
                pStr.AppendLine("FETCH NEXT FROM TableCursor INTO @TableName")
                pStr.AppendLine("")
                pStr.AppendLine("WHILE @@FETCH_STATUS = 0")
                pStr.AppendLine("BEGIN")
                ' The blank index name asks DBCC DBREINDEX for all indexes on the table, rebuilt
                ' with a fill factor of 90.
                pStr.AppendLine("    DBCC DBREINDEX(@TableName, ' ', 90)")
                pStr.AppendLine("    FETCH NEXT FROM TableCursor INTO @TableName")
                pStr.AppendLine("END")
                pStr.AppendLine("")
                pStr.AppendLine("CLOSE TableCursor")
                pStr.AppendLine("DEALLOCATE TableCursor")
                ' The flag is set only after the cursor finishes, so the early return near the top
                ' skips later runs.
                pStr.AppendLine("update dbo.USysInfo set IndexesRebuilt = 1")


        End Select

        Return pStr.ToString
    End Function

End Class

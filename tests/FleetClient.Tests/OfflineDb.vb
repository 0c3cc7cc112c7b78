Imports MiroRia.Data

''' <summary>
''' The offline database the sync job uses (SSOfflineFleet at &lt;machine name&gt;\cylaren, reached
''' through the SQL Server stand-in), laid anew for each laptop: the tables the job reads, with only
''' the columns the tests use, then 006's FleetClient.sql.
''' </summary>
Public Module OfflineDb

    ''' <summary>
    ''' Reset splits this text on ";", so no statement may hold a semicolon of its own;
    ''' offline_Attachments fills PK with a new guid, FileSize with 0 and FileModDate with a fixed
    ''' date when an insert leaves them out.
    ''' </summary>
    Private Const Tables As String =
        "create table tblCustomer (CustomerId uniqueidentifier not null primary key, CListID nvarchar(50) null, CName nvarchar(100) null);" &
        "create table tblCorrespondence (Id uniqueidentifier not null primary key, CustomerId uniqueidentifier null, XFileName nvarchar(255) null);" &
        "create table tblUser (UserId int identity(1,1) not null primary key, UInitial nvarchar(10) null, UPassword nvarchar(255) null);" &
        "create table tblSetup (SetupId int identity(1,1) not null primary key, ImagesDir nvarchar(255) null);" &
        "create table offline_Attachments (PK uniqueidentifier not null default (newid()) primary key, OfflineUserId int not null, CustomerId uniqueidentifier not null," &
        " AttachmentId uniqueidentifier not null, XFileName nvarchar(255) not null, FileSize bigint not null default ((0)), FileModDate datetime not null default ('1900-01-01'));"

    ''' <summary>
    ''' Reset gives each of these tables just an Id key and a nullable CustomerId.
    ''' </summary>
    Private ReadOnly Others As String() = {"tblAssetUsage", "tblJobAssigns", "tblJobCustomDates", "tblJobItem", "tblEquipment",
        "tblJobCommission", "tblAuditLog", "tblCorrespondenceQASurveyQuestions", "tblTimeTracking"}

    ''' <summary>
    ''' Callers own the returned Database and dispose it, as every use here does with Using.
    ''' </summary>
    Public Function Conn(pCatalog As String) As Database
        Dim b As New SqlClient.SqlConnectionStringBuilder
        b.DataSource = Environment.MachineName & "\cylaren"
        b.InitialCatalog = pCatalog
        b.UserID = "sa"
        b.Password = "YOUR_SA_PASSWORD"
        Return New Database(DataObject.DATABASE_TYPE.MSSQL, b.ConnectionString)
    End Function

    ''' <summary>
    ''' Order matters: FleetClient.sql runs after the tables and the tblSetup row exist, so its
    ''' batches can refer to them.
    ''' </summary>
    Public Sub Reset()
        ' Pooled sessions would keep the dropped database open.
        SqlClient.SqlConnection.ClearAllPools()
        ' The drop and create run from master, because SQL Server will not drop the database the
        ' connection is using.
        Using db As Database = Conn("master")
            db.Execute_NonQuery("if db_id('SSOfflineFleet') is not null drop database SSOfflineFleet")
            db.Execute_NonQuery("create database SSOfflineFleet")
        End Using
        Using db As Database = Conn("SSOfflineFleet")
            ' The Where drops the empty piece after the last ";".
            For Each sql As String In Tables.Split(";"c).Where(Function(s) s.Trim <> "")
                db.Execute_NonQuery(sql)
            Next
            For Each t As String In Others
                db.Execute_NonQuery("create table " & t & " (Id uniqueidentifier not null primary key, CustomerId uniqueidentifier null)")
            Next
            ' Gives tblSetup one row, so reads of its ImagesDir find one.
            db.Execute_NonQuery("insert into tblSetup (ImagesDir) values ('')")
            Dim script As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FleetClient.sql"))
            ' Multiline makes ^ and $ match at each line, so the script is cut at lines holding
            ' only GO, which the server itself does not accept as SQL.
            For Each batch As String In Text.RegularExpressions.Regex.Split(script, "^GO\s*$", Text.RegularExpressions.RegexOptions.Multiline)
                If batch.Trim <> "" Then db.Execute_NonQuery(batch)
            Next
        End Using
    End Sub

    Public Function P(ParamArray pNameValues As Object()) As List(Of KeyValuePair(Of String, Object))
        Dim l As New List(Of KeyValuePair(Of String, Object))
        For i As Integer = 0 To pNameValues.Length - 1 Step 2
            l.Add(New KeyValuePair(Of String, Object)(CStr(pNameValues(i)), pNameValues(i + 1)))
        Next
        Return l
    End Function

    ''' <summary>A customer and its correspondence row naming an attachment, logged as inserted.</summary>
    Public Sub Add_Customer(pId As Guid, pCListId As String, pName As String, pCorrId As Guid, pFile As String)
        Using db As Database = Conn("SSOfflineFleet")
            db.Execute_NonQuery("insert into tblCustomer (CustomerId, CListID, CName) values (@id, @cl, @n)", P("@id", pId, "@cl", pCListId, "@n", pName))
            db.Execute_NonQuery("insert into tblCorrespondence (Id, CustomerId, XFileName) values (@id, @c, @f)", P("@id", pCorrId, "@c", pId, "@f", pFile))
            ' Records each insert in USysChangedRecords with Action 'I', the customer before its
            ' correspondence row.
            db.Execute_NonQuery("insert into USysChangedRecords (TableName, RecordId, Action) values ('tblCustomer', @id, 'I')", P("@id", pId))
            db.Execute_NonQuery("insert into USysChangedRecords (TableName, RecordId, Action) values ('tblCorrespondence', @id, 'I')", P("@id", pCorrId))
        End Using
    End Sub

    Public Function Scalar(pSql As String, ParamArray pNameValues As Object()) As String
        Using db As Database = Conn("SSOfflineFleet")
            Return db.Execute_Scalar_String(pSql, P(pNameValues))
        End Using
    End Function

End Module

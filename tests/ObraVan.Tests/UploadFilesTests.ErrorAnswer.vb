Partial Public Class UploadFilesTests
    <Fact>
    Public Sub UploadLogs_ServiceAnswersAnError_TheProgramGoesOnAndKeepsTheRows()
        Dim db As New SqlDatabase(
            "CREATE TABLE tblSetup (SCompany nvarchar(255) NULL)",
            "CREATE TABLE USysInfo (db_guid uniqueidentifier NULL)",
            "CREATE TABLE tblError (Id uniqueidentifier NOT NULL, ParentId uniqueidentifier NOT NULL, StackSequence int NULL, Source nvarchar(255) NULL, ErrNumber int NULL, " &
                "ErrDescription nvarchar(max) NULL, CallStack nvarchar(max) NULL, WID nvarchar(50) NULL, UInitial nvarchar(50) NULL, ComputerName nvarchar(50) NULL, " &
                "LogonUser nvarchar(50) NULL, ErrorTimestamp datetime NOT NULL, SentTimestamp datetime NULL)",
            "CREATE TABLE tblNavLog (Id uniqueidentifier NOT NULL, CodeVersion nvarchar(50) NULL, ObjectName nvarchar(255) NULL, ObjectAction nvarchar(255) NULL, WID nvarchar(50) NULL, " &
                "UInitial nvarchar(50) NULL, ComputerName nvarchar(50) NULL, LogonUser nvarchar(50) NULL, NavigationTimestamp datetime NOT NULL, SentTimestamp datetime NULL)")
        db.Execute("insert into tblSetup (SCompany) values ('Acme Heating')")
        db.Execute("insert into USysInfo (db_guid) values (@p0)", Guid.NewGuid())
        db.Execute("insert into tblError (Id, ParentId, StackSequence, Source, ErrNumber, ErrDescription, ErrorTimestamp) values (@p0, @p0, 1, 'frmJob', 91, 'x', '2026-12-01 10:00:00')", Guid.NewGuid())

        ' The Bing Maps stand-in knows no upload address: it answers the upload with an error status.
        Using New ProxySetting("http://127.0.0.1:18483")
            CreateObject("ObraVan.UploadFiles").UploadLogs(db.OdbcConnectionString)
            ' The upload runs on its own thread; its failure must not end the program.
            Threading.Thread.Sleep(3000)
        End Using

        Assert.Equal(1, CInt(db.Execute("select count(*) from tblError")))
    End Sub
End Class

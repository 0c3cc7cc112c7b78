''' <summary>
''' ObraVan.UploadFiles: the unsent log rows are zipped and posted to the upload service stand-in
''' (stubs/UploadService, port 18482). The code names the service's address itself; this machine's
''' HTTP proxy setting points at the stand-in.
''' </summary>
<Collection("HTTP proxy")>
Public Class UploadFilesTests
    <Fact>
    Public Sub UploadLogs_PostsTheZippedLogsAndDeletesTheSentRows()
        Dim dbId = Guid.NewGuid(), marker = Guid.NewGuid().ToString()
        Dim db = LogDatabase(dbId)
        db.Execute("insert into tblError (Id, ParentId, StackSequence, Source, ErrNumber, ErrDescription, ErrorTimestamp) values (@p0, @p0, 1, 'frmJob', 91, @p1, '2026-12-01 10:00:00')", Guid.NewGuid(), marker)
        db.Execute("insert into tblNavLog (Id, ObjectName, ObjectAction, NavigationTimestamp) values (@p0, 'frmCustomer', 'Open', '2026-12-01 10:05:00')", Guid.NewGuid())

        Dim before = CInt(Text.Encoding.UTF8.GetString(Received("count")))
        Using New ProxySetting("http://127.0.0.1:18482")
            Dim upload As Object = CreateObject("ObraVan.UploadFiles")
            upload.UploadLogs(db.OdbcConnectionString)
            ' The upload runs on its own thread.
            Dim until = Date.Now.AddSeconds(30)
            Do While CInt(db.Execute("select count(*) from tblError")) > 0 AndAlso Date.Now < until
                Threading.Thread.Sleep(200)
            Loop
            ' The thread goes on to another pass: the proxy stays until no more zips arrive.
            Dim last = -1, current = CInt(Text.Encoding.UTF8.GetString(Received("count")))
            Do While current <> last AndAlso Date.Now < until
                last = current
                Threading.Thread.Sleep(1500)
                current = CInt(Text.Encoding.UTF8.GetString(Received("count")))
            Loop
        End Using

        Assert.Equal(0, CInt(db.Execute("select count(*) from tblNavLog")))
        ' Each pass posts a zip; the one with the log rows is found among those received since.
        Dim zips = Enumerable.Range(before + 1, CInt(Text.Encoding.UTF8.GetString(Received("count"))) - before).
            Select(Function(n) New ICSharpCode.SharpZipLib.Zip.ZipFile(New IO.MemoryStream(Received(n.ToString())))).ToList()
        Dim z = zips.Single(Function(x) x.GetEntry("error.log") IsNot Nothing AndAlso Entry(x, "error.log").Contains(marker))
        Assert.Contains("Acme Heating", Entry(z, "company.dat"))
        Assert.Contains(dbId.ToString(), Entry(z, "company.dat"))
        Assert.Contains("frmCustomer", Entry(z, "navigation.log"))
    End Sub

    <Fact>
    Public Sub UploadLogs_ServiceAnswersAnError_TheProgramGoesOnAndKeepsTheRows()
        Dim db = LogDatabase(Guid.NewGuid())
        db.Execute("insert into tblError (Id, ParentId, StackSequence, Source, ErrNumber, ErrDescription, ErrorTimestamp) values (@p0, @p0, 1, 'frmJob', 91, 'x', '2026-12-01 10:00:00')", Guid.NewGuid())

        ' The Bing Maps stand-in knows no upload address: it answers the upload with an error status.
        Using New ProxySetting("http://127.0.0.1:18483")
            CreateObject("ObraVan.UploadFiles").UploadLogs(db.OdbcConnectionString)
            ' The upload runs on its own thread; its failure must not end the program.
            Threading.Thread.Sleep(3000)
        End Using

        Assert.Equal(1, CInt(db.Execute("select count(*) from tblError")))
    End Sub

    ''' <summary>The tables that UploadLogs reads, with the company's setup row and the database id.</summary>
    Private Shared Function LogDatabase(dbId As Guid) As SqlDatabase
        Dim db As New SqlDatabase(
            "CREATE TABLE tblSetup (SCompany nvarchar(255) NULL)",
            "CREATE TABLE USysInfo (db_guid uniqueidentifier NULL)",
            "CREATE TABLE tblError (Id uniqueidentifier NOT NULL, ParentId uniqueidentifier NOT NULL, StackSequence int NULL, Source nvarchar(255) NULL, ErrNumber int NULL, " &
                "ErrDescription nvarchar(max) NULL, CallStack nvarchar(max) NULL, WID nvarchar(50) NULL, UInitial nvarchar(50) NULL, ComputerName nvarchar(50) NULL, " &
                "LogonUser nvarchar(50) NULL, ErrorTimestamp datetime NOT NULL, SentTimestamp datetime NULL)",
            "CREATE TABLE tblNavLog (Id uniqueidentifier NOT NULL, CodeVersion nvarchar(50) NULL, ObjectName nvarchar(255) NULL, ObjectAction nvarchar(255) NULL, WID nvarchar(50) NULL, " &
                "UInitial nvarchar(50) NULL, ComputerName nvarchar(50) NULL, LogonUser nvarchar(50) NULL, NavigationTimestamp datetime NOT NULL, SentTimestamp datetime NULL)")
        db.Execute("insert into tblSetup (SCompany) values ('Acme Heating')")
        db.Execute("insert into USysInfo (db_guid) values (@p0)", dbId)
        Return db
    End Function

    Private Shared Function Received(what As String) As Byte()
        Using wc As New Net.WebClient
            Return wc.DownloadData("http://127.0.0.1:18482/received/" & what)
        End Using
    End Function

    Private Shared Function Entry(z As ICSharpCode.SharpZipLib.Zip.ZipFile, name As String) As String
        Using r As New IO.StreamReader(z.GetInputStream(z.GetEntry(name)))
            Return r.ReadToEnd()
        End Using
    End Function
End Class

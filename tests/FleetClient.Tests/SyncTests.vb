Imports System.Threading
Imports ICSharpCode.SharpZipLib.Zip
Imports MiroRia.Data

''' <summary>
''' The sync job against the stand-ins: the SQL Server stand-in (offline database) and the sync
''' server stand-in (stubs/SyncServer, port $SYNCSERVER_PORT or 18480, users fleet1 and fleet2).
''' </summary>
Public Class SyncTests

    Private ReadOnly m_Root As String = Path.Combine(Path.GetTempPath(), "FleetClientTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' The user settings file (SyncServerUrl) is read from LocalApplicationData, which Mono takes
        ' from $XDG_DATA_HOME.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(m_Root, "home"))
        Using s As New SSSettings.UserSettings
            s.AppSetting("SyncServerUrl") = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("SYNCSERVER_PORT"), "18480") & "/"
        End Using
    End Sub

    ''' <summary>
    ''' SyncNow (by user id, pPwd Nothing) or SyncNowEx as the front end calls them. On a failure the
    ''' job shows a MsgBox, which would wait for ever: the call runs on its own thread and a timeout
    ''' fails the test.
    ''' </summary>
    Private Sub Sync(pUser As Object, pPwd As String, pMdeFolder As String)
        Dim client = CreateObject("FleetClient.WebClient")
        Dim err As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    If pPwd Is Nothing Then
                                        client.SyncNow(pUser, False, False, pMdeFolder)
                                    Else
                                        client.SyncNowEx(pUser, pPwd, False, False, pMdeFolder)
                                    End If
                                Catch ex As Exception
                                    err = ex
                                End Try
                            End Sub)
        t.IsBackground = True
        t.Start()
        Assert.True(t.Join(120000), "The sync did not return (a failure MsgBox is open)")
        If err IsNot Nothing Then Throw err
    End Sub

    <Fact>
    Public Sub A_row_and_an_attachment_from_one_laptop_reach_the_other()
        Dim custId As Guid = Guid.NewGuid(), corrId As Guid = Guid.NewGuid()
        Dim clist As String = "C" & custId.ToString("N").Substring(0, 8)
        Dim photo As Byte() = Enumerable.Range(0, 5000).Select(Function(i) CByte(i * 7 Mod 256)).ToArray()

        OfflineDb.Reset()
        Dim laptopA As String = Path.Combine(m_Root, "A")
        Directory.CreateDirectory(Path.Combine(laptopA, "Attachments", clist))
        File.WriteAllBytes(Path.Combine(laptopA, "Attachments", clist, "photo.jpg"), photo)
        OfflineDb.Add_Customer(custId, clist, "Fleet Test", corrId, "photo.jpg")
        Sync("fleet1", "fleet1pw", laptopA)
        ' Nothing came back for fleet1, yet its upload was taken: the change log is cleared and the sync stamped.
        Assert.Equal("0", OfflineDb.Scalar("select count(*) from USysChangedRecords"))
        Assert.Equal("1", OfflineDb.Scalar("select count(*) from tblLastSync"))

        ' Laptop B signs in by user id: the name and password come from its tblUser.
        OfflineDb.Reset()
        Dim laptopB As String = Path.Combine(m_Root, "B")
        Using db As Database = OfflineDb.Conn("SSOfflineFleet")
            db.Execute_NonQuery("insert into tblUser (UInitial, UPassword) values ('fleet2', @pw)", OfflineDb.P("@pw", (New SSEncrypt.Encryption).Encrypt("fleet2pw")))
        End Using
        Sync(CInt(OfflineDb.Scalar("select UserId from tblUser where UInitial = 'fleet2'")), Nothing, laptopB)
        Assert.Equal("Fleet Test", OfflineDb.Scalar("select CName from tblCustomer where CustomerId = @id", "@id", custId))
        Assert.Equal(photo, File.ReadAllBytes(Path.Combine(laptopB, "Attachments", clist, "photo.jpg")))
        Assert.Equal("1", OfflineDb.Scalar("select count(*) from offline_Attachments where AttachmentId = @id", "@id", corrId))
    End Sub

    <Fact>
    Public Sub A_short_answer_from_the_server_leaves_the_change_log_and_the_attachment_unsent()
        OfflineDb.Reset()
        OfflineDb.Add_Customer(Guid.NewGuid(), "CX", "Refused", Guid.NewGuid(), "photo.jpg")
        Directory.CreateDirectory(Path.Combine(m_Root, "A", "Attachments", "CX"))
        File.WriteAllBytes(Path.Combine(m_Root, "A", "Attachments", "CX", "photo.jpg"), {1, 2, 3})
        Sync("fleet1", "wrong password", Path.Combine(m_Root, "A"))
        Assert.Equal("2", OfflineDb.Scalar("select count(*) from USysChangedRecords"))
        ' No stored size and time, so the photo goes with the next sync.
        Assert.Equal("0", OfflineDb.Scalar("select count(*) from offline_Attachments"))
    End Sub

    <Fact>
    Public Sub Downloaded_rows_update_by_key_and_insert_the_rest()
        Dim known As Guid = Guid.NewGuid(), added As Guid = Guid.NewGuid()
        OfflineDb.Reset()
        OfflineDb.Add_Customer(known, "C1", "Old name", Guid.NewGuid(), "x.jpg")
        Dim f As Char = ChrW(&HFFFE), r As Char = ChrW(&HFFFD)
        Dim table As String = "tblCustomer" & f & "CustomerId" & f & "CustomerId" & f & "CListID" & f & "CName" & r &
            "U" & f & "CustomerId" & f & known.ToString() & f & "C1" & f & "New name" & r &
            "U" & f & "CustomerId" & f & added.ToString() & f & "C2" & f & "NULL" & r
        Dim files As New DownloadedFiles(Encrypted_Zip("datatable_000_tblCustomer.txt", Text.Encoding.UTF8.GetBytes(table)))
        Using db As Database = OfflineDb.Conn("SSOfflineFleet")
            files.DataTables.Values.Single().Process_Table(db, False)
        End Using
        Assert.Equal("2", OfflineDb.Scalar("select count(*) from tblCustomer"))
        Assert.Equal("New name", OfflineDb.Scalar("select CName from tblCustomer where CustomerId = @id", "@id", known))
        Assert.Equal("1", OfflineDb.Scalar("select count(*) from tblCustomer where CustomerId = @id and CName is null and CListID = 'C2'", "@id", added))
    End Sub

    Private Shared Function Encrypted_Zip(pName As String, pBytes As Byte()) As Byte()
        Using ms As New MemoryStream()
            Using zos As New ZipOutputStream(ms)
                zos.IsStreamOwner = False
                zos.PutNextEntry(New ZipEntry(pName))
                zos.Write(pBytes, 0, pBytes.Length)
            End Using
            Return (New SSEncrypt.Encryption).EncryptEx(ms.ToArray(), DownloadedFiles.DownloadKey)
        End Using
    End Function

End Class

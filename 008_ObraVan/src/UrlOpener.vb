' Opens the stored news page and then each URL from tblSetupUrls in Num order through
' Process.Start, pausing after each launch. WebAddress filters values down to absolute http or
' https addresses. DoWait gives each started process time before the next launch.
Imports MiroRia
Public Class UrlOpener

    ''' <summary>
    ''' Spends at most about wait milliseconds: first on input idle, then polling Responding every
    ''' 100 ms with what remains. With 15000, an idle wait of 2000 leaves 13000, which allows at
    ''' most 130 polls. Errors, including a Nothing process, are swallowed.
    ''' </summary>
    Public Shared Sub DoWait(ByVal p As Process, ByVal wait As Integer)

        Try
            Dim t As Date = Now
            p.WaitForInputIdle(wait)
            ' Decrease wait by number of milliseconds that already passed.
            wait -= (Now - t).TotalMilliseconds
            ' Now, if wait reaches zero, time has expired.
            While wait > 0 And Not p.Responding
                ' Sleep for 100 milliseconds. Thread.Sleep
                ' allows other operating system threads in the program to run while the thread
                ' sleeps.
                Threading.Thread.Sleep(100)
                wait -= 100
            End While
            Threading.Thread.Sleep(0)
        Catch ex As Exception
        End Try

    End Sub

    Private Shared Function WebAddress(ByVal value As String) As String
        Dim parsed As Uri = Nothing
        ' The input is trimmed first. Relative paths and other schemes return Nothing; valid input
        ' comes back normalized as AbsoluteUri.
        If Not String.IsNullOrWhiteSpace(value) AndAlso Uri.TryCreate(value.Trim(), UriKind.Absolute, parsed) AndAlso
            (parsed.Scheme = Uri.UriSchemeHttp OrElse parsed.Scheme = Uri.UriSchemeHttps) Then
            Return parsed.AbsoluteUri
        End If
        Return Nothing
    End Function

    Public Sub OpenWebsites()

        Using ezDb = Get_Database()
            Using cmd As New SqlClient.SqlCommand("select top 1 NewsUrl from tblSetup")
                Dim myOpen As Process = Nothing, val As String = ezDb.Execute_Scalar_String(cmd)
                Dim newsAddress As String = WebAddress(val)
                If newsAddress IsNot Nothing Then
                    myOpen = Process.Start(newsAddress)
                    DoWait(myOpen, 15000)
                End If
                cmd.CommandText = "select Url from dbo.tblSetupUrls with(nolock) where IsNull(Url, '') <> '' order by Num"
                Using rdr = ezDb.Execute_DataReader(cmd, CommandBehavior.Default)
                    While rdr.Read()
                        Dim address As String = WebAddress(rdr.GetString(0))
                        If address Is Nothing Then Continue While
                        ' Process.Start can return Nothing when it starts no new process, and then
                        ' the next address goes through Process.Start again. Otherwise the same
                        ' Process object is reused with a new FileName and a shorter wait.
                        If myOpen Is Nothing Then
                            myOpen = Process.Start(address)
                            DoWait(myOpen, 15000)
                        Else
                            myOpen.StartInfo.FileName = address
                            myOpen.Start()
                            DoWait(myOpen, 7500)
                        End If
                    End While
                End Using
            End Using
        End Using

    End Sub

End Class

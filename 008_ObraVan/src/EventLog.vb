''' <summary>
''' Writes entries to the Application log on the local machine, one source per kind of event
''' (application, QBO token, hosted payment page, licensing).
''' </summary>
Module EventLog
    Private m_LogName As String = "Application"
    ''' <summary>
    ''' A machine name of "." tells the EventLog class to use the local computer.
    ''' </summary>
    Private m_MachineName As String = "."

    Sub LogApplicationEvent(pText As String)
        log_This("ObraVan", pText, EventLogEntryType.Information)
    End Sub

    Sub LogQboTokenEvent(pText As String)
        log_This("ObraVan QBO Token", pText, EventLogEntryType.Information)
    End Sub

    Sub LogQboTokenError(ex As Exception)
        ' ex.ToString carries the exception type, message, inner exceptions and stack trace, so
        ' error entries hold more than the message.
        log_This("ObraVan QBO Token", ex.ToString, EventLogEntryType.Error)
    End Sub

    Sub LogHppEvent(pText As String)
        log_This("ObraVan HPP", pText, EventLogEntryType.Information)
    End Sub

    Sub LogHppError(ex As Exception)
        log_This("ObraVan HPP", ex.ToString, EventLogEntryType.Error)
    End Sub

    Sub LogLicensingError(ex As Exception)
        log_This("ObraVan Licensing", ex.ToString, EventLogEntryType.Error)
    End Sub

    ''' <summary>
    ''' Each call opens its own EventLog bound to the given source and disposes it afterwards. Any
    ''' failure, such as a source that cannot be registered, is swallowed so logging does not
    ''' interrupt the caller.
    ''' </summary>
    Private Sub log_This(pSource As String, pText As String, pType As EventLogEntryType)
        Dim lEventLog As Global.System.Diagnostics.EventLog = Nothing
        Try
            lEventLog = New Global.System.Diagnostics.EventLog(m_LogName, m_MachineName, pSource)
            ' A blank line then the executing assembly's name and version are appended to every
            ' entry.
            pText &=
                vbCrLf & vbCrLf &
                System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ", Version: '" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "'" &
                vbCrLf
            lEventLog.WriteEntry(pText, pType)
        Catch ex As Exception
        Finally
            ' Stays Nothing when the constructor threw, so Dispose is skipped.
            If lEventLog IsNot Nothing Then
                lEventLog.Dispose()
            End If
        End Try
    End Sub
End Module

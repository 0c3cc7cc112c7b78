' Writes messages to the Windows Application event log on the local machine, under the source name
' from AppShortName, which also sets m_ApplicationName when the module loads. Log_This and
' Log_This_Error differ only in the entry type they write.
Imports System.Reflection

Module EventLog
   Private m_LogName As String = "Application"
   Private m_MachineName As String = "."
   Private m_ApplicationName As String = AppShortName()

   Private Function exeName() As String
      Return System.IO.Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly.Location)
   End Function
   Function AppName() As String
      Return "Smart Service Off-line Fleet Client"
   End Function
   Function AppShortName() As String
      Return "SS Fleet Client"
   End Function
   Sub Log_This(pText As String)
      Dim lEventLog As System.Diagnostics.EventLog = Nothing
      ' Any failure while opening or writing the log is caught and dropped, so logging never
      ' raises an error to its caller; the Finally block disposes the log object either way.
      Try
         lEventLog = New System.Diagnostics.EventLog(m_LogName, m_MachineName, m_ApplicationName)
         ' The executing assembly's name and version are appended so each entry shows which build
         ' wrote it.
         pText &=
            vbCrLf & vbCrLf &
            System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ", Version: '" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "'" &
            vbCrLf
         lEventLog.WriteEntry(pText, System.Diagnostics.EventLogEntryType.Information)
      Catch ex As Exception
      Finally
         If lEventLog IsNot Nothing Then
            lEventLog.Dispose()
            lEventLog = Nothing
         End If
      End Try
   End Sub

   Sub Log_This_Error(pText As String)
      Dim lEventLog As System.Diagnostics.EventLog = Nothing
      Try
         lEventLog = New System.Diagnostics.EventLog(m_LogName, m_MachineName, m_ApplicationName)
         pText &=
            vbCrLf & vbCrLf &
            System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ", Version: '" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "'" &
            vbCrLf
         lEventLog.WriteEntry(pText, System.Diagnostics.EventLogEntryType.Error)
      Catch ex As Exception
      Finally
         If lEventLog IsNot Nothing Then
            lEventLog.Dispose()
            lEventLog = Nothing
         End If
      End Try

   End Sub
End Module

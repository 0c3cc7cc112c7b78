' Decides whether this installation is the designated client for HPP payment downloads by running
' the dbo.uspMsgSemaphore stored procedure with a per-installation GUID. MyClientId loads or
' creates that GUID in user settings, Init rebuilds the database handle and command at most every
' five minutes, and IsDesignatedClient runs the command and logs only when the answer changes.
Imports Newtonsoft.Json
Imports MiroRia.Data
Imports System
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail
Imports System.Threading
Imports System.Web
Imports System.Web.Security

Public Class HppClient

	''' <summary>
	''' MinValue makes the first Init call always rebuild.
	''' </summary>
	Private LastClientInit As DateTime = DateTime.MinValue
	Private mClientId As Guid = Guid.Empty
	Private MyDb As Database = Nothing
	Private IsDesignatedClientCmd As SqlCommand = Nothing

	''' <summary>
	''' On a file-lock error it retries every 200 ms for about 3 seconds; any other failure, or a
	''' longer lock, leaves a random GUID that is not saved to settings.
	''' </summary>
	Private ReadOnly Property MyClientId As Guid
		Get
			If mClientId = Guid.Empty Then
				Dim t0 As Date = Date.Now
				Dim MaxRetrySeconds As Integer = 3
				Dim ThreadSleepMs As Integer = 200

				Do
					Try
						Using us As New SSSettings.UserSettings
							Dim newId As Guid = Guid.Empty
							Dim sId As String = us.AppSetting("HppClientId")
							If Not String.IsNullOrWhiteSpace(sId) AndAlso Guid.TryParse(sId, newId) Then
								mClientId = newId
							Else
								newId = Guid.NewGuid
								us.AppSetting("HppClientId") = newId.ToString
								mClientId = newId
							End If
						End Using
					Catch ex As Exception
						LogHppError(ex)
						If ex.Message.Contains("The process cannot access the file") Then
							If (Date.Now - t0).TotalSeconds <= MaxRetrySeconds Then
								Threading.Thread.Sleep(ThreadSleepMs)
								Continue Do
							End If
						End If

						mClientId = Guid.NewGuid
						Return mClientId
					End Try
					Exit Do
				Loop
			End If
			Return mClientId
		End Get
	End Property

	Private Sub Init()
		' Within five minutes of the last rebuild the existing command, already carrying the
		' client id, is reused.
		If (Now - LastClientInit).TotalMinutes < 5 Then Return

		Try
			If MyDb IsNot Nothing Then MyDb.Dispose()
		Catch ex As Exception
		End Try
		Try
			If IsDesignatedClientCmd IsNot Nothing Then IsDesignatedClientCmd.Dispose()
		Catch ex As Exception
		End Try

		MyDb = My.Get_Database()
		IsDesignatedClientCmd = New SqlCommand("dbo.uspMsgSemaphore") With {.CommandType = CommandType.StoredProcedure}
		IsDesignatedClientCmd.Parameters.AddWithValue("@id", MyClientId)
		IsDesignatedClientCmd.Parameters.AddWithValue("@stype", SEMAPHORE_TYPE.HppPayment)

		LastClientInit = Now

	End Sub

	Public Function IsDesignatedClient() As Boolean
		' Static locals here live per instance and persist across calls.
		Static lastResult As Boolean
		Static hasLoggedResult As Boolean

		Init()

		Dim resp As Integer
		Dim retValue As Boolean
		' A failed execution counts as not designated.
		If MyDb.Execute_Scalar_Integer_Fast(IsDesignatedClientCmd, resp, True) Then
			retValue = CBool(resp)
		Else
			retValue = False
		End If

		' Logs the first result, then only when the result flips.
		If hasLoggedResult Then
			If lastResult <> retValue Then
				lastResult = retValue
				LogHppEvent($"Is designated HPP payment download client: {retValue.ToString}")
			End If
		Else
			hasLoggedResult = True
			lastResult = retValue
			LogHppEvent($"Is designated HPP payment download client: {retValue.ToString}")
		End If

		Return retValue

	End Function

End Class

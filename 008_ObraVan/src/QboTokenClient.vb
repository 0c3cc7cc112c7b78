''' <summary>
''' Decides whether this process is the designated Qbo token client by running the uspMsgSemaphore
''' stored procedure with a per-installation id. The id comes from the QboTokenClientId user
''' setting, or is generated and saved there on first use, and is then cached in mTokenClientId.
''' Init rebuilds the database object and command at most every five minutes, and IsDesignatedClient
''' calls it before each check. The result is logged on the first call and afterwards only when it
''' changes.
''' </summary>
Public Class QboTokenClient

#Region "Constructor"

	Sub New()
	End Sub

#End Region

#Region "Private vars"

	Private mTokenClientId As Guid = Guid.Empty
	Private ReadOnly Property MyTokenClientId As Guid
		Get
			' Retries every 200 ms for about 3 seconds, and only while the settings file is
			' locked. Any other failure uses a random id that is cached but never saved.
			If mTokenClientId = Guid.Empty Then

				Dim InitStart As Date = Date.Now
				Dim MaxWait As Integer = 3      '' seconds
				Dim MaxDelay As Integer = 200    '' milliseconds

				Do


					Try

						Using MyUserSettings As New SSSettings.UserSettings

							Dim TmpVal As Guid = Guid.Empty
							Dim tmp As String = MyUserSettings.AppSetting("QboTokenClientId")
							If Not String.IsNullOrWhiteSpace(tmp) AndAlso Guid.TryParse(tmp, TmpVal) Then

								mTokenClientId = TmpVal
							Else

								'' First time running, generate new uuid and store it
								TmpVal = Guid.NewGuid
								MyUserSettings.AppSetting("QboTokenClientId") = TmpVal.ToString
								mTokenClientId = TmpVal

							End If

						End Using


					Catch ex As Exception
						EventLog.LogQboTokenError(ex)

						If ex.Message.Contains("The process cannot access the file") Then

							If (Date.Now - InitStart).TotalSeconds <= MaxWait Then

								Threading.Thread.Sleep(MaxDelay)
								Continue Do

							End If

						End If

						mTokenClientId = Guid.NewGuid

						Return mTokenClientId


					End Try

					Exit Do

				Loop


			End If


			Return mTokenClientId

		End Get
	End Property

	Private LastClientInit As New Date(0)
	Private MyDb As MiroRia.Data.Database = Nothing
	Private IsDesignatedClientCmd As SqlClient.SqlCommand = Nothing

	Private Sub Init()

		' LastClientInit starts at Date(0), so the first call always builds the command.
		If (Now - LastClientInit).TotalMinutes >= 5 Then

			Try
				If MyDb IsNot Nothing Then MyDb.Dispose()

			Catch
			End Try

			Try
				If IsDesignatedClientCmd IsNot Nothing Then IsDesignatedClientCmd.Dispose()

			Catch
			End Try

			MyDb = Get_Database()
			IsDesignatedClientCmd = New SqlClient.SqlCommand("dbo.uspMsgSemaphore") With {
				.CommandType = CommandType.StoredProcedure
				}
			' Binds the client id once per rebuild, so reading it here fills the cache.
			IsDesignatedClientCmd.Parameters.AddWithValue("@id", MyTokenClientId)
			IsDesignatedClientCmd.Parameters.AddWithValue("@stype", SEMAPHORE_TYPE.QboToken)

			LastClientInit = Now

		End If

	End Sub

#End Region

	Public Function IsDesignatedClient() As Boolean

		Init()

		Static msg_saved As Boolean
		Static LastIsDesignatedClient As Boolean

		Dim Result As Boolean
		Dim ReturnVal As Integer
		' If execution fails, the client is treated as not designated.
		If MyDb.Execute_Scalar_Integer_Fast(IsDesignatedClientCmd, ReturnVal, True) Then

			Result = ReturnVal <> 0
		Else

			Result = False

		End If

		If msg_saved Then
			If LastIsDesignatedClient <> Result Then
				LastIsDesignatedClient = Result
				EventLog.LogQboTokenEvent($"Is Designated Qbo Token Client: {Result.ToString}")
			End If
		Else
			msg_saved = True
			LastIsDesignatedClient = Result
			EventLog.LogQboTokenEvent($"Is Designated Qbo Token Client: {Result.ToString}")
		End If

		Return Result

	End Function

End Class

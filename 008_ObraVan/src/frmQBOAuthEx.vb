''' <summary>
''' Runs the QBO authorization web flow for a database inside an embedded browser and reacts to the
''' pages that flow returns. After the form first activates, a one-shot timer reads the stored realm
''' id and refresh token and tests the connection. It then navigates to the redirect URL, appending
''' both values encrypted when both exist. Each completed page is checked for a realmId query
''' parameter, which triggers fetching keys from the server, or a revokeId parameter, which clears
''' the stored tokens for that realm. Errors go to the supplied info object's error event, or are
''' rethrown when none was given.
''' </summary>
Public Class frmQBOAuthEx

  Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
    ' Cancel lets the caller tell that the user closed the dialog.
    Me.DialogResult = DialogResult.Cancel
    Me.Close()
  End Sub

  Private OAuthInvoked As Boolean = False
  ''' <summary>
  ''' Error sink for every handler here; when Nothing, exceptions propagate to the caller instead.
  ''' </summary>
  Private mInfo As ObraVan.ObraVanInfo = Nothing

  Sub New(info As ObraVan.ObraVanInfo)
    ' This call is required by the designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    mInfo = info
  End Sub

  Private Sub MyBase_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
    Try
      ' Activated fires each time the form regains focus, so this Static flag limits startup to
      ' the first activation.
      Static formActivated As Boolean = False
      If (Not formActivated) Then
        formActivated = True

        Application.DoEvents()
        Threading.Thread.Sleep(0)

        ' Handing the work to the timer lets this handler return before any navigation starts.
        Timer1.Enabled = True
      End If

    Catch ex As Exception
      If mInfo IsNot Nothing Then
        mInfo.RaiseObraVanInfoError(ex.ToString)
      Else
        Throw
      End If
    End Try
  End Sub

  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

    Try
      ' Disabling first makes this a one-shot tick.
      Timer1.Enabled = False
      Application.DoEvents()
      Threading.Thread.Sleep(0)

      ' call the form that handles the first part of the oauth process:
      ' checking to see if the company has already been authorized and
      ' has already provided information needed to generate new tokens.
      Dim strURL As String = QboEx.RedirectUrl
      Dim ValidateQboConnectionOk As Boolean = False
      Dim realmId As String = Nothing
      Dim refreshKey As String = Nothing

      Try
        realmId = QboEx.RealmId
        refreshKey = QboEx.RefreshToken
        ValidateQboConnectionOk = QboEx.TestQboConnection() ' This test creates the connection that validate the above assignments
      Catch ex As Exception
        ' Only this message is swallowed, so the redirect page still loads. If reading RealmId
        ' threw, both values stay Nothing and no credentials are sent. If the test threw, the
        ' values are kept and rtkok is False.
        If ex.Message = "This database is not authorized for QBO." Then
          ' Do nothing. We just need to pass this message on to the Diverter page
        Else
          Throw
        End If
      End Try


      ' Both values are needed; a stored realm with a blank refresh token yields the bare redirect
      ' URL. rtkok carries "True" or "False".
      If Not String.IsNullOrWhiteSpace(realmId) AndAlso Not String.IsNullOrWhiteSpace(refreshKey) Then
        realmId = SSEncrypt.CryptographyHelper.EncryptData(realmId, "ENCRYPTION_KEY_PLACEHOLDER")
        refreshKey = SSEncrypt.CryptographyHelper.EncryptData(refreshKey, "ENCRYPTION_KEY_PLACEHOLDER")
        strURL = $"{strURL}?{QueryStringBuilder(
        "dbrid", realmId,
        "dbrtk", refreshKey,
        "rtkok", ValidateQboConnectionOk.ToString)}"

      End If

      ' An absolute Uri throws on a relative RedirectUrl, and the outer catch reports it.
      browser.Url = New Uri(strURL, UriKind.Absolute)

    Catch ex As Exception
      If mInfo IsNot Nothing Then
        mInfo.RaiseObraVanInfoError(ex.ToString)
      Else
        Throw
      End If
    End Try

  End Sub

  Private Sub MyBase_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
    If browser IsNot Nothing Then
      browser.Dispose()
    End If
  End Sub

  Private Sub btn_MouseEnter(sender As System.Object, e As System.EventArgs) Handles btnClose.MouseEnter
    DirectCast(sender, Button).BackgroundImage = My.Resources.Highlight
  End Sub

  Private Sub btn_MouseLeave(sender As System.Object, e As System.EventArgs) Handles btnClose.MouseLeave
    DirectCast(sender, Button).BackgroundImage = Nothing
  End Sub

  ''' <summary>
  ''' Cancelling keeps pop-up navigations from opening separate windows.
  ''' </summary>
  Private Sub browser_NewWindow(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles browser.NewWindow
    e.Cancel = True
  End Sub

  Private Sub browser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles browser.DocumentCompleted
    Try
      ' This runs for every loaded page. realmId is checked before revokeId, so a page carrying
      ' both is treated as a key exchange.
      Dim v = GetParam("realmId")
      If Not String.IsNullOrWhiteSpace(v) Then
        Dim realmId As String = SSEncrypt.CryptographyHelper.DecryptData(v, "ENCRYPTION_KEY_PLACEHOLDER")
        If Not String.IsNullOrWhiteSpace(realmId) Then
          CylerexQboWebCommunicationsEx.GetKeysFromServer(realmId)
          ' if we have a valid realmId, a refreshtoken, and an access token
          ' then the sever is asking us to exchange our tokens. Now is as
          ' good a time as any to just do a simple call to QuickBooks just to
          ' make sure the connection actually works
          Try
            ' This call only exercises the new connection; its failures are ignored.
            Dim qb As New ObraVan.QuickBooks.qboListConstructor
            qb.GetCompanyInfo("country", True)
          Catch
          End Try
        Else
          ' A realmId that decrypts to blank is reported through the outer catch.
          Throw New Exception("QBO token retrieval failed.")
        End If
      Else
        Try
          v = GetParam("revokeId")
          If Not String.IsNullOrWhiteSpace(v) Then
            Dim realmId As String = SSEncrypt.CryptographyHelper.DecryptData(v, "ENCRYPTION_KEY_PLACEHOLDER")
            If Not String.IsNullOrWhiteSpace(realmId) Then
              Using db As MiroRia.Data.Database = Get_Database()
                Using cmd As New SqlClient.SqlCommand
                  ' Revocation blanks both tokens and resets both token dates to 1970-01-01 for
                  ' the matching realm.
                  cmd.CommandText =
                    "update dbo.tblQboKeysEx set AccessToken = '', RefreshToken = '', ATutcDate = '1970-01-01', RTutcDate = '1970-01-01' where RealmId = @rid"
                  cmd.Parameters.Add(New SqlClient.SqlParameter("@rid", SqlDbType.NVarChar, 450)).Value = realmId
                  ' In-memory tokens are reset only when at least one row was updated. Any error
                  ' in this branch is swallowed by the empty Catch below.
                  If db.Execute_NonQuery_Fast(cmd, False) > 0 Then
                    QboEx.ResetTokens()
                  End If
                End Using
              End Using
            End If
          End If


        Catch ex As Exception

        End Try
      End If


    Catch ex As Exception
      If mInfo IsNot Nothing Then
        mInfo.RaiseObraVanInfoError(ex.ToString)
      Else
        Throw
      End If
    End Try
  End Sub

  <Conditional("DEBUG")>
  Private Sub DumpDocInfo()
  End Sub

  Private Function BDocContainsIgnoreCase(str As String) As Boolean
    ' Case-insensitive substring test on the page HTML; returns False when there is no browser,
    ' the page is blank or the search text is blank.
    If browser Is Nothing OrElse String.IsNullOrWhiteSpace(browser.DocumentText) OrElse String.IsNullOrWhiteSpace(str) Then
      Return False
    Else
      Return browser.DocumentText.IndexOf(str, StringComparison.OrdinalIgnoreCase) > -1
    End If
  End Function

  Private Function BUrlContainsIgnoreCase(str As String) As Boolean

    ' Same test applied to the current absolute URL.
    If String.IsNullOrWhiteSpace(BUrl()) OrElse String.IsNullOrWhiteSpace(str) Then
      Return False
    Else
      Return BUrl().IndexOf(str, StringComparison.OrdinalIgnoreCase) > -1
    End If
  End Function

  Private Function BUrl() As String

    If browser IsNot Nothing AndAlso browser.Url IsNot Nothing Then
      Return browser.Url.AbsoluteUri
    Else
      Return Nothing
    End If
  End Function

  Private Function GetParam(key As String) As String
    If browser IsNot Nothing AndAlso browser.Url IsNot Nothing Then
      ' Reads one value from the current URL's query string; returns Nothing before anything has
      ' loaded.
      Return browser.Url.Query.QueryStringValue(key)
    Else
      Return Nothing
    End If
  End Function

End Class

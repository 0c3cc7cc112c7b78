''' <summary>
''' A dialog that runs Google OAuth sign-in through GoogleAuth, checks the returned token
''' dictionary, lists the calendars the account owns and lets the user check exactly one. The first
''' Activated event starts Timer1, and its single tick calls btnAuthorize_Click. That handler clears
''' state with ResetData, awaits the token response, validates it with IsTokenRecordsValid, loads
''' calendars with GetCalendars and fills listCalendars. Checking an item copies its id and name
''' into the public result fields and enables OK. The caller reads those fields and RefreshToken
''' after the dialog closes with DialogResult.OK.
''' </summary>
Public Class frmGoogleAuth

   ''' <summary>
   ''' These are the results the caller reads. RefreshToken is set only after calendars load;
   ''' CalendarId, CalendarName, Account and Authorized are set when a list item is checked.
   ''' </summary>
   Public RefreshToken As String = String.Empty
   Public CalendarId As String = String.Empty
   Public Account As String = String.Empty
   Public CalendarName As String = String.Empty
   Public Authorized As Boolean = False

   ''' <summary>
   ''' Holds the token response keyed by field name (access_token, refresh_token, token_type). It is
   ''' Nothing until authorization returns.
   ''' </summary>
   Private TokenRecords As Dictionary(Of String, String) = Nothing

   ''' <summary>
   ''' Maps calendar id to entry. It is created on the first accepted entry, so it stays Nothing
   ''' when nothing passes the filters in GetCalendars.
   ''' </summary>
   Private Calendars As Dictionary(Of String, CalendarItem) = Nothing

   ''' <summary>
   ''' Holds one calendarList entry. ToString returns Summary, so the checked list box shows the
   ''' calendar name.
   ''' </summary>
   Private Class CalendarItem
      Public Id As String
      Public AccessRole As String
      Public Kind As String
      Public ETag As String
      Public Summary As String
      Public Description As String

      ''' <summary>
      ''' Being private, this constructor stops code outside the class from building an item without
      ''' its fields.
      ''' </summary>
      Private Sub New()

      End Sub

      Public Sub New(id As String, accessRole As String, kind As String, etag As String, summary As String, desc As String)
         Me.Id = id
         Me.AccessRole = accessRole
         Me.Kind = kind
         Me.ETag = etag
         Me.Summary = summary
         Me.Description = desc
      End Sub

      Public Overrides Function ToString() As String
         Return Me.Summary
      End Function
   End Class

   ''' <summary>
   ''' Clears tokens, calendars, labels, the list and every result field so a retry starts empty.
   ''' Refresh and DoEvents repaint the status label before the long OAuth wait.
   ''' </summary>
   Private Sub ResetData()
      TokenRecords = Nothing
      Calendars = Nothing
      lblStatus.Text = String.Empty
      lblAccount.Text = String.Empty
      listCalendars.Items.Clear()
      lblSelectCalendar.Text = String.Empty
      RefreshToken = String.Empty
      CalendarId = String.Empty
      Account = String.Empty
      CalendarName = String.Empty
      Authorized = False
      lblStatus.Refresh()
      Application.DoEvents()
   End Sub

   ''' <summary>
   ''' Needs TokenRecords to already hold token_type and access_token, so it runs only after
   ''' IsTokenRecordsValid. It returns True only when at least one owned calendar was added. An
   ''' error status makes GetResponse throw a WebException, which the caller reports.
   ''' </summary>
   Private Function GetCalendars() As Boolean

      Const URL_SCHEME As String = "https://www.googleapis.com/calendar/v3/users/me/calendarList"

      Dim authHeader As String = String.Format("authorization: {0} {1}", TokenRecords.Item("token_type"), TokenRecords.Item("access_token"))

      Dim request As System.Net.HttpWebRequest = DirectCast(System.Net.WebRequest.Create(New Uri(URL_SCHEME)), System.Net.HttpWebRequest)
      request.Method = "GET"
      request.ContentType = "application/http"
      ' The header value is the token type, a space, then the access token, taken from the OAuth
      ' response.
      request.Headers.Add("authorization", String.Format("{0} {1}", TokenRecords.Item("token_type"), TokenRecords.Item("access_token")))

      Using response As Net.HttpWebResponse = DirectCast(request.GetResponse(), Net.HttpWebResponse)
         If response.StatusCode = Net.HttpStatusCode.OK Then
            Using json As IO.Stream = response.GetResponseStream()
               ' The JSON reader exposes the JSON as XML, and each array element becomes an
               ' element named item. That is why "//item" selects the calendar entries. Items from
               ' nested arrays lack an id or kind and fail the checks below.
               Using reader As Xml.XmlReader = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(json, New Xml.XmlDictionaryReaderQuotas)
                  Dim doc As New Xml.XmlDocument
                  doc.Load(reader)
                  Dim nodes As Xml.XmlNodeList = doc.SelectNodes("//item")
                  Dim kAccessRole As String = String.Empty
                  Dim kind As String = String.Empty
                  Dim kETag As String = String.Empty
                  Dim kSummary As String = String.Empty
                  Dim kDescription As String = String.Empty
                  Dim kCalId As String = String.Empty

                  ' Keeps an entry only if its id is non-empty, accessRole contains "owner", kind
                  ' contains "calendarListEntry", and its etag and summary are non-empty. For
                  ' example, an entry with accessRole "reader" is skipped. Any exception skips
                  ' just that entry.
                  For Each node As Xml.XmlNode In nodes
                     Try
                        If SingleNodeText(node, "id", kCalId) AndAlso Not String.IsNullOrEmpty(kCalId) Then
                           If SingleNodeText(node, "accessRole", kAccessRole) AndAlso kAccessRole.IndexOf("owner", StringComparison.OrdinalIgnoreCase) >= 0 Then
                              If SingleNodeText(node, "kind", kind) AndAlso kind.IndexOf("calendarListEntry", StringComparison.OrdinalIgnoreCase) >= 0 Then
                                 Dim kETagText As String = kETag
                                 If SingleNodeText(node, "etag", kETagText) AndAlso Not String.IsNullOrEmpty(kETagText) Then
                                    Dim kSummaryText As String = kSummary
                                    If SingleNodeText(node, "summary", kSummaryText) AndAlso Not String.IsNullOrEmpty(kSummaryText) Then
                                       ' The description is optional. When the node is missing,
                                       ' SingleNodeText leaves the value empty and the entry is
                                       ' still added.
                                       SingleNodeText(node, "description", kDescription)
                                       If Me.Calendars Is Nothing Then
                                          Me.Calendars = New Dictionary(Of String, CalendarItem)()
                                       End If
                                       Dim picklistItem As New CalendarItem(kCalId, kAccessRole, kind, kETagText, kSummaryText, kDescription)
                                       ' A repeated id makes Add throw. The per-item Catch drops
                                       ' it, so the first entry with that id stays.
                                       Me.Calendars.Add(picklistItem.Id, picklistItem) ' add to dictionary

                                    End If
                                 End If
                              End If
                           End If

                        End If

                     Catch ex As Exception

                     End Try

                  Next

               End Using
            End Using
         End If
      End Using

      If Calendars Is Nothing OrElse Calendars.Count = 0 Then
         Return False
      End If

      Return True

   End Function

   ''' <summary>
   ''' Looks for the first descendant with the given name, at any depth, not only among direct
   ''' children. It clears value first, so the caller never sees a stale value from an earlier node.
   ''' It returns False only when no such node exists.
   ''' </summary>
   Private Function SingleNodeText(el As Xml.XmlNode, descendant As String, ByRef value As String) As Boolean
      value = String.Empty
      Dim desc As Xml.XmlNode = el.SelectSingleNode("descendant::" & descendant)
      If desc Is Nothing Then
         Return False
      End If
      value = desc.InnerText
      Return True
   End Function

   ''' <summary>
   ''' Requires all three keys to be present with non-blank values. Each ContainsKey check comes
   ''' before the matching Item read, so a missing key returns False instead of throwing
   ''' KeyNotFoundException.
   ''' </summary>
   Private Function IsTokenRecordsValid() As Boolean
      If TokenRecords Is Nothing OrElse TokenRecords.Count = 0 Then
         Return False
      End If
      If Not TokenRecords.ContainsKey("access_token") Then
         Return False
      End If
      If Not TokenRecords.ContainsKey("refresh_token") Then
         Return False
      End If
      If Not TokenRecords.ContainsKey("token_type") Then
         Return False
      End If
      If String.IsNullOrWhiteSpace(TokenRecords.Item("access_token")) Then
         Return False
      End If
      If String.IsNullOrWhiteSpace(TokenRecords.Item("refresh_token")) Then
         Return False
      End If
      If String.IsNullOrWhiteSpace(TokenRecords.Item("token_type")) Then
         Return False
      End If
      Return True
   End Function

   Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.Close()
   End Sub

   Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Close()
   End Sub

   Private Sub frmGoogleAuth_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      lblAccount.Text = String.Empty
      lblStatus.Text = String.Empty
      lblSelectCalendar.Text = String.Empty
      btnAuthorize.Enabled = True
   End Sub

   ''' <summary>
   ''' Activated fires every time the form regains focus. The static flag makes the timer start only
   ''' once, so sign-in begins automatically just once after the form is first shown.
   ''' </summary>
   Private Sub frmGoogleAuth_Activated(sender As Object, e As EventArgs) Handles Me.Activated
      Static bActivated As Boolean = False
      If Not bActivated Then
         bActivated = True
         Application.DoEvents()
         System.Threading.Thread.Sleep(0)
         Me.Timer1.Enabled = True
      End If
   End Sub

   ''' <summary>
   ''' The timer disables itself first so this tick runs only once. It then calls the authorize
   ''' handler directly, after the form has painted.
   ''' </summary>
   Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
      Me.Timer1.Enabled = False
      Application.DoEvents()
      System.Threading.Thread.Sleep(0)
      Me.btnAuthorize_Click(Me, New EventArgs)
   End Sub

   ''' <summary>
   ''' The static bChg guard is needed because SetItemChecked raises ItemCheck again. Without it,
   ''' unchecking the other items would run the unchecked branch, disable OK and clear the fields
   ''' just set.
   ''' </summary>
   Private Sub listCalendars_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles listCalendars.ItemCheck
      Static bChg As Boolean = False

      If Not bChg Then
         Try
            bChg = True
            ' ItemCheck fires before the state changes, so the new state comes from e.NewValue and
            ' not from the list.
            Me.btnOk.Enabled = (e.NewValue = CheckState.Checked)
            If e.NewValue = CheckState.Checked Then
               ' ensure only 1 is checked
               For i As Integer = 0 To Me.listCalendars.Items.Count - 1
                  If i <> e.Index Then
                     Me.listCalendars.SetItemChecked(i, False)
                  End If
               Next

               Dim cal As CalendarItem = TryCast(
                  Me.listCalendars.Items(e.Index), CalendarItem)

               If cal IsNot Nothing Then
                  Me.Authorized = True
                  Me.CalendarId = cal.Id
                  Me.CalendarName = cal.Summary
                  ' Account mirrors the calendar id and is also shown in lblAccount.
                  Me.Account = Me.CalendarId
                  Me.lblAccount.Text = Me.Account

                  ' Exit Sub still runs the Finally block, so bChg is reset.
                  Exit Sub
               End If
            Else
               ' not checked:
               Me.Authorized = False
               Me.CalendarId = String.Empty
               Me.Account = String.Empty
               Me.lblAccount.Text = Me.Account
            End If
         Finally
            bChg = False
         End Try
      End If
   End Sub

   ''' <summary>
   ''' Shows the highlight image while the pointer is over any of the three buttons.
   ''' </summary>
   Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnOk.MouseEnter, btnCancel.MouseEnter, btnAuthorize.MouseEnter
      DirectCast(sender, System.Windows.Forms.Button).BackgroundImage = My.Resources.Highlight
   End Sub

   Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnOk.MouseLeave, btnCancel.MouseLeave, btnAuthorize.MouseLeave
      DirectCast(sender, System.Windows.Forms.Button).BackgroundImage = Nothing
   End Sub

   ''' <summary>
   ''' Async Sub: after each Await, WinForms resumes on the UI thread, so labels and the list can be
   ''' updated directly. A WebException shows its message plus the server's response body. Any other
   ''' exception, including the two thrown here, shows its message in lblStatus and its full text in
   ''' a message box.
   ''' </summary>
   Private Async Sub btnAuthorize_Click(sender As Object, e As EventArgs) Handles btnAuthorize.Click

      Try
         Cursor.Current = Cursors.WaitCursor
         Me.btnAuthorize.Enabled = False
         Me.ResetData()
         Me.lblStatus.Text = String.Format("Please switch to your browser and allow{0}Smart Service to access your Google Calendars.", vbCrLf)

         Dim oAuth As GoogleAuth = New GoogleAuth()
         ' The token response replaces TokenRecords; IsTokenRecordsValid checks it next.
         Me.TokenRecords = Await oAuth.DoGoogleOAuthAsync(False)
         If Not Me.IsTokenRecordsValid Then
            Throw New System.Exception("Error: Invalid token response.")
         Else

            Me.lblStatus.Text = "Retrieving calendars..."
            If Not Me.GetCalendars() Then
               Throw New System.Exception("Error: Could not retrieve any calendars.")
            Else
               ' The refresh token is stored only once calendars load. On any earlier failure it
               ' stays empty, as ResetData left it.
               Me.RefreshToken = Me.TokenRecords.Item("refresh_token").ToString()
               Me.lblStatus.Text = "Calendars retrieved."
               Me.lblSelectCalendar.Text = "Select only one calendar and click OK"
               ' The list holds the CalendarItem objects themselves, so ItemCheck can cast them
               ' back to read Id and Summary.
               Me.listCalendars.Items.AddRange(
                        Me.Calendars.Values.ToArray())
               Me.listCalendars.DisplayMember = "Summary"
               Me.listCalendars.ValueMember = "Id"

            End If
         End If

      Catch wex As Net.WebException
         Me.btnAuthorize.Enabled = True
         Cursor.Current = Cursors.Default
         Me.lblStatus.Text = wex.Message
         Dim details As String = String.Empty
         Try
            details = wex.ToString
            ' When the exception has no response, GetResponseStream fails on Nothing. The empty
            ' Catch absorbs that, and details still holds wex.ToString.
            Using resp As Net.WebResponse = wex.Response
               Using stream As IO.StreamReader = New IO.StreamReader(resp.GetResponseStream())
                  Dim s As String = stream.ReadToEnd()
                  details &= vbCrLf & s
               End Using
            End Using

         Catch

         Finally
            ' This runs even when reading the response body failed, so the error box is always
            ' shown for a WebException.
            MsgBox(details, MsgBoxStyle.Critical, "Error")
         End Try

      Catch ex As Exception
         Me.btnAuthorize.Enabled = True
         Cursor.Current = Cursors.Default
         Me.lblStatus.Text = ex.Message
         MsgBox(ex.ToString, MsgBoxStyle.Critical, "Error")

      Finally
         ' Re-enables the button and resets the cursor on the success path too, so the user can
         ' authorize again.
         Me.btnAuthorize.Enabled = True
         Cursor.Current = Cursors.Default
      End Try

   End Sub
End Class

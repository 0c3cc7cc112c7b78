Imports System.Net.Http
Imports MiroRia.Data
Imports Newtonsoft.Json

Public Class Survey
    'Shared members. Database GUID and Company Name do not change, no need to retrieve for each API call.
    Private Shared Dbid As Guid = Guid.Empty
    Private Shared CompanyName As String = Nothing

    'Get the most recent survey JSON from API.
    Public Function IsSurveyOn() As String
        ' The protocol setting is process-wide, so it also applies to any other connection the
        ' application opens afterward.
        Net.ServicePointManager.SecurityProtocol = My.MyExtensions.TLSVersion
        ' Loads the database GUID and company name before the request so they can go in the query
        ' string and the JSON.
        GetSharedMembers()
        'Must be created asynchronously because the awaits won't happen synchronously, and
        'there are rare exceptions thrown when called from middle-tier on STA threads.
        Return Task.Run(Function() IsSurveyOnTask()).Result
    End Function

    'Send the survey results.
    Public Function SendSurveyResults(ssdVersion As String, appUserName As String, surveyRating As Integer) As String
        Net.ServicePointManager.SecurityProtocol = My.MyExtensions.TLSVersion
        GetSharedMembers()
        ' AppProductName is not set here, so the class default is what gets sent.
        Dim sjo As New SurveyJson With {.SSCompanyName = CompanyName, .AppUserName = appUserName, .AppVersion = ssdVersion, .SurveyRating = surveyRating}
        Dim jstr As String = JsonConvert.SerializeObject(sjo, Newtonsoft.Json.Formatting.None)
        Return Task.Run(Function() SendSurveyResultsTask(jstr)).Result
    End Function

    'This is the JSON object that gets sent to the server.
    Private Class SurveyJson
        Public SSCompanyName As String = Nothing
        Public AppUserName As String = Nothing
        Public AppProductName As String = "SMART SERVICE DESKTOP"
        Public AppVersion As String = Nothing
        Public SurveyRating As Integer = 0
    End Class

    'Set shared member values if they have not been set.
    Private Shared Sub GetSharedMembers()
        ' The database is queried again while either value is still unset, so a null company name
        ' causes a query on every call.
        If Dbid = Guid.Empty OrElse String.IsNullOrWhiteSpace(CompanyName) Then
            Using d As Database = My.MyExtensions.Get_Database()
                ' Two tables are cross-joined with top 1 and no ordering, so the single returned
                ' row supplies both values.
                Using dr As IDataReader = d.Execute_DataReader("select top 1 u.db_guid, s.SCompany from dbo.USysInfo u, dbo.tblSetup s;", CommandBehavior.Default)
                    If dr.Read Then
                        If Not dr.IsDBNull(0) Then
                            Dbid = dr.GetGuid(0)
                        End If
                        If Not dr.IsDBNull(1) Then
                            CompanyName = dr.GetString(1)
                        End If
                    End If
                End Using
            End Using
        End If
    End Sub

    'Tell us if a survey is available.
    Public Async Function IsSurveyOnTask() As Task(Of String)
        Dim client As New HttpClient
        Dim uri As New Uri(My.MyExtensions.SurveyURL)
        Dim builder As New UriBuilder(uri)
        ' Setting Query replaces any query string already in SurveyURL; ac=1 is the availability
        ' check and ac=2 the post.
        builder.Query = $"ac=1&dbid={Dbid.ToString()}"
        Dim response As HttpResponseMessage = Await client.GetAsync(builder.Uri)
        ' The status code is not checked, so the caller gets any response body as text.
        Return Await response.Content.ReadAsStringAsync
    End Function

    'Post the survey results.
    Public Async Function SendSurveyResultsTask(jstr As String) As Task(Of String)
        Dim client As New HttpClient
        Dim uri As New Uri(My.MyExtensions.SurveyURL)
        Dim builder As New UriBuilder(uri)
        builder.Query = $"ac=2&dbid={Dbid.ToString()}"
        Dim formData As New MultipartFormDataContent
        Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(jstr)
        Dim byteArrayContent As New ByteArrayContent(bytes)
        ' The JSON travels as one multipart part named "jstr".
        formData.Add(byteArrayContent, "jstr")
        Dim response As HttpResponseMessage = Await client.PostAsync(builder.Uri, formData)

        Return Await response.Content.ReadAsStringAsync
    End Function

End Class

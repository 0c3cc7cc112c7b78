' Stand-in for the Gmail API client library (Google.Apis.Gmail.v1), written from 008's callers: GmailService,
' Users.Messages.Send(message, userId) with Execute/ExecuteAsync, and Data.Message.Raw. The send request is the
' API's own: POST {BaseUri}gmail/v1/users/{userId}/messages/send with the JSON message as its body, through the
' Google.Apis request machinery (authorisation, retries, errors) of the served packages.
Imports Google.Apis.Discovery
Imports Google.Apis.Requests
Imports Google.Apis.Services
Imports Google.Apis.Util
Imports Newtonsoft.Json

Namespace Global.Google.Apis.Gmail.v1

    Public Class GmailService
        Inherits BaseClientService

        Public Sub New(ByVal initializer As BaseClientService.Initializer)
            MyBase.New(initializer)
            Users = New UsersResource(Me)
        End Sub

        Public ReadOnly Property Users As UsersResource

        Public Overrides ReadOnly Property Features As IList(Of String)
            Get
                Return New String() {}
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return "gmail"
            End Get
        End Property

        Public Overrides ReadOnly Property BaseUri As String
            Get
                Return If(BaseUriOverride, "https://gmail.googleapis.com/")
            End Get
        End Property

        Public Overrides ReadOnly Property BasePath As String
            Get
                Return ""
            End Get
        End Property

    End Class

    Public Class UsersResource

        Public Sub New(ByVal service As IClientService)
            Messages = New MessagesResource(service)
        End Sub

        Public ReadOnly Property Messages As MessagesResource

        Public Class MessagesResource

            Private ReadOnly mService As IClientService

            Public Sub New(ByVal service As IClientService)
                mService = service
            End Sub

            ''' <summary>
            ''' Sends the message (its Raw field: the whole RFC 822 message, base64url) as the user; "me" is the
            ''' account the credential belongs to.
            ''' </summary>
            Public Function Send(ByVal body As Data.Message, ByVal userId As String) As SendRequest
                Return New SendRequest(mService, body, userId)
            End Function

            Public Class SendRequest
                Inherits ClientServiceRequest(Of Data.Message)

                Public Sub New(ByVal service As IClientService, ByVal body As Data.Message, ByVal userId As String)
                    MyBase.New(service)
                    Me.UserId = userId
                    Me.Body = body
                    InitParameters()
                End Sub

                <RequestParameter("userId", RequestParameterType.Path)>
                Public ReadOnly Property UserId As String

                Public Property Body As Data.Message

                Protected Overrides Function GetBody() As Object
                    Return Body
                End Function

                Public Overrides ReadOnly Property MethodName As String
                    Get
                        Return "send"
                    End Get
                End Property

                Public Overrides ReadOnly Property HttpMethod As String
                    Get
                        Return "POST"
                    End Get
                End Property

                Public Overrides ReadOnly Property RestPath As String
                    Get
                        Return "gmail/v1/users/{userId}/messages/send"
                    End Get
                End Property

                Protected Overrides Sub InitParameters()
                    MyBase.InitParameters()
                    RequestParameters.Add("userId", New Parameter With {.Name = "userId", .IsRequired = True, .ParameterType = "path"})
                End Sub

            End Class

        End Class

    End Class

End Namespace

Namespace Global.Google.Apis.Gmail.v1.Data

    ''' <summary>
    ''' The message resource: what a send takes (Raw) and gives back (Id, ThreadId, LabelIds).
    ''' </summary>
    Public Class Message
        Implements Google.Apis.Requests.IDirectResponseSchema

        <JsonProperty("id")> Public Property Id As String
        <JsonProperty("threadId")> Public Property ThreadId As String
        <JsonProperty("labelIds")> Public Property LabelIds As IList(Of String)
        <JsonProperty("raw")> Public Property Raw As String
        Public Property ETag As String Implements Google.Apis.Requests.IDirectResponseSchema.ETag
    End Class

End Namespace

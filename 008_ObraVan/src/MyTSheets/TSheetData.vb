Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace MyTSheets

    ''' <summary>
    ''' A user of the TSheets (QuickBooks Time) users list, as the service sends it.
    ''' </summary>
    Public Class TSheetUser
        Public id As Integer
        Public first_name As String = String.Empty
        Public last_name As String = String.Empty
        Public display_name As String
        Public active As Boolean
        Public last_modified As String

        ''' <summary>
        ''' last_modified (ISO 8601 with offset) as a local time, as the TSheetDate columns keep it.
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property LastModifiedAsDate As Date
            Get
                Return TSheetsStrToDate(last_modified)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A job code (customer or job) of the TSheets job codes list, as the service sends it.
    ''' </summary>
    Public Class TSheetJob
        Public id As Integer
        Public parent_id As Integer
        Public name As String
        Public active As Boolean
        Public last_modified As String

        <JsonIgnore>
        Public ReadOnly Property LastModifiedAsDate As Date
            Get
                Return TSheetsStrToDate(last_modified)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The body of a timesheets post: one entry, either "regular" (start and end) or "manual"
    ''' (date and duration in seconds); members left unset are not sent.
    ''' </summary>
    Public Class TSheetTimesheetsData
        Public data As TSheetTimesheet() = {New TSheetTimesheet}
    End Class

    Public Class TSheetTimesheet
        Public user_id As Integer
        Public jobcode_id As Integer
        Public type As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public start As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public [end] As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public [date] As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public duration As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public notes As String
    End Class

    Public Module TSheetJsonExtensions

        ''' <summary>
        ''' The token's value as T; Nothing (T's default) when the token is missing, null or not
        ''' convertible.
        ''' </summary>
        <Runtime.CompilerServices.Extension>
        Public Function SafeSimpleJTokenToObject(Of T)(ByVal token As JToken) As T
            Try
                If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
                Return token.ToObject(Of T)()
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Module

End Namespace

' Parses a Bing JSON response string into a JObject, setting IsValid when statusCode is 200 and
' resourceSets is a non-empty array. It then looks at the first resource set: if its
' estimatedTotal is nonzero and its resources array has items, the first resource is exposed and
' IsValidFirstResourceObject is set.
Imports Newtonsoft.Json.Linq
Public Class BingCommonResponseData

    Public IsValid As Boolean = False
    Public IsValidFirstResourceObject As Boolean = False
    Public ResourceSets As JArray = Nothing
    Public FirstResources As JArray = Nothing
    Public FirstResourceObject As JObject = Nothing

    Sub New(response As String)
        ' Empty or whitespace input leaves both flags False and every reference Nothing, while
        ' text that is not valid JSON makes JObject.Parse throw instead.
        If String.IsNullOrWhiteSpace(response) Then Exit Sub
        Dim JoHead As JObject = JObject.Parse(response)
        If JoHead("statusCode") Is Nothing OrElse JoHead("resourceSets") Is Nothing Then Exit Sub
        Dim sc As Integer = JoHead("statusCode").ToObject(GetType(Integer))
        Dim rs As JArray = JoHead("resourceSets")
        If sc = 200 AndAlso rs IsNot Nothing AndAlso rs.Count <> 0 Then
            ResourceSets = rs
            IsValid = True
            If ResourceSets(0)("estimatedTotal") Is Nothing = False AndAlso ResourceSets(0)("estimatedTotal").ToObject(GetType(Integer)) <> 0 Then
                If ResourceSets(0)("resources") Is Nothing = False Then
                    FirstResources = ResourceSets(0)("resources")
                    If FirstResources.Count <> 0 Then
                        FirstResourceObject = FirstResources(0)
                        IsValidFirstResourceObject = True
                    End If
                End If
            End If
        End If
    End Sub

End Class

' Geocodes one customer address by building a Locations query URL from its fields, downloading the
' response with WebClient and reading coordinates from the first resource. The Coordinates
' property runs the lookup on first read and caches the result, and the default Item indexer
' forwards to it. In zip-only mode the query carries only the postal code. If the first answer
' lacks good confidence and the address has a ZIP+4 code, the lookup repeats once with
' ForcePostal5 set on the address.
Imports ObraVan.ObraVan.Utilities

Public Class BingLocation

    Private mCoordinates As GeoCoordinates = Nothing
    Private initializedCoordinates As Boolean = False

    Private mAddress As BingCustomerAddress = Nothing
    Public ReadOnly Property Coordinates(Optional ByVal sessionKey As String = Nothing) As GeoCoordinates
        Get
            ' The flag is set before the lookup, so at most one request is made per instance, even
            ' if it throws or yields Nothing. The sessionKey passed on later reads is ignored.
            If Not initializedCoordinates Then
                initializedCoordinates = True
                If mAddress IsNot Nothing Then
                    mCoordinates = GetLocation(mAddress, sessionKey)
                End If
            End If
            Return mCoordinates
        End Get
    End Property

    ''' <summary>
    ''' The coordinates, as callers index the location: location(sessionKey).
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sessionKey As String) As GeoCoordinates
        Get
            Return Coordinates(sessionKey)
        End Get
    End Property

    ''' <summary>
    ''' When True, UnstructuredLocationUrl sends only postalCode and skips the address line, city,
    ''' state and country.
    ''' </summary>
    Private mByZipOnly As Boolean = False

    Public Sub New(pAddress As BingCustomerAddress, byZipOnly As Boolean)
        Me.mAddress = pAddress
        Me.mByZipOnly = byZipOnly
    End Sub

    Private Function GetLocation(ByVal pAddress As BingCustomerAddress, Optional sessionKey As String = Nothing) As GeoCoordinates

        Using wc As System.Net.WebClient = New System.Net.WebClient()
            Dim uriStr As String
            Dim uri As System.Uri
            Dim response As String
            Dim lbr As BingCommonResponseData
            Dim lbl As BingLocationData
            ' There is a second pass only when the first result lacks good confidence,
            ' ForcePostal5 was False and the postal code has a ZIP+4. Setting ForcePostal5 on the
            ' caller's address object makes that second pass exit whatever its confidence.
            Do 'once if five-digit zip code is OK.
                uriStr = UnstructuredLocationUrl(pAddress, sessionKey)
                If String.IsNullOrWhiteSpace(uriStr) Then
                    Return Nothing
                End If
                uri = New System.Uri(uriStr, UriKind.Absolute)
                response = Nothing
                Try
                    Try
                        response = wc.DownloadString(uri)
                    Catch ex As System.Net.WebException
                        ' A 401 with a caller-supplied session key is retried once, with
                        ' MyBing.BingKey put in place of that key. Any other failure, including a
                        ' failed retry, becomes an SSException that keeps only the message.
                        If Not String.IsNullOrWhiteSpace(sessionKey) AndAlso ex.Message.Contains("(401) Unauthorized") Then
                            uriStr = uriStr.Replace(sessionKey, MyBing.BingKey)
                            uri = New System.Uri(uriStr, UriKind.Absolute)
                            response = wc.DownloadString(uri)
                        Else
                            Throw
                        End If
                    End Try
                Catch ex As Exception
                    Throw New SSException(ex.Message)
                End Try
                lbr = New BingCommonResponseData(response)
                ' If the response is marked invalid or has no valid first resource, the result is
                ' Nothing and no exception is thrown.
                If Not lbr.IsValid OrElse Not lbr.IsValidFirstResourceObject Then
                    Return Nothing
                End If

                lbl = New BingLocationData(lbr.FirstResourceObject)
                If lbl.GoodConfidence OrElse pAddress.ForcePostal5 OrElse Not pAddress.PostalHasZipPlus4 Then
                    Exit Do
                Else
                    pAddress.ForcePostal5 = True
                End If

            Loop

            Return lbl.Coordinates

        End Using

    End Function

    Private Function UnstructuredLocationUrl(ByVal pAdd As BingCustomerAddress, Optional sessionKey As String = Nothing) As String
        If pAdd Is Nothing Then
            Throw New ArgumentNullException("pAdd")
        End If
        Dim sb As New System.Text.StringBuilder
        If Not Me.mByZipOnly Then
            ' A country that is present must be at most two characters, such as "US"; a longer
            ' value throws before any request.
            If Not String.IsNullOrWhiteSpace(pAdd.BingCountry) AndAlso pAdd.BingCountry.Length > 2 Then
                Throw New ArgumentOutOfRangeException("pAdd.MappointCountry")
            End If
            If String.IsNullOrWhiteSpace(pAdd.AddressLine) Then
                Return Nothing
            End If
            ' "PO Box" and "P.O. Box" lines in any case are not geocoded; the Nothing returned
            ' here makes GetLocation return Nothing.
            If pAdd.AddressLine.Trim.Replace(".", String.Empty).ToLower.StartsWith("po box") Then
                Return Nothing
            End If

            If Not String.IsNullOrWhiteSpace(pAdd.AddressLine) Then
                ' Each value is escaped and gets a leading "&" only once the builder already holds
                ' text, so the query never starts with "&".
                sb.AppendFormat("{1}addressLine={0}", System.Uri.EscapeDataString(pAdd.AddressLine), IIf(sb.Length > 0, "&", String.Empty))
            End If

            If Not String.IsNullOrWhiteSpace(pAdd.State) Then
                sb.AppendFormat("{1}adminDistrict={0}", System.Uri.EscapeDataString(pAdd.State), IIf(sb.Length > 0, "&", String.Empty))
            End If

            If Not String.IsNullOrWhiteSpace(pAdd.City) Then
                sb.AppendFormat("{1}locality={0}", System.Uri.EscapeDataString(pAdd.City), IIf(sb.Length > 0, "&", String.Empty))
            End If

            If Not String.IsNullOrWhiteSpace(pAdd.BingCountry) Then
                sb.AppendFormat("{1}countryRegion={0}", pAdd.BingCountry, IIf(sb.Length > 0, "&", String.Empty))
            End If
        End If

        If Not String.IsNullOrWhiteSpace(pAdd.PostalCode) Then
            sb.AppendFormat("{1}postalCode={0}", System.Uri.EscapeDataString(pAdd.PostalCode), IIf(sb.Length > 0, "&", String.Empty))
        End If

        If sb.Length = 0 Then
            Return Nothing
        End If

        Dim key As String = String.Format("&key={0}", IIf(String.IsNullOrWhiteSpace(sessionKey), MyBing.BingKey, sessionKey))

        ' Gives BingRestUrl + "/Locations?addressLine=...&postalCode=...&maxRes=1&sm=1&key=...".
        Return String.Format("{0}{1}{2}{3}", MyBing.BingRestUrl & "/Locations?", sb.ToString, "&maxRes=1&sm=1", key)

    End Function

End Class

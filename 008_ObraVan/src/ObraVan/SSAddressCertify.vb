Imports System.Runtime.InteropServices
Imports Newtonsoft.Json.Linq
Imports SSEncrypt

Namespace ObraVan

''' <summary>
''' Certifies an address: CertifyWithUSPS asks the USPS address verification service (Verify), CertifyWithGoogle the
''' Google geocoding service. On success the address fields are replaced by the certified ones and FullPostalCode holds
''' the ZIP+4. Results: 0 certified, 1 not found or not exact (Reason says why), -1 the service can't be asked (no
''' user id / key in the settings, or an error; Reason holds the message). Service addresses and keys come from the
''' user settings USPSVerifyUrl / USPSUserId and GoogleGeocodeUrl / GoogleGeocodeKey (the ids encrypted).
''' </summary>
<Guid("2F0C6E1A-6C3B-4C57-9D0E-8B9A8E5C1A10")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("ObraVan.SSAddressCertify")>
Public Class SSAddressCertify
    Implements ISSAddressCertify

    ''' <summary>
    ''' Written only when a certify call returns 0. It is not cleared at the start of a call, so
    ''' after a failure it still holds any earlier result.
    ''' </summary>
    Private mFullPostalCode As String = String.Empty
    ''' <summary>
    ''' Cleared at the start of each certify call, so it stays empty after a success.
    ''' </summary>
    Private mReason As String = String.Empty

    ''' <summary>
    ''' These fields are both the input and the output: a successful certify call overwrites them
    ''' with the service's values.
    ''' </summary>
    Public Property AddressLine As String = String.Empty Implements ISSAddressCertify.AddressLine
    Public Property City As String = String.Empty Implements ISSAddressCertify.City
    Public Property State As String = String.Empty Implements ISSAddressCertify.State
    Public Property Zip As String = String.Empty Implements ISSAddressCertify.Zip
    Public Property Country As String = String.Empty Implements ISSAddressCertify.Country

    Public ReadOnly Property FullPostalCode As String Implements ISSAddressCertify.FullPostalCode
        Get
            Return mFullPostalCode
        End Get
    End Property

    Public ReadOnly Property Reason As String Implements ISSAddressCertify.Reason
        Get
            Return mReason
        End Get
    End Property

    ''' <summary>The setting's URL (or the default) and the decrypted id; Nothing when no id is set.</summary>
    Private Shared Function ServiceSetting(urlName As String, defaultUrl As String, idName As String, ByRef url As String) As String
        Using sets As New SSSettings.UserSettings()
            url = sets.AppSetting(urlName)
            ' A blank or whitespace URL setting falls back to the given default. The URL is passed
            ' back through the ByRef url argument even when no id is set.
            If String.IsNullOrWhiteSpace(url) Then url = defaultUrl
            Dim id As String = sets.AppSetting(idName)
            ' A blank id returns Nothing before any decryption, and callers treat that as not set
            ' up.
            If String.IsNullOrWhiteSpace(id) Then Return Nothing
            ' Any exception from Decrypt reaches the caller's Catch, which returns -1.
            Return New Encryption().Decrypt(id)
        End Using
    End Function

    Public Function CertifyWithUSPS() As Integer Implements ISSAddressCertify.CertifyWithUSPS
        mReason = String.Empty
        Try
            Dim url As String = Nothing
            Dim userId As String = ServiceSetting("USPSVerifyUrl", "https://secure.shippingapis.com/ShippingAPI.dll", "USPSUserId", url)
            If String.IsNullOrWhiteSpace(userId) Then
                mReason = "USPS address verification is not set up."
                Return -1
            End If
            ' Left keeps at most the first five characters of what RemoveAllBut leaves, and keeps
            ' a shorter string whole.
            Dim zip5 As String = Left(Zip.RemoveAllBut("0123456789"), 5)
            ' The street line goes in Address2 while Address1 and Zip4 are sent empty. The ID is 0
            ' for the single address.
            Dim request As New XElement("AddressValidateRequest", New XAttribute("USERID", userId),
                New XElement("Revision", "1"),
                New XElement("Address", New XAttribute("ID", "0"), New XElement("Address1", String.Empty), New XElement("Address2", AddressLine),
                             New XElement("City", City), New XElement("State", State), New XElement("Zip5", zip5), New XElement("Zip4", String.Empty)))
            Dim response As XElement
            Using wc As New System.Net.WebClient()
                ' The XML is serialized without formatting and then escaped into the query string.
                ' A failed download or unparsable reply throws and ends in -1.
                response = XElement.Parse(wc.DownloadString(String.Format("{0}?API=Verify&XML={1}", url, Uri.EscapeDataString(request.ToString(SaveOptions.DisableFormatting)))))
            End Using
            ' Descendants finds an Error element at any depth, so an error nested inside Address
            ' also returns 1.
            Dim err As XElement = response.Descendants("Error").FirstOrDefault()
            If err IsNot Nothing Then
                mReason = CStr(err.Element("Description"))
                Return 1
            End If
            ' If the reply has no Address element, addr is Nothing and the next line throws, which
            ' gives -1.
            Dim addr As XElement = response.Element("Address")
            AddressLine = CStr(addr.Element("Address2"))
            City = CStr(addr.Element("City"))
            State = CStr(addr.Element("State"))
            Zip = CStr(addr.Element("Zip5"))
            ' For example, Zip5 12345 with Zip4 6789 gives 12345-6789. An empty or missing Zip4
            ' gives just 12345.
            mFullPostalCode = If(String.IsNullOrEmpty(CStr(addr.Element("Zip4"))), Zip, Zip & "-" & CStr(addr.Element("Zip4")))
            Return 0
        Catch ex As Exception
            mReason = ex.Message
            Return -1
        End Try
    End Function

    Public Function CertifyWithGoogle() As Integer Implements ISSAddressCertify.CertifyWithGoogle
        mReason = String.Empty
        Try
            Dim url As String = Nothing
            Dim key As String = ServiceSetting("GoogleGeocodeUrl", "https://maps.googleapis.com/maps/api/geocode/json", "GoogleGeocodeKey", url)
            If String.IsNullOrWhiteSpace(key) Then
                mReason = "Google address certification is not set up."
                Return -1
            End If
            ' Blank parts are dropped, and State and Zip share one part. For example, "1 Main St",
            ' "Springfield", "IL" and "62701" give "1 Main St, Springfield, IL 62701". A blank
            ' State leaves no stray space.
            Dim address As String = String.Join(", ", New String() {AddressLine, City, Trim(State & " " & Zip), Country}.Where(Function(s) Not String.IsNullOrWhiteSpace(s)))
            Dim jo As JObject
            Using wc As New System.Net.WebClient()
                jo = JObject.Parse(wc.DownloadString(String.Format("{0}?address={1}&key={2}", url, Uri.EscapeDataString(address), Uri.EscapeDataString(key))))
            End Using
            Dim status As String = CStr(jo("status"))
            If status = "ZERO_RESULTS" Then
                mReason = "Address not found."
                Return 1
            ElseIf status <> "OK" Then
                ' Any status other than OK or ZERO_RESULTS returns -1, with the service's
                ' error_message when present and otherwise the status text.
                mReason = If(CStr(jo("error_message")), status)
                Return -1
            End If
            ' Only the first result is used.
            Dim result As JObject = jo("results")(0)
            ' A partial match leaves every address field unchanged and reports the formatted
            ' address instead.
            If result("partial_match") IsNot Nothing AndAlso CBool(result("partial_match")) Then
                mReason = String.Format("Only a partial match was found: {0}", CStr(result("formatted_address")))
                Return 1
            End If
            ' Returns the short_name of the first component whose types include the given type, or
            ' Nothing when none does.
            Dim part = Function(type As String) (From c In result("address_components") Where c("types").Any(Function(t) CStr(t) = type) Select CStr(c("short_name"))).FirstOrDefault()
            ' Always replaced: when both parts are missing, Trim turns the lone space into an
            ' empty line.
            AddressLine = Trim(part("street_number") & " " & part("route"))
            ' Each field keeps its input value when the reply has no matching component.
            City = If(part("locality"), City)
            State = If(part("administrative_area_level_1"), State)
            Zip = If(part("postal_code"), Zip)
            Country = If(part("country"), Country)
            ' For example, postal_code 12345 with suffix 6789 gives 12345-6789.
            mFullPostalCode = If(part("postal_code_suffix") Is Nothing, Zip, Zip & "-" & part("postal_code_suffix"))
            Return 0
        Catch ex As Exception
            mReason = ex.Message
            Return -1
        End Try
    End Function

End Class

End Namespace

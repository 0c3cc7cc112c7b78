''' <summary>
''' Holds one address and, at construction, sets its country from the postal code: "CA" when a code
''' longer than four characters has a space as its fourth character, otherwise "US", including when
''' the code is missing. PostalCode can shorten a US ZIP+4 to five digits when ForcePostal5 is set.
''' Each of the three display properties reads the code through PostalCode, so each shows the
''' shortened form too.
''' </summary>
Public Class BingCustomerAddress
    Public AddressLine As String
    Public City As String
    Public State As String
    Public BingCountry As String
    Public ForcePostal5 As Boolean

    Private mPostalCode As String
    ReadOnly Property PostalCode As String
        Get
            ' Example: with ForcePostal5 True, country "US" and stored "12345-6789", this returns
            ' "12345", while "12345" or a Canadian code comes back unchanged.
            If ForcePostal5 AndAlso PostalHasZipPlus4 Then Return mPostalCode.Substring(0, 5)
            Return mPostalCode
        End Get
    End Property
    ReadOnly Property PostalHasZipPlus4 As Boolean
        Get
            ' Requires country "US", length 10, a hyphen at index 5 and RemoveAllBut with the
            ' digit set leaving nine characters. So "12345-6789" passes, and "1234-56789" fails on
            ' the hyphen position.
            If BingCountry <> "US" OrElse String.IsNullOrWhiteSpace(mPostalCode) OrElse mPostalCode.Length <> 10 OrElse mPostalCode.Substring(5, 1) <> "-" OrElse mPostalCode.RemoveAllBut("0123456789").Length <> 9 Then Return False
            Return True
        End Get
    End Property
    Private Shared Sub SetCountryFromPostal(bca As BingCustomerAddress)
        ' BingCountry is still unset when this runs, so PostalHasZipPlus4 returns False and
        ' PostalCode gives the raw stored value.
        If String.IsNullOrWhiteSpace(bca.PostalCode) = False AndAlso bca.PostalCode.Length > 4 Then
            ' Example: "K1A 0B1" has a space at index 3 and becomes CA, while "90210" becomes US.
            If bca.PostalCode.Substring(3, 1) = " " Then
                bca.BingCountry = "CA"
            Else
                bca.BingCountry = "US"
            End If
        Else
            bca.BingCountry = "US"
        End If
    End Sub
    ReadOnly Property FullAddressMultiLine As String
        Get
            ' vbCrLf is passed as argument 5, so the address, the city/state/zip group and the
            ' country each land on their own line.
            Return String.Format("Address: {0}{5}City: {1}, State: {2}, Zip: {3}{5}Country: {4}", AddressLine.ToStringOrNA, City.ToStringOrNA, State.ToStringOrNA, PostalCode.ToStringOrNA, BingCountry.ToStringOrNA, vbCrLf)
        End Get
    End Property
    ReadOnly Property FullAddressString As String
        Get
            Return String.Format("Address: {0}, City: {1}, State: {2}, Zip: {3}, Country: {4}", AddressLine.ToStringOrNA, City.ToStringOrNA, State.ToStringOrNA, PostalCode.ToStringOrNA, BingCountry.ToStringOrNA)
        End Get
    End Property
    ReadOnly Property TerseAddressString As String
        Get
            ' Gives only comma-separated values, with no labels and no country.
            Return String.Format("{0}, {1}, {2}, {3}", AddressLine.ToStringOrEmpty, City.ToStringOrEmpty, State.ToStringOrEmpty, PostalCode.ToStringOrEmpty)
        End Get
    End Property
    ''' <summary>
    ''' BingCountry is a public field, so a caller may overwrite the country set here, and
    ''' PostalHasZipPlus4 reads the current value on every call.
    ''' </summary>
    Sub New(pAdd As ObraVan.DataClasses.CustomerAddress)
        AddressLine = pAdd.AddressLine
        City = pAdd.City
        State = pAdd.State
        mPostalCode = pAdd.PostalCode
        BingCustomerAddress.SetCountryFromPostal(Me)
    End Sub
    Sub New(addLine As String, city As String, state As String, postal As String)
        AddressLine = addLine
        Me.City = city
        Me.State = state
        mPostalCode = postal
        BingCustomerAddress.SetCountryFromPostal(Me)
    End Sub
End Class

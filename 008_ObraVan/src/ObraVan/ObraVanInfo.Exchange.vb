Namespace ObraVan

    Partial Class ObraVanInfo

        ''' <summary>
        ''' Sends the installation details to the exchange service (its address: USysInfo.LicenseValidationUrl
        ''' when set), then asks the licensing service for this database's licence and stores the answer
        ''' through UpdateLicense, which throws on a refusal.
        ''' </summary>
        Private Sub RunWebServicesExchange(ByVal cylerexVersion As String)
            Using db = My.MyExtensions.Get_Database()
                Dim url As String = db.Execute_Scalar_String_Fast("select top 1 LicenseValidationUrl from dbo.USysInfo;")
                If Not String.IsNullOrWhiteSpace(url) Then CYLEREXWebServicesExchange.BasicURL = url
            End Using
            Dim exchange As New CYLEREXWebServicesExchange(cylerexVersion)
            exchange.BasicServicesExchange()
            Using client As New Client
                exchange.UpdateLicense(client.GetLicensingEx(CYLEREXWebServicesExchange.DbId, exchange.InfoJson()))
            End Using
        End Sub

    End Class

End Namespace

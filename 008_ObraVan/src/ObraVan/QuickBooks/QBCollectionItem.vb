' Base item pairing display text with a list id. ToString always returns the text given at
' construction, so changing the public Name later does not change what lists display.
Namespace ObraVan.QuickBooks
    Public MustInherit Class QBCollectionItem
        Protected _text As String

        Public Name As String
        Public ListId As String
        Public IsActive As Boolean = True

        Protected Sub New(ByVal pNameText As String, pListId As String)
            _text = pNameText
            Name = pNameText
            ListId = pListId
        End Sub

        Public Overrides Function ToString() As String
            Return _text
        End Function
    End Class
End Namespace

''' <summary>
''' Holds a sales tax group reference and a sales tax reference.
''' </summary>
Public Class SalesTaxGroup
    Public CItemSalesTaxGroupRef As String = Nothing
    Public CItemSalesTaxRef As String = Nothing
End Class

''' <summary>
''' Data record for one sales tax. The reference strings stay Nothing until the caller fills them.
''' </summary>
Public Class SalesTax
    Public CItemSalesTaxRef As String = Nothing
    Public CItemSalesTaxPercent As Decimal
    Public CItemTaxGroup As Boolean
    ''' <summary>
    ''' True if a "subsidiary" tax of a tax group in QBO.  Each time a tax group is created in SS, the comprising taxes are also created so they can be tracked, possibly discounted and used akin to a "component".
    ''' </summary>
    Public CQboComponentTax As Boolean
    ''' <summary>
    ''' Get value from tblQBOItem.Id (for the SSNumber).
    ''' </summary>
    Public CQboTaxRefId As String = Nothing
    Public QboDupPref As Boolean
    ''' <summary>
    ''' For both toqbo_cu and cuitem SalesTax
    ''' </summary>
    Public IsUserDefined As Boolean
End Class

Namespace ObraVan.QuickBooks
''' <summary>
''' Holds the sales-tax country, which qbXML writes by name ("Australia", "Canada", "UK", "US"). Any
''' other text reads as empty.
''' </summary>
Public Class QBENSalesTaxCountry
    Implements Interop.QBFC16.IQBENSalesTaxCountryType
    ''' <summary>
    ''' The parsed enum value. It is read only through GetValue, which returns it whether or not
    ''' _isSet is true.
    ''' </summary>
    Private _value As Interop.QBFC16.ENSalesTaxCountry
    Private _isSet As Boolean = False

    Public Sub New(pValue As String)
        ' Adds the stc prefix before parsing, so "US" is tried as stcUS. Any text that matches no
        ' member leaves _isSet False.
        _isSet = [Enum].TryParse("stc" & pValue, _value)
    End Sub

    Public Function IsEmpty() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsEmpty, Interop.QBFC16.IQBENSalesTaxCountryType.IsEmpty
        ' Reports the inverse of _isSet, so text that did not parse counts as empty.
        Return Not _isSet
    End Function

    Public Function IsSet() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsSet, Interop.QBFC16.IQBENSalesTaxCountryType.IsSet
        Return _isSet
    End Function

    Public Sub SetEmpty() Implements Interop.QBFC16.IBasicPropertyType.SetEmpty, Interop.QBFC16.IQBENSalesTaxCountryType.SetEmpty
        _isSet = False
    End Sub

    Public Sub Unset() Implements Interop.QBFC16.IBasicPropertyType.Unset, Interop.QBFC16.IQBENSalesTaxCountryType.Unset
        ' Same effect as SetEmpty: only the flag is cleared, and _value keeps its last value.
        SetEmpty()
    End Sub

    Public Function GetValue() As Interop.QBFC16.ENSalesTaxCountry Implements Interop.QBFC16.IQBENSalesTaxCountryType.GetValue
        Return _value
    End Function

    Public Sub SetValue(val As Interop.QBFC16.ENSalesTaxCountry) Implements Interop.QBFC16.IQBENSalesTaxCountryType.SetValue
        ' Any member is accepted and marks the value as set, even after a failed parse in the
        ' constructor.
        _value = val
        _isSet = True
    End Sub
End Class
End Namespace

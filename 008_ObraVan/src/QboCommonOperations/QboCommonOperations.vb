Imports MiroRia.Data
Imports Intuit.Ipp.Data

Namespace QboCommonOperations

    ''' <summary>
    ''' What the QuickBooks Online operations share: the company's country, its Canadian tax rates,
    ''' tax codes, line descriptions and addresses.
    ''' </summary>
    <HideModuleName()>
    Public Module QboCommonOperations

        ''' <summary>
        ''' Set by each operation from its Setup before lines are built.
        ''' </summary>
        Public IsCA As Boolean = False

        ''' <summary>
        ''' Rate in percent by QuickBooks Online tax code id, for tax-excluded Canadian documents.
        ''' </summary>
        Public CATaxRates As New Dictionary(Of String, Decimal)

        Public Function GetCATaxRates(db As Database) As Dictionary(Of String, Decimal)
            Dim rates As New Dictionary(Of String, Decimal)
            Using rdr As IDataReader = db.Execute_DataReader("select CQboTaxRefId, CItemSalesTaxPercent from dbo.tblSalesTax where IsNull(CQboTaxRefId, '') <> '' and CQboComponentTax = 0", CommandBehavior.Default)
                While rdr.Read
                    If Not rdr.IsDBNull(1) AndAlso Not rates.ContainsKey(rdr.GetString(0)) Then rates.Add(rdr.GetString(0), Convert.ToDecimal(rdr(1)))
                End While
            End Using
            Return rates
        End Function

        ''' <summary>
        ''' The customer's GlobalTaxCalc column: 0 inclusive of tax, 1 exclusive, 2 out of scope.
        ''' </summary>
        Public Function IntToGlobalTaxCalculation(value As Object) As GlobalTaxCalculationEnum
            Select Case Convert.ToInt32(value)
                Case 0
                    Return GlobalTaxCalculationEnum.TaxInclusive
                Case 1
                    Return GlobalTaxCalculationEnum.TaxExcluded
                Case Else
                    Return GlobalTaxCalculationEnum.NotApplicable
            End Select
        End Function

        ''' <summary>
        ''' Sets the line's tax code from the local one. In the US a line is "TAX" or "NON"; in
        ''' Canada the local code is the QuickBooks Online tax code id. True when the line is taxed.
        ''' </summary>
        Public Function SetSalesTaxCodeRef(salesTaxCode As String, ByRef taxCodeRef As ReferenceType) As Boolean
            If String.IsNullOrWhiteSpace(salesTaxCode) Then Return False
            If IsCA Then
                taxCodeRef.ObjectOrNew.Value = salesTaxCode
                Return True
            End If
            Dim taxed As Boolean = salesTaxCode.Trim.Equals("Tax", StringComparison.OrdinalIgnoreCase)
            taxCodeRef.ObjectOrNew.Value = If(taxed, "TAX", "NON")
            Return taxed
        End Function

        ''' <summary>
        ''' Local Canadian amounts include the line's tax. For a tax-excluded document the amount and
        ''' unit price are taken back to their before-tax values at the line's rate.
        ''' </summary>
        Public Sub AdjustCAInclusiveAmounts(salesTaxCode As String, line As Line, ByRef unitPrice As Object, qtySpecified As Boolean, qty As Decimal)
            Dim rate As Decimal
            If String.IsNullOrWhiteSpace(salesTaxCode) OrElse CATaxRates Is Nothing OrElse Not CATaxRates.TryGetValue(salesTaxCode, rate) OrElse rate = 0D Then Return
            Dim factor As Decimal = 1D + rate / 100D
            If line.AmountSpecified Then line.Amount = Math.Round(line.Amount / factor, 2, MidpointRounding.AwayFromZero)
            If qtySpecified AndAlso qty <> 0D AndAlso line.AmountSpecified Then
                unitPrice = Math.Round(line.Amount / qty, 7, MidpointRounding.AwayFromZero)
            ElseIf unitPrice IsNot Nothing Then
                unitPrice = Math.Round(Convert.ToDecimal(unitPrice) / factor, 7, MidpointRounding.AwayFromZero)
            End If
        End Sub

        ''' <summary>
        ''' The description of a batch invoice line. Type 0 is the item's own description; 1 puts
        ''' the service date before it; 2 also names the job; 3 names the customer and the job.
        ''' </summary>
        Public Function BatchItemDescription(descType As Integer, scheduledStart As Date, serviceDate As Date, cName As String,
                                             cJobDesc As String, jItemDesc As String, cFullName As String) As String
            Dim theDate As Date = If(serviceDate <> Date.MinValue, serviceDate, scheduledStart)
            Dim dateText As String = If(theDate <> Date.MinValue, theDate.ToShortDateString, Nothing)
            Dim parts As New List(Of String)
            Select Case descType
                Case 1
                    parts.Add(dateText)
                Case 2
                    parts.Add(dateText)
                    parts.Add(cJobDesc)
                Case 3
                    parts.Add(dateText)
                    parts.Add(If(String.IsNullOrWhiteSpace(cFullName), cName, cFullName))
                    parts.Add(cJobDesc)
            End Select
            parts.Add(jItemDesc)
            Return String.Join(" - ", parts.Where(Function(p) Not String.IsNullOrWhiteSpace(p)))
        End Function

        ''' <summary>
        ''' QuickBooks Online reads an address line that ends in a postal code as the city, state and
        ''' postal code line and rearranges the address. A trailing non-breaking space keeps the line
        ''' as written; isTricked tells the caller that the address needed it.
        ''' </summary>
        Public Sub TrickIntuit(ByRef isTricked As Boolean, ByRef addressLine As String)
            If String.IsNullOrWhiteSpace(addressLine) Then Return
            If Text.RegularExpressions.Regex.IsMatch(addressLine, "(\b\d{5}(-\d{4})?|\b[A-Za-z]\d[A-Za-z] ?\d[A-Za-z]\d)\s*$") Then
                addressLine &= ChrW(160)
                isTricked = True
            End If
        End Sub

        ''' <summary>
        ''' The office address from the setup, for documents that show it instead of the customer's.
        ''' </summary>
        Public Sub PopulateOfficeAddress(ByRef addr As PhysicalAddress, su As Setup)
            If addr Is Nothing Then addr = New PhysicalAddress
            addr.Line1 = su.SAddress1
            addr.Line2 = su.SAddress2
            addr.City = su.SCity
            addr.CountrySubDivisionCode = su.SState
            addr.PostalCode = su.SZip
        End Sub

        ''' <summary>
        ''' The local sales tax item named by a QuickBooks Online tax code id, or "" when none is.
        ''' </summary>
        Public Function GetSalesTaxRef(db As Database, qboTaxCodeId As String) As String
            If String.IsNullOrWhiteSpace(qboTaxCodeId) Then Return String.Empty
            Using cmd As New SqlClient.SqlCommand("select top 1 CItemSalesTaxRef from dbo.tblSalesTax where CQboTaxRefId = @id order by CQboComponentTax, CItemSalesTaxRef")
                cmd.Parameters.AddWithValue("@id", qboTaxCodeId)
                Return If(db.Execute_Scalar_String(cmd), String.Empty)
            End Using
        End Function

    End Module

End Namespace

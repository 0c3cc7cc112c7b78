' Stand-in for Intuit.Ipp.Data: what the local company store keeps beside the entities' own members.
Imports Newtonsoft.Json

Namespace Global.Intuit.Ipp.Data

    Partial Public Class IntuitEntity
        ''' <summary>Deleted entities stay in the store, out of finds and queries.</summary>
        <JsonProperty>
        Friend Property Deleted As Boolean
    End Class

    Partial Public Class Transaction
        <JsonProperty>
        Friend Property Voided As Boolean
    End Class

    Partial Public Class SalesTransaction
        ''' <summary>What the company's payments apply to this transaction.</summary>
        <JsonProperty>
        Friend Property AppliedAmount As Decimal
    End Class

End Namespace

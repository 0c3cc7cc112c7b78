''' <summary>
''' Standard .NET numeric format codes for cell formats: round-trip number, currency and percent.
''' </summary>
Public Structure FormatString
    Public Const NUMBER As String = "R"
    Public Const CURRENCY As String = "C"
    Public Const PERCENT As String = "P"
End Structure

''' <summary>
''' User-facing names for the same formats, plus general text.
''' </summary>
Public Structure FormatDisplayString
    Public Const GENERAL As String = "General Text"
    Public Const NUMBER As String = "Number"
    Public Const CURRENCY As String = "Currency"
    Public Const PERCENT As String = "Percent"
End Structure

''' <summary>
''' Display names for each item kind. The constants are in a different order from ItemType, so match
''' them by name and not by position; the check kind is shown as Checkmark.
''' </summary>
Public Structure ItemTypeString
    Public Const PROJECTSTR As String = "Project"
    Public Const PHASESTR As String = "Phase"
    Public Const TEXTSTR As String = "Text"
    Public Const DATESTR As String = "Date"
    Public Const CHOICESTR As String = "Choice"
    Public Const CHECKSTR As String = "Checkmark"
    Public Const LINKSTR As String = "Link"
    Public Const JOBSTR As String = "Job"
    Public Const LOCATIONSTR As String = "Location"
    Public Const CUSTOMERSTR As String = "Customer"
    Public Const ASSETSTR As String = "Asset"
    Public Const EMPLOYEESTR As String = "Employee"
    Public Const EMAILSTR As String = "Email"
End Structure

' A combo-box grid cell for choosing a prerequisite's comparison operator. ApplyFormats fills the
' drop-down with the display texts of the comparisons PreReq.GetValidComparisons allows for the
' item. It then selects the text matching the prerequisite's current ROperator, or nothing if that
' operator is not allowed. CompareTypeToString and CompareStringToType translate between operator
' values and display texts for the ten listed operators.
Imports SSDB.HelperClasses
Imports SSDB

Public Class CompareTypeCell
    Inherits DataGridViewComboBoxCell

    Public Const DefaultCompareType As Byte = 0
    Public Sub ApplyStyles()
        Me.Style.WrapMode = DataGridViewTriState.False
    End Sub

    Public Sub ApplyFormats(ByVal item As ItemBase, ByVal pr As PreReq)
        Dim validChoices() As String = GetValidChoices(item)
        If validChoices IsNot Nothing Then
            Me.DataSource = validChoices
        End If

        Dim str As String = CompareTypeToString(pr.ROperator)
        ' Selection is by display text, since the data source is a string array rather than
        ' operator values.
        If validChoices.Contains(str) Then
            Me.Value = str
        Else
            Me.Value = Nothing
        End If
    End Sub

    Private Shared Function GetValidChoices(ByVal item As ItemBase) As String()
        Dim validCompares() As ROperatorType = PreReq.GetValidComparisons(item)
        Dim rtn() As String = Nothing
        ' Sizes rtn to the comparison count; an empty list gives an upper bound of -1, which is an
        ' empty array.
        ReDim Preserve rtn(validCompares.Length - 1)
        For i1 As Integer = 0 To validCompares.Length - 1
            rtn(i1) = CompareTypeToString(validCompares(i1))
        Next
        ' Sorted alphabetically by display text, not by enum order; e.g. GreaterThan and EqualTo
        ' are listed as Is Equal To, then Is Greater Than.
        Array.Sort(rtn)
        Return rtn
    End Function

    ''' <summary>
    ''' Any operator outside the ten cases throws, so a new ROperatorType value needs a case here
    ''' and a matching one in CompareStringToType.
    ''' </summary>
    Public Shared Function CompareTypeToString(ByVal rot As ROperatorType) As String
        Select Case rot
            Case ROperatorType.Contains
                Return "Contains"
            Case ROperatorType.EqualTo
                Return "Is Equal To"
            Case ROperatorType.GreaterThan
                Return "Is Greater Than"
            Case ROperatorType.HasValue
                Return "Has a Value"
            Case ROperatorType.LessThan
                Return "Is Less Than"
            Case ROperatorType.NotContains
                Return "Does Not Contain"
            Case ROperatorType.NotEqualTo
                Return "Is Not Equal To"
            Case ROperatorType.NotGreaterThan
                Return "Is Not Greater Than"
            Case ROperatorType.NotHasValue
                Return "Does Not Have a Value"
            Case ROperatorType.NotLessThan
                Return "Is Not Less Than"
            Case Else
                Throw New NotImplementedException("Unknown comparison type.")
        End Select
    End Function

    ''' <summary>
    ''' Inverse of CompareTypeToString for the ten texts. Any unrecognised text, including Nothing,
    ''' which compares as an empty string, falls back to EqualTo instead of failing.
    ''' </summary>
    Public Shared Function CompareStringToType(ByVal value As String) As ROperatorType
        Select Case value
            Case "Contains"
                Return ROperatorType.Contains
            Case "Is Equal To"
                Return ROperatorType.EqualTo
            Case "Is Greater Than"
                Return ROperatorType.GreaterThan
            Case "Has a Value"
                Return ROperatorType.HasValue
            Case "Is Less Than"
                Return ROperatorType.LessThan
            Case "Does Not Contain"
                Return ROperatorType.NotContains
            Case "Is Not Equal To"
                Return ROperatorType.NotEqualTo
            Case "Is Not Greater Than"
                Return ROperatorType.NotGreaterThan
            Case "Does Not Have a Value"
                Return ROperatorType.NotHasValue
            Case "Is Not Less Than"
                Return ROperatorType.NotLessThan
            Case Else
                Return ROperatorType.EqualTo
        End Select
    End Function

    Public Overrides ReadOnly Property EditType() As System.Type
        Get
            Return GetType(ComboBoxEditControl)
        End Get
    End Property
End Class

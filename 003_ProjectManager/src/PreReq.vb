' Links an ItemId to an RItemId with a sort value, an operator, a negation flag and a comparison
' string. The constructor rejects empty Guids, Save writes the fields through the data layer, and
' Evaluate tests a supplied item's value. Evaluation first asks GetValidComparisons which
' operators suit the item's type and returns False for any other operator. It then routes the
' value to a date, number, boolean or text comparer, and dates and numbers share
' NumericInequalities once both sides parse.
Imports System

Public Class PreReq
    Public Property ItemId As Guid
    Public Property RItemId As Guid
    Public Property RSort As Integer
    ''' <summary>
    ''' Must be one of the operators GetValidComparisons allows for the evaluated item's type;
    ''' otherwise Evaluate returns False instead of comparing.
    ''' </summary>
    Public Property ROperator As ROperatorType
    Public Property RNot As Boolean
    Public Property RValue As String

    ''' <summary>
    ''' Data layer used only by Save; Clone hands this same instance to the copy.
    ''' </summary>
    Public Property DL As PJDAL

    Public Sub New(ByVal ItemId As Guid, ByVal RItemId As Guid, ByVal RSort As Integer, ByVal ROperator As ROperatorType, ByVal RNot As Boolean, ByVal RValue As String, DL As PJDAL)
        Me.ItemId = ItemId
        Me.RItemId = RItemId
        Me.RSort = RSort
        Me.ROperator = ROperator
        Me.RNot = RNot
        Me.RValue = RValue
        Me.DL = DL

        ' Runs after every property is assigned, so a PreReq with an empty ItemId or RItemId never
        ' finishes constructing and the caller gets an ArgumentException.
        ValidateNew()
    End Sub

    Public Function Clone() As PreReq
        ' Goes through the constructor, so the copy is validated again and shares the same DL.
        Return New PreReq(ItemId, RItemId, RSort, ROperator, RNot, RValue, DL)
    End Function

    ''' <summary>
    ''' Returns a value indicating if the prerequisite is met or not
    ''' </summary>
    ''' <param name="ritem">Item to evaluate based on the value of this prerequisite</param>
    ''' <returns>Boolean value indicating whether the prerequsite is met or not</returns>
    Public Function Evaluate(ByVal ritem As ItemBase) As Boolean
        ' A missing item counts as an unmet prerequisite rather than an error.
        If (ritem Is Nothing) Then
            Return False
        End If
        Return EvaluateByType(Me, ritem)
    End Function

    Public Sub Save()
        ' Sends every field except DL to InsertUpdateReq, which decides whether a row is inserted
        ' or updated.
        DL.InsertUpdateReq(ItemId, RItemId, RSort, ROperator, RNot, RValue)
    End Sub

    Protected Sub ValidateNew()
        If (ItemId = Guid.Empty) Then ThrowInvalidDataEx(NameOf(ItemId))
        If (RItemId = Guid.Empty) Then ThrowInvalidDataEx(NameOf(RItemId))
    End Sub

    ''' <summary>
    ''' Used by ValidateNew so each failure names the offending property through NameOf.
    ''' </summary>
    Protected Sub ThrowInvalidDataEx(ByVal paramName As String)
        Throw New ArgumentException("Invalid parameter value.", paramName)
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' GetValidComparisons returns these shared arrays themselves, not copies, so changing an
    ''' element or reassigning a property alters the allowed operators for every later evaluation.
    ''' </summary>
    Public Shared Property BooleanTypeComparisons As ROperatorType() = New ROperatorType() _
        {
            ROperatorType.EqualTo,
            ROperatorType.NotEqualTo
        }

    Public Shared Property NumberTypeComparisons As ROperatorType() = New ROperatorType() _
        {
            ROperatorType.EqualTo,
            ROperatorType.GreaterThan,
            ROperatorType.HasValue,
            ROperatorType.LessThan,
            ROperatorType.NotEqualTo,
            ROperatorType.NotGreaterThan,
            ROperatorType.NotHasValue,
            ROperatorType.NotLessThan
        }

    Public Shared Property StringTypeComparisons As ROperatorType() = New ROperatorType() _
        {
            ROperatorType.Contains,
            ROperatorType.EqualTo,
            ROperatorType.HasValue,
            ROperatorType.NotContains,
            ROperatorType.NotEqualTo,
            ROperatorType.NotHasValue
        }

    ''' <summary>
    ''' Maps an item's type to its allowed operators. Dates use the number set. For text items, an
    ''' empty FormatString gives the text set, R, C or P give the number set, and any other format
    ''' throws. A null item throws NullReferenceException when IType is read.
    ''' </summary>
    Public Shared Function GetValidComparisons(ByVal item As ItemBase) As ROperatorType()
        Select Case item.IType
            Case ItemType.DateItem
                Return NumberTypeComparisons
            Case ItemType.TextItem
                ' Depends on the format of the text item
                Dim tItem = TryCast(item, TextItem)
                ' IType says TextItem but the object is not a TextItem, so its format string
                ' cannot be read.
                If (tItem Is Nothing) Then
                    Throw New ArgumentException("Ambiguous item type")
                End If
                If (String.IsNullOrEmpty(tItem.FormatString)) Then
                    Return StringTypeComparisons
                Else
                    Select Case tItem.FormatString
                        Case "R", "C", "P" ' Real, Currency, Percent format strings equate to number types for compare purposes
                            Return NumberTypeComparisons
                        Case Else
                            Throw New ArgumentException("Unexpected text item format string")
                    End Select
                End If
            ' Email and check items compare as booleans and allow only EqualTo and NotEqualTo.
            Case ItemType.EmailItem, _
                    ItemType.CheckItem
                Return BooleanTypeComparisons
            Case ItemType.ChoiceItem, _
                    ItemType.LinkItem, _
                    ItemType.JobItem, _
                    ItemType.LocationItem, _
                    ItemType.CustomerItem, _
                    ItemType.AssetItem, _
                    ItemType.EmployeeItem
                Return StringTypeComparisons
            Case Else
                Throw New NotImplementedException("Unknown data item type.")
        End Select
    End Function

    Private Shared Function EvaluateByType(ByVal pr As PreReq, ByVal it As ItemBase) As Boolean
        ' Gates the operator before dispatch. For example, Contains on a DateItem returns False
        ' here instead of reaching CompareDateItem's throw. An unknown IType already throws
        ' NotImplementedException inside this call, before the Select below.
        If (Not GetValidComparisons(it).Contains(pr.ROperator)) Then
            Return False
        End If

        ' Mirrors GetValidComparisons case for case, so adding an item type or text format means
        ' updating both Selects.
        Select Case it.IType
            Case ItemType.DateItem
                Return CompareDateItem(it.IValue, pr.RValue, pr.ROperator)
            Case ItemType.TextItem
                Dim tItem = TryCast(it, TextItem)
                If (tItem Is Nothing) Then
                    Throw New ArgumentException("Ambiguous item type")
                End If
                If (String.IsNullOrEmpty(tItem.FormatString)) Then
                    Return CompareTextBasedItem(it.IValue, pr.RValue, pr.ROperator)
                Else
                    Select Case tItem.FormatString
                        Case "R", "C", "P" ' Real, Currency, Percent format strings equate to number types for compare purposes
                            Return CompareNumberItem(it.IValue, pr.RValue, pr.ROperator)
                        Case Else
                            Throw New ArgumentException("Unexpected text item format string")
                    End Select
                End If
            Case ItemType.EmailItem, _
                    ItemType.CheckItem
                Return CompareBooleanItem(it.IValue, pr.RValue, pr.ROperator)
            Case ItemType.ChoiceItem, _
                    ItemType.LinkItem, _
                    ItemType.JobItem, _
                    ItemType.LocationItem, _
                    ItemType.CustomerItem, _
                    ItemType.AssetItem, _
                    ItemType.EmployeeItem
                Return CompareTextBasedItem(it.IValue, pr.RValue, pr.ROperator)
            Case Else
                ' Unknown item type
                Throw New Exception("Unknown Comparison Item Type.")
        End Select
    End Function

    ''' <summary>
    ''' HasValue and NotHasValue are not opposites here. NotHasValue is true only for a null or
    ''' empty value, while HasValue needs a parseable double, so an item value of "abc" fails both.
    ''' </summary>
    Private Shared Function CompareNumberItem(ByVal itemValue As String, ByVal prValue As String, ByVal rOperator As ROperatorType) As Boolean
        If (rOperator = ROperatorType.NotHasValue) Then
            Return String.IsNullOrEmpty(itemValue)
        ElseIf (rOperator = ROperatorType.HasValue) Then
            Return itemValue.IsDouble()
        ElseIf (Not itemValue.IsDouble() OrElse Not prValue.IsDouble()) Then
            Return False
        End If

        ' Both strings already passed IsDouble, so the 0 fallback never applies. For example, item
        ' "12.5" with RValue "10" and GreaterThan gives 12.5 > 10, which is True.
        Dim dbItemValue = itemValue.ToDouble(0R)
        Dim dbPrValue = prValue.ToDouble(0R)

        Select Case rOperator
            Case ROperatorType.EqualTo, _
                ROperatorType.GreaterThan, _
                ROperatorType.LessThan, _
                ROperatorType.NotEqualTo, _
                ROperatorType.NotGreaterThan, _
                ROperatorType.NotLessThan
                Return NumericInequalities(dbItemValue, dbPrValue, rOperator)
            Case Else
                Throw New Exception("Unexpected Comparison Type.")
        End Select
    End Function

    Private Shared Function CompareBooleanItem(ByVal itemValue As String, ByVal prValue As String, ByVal rOperator As ROperatorType) As Boolean
        ' A blank side makes both EqualTo and NotEqualTo False, so NotEqualTo cannot be met by an
        ' empty item value.
        If (String.IsNullOrEmpty(itemValue) OrElse String.IsNullOrEmpty(prValue)) Then
            Return False
        End If
        ' Boolean.TryParse accepts only the words True and False (in any case, with surrounding
        ' whitespace), so values such as "1" or "yes" leave the prerequisite unmet.
        If (Not itemValue.IsBoolean() OrElse Not prValue.IsBoolean()) Then
            Return False
        End If

        Select Case rOperator
            Case ROperatorType.EqualTo
                ' Both sides already parsed, so the False fallback is never used.
                Return itemValue.ToBoolean(False) = prValue.ToBoolean(False)
            Case ROperatorType.NotEqualTo
                Return itemValue.ToBoolean(False) <> prValue.ToBoolean(False)
            Case Else
                Throw New Exception("Unexpected Comparison Type.")
        End Select
    End Function

    ''' <summary>
    ''' Unlike the number and date comparers, HasValue here only means non-empty. Any other operator
    ''' needs both sides non-empty, so NotContains with a blank item value returns False, not True.
    ''' </summary>
    Private Shared Function CompareTextBasedItem(ByVal itemValue As String, ByVal prValue As String, ByVal rOperator As ROperatorType) As Boolean
        If (rOperator = ROperatorType.NotHasValue) Then
            Return String.IsNullOrEmpty(itemValue)
        ElseIf (rOperator = ROperatorType.HasValue) Then
            Return Not String.IsNullOrEmpty(itemValue)
        ElseIf (String.IsNullOrEmpty(itemValue) OrElse String.IsNullOrEmpty(prValue)) Then
            Return False
        End If

        Select Case rOperator
            Case ROperatorType.Contains
                ' Contains and NotContains use String.Contains, an ordinal case-sensitive match,
                ' while EqualTo and NotEqualTo below ignore case. Item "ABC" fails Contains "b"
                ' but passes EqualTo "abc".
                Return itemValue.Contains(prValue)
            Case ROperatorType.NotContains
                Return Not itemValue.Contains(prValue)
            Case ROperatorType.EqualTo
                Return String.Compare(itemValue, prValue, True) = 0
            Case ROperatorType.NotEqualTo
                Return String.Compare(itemValue, prValue, True) <> 0
            Case Else
                Throw New Exception("Unexpected Comparison Type.")
        End Select
    End Function

    ''' <summary>
    ''' Same shape as CompareNumberItem, but it parses with Date.TryParse under the current culture.
    ''' The same string can therefore parse differently, or not at all, on machines with other
    ''' regional settings.
    ''' </summary>
    Private Shared Function CompareDateItem(ByVal itemValue As String, ByVal prValue As String, ByVal rOperator As ROperatorType) As Boolean
        If (rOperator = ROperatorType.NotHasValue) Then
            Return String.IsNullOrEmpty(itemValue)
        ElseIf (rOperator = ROperatorType.HasValue) Then
            Return itemValue.IsDate()
        ElseIf (Not itemValue.IsDate() OrElse Not prValue.IsDate()) Then
            Return False
        End If

        ' Both values already passed IsDate, so Date.MinValue is never the result here.
        Dim dtmItemValue = itemValue.ToDate(Date.MinValue)
        Dim dtmPrValue = prValue.ToDate(Date.MinValue)

        Select Case rOperator
            Case ROperatorType.EqualTo, _
                ROperatorType.GreaterThan, _
                ROperatorType.LessThan, _
                ROperatorType.NotEqualTo, _
                ROperatorType.NotGreaterThan, _
                ROperatorType.NotLessThan
                Return NumericInequalities(dtmItemValue, dtmPrValue, rOperator)
            Case Else
                Throw New Exception("Unexpected Comparison Type.")
        End Select
    End Function

    ''' <summary>
    ''' Takes Object so both Double and Date values fit, relying on late-bound comparison of the
    ''' boxed values. The Not variants map to &lt;=, &gt;= and &lt;&gt;, so NotGreaterThan with 5
    ''' and 5 returns True. Any other operator falls through to the throw.
    ''' </summary>
    Private Shared Function NumericInequalities(ByVal itemObj As Object, ByVal rValueObj As Object, rOperator As ROperatorType) As Boolean
        Select Case rOperator
            Case ROperatorType.EqualTo
                Return (itemObj = rValueObj)
            Case ROperatorType.GreaterThan
                Return (itemObj > rValueObj)
            Case ROperatorType.LessThan
                Return (itemObj < rValueObj)
            Case ROperatorType.NotEqualTo
                Return (itemObj <> rValueObj)
            Case ROperatorType.NotGreaterThan
                Return (itemObj <= rValueObj)
            Case ROperatorType.NotLessThan
                Return (itemObj >= rValueObj)
        End Select

        Throw New Exception("Unexpected Comparison Type.")
    End Function

#End Region
End Class

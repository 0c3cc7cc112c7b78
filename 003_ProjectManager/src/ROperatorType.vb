''' <summary>
''' Comparison operators with explicit values, which fix each operator to one byte code.
''' </summary>
Public Enum ROperatorType As Byte
    EqualTo = 0
    LessThan = 1
    GreaterThan = 2
    HasValue = 3
    NotLessThan = 4
    NotGreaterThan = 5
    NotEqualTo = 6
    NotHasValue = 7
    Contains = 8
    NotContains = 9
End Enum

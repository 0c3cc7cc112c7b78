''' <summary>
''' Byte-sized name category, where Employee is 0 and Vendor is 1.
''' </summary>
Public Enum NAME_TYPE As Byte
    Employee
    Vendor
End Enum

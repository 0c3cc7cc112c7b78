''' <summary>
''' Unknown is -1, so the implicit values start at 0. Inserting a member shifts every later value.
''' </summary>
Public Enum QB_LIST_TYPE
    Unknown = -1
    Cust_Class ' = 0
    AR_Account ' = 1
    Type_Ref
    Terms_Ref
    Job_Type
    Names
    Sales_Rep
    Payment_Method 'for batch pre-selection
    Payroll_Item 'for import
    Price_Level
    Inventory_Site ' (would like to have compatibiliy for future Inventory site)
End Enum

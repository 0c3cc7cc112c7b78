''' <summary>
''' Short-backed item kinds numbered from 0 (Service_Item) to 7 (Payment_Type).
''' </summary>
Public Enum QB_ITEM_TYPE As Short
    Service_Item
    Inventory_Part
    NonInventory_Part
    Discount_Type
    Group_Type
    OtherCharge_Type
    Inventory_Assembly
    Payment_Type
End Enum

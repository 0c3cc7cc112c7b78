''' <summary>
''' Kinds of project item, stored as a single byte.
''' </summary>
Public Enum ItemType As Byte
    ProjectItem
    PhaseItem
    EmailItem
    TextItem
    DateItem
    ChoiceItem
    CheckItem
    LinkItem
    JobItem
    LocationItem
    CustomerItem
    AssetItem
    EmployeeItem
End Enum

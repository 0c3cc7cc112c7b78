''' <summary>
''' Permission level of a form; UIHelper treats Design as making cells editable.
''' </summary>
Public Enum FormPermission
    ReadOnlyNotImplemented
    DataEntry
    Design
End Enum

''' <summary>
''' Modes a form can be edited in: data entry or design.
''' </summary>
Public Enum FormEditMode
    ViewOnlyNotImplemented
    DataEntry
    Design
End Enum

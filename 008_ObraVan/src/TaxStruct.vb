''' <summary>
''' Unconfirmed is 0, so a new or default value reads as Unconfirmed.
''' </summary>
Public Enum AutomatedSalesTaxItemStatus As Byte
    Unconfirmed     'SSP located an item but didn't load it into collections
    Confirmed       'SSP both located and loaded an item
    ConfirmationError 'SSP located an item and got an error while trying to load it
    UserDefined 'User confirmed it through System Setup
End Enum

''' <summary>
''' Starts at 1 and counts up implicitly, so ForeignDiplomat is 15. Zero is not a named reason.
''' </summary>
Public Enum QBO_TaxExemptReason As Integer
    FederalGovernment = 1
    StateGovernment
    LocalGovernment
    TribalGovernment
    CharitableOrganization
    ReligiousOrganization
    EducationalOrganization
    Hospital
    Resale
    DirectPayPermit
    MultiplePointsOfUse
    DirectMail
    AgriculturalProduction
    IndustrialProductionManufacturing
    ForeignDiplomat
End Enum

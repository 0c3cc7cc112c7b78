''' <summary>
''' Byte-sized semaphore kinds, numbered 0 to 3 in declaration order.
''' </summary>
Public Enum SEMAPHORE_TYPE As Byte
    TextMessage
    QboToken
    HppPayment
    LicensingDownload
End Enum

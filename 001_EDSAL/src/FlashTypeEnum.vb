''' <summary>
''' Flash type, element 1 of the FlashMode property.
''' </summary>
Public Enum FlashTypeEnum As Integer
    None = 0
    Internal = 1
    ExternalETTL = 2
    ExternalATTL = 3
End Enum

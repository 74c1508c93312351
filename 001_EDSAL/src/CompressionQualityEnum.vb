''' <summary>
''' Short-backed quality levels run from 2 to 5. Unknown is -1.
''' </summary>
Public Enum CompressionQualityEnum As Short
    Normal = 2
    Fine = 3
    Lossless = 4
    Superfine = 5
    Unknown = -1
End Enum

''' <summary>
''' Image format part of an image quality.
''' </summary>
Public Enum ImageFormatEnum As Integer
    Unknown = 0
    Jpeg = 1
    CRW = 2
    RAW = 4
    CR2 = 6
End Enum

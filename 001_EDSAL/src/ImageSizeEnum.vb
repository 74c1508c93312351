''' <summary>
''' Image size part of an image quality.
''' </summary>
Public Enum ImageSizeEnum As Integer
    Large = 0
    Middle = 1
    Small = 2
End Enum

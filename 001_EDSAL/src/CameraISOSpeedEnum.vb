''' <summary>
''' Maps ISO names to codes that climb with speed. Each doubling of ISO adds 8, e.g. ISO_100 is
''' &amp;H48 and ISO_200 is &amp;H50. Invalid is -1.
''' </summary>
Public Enum CameraISOSpeedEnum As Integer
    ISO_6 = &H28
    ISO_12 = &H30
    ISO_25 = &H38
    ISO_50 = &H40
    ISO_100 = &H48
    ISO_125 = &H4B
    ISO_160 = &H4D
    ISO_200 = &H50
    ISO_250 = &H53
    ISO_320 = &H55
    ISO_400 = &H58
    ISO_500 = &H5B
    ISO_640 = &H5D
    ISO_800 = &H60
    ISO_1000 = &H63
    ISO_1250 = &H65
    ISO_1600 = &H68
    ISO_3200 = &H70
    ISO_6400 = &H78
    Invalid = -1
End Enum

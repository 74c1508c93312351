''' <summary>
''' The raw ImageQuality value of cameras that encode it the legacy way. Values this library does
''' not name show as their number.
''' </summary>
Public Enum LegacyPictureQualityEnum As UInteger
    Unknown = UInt32.MaxValue
End Enum

''' <summary>
''' The raw ImageQuality value of cameras that encode it the PTP way. Values this library does not
''' name show as their number.
''' </summary>
Public Enum PTPPictureQualityEnum As UInteger
    Unknown = UInt32.MaxValue
End Enum

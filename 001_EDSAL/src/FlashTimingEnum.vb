''' <summary>
''' Flash sync timing, element 0 of the FlashMode property.
''' </summary>
Public Enum FlashTimingEnum As Integer
    FirstCurtain = 0
    SecondCurtain = 1
End Enum

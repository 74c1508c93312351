''' <summary>
''' White balance codes; Click and Pasted are negative, 7 is unassigned.
''' </summary>
Public Enum WhiteBalanceEnum As Integer
    Auto = 0
    Daylight = 1
    Cloudy = 2
    Tungsten = 3
    Fluorescent = 4
    Flash = 5
    Manual = 6
    Shade = 8
    ColorTemperature = 9
    PCSet1 = 10
    PCSet2 = 11
    PCSet3 = 12
    Click = -1
    Pasted = -2
End Enum

''' <summary>
''' Values are camera codes, a whole stop 8 apart. Sec marks seconds and Over a fraction, with an
''' underscore for the decimal point: Sec0_5 is half a second, Over250 is 1/250. Invalid is -1.
''' </summary>
Public Enum ShutterSpeedEnum As Integer
    Bulb = &HC
    Sec30 = &H10
    Sec15 = &H18
    Sec8 = &H20
    Sec4 = &H28
    Sec2 = &H30
    Sec1 = &H38
    Sec0_5 = &H40
    Over4 = &H48
    Over8 = &H50
    Over15 = &H58
    Over30 = &H60
    Over60 = &H68
    Over125 = &H70
    Over250 = &H78
    Over500 = &H80
    Over1000 = &H88
    Over2000 = &H90
    Over4000 = &H98
    Over8000 = &HA0
    Invalid = -1
End Enum

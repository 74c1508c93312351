''' <summary>
''' Values are not contiguous: 7 to 9 are unassigned, and the self-timers use 10 and 11.
''' </summary>
Public Enum DriveModeEnum As Integer
    SingleFrame = 0         'single-frame JPG or ??RAW
    Continuous = 1
    Video = 2
    Unused = 3
    HighSpeedContinuous = 4
    LowSpeedContinuous = 5
    Silent = 6
    SelfTimer10 = 10        '10 Second Delay
    SelfTimer2 = 11         '2 Second Delay
End Enum

''' <summary>
''' Names each exposure-mode code from 0 through 15. Unknown is UInt32.MaxValue, so it sits far
''' outside that range.
''' </summary>
Public Enum AEModeEnum As UInteger
    AutoDepthOfField = 5
    AperturePriority = 2
    Bulb = 4
    Closeup = 14
    Custom = 7
    DepthOfField = 6
    FlashOff = 15
    Automatic = 9
    Landscape = 13
    Lock = 8
    Manual = 3

    NightPortrait = 10
    Portrait = 12
    Program = 0
    ShutterSpeedPriority = 1
    Sports = 11
    Unknown = UInt32.MaxValue
End Enum

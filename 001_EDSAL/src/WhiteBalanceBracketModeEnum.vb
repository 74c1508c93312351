''' <summary>
''' White balance bracketing mode, element 0 of the WhiteBalanceBracket property; elements 1 and 2
''' hold the amber-blue and blue-magenta steps.
''' </summary>
Public Enum WhiteBalanceBracketModeEnum As Integer
    Off = 0
    AmberBlue = 1
    BlueMagenta = 2
End Enum

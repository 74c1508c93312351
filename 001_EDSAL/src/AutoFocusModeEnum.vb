''' <summary>
''' Unknown uses -1, which no listed mode takes.
''' </summary>
Public Enum AutoFocusModeEnum As Integer
    OneShot = 0
    AIServo = 1
    AIFocus = 2
    Manual = 3
    Unknown = -1
End Enum
'Can return as undocumented value

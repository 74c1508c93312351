''' <summary>
''' Flags AE, ISO, WB and FE are separate bits and can combine. Off is -1, not zero.
''' </summary>
<Flags()> _
Public Enum BracketTypeEnum As Integer
    AE = &H1
    ISO = &H2
    WB = &H4
    FE = &H8
    Off = -1
End Enum

''' <summary>
''' Camera metering mode codes; 2 is unassigned.
''' </summary>
Public Enum MeteringModeEnum As Integer
    Spot = 1
    Evaluative = 3
    [Partial] = 4
    CenterWeightedAverage = 5
End Enum

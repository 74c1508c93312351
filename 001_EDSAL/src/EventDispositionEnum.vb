''' <summary>
''' How a camera raises the SDK's events: as one generic .NET event, as the detailed event for each
''' ID, or both.
''' </summary>
<Flags()> _
Public Enum EventDispositionEnum As Integer
    Generic = &H1
    Detailed = &H2
End Enum

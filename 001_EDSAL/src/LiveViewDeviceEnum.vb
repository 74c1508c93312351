''' <summary>
''' Where live view frames go; the bits may be combined.
''' </summary>
<Flags()> _
Public Enum LiveViewDeviceEnum As Integer
    TFT = &H1
    PC = &H2
End Enum

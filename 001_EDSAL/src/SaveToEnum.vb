''' <summary>
''' Where a shot is saved: on the camera's card, sent to the host, or both.
''' </summary>
Public Enum SaveToEnum As Integer
    Camera = 1
    Host = 2
    Both = 3
End Enum

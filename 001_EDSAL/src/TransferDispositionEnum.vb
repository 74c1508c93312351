''' <summary>
''' What Camera.OnTransferRequested does with a shot the camera offers. Manual, the default, leaves
''' it to the TransferRequested handlers.
''' </summary>
Public Enum TransferDispositionEnum As Integer
    Manual = 0
    Cancel = 1
    Memory = 2
    Store = 3
End Enum

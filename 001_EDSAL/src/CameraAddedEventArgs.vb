''' <summary>
''' Event data for SDK's CameraAdded, CameraRemoving and CameraRemoved events.
''' </summary>
Public Class CameraAddedEventArgs
    Inherits CameraEventArgs
    Public Sub New(ByVal Camera As Camera)
        MyBase.New(Camera)
    End Sub
End Class

''' <summary>
''' Event data carrying the camera the event concerns.
''' </summary>
Public Class CameraEventArgs
    Inherits EventArgs
    Protected _Camera As Camera
    Public Sub New(ByVal Camera As Camera)
        _Camera = Camera
    End Sub
    Public ReadOnly Property Camera As Camera
        Get
            Return _Camera
        End Get
    End Property
End Class

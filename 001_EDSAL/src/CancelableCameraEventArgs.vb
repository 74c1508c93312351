''' <summary>
''' Camera event data that a handler may cancel; the raiser reads Cancel after the event.
''' </summary>
Public Class CancelableCameraEventArgs
    Inherits CameraEventArgs
    Private _Cancel As Boolean = False
    Public Sub New(ByVal Camera As Camera)
        MyBase.New(Camera)
    End Sub
    Public Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property
End Class

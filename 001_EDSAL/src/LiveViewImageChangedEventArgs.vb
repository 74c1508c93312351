''' <summary>
''' Camera event data that hands one LiveViewImage to handlers. The reference is stored as given and
''' exposed read-only.
''' </summary>
Public Class LiveViewImageChangedEventArgs
    Inherits CameraEventArgs
    Private _Image As EDSAL.LiveViewImage
    Public Sub New(ByVal Camera As Camera, ByVal Image As EDSAL.LiveViewImage)
        MyBase.New(Camera)
        _Image = Image
    End Sub
    Public ReadOnly Property Image As EDSAL.LiveViewImage
        Get
            Return _Image
        End Get
    End Property
End Class

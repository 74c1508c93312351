''' <summary>
''' Camera event data carrying one File object, set once in the constructor and exposed read-only.
''' </summary>
Public Class FileEventArgs
    Inherits CameraEventArgs
    Protected _File As EDSAL.File
    Public Sub New(ByVal Camera As Camera, ByVal File As EDSAL.File)
        MyBase.New(Camera)
        _File = File
    End Sub
    Public ReadOnly Property File As EDSAL.File
        Get
            Return _File
        End Get

    End Property
End Class

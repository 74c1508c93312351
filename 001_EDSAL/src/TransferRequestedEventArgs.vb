''' <summary>
''' Cancelable camera event naming the File to transfer. The File property has no declared type, so
''' it returns Object.
''' </summary>
Public Class TransferRequestedEventArgs
    Inherits CancelableCameraEventArgs
    Protected _File As EDSAL.File
    Public Sub New(ByVal Camera As Camera, ByVal File As EDSAL.File)
        MyBase.New(Camera)
        _File = File
    End Sub
    Public ReadOnly Property File
        Get
            Return _File
        End Get
    End Property
End Class

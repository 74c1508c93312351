''' <summary>
''' Camera event data carrying a raw SDK directory-item pointer. The property has no declared type,
''' so callers receive it as Object and must convert it to IntPtr.
''' </summary>
Public Class DirectoryItemEventArgs
    Inherits CameraEventArgs
    Protected _DirectoryItemPointer As IntPtr

    Public Sub New(ByVal Camera As Camera, ByVal DirectoryItemPointer As IntPtr)
        MyBase.New(Camera)
        _DirectoryItemPointer = DirectoryItemPointer
    End Sub
    Public ReadOnly Property DirectoryItemPointer()
        Get
            Return _DirectoryItemPointer
        End Get
    End Property
End Class

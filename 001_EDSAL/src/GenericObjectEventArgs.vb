''' <summary>
''' EventArgs pairing an integer event id with a raw object pointer. Both are fixed at construction
''' and read-only. Unlike the camera event types, it holds no Camera reference.
''' </summary>
Public Class GenericObjectEventArgs
    Inherits EventArgs
    Private _EventId As Integer
    Private _ObjectPointer As IntPtr
    Public Sub New(ByVal EventId As Integer, ByVal ObjectPointer As IntPtr)
        _EventId = EventId
        _ObjectPointer = ObjectPointer
    End Sub
    Public ReadOnly Property EventId As Integer
        Get
            Return _EventId
        End Get
    End Property
    Public ReadOnly Property ObjectPointer As IntPtr
        Get
            Return _ObjectPointer
        End Get
    End Property
End Class

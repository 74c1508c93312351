''' <summary>
''' Holds an event id and an integer parameter, both read-only after construction. Unlike the
''' sibling argument types, it does not inherit EventArgs.
''' </summary>
Public Class GenericStateEventArgs
    Private _EventId As Integer
    Private _Parameter As Integer
    Public Sub New(ByVal EventId As Integer, ByVal Parameter As Integer)
        _EventId = EventId
        _Parameter = Parameter
    End Sub
    Public ReadOnly Property EventId As Integer
        Get
            Return _EventId
        End Get
    End Property
    Public ReadOnly Property Parameter As Integer
        Get
            Return _Parameter
        End Get
    End Property
End Class

''' <summary>
''' EventArgs for a property notification. It holds an event id, the id of the property concerned
''' and one extra integer parameter, all fixed at construction. It carries no Camera and no value,
''' so a handler that needs the property's value must read it separately.
''' </summary>
Public Class GenericPropertyEventArgs
    Inherits EventArgs
    Private _EventId As Integer
    Private _PropertyId As Integer
    Private _Parameter As Integer
    Public Sub New(ByVal EventId As Integer, ByVal PropertyId As Integer, ByVal Parameter As Integer)
        _EventId = EventId
        _PropertyId = PropertyId
        _Parameter = Parameter
    End Sub
    Public ReadOnly Property EventId As Integer
        Get
            Return _EventId
        End Get
    End Property
    Public ReadOnly Property PropertyId As Integer
        Get
            Return _PropertyId
        End Get
    End Property
    Public ReadOnly Property Parameter As Integer
        Get
            Return _Parameter
        End Get
    End Property
End Class

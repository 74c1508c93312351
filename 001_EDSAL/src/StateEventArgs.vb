''' <summary>
''' EventArgs carrying a single integer parameter, set at construction and read-only afterwards.
''' </summary>
Public Class StateEventArgs
    Inherits EventArgs
    Private _Parameter As Integer
    Public Sub New(ByVal Parameter As Integer)
        _Parameter = Parameter
    End Sub
    Public ReadOnly Property Parameter As Integer
        Get
            Return _Parameter
        End Get
    End Property
End Class

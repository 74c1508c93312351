''' <summary>
''' Message is overridden to return one fixed text naming QueryPerformanceCounter, no matter how the
''' exception was raised.
''' </summary>
Public Class StopwatchException
    Inherits ApplicationException

    Public Sub New()
    End Sub
    Public Overrides ReadOnly Property Message As String
        Get
            Return "Stopwatch: QueryPerformanceCounter[Kernel32] returned 0"
        End Get
    End Property

End Class

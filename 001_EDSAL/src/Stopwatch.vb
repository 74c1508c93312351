''' <summary>
''' Times a named piece of work from construction and reports to the console.
''' </summary>
Public Class Stopwatch
    Private _Name As String
    Private _Start As Long

    Public Sub New(ByVal Name As String)
        _Name = Name
        _Start = ReadCounter()
    End Sub

    ''' <summary>
    ''' Writes the name, the milliseconds since construction and the text, for example
    ''' "EdsGetImage 12.5 ms done".
    ''' </summary>
    Public Sub ReportToConsole(ByVal Text As String)
        Dim Elapsed As Double = (ReadCounter() - _Start) * 1000.0 / Diagnostics.Stopwatch.Frequency
        Console.WriteLine("{0} {1:0.0} ms{2}", _Name, Elapsed, Text)
    End Sub

    ''' <summary>
    ''' Throws StopwatchException when the performance counter returns zero.
    ''' </summary>
    Private Shared Function ReadCounter() As Long
        Dim Count As Long = Diagnostics.Stopwatch.GetTimestamp()
        If Count = 0 Then Throw New StopwatchException()
        Return Count
    End Function
End Class

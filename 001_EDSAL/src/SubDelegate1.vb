''' <summary>
''' A Sub taking one argument, used to hand an event raiser to ISynchronizeInvoke.BeginInvoke.
''' </summary>
Public Delegate Sub SubDelegate1(Of T)(ByVal Arg As T)

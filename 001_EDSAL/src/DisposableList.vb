''' <summary>
''' A list that owns its items: disposing it disposes every item in order, then empties the
''' list.
''' </summary>
Public Class DisposableList(Of T As IDisposable)
    Inherits List(Of T)
    Implements IDisposable

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                For Each x In Me
                    x.Dispose()
                Next
                Me.Clear()

            End If

        End If
        ' Makes repeated Dispose calls do nothing.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

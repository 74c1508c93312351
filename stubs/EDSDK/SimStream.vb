' STAND-IN for the camera maker's driver SDK (native EDSDK), NOT the real one.
' Streams of the stand-in: a growing memory stream, a fixed stream over the caller's own array,
' or a file stream.
Imports System.IO
Imports System.Runtime.InteropServices
Imports E = EDSDKTypes.EdsError

''' <summary>A stream handle's object. Memory streams grow as written; the caller's array does not.</summary>
Friend Class SimStream
    Private ReadOnly _Stream As Stream
    Private ReadOnly _Fixed As Boolean
    Private _Pin As GCHandle
    Private _Pinned As Byte()

    ''' <summary>A memory stream with the given initial capacity and length 0.</summary>
    Friend Sub New(capacity As Long)
        _Stream = New MemoryStream(CInt(capacity))
    End Sub

    ''' <summary>A stream over the caller's array, of length size, that cannot grow.</summary>
    Friend Sub New(userBuffer As Byte(), size As Long)
        _Stream = New MemoryStream(userBuffer, 0, CInt(Math.Min(size, userBuffer.Length)), True, True)
        _Fixed = True
    End Sub

    Friend Sub New(file As FileStream)
        _Stream = file
    End Sub

    Friend ReadOnly Property Length As Long
        Get
            Return _Stream.Length
        End Get
    End Property

    Friend ReadOnly Property Position As Long
        Get
            Return _Stream.Position
        End Get
    End Property

    Friend Function Seek(offset As Long, origin As EDSDKTypes.EdsSeekOrigin) As UInteger
        If origin > 2 Then Return E.EDS_ERR_INVALID_PARAMETER
        Dim target As Long = offset + {Position, 0, Length}(origin)
        If target < 0 OrElse (_Fixed AndAlso target > Length) Then Return E.EDS_ERR_STREAM_SEEK_ERROR
        _Stream.Position = target
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>Writes at the current position; the caller's array takes what fits.</summary>
    Friend Function Write(data As Byte()) As UInteger
        If Not _Stream.CanWrite Then Return E.EDS_ERR_STREAM_PERMISSION_ERROR
        Dim count As Integer = If(_Fixed, CInt(Math.Max(0, Math.Min(data.Length, Length - Position))), data.Length)
        _Stream.Write(data, 0, count)
        _Stream.Flush()
        Return If(count < data.Length, E.EDS_ERR_STREAM_END_OF_STREAM, E.EDS_ERR_OK)
    End Function

    ''' <summary>The whole content whatever the position; Nothing if the stream cannot be read.</summary>
    Friend Function ReadAll() As Byte()
        If Not _Stream.CanRead Then Return Nothing
        Dim keep As Long = _Stream.Position
        Dim data As Byte() = New Byte(CInt(_Stream.Length) - 1) {}
        _Stream.Position = 0
        Dim done As Integer = 0
        While done < data.Length
            Dim n As Integer = _Stream.Read(data, done, data.Length - done)
            If n <= 0 Then Exit While
            done += n
        End While
        _Stream.Position = keep
        Return data
    End Function

    ''' <summary>Empties the stream (a new live-view frame replaces the last one).</summary>
    Friend Sub Clear()
        If Not _Fixed Then _Stream.SetLength(0)
        _Stream.Position = 0
    End Sub

    ''' <summary>Pinned first byte (a file stream: of a copy); valid until it grows or is released.</summary>
    Friend Function Pointer() As IntPtr
        Dim memory As MemoryStream = TryCast(_Stream, MemoryStream)
        Dim target As Byte() = If(memory IsNot Nothing, memory.GetBuffer(), ReadAll())
        If target Is Nothing Then Return IntPtr.Zero
        If target IsNot _Pinned Then
            Unpin()
            _Pin = GCHandle.Alloc(target, GCHandleType.Pinned)
            _Pinned = target
        End If
        Return _Pin.AddrOfPinnedObject()
    End Function

    Friend Sub Close()
        Unpin()
        _Stream.Dispose()
    End Sub

    Private Sub Unpin()
        If _Pin.IsAllocated Then _Pin.Free()
        _Pinned = Nothing
    End Sub

End Class

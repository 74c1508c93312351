' Downloads one live view frame from a camera into a byte buffer and decodes it into an image on
' request. Fill creates an SDK memory stream and a live view image handle over it, retries the
' download while the camera is not ready, copies the stream bytes into _Buffer, reads zoom
' metadata through GetProperty, and then releases both handles. GetImage works only after a Fill
' has succeeded.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices

Public Class LiveViewImage

#Region " Protected fields "

    Protected _Camera As Camera
    Protected _Zoom As Integer
    Protected _ZoomPosition As Point
    Protected _ImagePosition As Point
    ''' <summary>
    ''' Valid only while Fill runs, because Release sets it to zero before Fill returns.
    ''' </summary>
    Protected _Pointer As IntPtr
    Protected _Buffer() As Byte

#End Region

#Region " Public constructors "

    Public Sub New(ByVal Camera As Camera)
        _Camera = Camera
    End Sub

#End Region

#Region " Public methods "

    Public Function Fill() As Boolean
        Dim Result As Boolean = False
        Dim IStream As IntPtr = IntPtr.Zero
        Dim BufferSize As UInteger = 2 * 1024 * 1024  '2 MB

        'create a memorystream to contain the raw image data
        If Not SDK.IsError(EDSDK.EdsCreateMemoryStream(BufferSize, IStream)) Then
            'EdsCreateMemoryStream does not set the current position
            EDSDK.EdsSeek(IStream, 0, EDSDKTypes.EdsSeekOrigin.kEdsSeek_Begin)

            'create evfImageRef for downloading
            If Not SDK.IsError(EDSDK.EdsCreateEvfImageRef(IStream, _Pointer)) Then
                'download the image
                Dim TempResult As Integer
                Dim Size As UInteger
                Dim SizeInt As Integer
                Dim BufferPointer As IntPtr

                ' Retries only while the frame is not ready and live view is still on and sent to
                ' the PC, so turning live view off or switching device ends the loop.
                Do
                    TempResult = EDSDK.EdsDownloadEvfImage(_Camera.Pointer, _Pointer)
                Loop While TempResult = EDSDKTypes.EdsError.EDS_ERR_OBJECT_NOTREADY AndAlso _Camera.LiveViewEnabled AndAlso _Camera.LiveViewDevice = LiveViewDeviceEnum.PC

                If Not SDK.IsError(TempResult) Then
                    EDSDK.EdsGetLength(IStream, SizeInt)
                    Size = SizeInt

                    ReDim _Buffer(Size)
                    BufferPointer = IntPtr.Zero
                    EDSDK.EdsGetPointer(IStream, BufferPointer)
                    Marshal.Copy(BufferPointer, _Buffer, 0, Size)

                    'available metadata
                    _Zoom = CType(GetProperty(PropertyIDEnum.Evf_Zoom), Integer)
                    _ZoomPosition = CType(GetProperty(PropertyIDEnum.Evf_ZoomPosition), Point)
                    _ImagePosition = CType(GetProperty(PropertyIDEnum.Evf_ImagePosition), Point)

                    Result = True
                End If
            End If
        End If

        ' Both releases run on every path, including failures. They come after the metadata reads
        ' because GetProperty queries _Pointer.
        Release(IStream)
        Release(_Pointer)

        Return Result
    End Function

#End Region

#Region " Internal methods "

    ''' <summary>
    ''' Outside Fill this passes a zero handle, since _Pointer has already been released.
    ''' </summary>
    Friend Function GetProperty(ByVal PropertyID As PropertyIDEnum) As Object
        Return SDK.GetProperty(_Pointer, PropertyID)
    End Function

#End Region

#Region " Private methods "

    ''' <summary>
    ''' A zero handle is skipped, so this can be called for handles that were never created. The
    ''' caller's handle is set to zero, so it is never released twice.
    ''' </summary>
    Private Sub Release(ByRef Pointer As IntPtr)
        If Pointer <> IntPtr.Zero Then
            EDSDK.EdsRelease(Pointer)
            Pointer = IntPtr.Zero
        End If
    End Sub

#End Region

#Region " Public methods "

    Public Function GetImage() As Drawing.Image
        ' The stream stays open because Image.FromStream needs it for the image's lifetime. Until
        ' a Fill succeeds, _Buffer is Nothing and MemoryStream throws.
        Dim MemoryStream As New MemoryStream(_Buffer)
        Return Drawing.Image.FromStream(MemoryStream, True, False)
    End Function

#End Region

End Class

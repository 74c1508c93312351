' Wraps one file for the SDK. The file is either a directory item on the camera, reached through
' its item pointer, or an existing file on disk opened as a read-only SDK stream. Directory
' metadata is fetched on first use and cached, unless the caller passed it to the constructor.
' Transfer downloads the item into a new memory or file stream held in _Stream. Image and Bytes
' read that same stream, so they return Nothing until a Transfer succeeds or the file constructor
' has opened one. DownloadThumbnail uses its own short-lived stream and leaves _Stream alone.
Imports System.IO
Imports System.Runtime.InteropServices

Public Class File
    Public Enum FileLocationEnum
        Camera = 0
        Computer = 1
    End Enum
    Private _Pointer As IntPtr
    Private _Info As New EDSDKTypes.EdsDirectoryItemInfo
    Private _InfoInitialized As Boolean = False
    ''' <summary>
    ''' The one SDK stream this object holds; IntPtr.Zero means there is none.
    ''' </summary>
    Private _Stream As IntPtr = IntPtr.Zero
    Private _Path As String
    Private _Image As Image
    Private _Location As FileLocationEnum

    Sub New(ByVal DirectoryItemPointer As IntPtr)
        _Pointer = DirectoryItemPointer
    End Sub

    Sub New(ByVal DirectoryItemPointer As IntPtr, ByVal Info As EDSDKTypes.EdsDirectoryItemInfo)
        _Pointer = DirectoryItemPointer
        _Info = Info
        _InfoInitialized = True
    End Sub

    ''' <summary>
    ''' Opens an existing file for reading only. An SDK error throws through ThrowOnError before
    ''' _Path is set, and no directory item pointer is stored by this constructor.
    ''' </summary>
    Sub New(ByVal Filespec As String)
        SDK.ThrowOnError(
            EDSDK.EdsCreateFileStream(
                Filespec,
                EDSDKTypes.EdsFileCreateDisposition.kEdsFileCreateDisposition_OpenExisting,
                EDSDKTypes.EdsAccess.kEdsAccess_Read,
                _Stream
            )
        )
        _Path = Filespec
    End Sub

    Private ReadOnly Property Info As EDSDKTypes.EdsDirectoryItemInfo
        Get
            ' Checked on every read, so at most one successful SDK call is made. A failing call
            ' throws and leaves the flag False, so the next read tries again.
            If Not _InfoInitialized Then
                SDK.ThrowOnError(
                    EDSDK.EdsGetDirectoryItemInfo(
                        _Pointer,
                        _Info
                    )
                )
                _InfoInitialized = True
            End If
            Return _Info
        End Get
    End Property

    Public Property Bogus As String
        Get
            Return "ipsum lorem"
        End Get
        Set(value As String)

        End Set
    End Property

    Public ReadOnly Property GroupId As Int32
        Get
            Return Info.groupID
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            Return Info.szFileName
        End Get
    End Property

    Public ReadOnly Property [Option] As Integer
        Get
            Return Info.opt
        End Get
    End Property

    Public ReadOnly Property Size As Integer
        Get
            Return Info.size
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            Return _Path
        End Get
    End Property
    Public Sub CancelTransfer()
        EDSDK.EdsDownloadCancel(_Pointer)
    End Sub

    ''' <summary>
    ''' An empty Target downloads into a memory stream; any other value creates or overwrites that
    ''' file. Passing Nothing explicitly throws at Target.Length. The stream of an earlier transfer
    ''' is released first, and a failed download releases its own stream.
    ''' </summary>
    Public Sub Transfer(Optional ByVal Target As String = "")
        If _Stream <> IntPtr.Zero Then EDSDK.EdsRelease(_Stream)
        ' Zeroed before the new stream is created, so if that creation throws, _Stream does not
        ' keep pointing at the released stream.
        _Stream = IntPtr.Zero
        If Target.Length = 0 Then
            SDK.ThrowOnError(
                EDSDK.EdsCreateMemoryStream(0, _Stream))
        Else
            SDK.ThrowOnError(
                EDSDK.EdsCreateFileStreamEx(
                    Target,
                    EDSDKTypes.EdsFileCreateDisposition.kEdsFileCreateDisposition_CreateAlways,
                    EDSDKTypes.EdsAccess.kEdsAccess_ReadWrite,
                    _Stream
                )
            )
        End If

        Try
            ' Size comes from Info, so for an item built with only a pointer this may be the first
            ' metadata call to the SDK.
            SDK.ThrowOnError(
                EDSDK.EdsDownload(
                    _Pointer,
                    Size,
                    _Stream
                )
            )
            EDSDK.EdsDownloadComplete(_Pointer)
            ' Set only after the download succeeded. An empty Target leaves Path empty, which
            ' marks a memory download.
            _Path = Target
        Catch
            EDSDK.EdsRelease(_Stream)
            ' Zeroing keeps Image and Bytes from using the freed stream after a failure.
            _Stream = IntPtr.Zero
            Throw
        Finally
        End Try
    End Sub

    Public Function DownloadThumbnail() As Image

        Dim thumbnailStream As IntPtr
        Dim myImage As Image = Nothing
        thumbnailStream = IntPtr.Zero

        Try
            SDK.ThrowOnError(EDSDK.EdsCreateMemoryStream(0, thumbnailStream))
            SDK.ThrowOnError(EDSDK.EdsDownloadThumbnail(_Pointer, thumbnailStream))
            ' The Image is built while the thumbnail stream is still alive. The Finally then
            ' releases the stream whether or not the download or the construction threw.
            myImage = New Image(thumbnailStream, Me)
        Finally
            If thumbnailStream <> IntPtr.Zero Then
                EDSDK.EdsRelease(thumbnailStream)
            End If
        End Try

        Return myImage
    End Function


    Public ReadOnly Property Image As Image
        Get
            If _Image Is Nothing AndAlso _Stream <> IntPtr.Zero Then
                _Image = New Image(_Stream, Me)
            End If
            Return _Image
        End Get
    End Property

    Public ReadOnly Property Bytes As Byte()
        Get
            Dim ByteArray() As Byte = Nothing
            Dim DataPointer As IntPtr
            Dim Length As UInt32
            Dim Position As UInt32

            If _Stream <> IntPtr.Zero Then
                ' The copy below reads the whole buffer from its start, so the current position is
                ' saved here and restored at the end, leaving the stream where the caller had it.
                EDSDK.EdsGetPosition(_Stream, Position)
                EDSDK.EdsGetLength(_Stream, Length)
                ' ReDim takes the upper bound, so a 1000-byte stream gives elements 0 to 999.
                ReDim ByteArray(Length - 1)
                DataPointer = IntPtr.Zero
                EDSDK.EdsGetPointer(_Stream, DataPointer)
                Marshal.Copy(DataPointer, ByteArray, 0, Length)
                EDSDK.EdsSeek(_Stream, Position, EDSDKTypes.EdsSeekOrigin.kEdsSeek_Begin)
            End If
            Return ByteArray
        End Get
    End Property
End Class

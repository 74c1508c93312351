' Wraps an SDK image reference created from a stream and exposes the picture's metadata and pixel
' data. Each metadata property calls the inherited GetProperty with index 0 and converts the value
' to its own type. A few identity values are cached in protected fields after their first
' non-empty read, and Flash, GPS and Lens are wrappers created on demand that read through this
' same image. The pixel methods ask the SDK for RGB samples of a chosen part and size, swap red
' and blue in each pixel to suit GDI+, and return a Bitmap copied from that buffer.
Imports System.ComponentModel
Imports System.Drawing
Imports EDSDKTypes
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Public Class Image
    Inherits SDKObject


#Region "Enums"

    ''' <summary>
    ''' Members take the values 0 to 4 in order. GetInfo, GetImageData and GetBitmap pass those
    ''' values to the SDK as the image source, so reordering the members changes which part is
    ''' requested.
    ''' </summary>
    Public Enum ImagePartEnum
        Full
        Thumbnail
        Preview
        RAWThumbnail
        RAWFull

    End Enum

    ''' <summary>
    ''' Orientation casts the raw property value to this type, so a value other than these four
    ''' still comes back, just without a name.
    ''' </summary>
    Public Enum OrientationEnum
        Correct = 1
        Inverted = 3
        RotatedRight = 6
        RotatedLeft = 8
    End Enum

#End Region

#Region "Fields"
    Private _Camera As Camera
    ''' <summary>
    ''' In these cached fields, zero or the empty string means not read yet. A body whose real value
    ''' is 0 or empty is therefore asked for again on every read.
    ''' </summary>
    Protected _BodyId As UInt32 = 0
    Protected _FirmwareVersion As String = String.Empty
    Protected _Manufacturer As String = String.Empty
    Protected _OwnerName As String = String.Empty
    Protected _ProductName As String = String.Empty
    Protected _ShutterCount As UInteger = 0
    Protected _Flash As Flash
    Protected _GPS As GPS
    Protected _Lens As Lens
    ''' <summary>
    ''' Fetched once: element 0 is the mode, element 1 the amber-blue shift, element 2 the
    ''' blue-magenta shift.
    ''' </summary>
    Protected _WhiteBalanceBracket As UInt32()
    Protected _File As File

#End Region

#Region "Sub New"
    ''' <summary>
    ''' Creates the SDK image reference over the given stream in the inherited _Pointer, which every
    ''' property and pixel method then uses.
    ''' </summary>
    Public Sub New(ByVal StreamPointer As IntPtr, ByVal File As File)
        EDSDK.EdsCreateImageRef(
            StreamPointer,
            _Pointer
        )
        _File = File
    End Sub

#End Region

#Region "Properties"

    <Category("Information")>
    Public ReadOnly Property CameraName As String
        Get
            If String.IsNullOrEmpty(_ProductName) Then
                _ProductName = GetProperty(PropertyIDEnum.ProductName, 0)
            End If
            Return _ProductName
        End Get

    End Property

    <Category("Information")>
    Public ReadOnly Property BodyID As UInteger
        Get
            If _BodyId = 0 Then
                _BodyId = GetProperty(PropertyIDEnum.BodyID, 0)
            End If
            Return _BodyId
        End Get
    End Property

    <Category("Information")>
    Public ReadOnly Property ShutterCount As UInteger
        Get
            If _ShutterCount = 0 Then
                _ShutterCount = GetProperty(PropertyIDEnum.ShutterCounter, 0)
            End If
            Return _ShutterCount
        End Get
    End Property

    <Category("Information")>
    Public ReadOnly Property OwnerName As String
        Get
            If String.IsNullOrEmpty(_OwnerName) Then
                _OwnerName = GetProperty(PropertyIDEnum.OwnerName, 0)
            End If
            Return _OwnerName
        End Get
    End Property

    <Category("Information")>
    Public ReadOnly Property Manufacturer As String
        Get
            If String.IsNullOrEmpty(_Manufacturer) Then
                _Manufacturer = GetProperty(PropertyIDEnum.MakerName, 0)
            End If
            Return _Manufacturer
        End Get
    End Property

    <Category("Information")>
    Public ReadOnly Property DateTime As DateTime
        Get
            ' Read on every call and not cached. The New Date call throws
            ' ArgumentOutOfRangeException when a field is out of range, such as month 0, and the
            ' result is always marked as local time.
            Dim nativeDateTime As EdsTime = GetProperty(PropertyIDEnum.DateTime, 0)
            Return New Date(nativeDateTime.year, nativeDateTime.month, nativeDateTime.day,
                            nativeDateTime.hour, nativeDateTime.minute, nativeDateTime.second, nativeDateTime.milliseconds,
                            DateTimeKind.Local)
        End Get
    End Property

    <Category("Information")>
    Public ReadOnly Property FirmwareVersion As String
        Get
            If String.IsNullOrEmpty(_FirmwareVersion) Then
                _FirmwareVersion = GetProperty(PropertyIDEnum.FirmwareVersion, 0)
            End If
            Return _FirmwareVersion
        End Get
    End Property

    Public ReadOnly Property JPEGQuality As Integer
        Get
            Return GetProperty(PropertyIDEnum.JpegQuality, 0)
        End Get
    End Property

    Public ReadOnly Property Orientation As OrientationEnum
        Get
            Return GetProperty(PropertyIDEnum.Orientation, 0)
        End Get
    End Property

    Public ReadOnly Property AEMode As AEModeEnum
        Get
            Return CInt(GetProperty(PropertyIDEnum.AEMode, 0))
        End Get
    End Property

    Public ReadOnly Property DriveMode As DriveModeEnum
        Get
            Return GetProperty(PropertyIDEnum.DriveMode, 0)
        End Get
    End Property

    Public ReadOnly Property ISO As Integer
        Get
            Return GetProperty(PropertyIDEnum.ISOSpeed, 0)
        End Get
    End Property

    Public ReadOnly Property MeteringMode As MeteringModeEnum
        Get
            Return GetProperty(PropertyIDEnum.MeteringMode, 0)
        End Get
    End Property

    Public ReadOnly Property AutofocusMode As AutoFocusModeEnum
        Get
            Return GetProperty(PropertyIDEnum.AutofocusMode, 0)
        End Get
    End Property

    Public ReadOnly Property ShutterSpeed As Double
        Get
            ' The raw property value is converted to Double as it comes; no scaling to seconds is
            ' applied here.
            Return GetProperty(PropertyIDEnum.ShutterSpeed, 0)
        End Get
    End Property

    Public ReadOnly Property ExposureCompensation As Double
        Get
            Return GetProperty(PropertyIDEnum.ExposureCompensation, 0)
        End Get
    End Property

    Public ReadOnly Property DigitalExposureCompensation As Double
        Get
            Return GetProperty(PropertyIDEnum.DigitalExposure, 0)
        End Get
    End Property

    Public ReadOnly Property BracketType As BracketTypeEnum
        Get
            Return GetProperty(PropertyIDEnum.Bracket, 0)
        End Get
    End Property

    Public ReadOnly Property AEBracket As Double
        Get
            Return GetProperty(PropertyIDEnum.AEBracket, 0)
        End Get
    End Property

    Public ReadOnly Property FEBracket As Double
        Get
            Return GetProperty(PropertyIDEnum.FEBracket, 0)
        End Get
    End Property

    Public ReadOnly Property ISOBracket As Double
        Get
            Return GetProperty(PropertyIDEnum.ISOBracket, 0)
        End Get
    End Property

    Public ReadOnly Property WhiteBalanceBracketMode As WhiteBalanceBracketModeEnum
        Get
            ' All three WhiteBalanceBracket properties index the one cached array, so the SDK is
            ' read at most once per image. An array shorter than three elements makes the higher
            ' indexes throw.
            Return WhiteBalanceBracket(0)
        End Get
    End Property

    Public ReadOnly Property WhiteBalanceBracketAmberBlue As Integer
        Get
            Return WhiteBalanceBracket(1)
        End Get
    End Property

    Public ReadOnly Property WhiteBalanceBracketBlueMagenta As Integer
        Get
            Return WhiteBalanceBracket(2)
        End Get
    End Property

    Private ReadOnly Property WhiteBalanceBracket As UInt32()
        Get
            If _WhiteBalanceBracket Is Nothing Then
                _WhiteBalanceBracket = GetProperty(PropertyIDEnum.WhiteBalanceBracket, 0)

            End If
            Return _WhiteBalanceBracket
        End Get
    End Property

    Public Property WhiteBalance As WhiteBalanceEnum
        Get
            Return GetProperty(PropertyIDEnum.WhiteBalance, 0)
        End Get
        Set(value As WhiteBalanceEnum)
            ' Writes go through the inherited SetProperty with the enum's numeric value.
            SetProperty(PropertyIDEnum.WhiteBalance, value)
        End Set
    End Property

    Public Property ColorTemperature As Integer
        Get
            Return GetProperty(PropertyIDEnum.ColorTemperature, 0)
        End Get
        Set(value As Integer)
            SetProperty(PropertyIDEnum.ColorTemperature, value)
        End Set
    End Property

    Public Property ClickWBPoint As Point
        Get
            Return GetProperty(PropertyIDEnum.ClickWBPoint, 0)
        End Get
        Set(value As Point)
        End Set
    End Property

    Public Property WBCoeffs As UInt16()
        Get

        End Get
        Set(value As UInt16())

        End Set
    End Property

    Public Property Linear As Boolean
        Get
            Return GetProperty(PropertyIDEnum.Linear, 0)
        End Get
        Set(value As Boolean)
            SetProperty(PropertyIDEnum.Linear, value)
        End Set
    End Property

    Public Property ColorSaturation As UInt32
        Get
            Return GetProperty(PropertyIDEnum.ColorSaturation, 0)
        End Get
        Set(value As UInt32)
            SetProperty(PropertyIDEnum.ColorSaturation, value)
        End Set
    End Property

    Public Property ColorMatrix As ColorMatrixEnum
        Get
            Return GetProperty(PropertyIDEnum.ColorMatrix, 0)
        End Get
        Set(value As ColorMatrixEnum)
            SetProperty(PropertyIDEnum.ColorMatrix, value)
        End Set
    End Property

    Public Property ColorTone As Integer
        Get

        End Get
        Set(value As Integer)

        End Set
    End Property

    Public Property ColorSpace As UInt32
        Get

        End Get
        Set(value As UInt32)

        End Set
    End Property

    Public Property PhotoEffect As UInt32
        Get

        End Get
        Set(value As UInt32)

        End Set
    End Property

    Public Property FilterEffect As UInt32
        Get

        End Get
        Set(value As UInt32)

        End Set
    End Property

    Public Property ToningEffect As UInt32
        Get

        End Get
        Set(value As UInt32)

        End Set
    End Property

    Public ReadOnly Property Flash As Flash
        Get
            ' Flash, GPS and Lens are each created once per image and hold a reference back to it,
            ' so all three read the same image reference.
            If _Flash Is Nothing Then
                _Flash = New Flash(Me)
            End If
            Return _Flash
        End Get
    End Property

    Public ReadOnly Property GPS As GPS
        Get
            If _GPS Is Nothing Then
                _GPS = New GPS(Me)
            End If
            Return _GPS
        End Get
    End Property

    Public ReadOnly Property Lens As Lens
        Get
            If _Lens Is Nothing Then
                _Lens = New Lens(Me)
            End If
            Return _Lens
        End Get
    End Property

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Converts the image to a JPEG through a temporary file. The SDK saves into a file stream over
    ''' a path from GetTempFileName, and GDI+ then loads the result back. The returned Bitmap is a
    ''' separate copy, so the temporary file can be deleted before returning.
    ''' </summary>
    Public Function GetImage2() As System.Drawing.Image
        Dim Err As UInteger
        Dim TempFile As String = System.IO.Path.GetTempFileName
        Dim JPEG As IntPtr
        Dim Setting As EdsSaveImageSetting

        Err = EDSDK.EdsCreateFileStream(
            TempFile,
            EdsFileCreateDisposition.kEdsFileCreateDisposition_CreateAlways,
            EdsAccess.kEdsAccess_ReadWrite,
            JPEG
        )
        Setting.JPEGQuality = 8
        Err = EDSDK.EdsSaveImage(
            _Pointer,
            EdsTargetImageType.kEdsTargetImageType_Jpeg,
            Setting,
            JPEG
        )

        ' The stream is released before loading. Image.FromFile keeps the temp file locked until
        ' the loaded image is disposed, so the picture is copied and the temp file deleted.
        EDSDK.EdsRelease(JPEG)
        Using Saved As Drawing.Image = Drawing.Image.FromFile(TempFile)
            GetImage2 = New Bitmap(Saved)
        End Using
        IO.File.Delete(TempFile)
    End Function

    ''' <summary>
    ''' Renders the RAW full-view source at its effective size as 8-bit RGB into a pinned managed
    ''' array, swaps red and blue, and returns a GDI+ copy. The buffer is stride times height: a
    ''' 5-pixel-wide, 4-row image needs 16 times 4, or 64 bytes.
    ''' </summary>
    Public Function GetImage3() As System.Drawing.Image
        Dim ImageType As UInt32
        Dim Err As UInteger
        Dim Info As EdsImageInfo
        Dim mSize As EdsSize
        Dim mLength As UInteger
        Dim mStream As IntPtr

        EDSDK.EdsGetImageInfo(
            _Pointer,
            EDSDKTypes.EdsImageSource.kEdsImageSrc_RAWFullView,
            Info
        )
        mSize = Info.effectiveRect.size
        ' Rounds the row length up to a multiple of 4, as the SDK writes each row and GDI+
        ' requires: width 5 gives 15 bytes, stored as 16.
        Dim stride As Integer = (mSize.width * 3 + 3) And -4
        mLength = stride * mSize.height
        ImageType = EdsTargetImageType.kEdsTargetImageType_RGB

        ' New Byte(n) takes the upper bound n, so the array is one byte longer than mLength. It
        ' stays pinned while the SDK writes into it and the bitmap reads it.
        Dim ByteArray() As Byte = New Byte(mLength) {}
        Dim Pin As GCHandle = GCHandle.Alloc(ByteArray, GCHandleType.Pinned)
        mStream = IntPtr.Zero

        ' The stream is created over the pinned array's own memory, so the swap loop below edits
        ' ByteArray directly after EdsGetImage returns.
        Err = EDSDK.EdsCreateMemoryStreamFromPointer(ByteArray, mLength, mStream)

        ' Passing effectiveRect as the source and its own size as the output asks for the picture
        ' unscaled.
        EDSDK.EdsGetImage(
            _Pointer,
            EdsImageSource.kEdsImageSrc_RAWFullView,
            ImageType,
            Info.effectiveRect,
            mSize,
            mStream
        )
        '
        ' Correct for endianness
        '

        Dim Offset As Integer
        Dim Red As Byte
        ' Swaps the first and third byte of every 3-byte pixel of each row, because GDI+
        ' Format24bppRgb stores blue first in memory: bytes 10,20,30 become 30,20,10.
        For Row As Integer = 0 To mSize.height - 1
            ' The last offset is the start of the row's final pixel, so padding bytes are never
            ' touched: with width 5 and stride 16, row 1 visits offsets 16, 19, 22, 25 and 28 and
            ' leaves 31 alone.
            For Offset = Row * stride To Row * stride + mSize.width * 3 - 3 Step 3
                Red = ByteArray(Offset)
                ByteArray(Offset) = ByteArray(Offset + 2)
                ByteArray(Offset + 2) = Red
            Next
        Next
        Dim dataPointer As New IntPtr
        Err = EDSDK.EdsGetPointer(mStream, dataPointer)

        ' This Bitmap constructor uses the memory at dataPointer in place without copying, so the
        ' returned bitmap is a copy, and the stream and the array can go.
        Using Frame As New Bitmap(mSize.width, mSize.height, stride, PixelFormat.Format24bppRgb, dataPointer)
            GetImage3 = Frame.Clone(New Rectangle(0, 0, mSize.width, mSize.height), PixelFormat.Format24bppRgb)
        End Using
        EDSDK.EdsRelease(mStream)
        ' The pin is freed only after the Bitmap copy exists and the stream is released, since
        ' both used the array's memory.
        Pin.Free()
    End Function

    ''' <summary>
    ''' Follows the same steps as GetImage3 but with 16-bit RGB samples, six bytes per pixel, and a
    ''' 48-bit GDI+ format: width 5 gives 30 row bytes, stored as 32. Before returning, it also
    ''' saves the picture as a bitmap file in the temp folder, overwriting any earlier file of that
    ''' name.
    ''' </summary>
    Public Function GetImage4() As System.Drawing.Image
        Dim ImageType As UInt32
        Dim Err As UInteger
        Dim Info As EdsImageInfo
        Dim mSize As EdsSize
        Dim mLength As UInteger
        Dim mStream As IntPtr

        EDSDK.EdsGetImageInfo(
            _Pointer,
            EDSDKTypes.EdsImageSource.kEdsImageSrc_RAWFullView,
            Info
        )
        mSize = Info.effectiveRect.size
        ' Each row rounded up to a multiple of 4 bytes, as in GetImage3.
        Dim stride As Integer = (mSize.width * 6 + 3) And -4
        mLength = stride * mSize.height
        ImageType = EdsTargetImageType.kEdsTargetImageType_RGB16

        Dim ByteArray() As Byte = New Byte(mLength) {}
        Dim Pin As GCHandle = GCHandle.Alloc(ByteArray, GCHandleType.Pinned)
        mStream = IntPtr.Zero

        Err = EDSDK.EdsCreateMemoryStreamFromPointer(ByteArray, mLength, mStream)

        EDSDK.EdsGetImage(
            _Pointer,
            EdsImageSource.kEdsImageSrc_RAWFullView,
            ImageType,
            Info.effectiveRect,
            mSize,
            mStream
        )
        '
        ' Correct for endianness
        '

        Dim Offset As Integer
        Dim RedHigh, RedLow As Byte
        For Row As Integer = 0 To mSize.height - 1
            ' Exchanges the first and third 2-byte samples whole, keeping each sample's own byte
            ' order: bytes 0 and 1 trade places with bytes 4 and 5, and bytes 2 and 3 stay.
            For Offset = Row * stride To Row * stride + mSize.width * 6 - 6 Step 6
                RedLow = ByteArray(Offset)
                RedHigh = ByteArray(Offset + 1)
                ByteArray(Offset) = ByteArray(Offset + 4)
                ByteArray(Offset + 1) = ByteArray(Offset + 5)
                ByteArray(Offset + 4) = RedLow
                ByteArray(Offset + 5) = RedHigh
            Next
        Next
        Dim dataPointer As New IntPtr
        Err = EDSDK.EdsGetPointer(mStream, dataPointer)

        Dim Picture As Bitmap
        Using Frame As New Bitmap(mSize.width, mSize.height, stride, PixelFormat.Format48bppRgb, dataPointer)
            Picture = Frame.Clone(New Rectangle(0, 0, mSize.width, mSize.height), PixelFormat.Format48bppRgb)
        End Using
        EDSDK.EdsRelease(mStream)
        Pin.Free()
        Picture.Save(IO.Path.Combine(IO.Path.GetTempPath(), "bogus.bmp"))
        Return Picture

    End Function

    ''' <summary>
    ''' GetImageData gives raw R,G,B samples, not an encoded file, so the picture is built by
    ''' GetBitmap from the same samples.
    ''' </summary>
    Public Function GetImage(Optional ByVal ImagePart As ImagePartEnum = ImagePartEnum.Thumbnail) As System.Drawing.Image
        ' The default part here is Thumbnail, while GetBitmap and GetImageData default to Full.
        Return GetBitmap(ImagePart)
    End Function

    ''' <summary>
    ''' Returns the SDK's raw RGB bytes for the part at its effective size, in the SDK's own channel
    ''' order; unlike GetBitmap, it does no red-blue swap. The memory stream is created with size 0,
    ''' and the array is sized from the stream's length after EdsGetImage has written it.
    ''' </summary>
    Public Function GetImageData(Optional ByVal ImagePart As ImagePartEnum = ImagePartEnum.Full) As Byte()
        Dim Err As UInteger
        Dim Size As UInteger
        Dim Pointer As New IntPtr
        Dim ByteArray As Byte()
        Dim Info As EdsImageInfo

        Err = EDSDK.EdsCreateMemoryStream(
            0,
            Pointer
        )
        Info = GetInfo(ImagePart)
        Err = EDSDK.EdsGetImage(
            _Pointer,
            ImagePart,
            EdsTargetImageType.kEdsTargetImageType_RGB,
            Info.effectiveRect,
            Info.effectiveRect.size,
            Pointer
        )
        Err = EDSDK.EdsGetLength(
            Pointer,
            Size
        )
        ReDim ByteArray(Size - 1)
        Dim DataPointer As IntPtr = IntPtr.Zero
        Err = EDSDK.EdsGetPointer(
            Pointer,
            DataPointer
        )
        Marshal.Copy(DataPointer, ByteArray, 0, Size)
        ' Released after the copy, so the returned array stands on its own.
        EDSDK.EdsRelease(Pointer)
        Return ByteArray
    End Function

    Public Function GetBitmap(Optional ByVal ImagePart As ImagePartEnum = ImagePartEnum.Full) As Bitmap
        Return GetBitmap(ImagePart, New Drawing.Size, 100)
    End Function

    Public Function GetBitmap(ImagePart As ImagePartEnum, Percent As Double) As Bitmap
        Return GetBitmap(ImagePart, New Drawing.Size, Percent)
    End Function

    ''' <summary>
    ''' An empty Size means the part's effective size. A Percent below 100 then scales both sides,
    ''' while 100 or more leaves them unchanged: a 6000 by 4000 part at 25 percent is rendered at
    ''' 1500 by 1000.
    ''' </summary>
    Public Function GetBitmap(ImagePart As ImagePartEnum, Size As Drawing.Size, Optional Percent As Double = 100) As Bitmap
        Dim Pointer As IntPtr = IntPtr.Zero
        Dim Info As EdsImageInfo = GetInfo(ImagePart)
        Dim frameSize As EdsSize
        If Size.IsEmpty Then
            frameSize = Info.effectiveRect.size
        Else
            With frameSize
                .height = Size.Height
                .width = Size.Width
            End With
        End If
        If Percent < 100 Then
            frameSize.height = frameSize.height * Percent / 100
            frameSize.width = frameSize.width * Percent / 100
        End If
        Dim type As UInteger = EdsTargetImageType.kEdsTargetImageType_RGB

        Dim err As UInteger = EDSDK.EdsCreateMemoryStream(0, Pointer)
        Dim sw As New Stopwatch("EdsGetImage")
        err = EDSDK.EdsGetImage(
            _Pointer,
            ImagePart,
            type,
            Info.effectiveRect,
            frameSize,
            Pointer
        )

        sw.ReportToConsole(" done")
        Dim dataPointer As IntPtr = IntPtr.Zero

        err = EDSDK.EdsGetPointer(Pointer, dataPointer)

        ' The same 4-byte row rounding as GetImage3: width 1500 gives 4500 bytes, and width 5
        ' gives 16.
        Dim stride As Integer = (frameSize.width * 3 + 3) And -4
        ' The SDK gives R,G,B and GDI+ keeps B,G,R, so red and blue trade places, as in GetImage3.
        Dim Length As ULong
        EDSDK.EdsGetLength(Pointer, Length)
        ' The row count comes from the stream length rather than frameSize.height, and integer
        ' division drops any trailing partial row: 4,500,000 bytes with stride 4500 gives 1000
        ' rows.
        For Row As Integer = 0 To CInt(Length) \ stride - 1
            For Offset As Integer = Row * stride To Row * stride + frameSize.width * 3 - 3 Step 3
                Dim Red As Byte = Marshal.ReadByte(dataPointer, Offset)
                Marshal.WriteByte(dataPointer, Offset, Marshal.ReadByte(dataPointer, Offset + 2))
                Marshal.WriteByte(dataPointer, Offset + 2, Red)
            Next
        Next
        Dim Picture As Bitmap = Nothing
        ' If building or copying the bitmap throws, the exception is swallowed and the method
        ' returns Nothing. The stream is still released below.
        Try
            ' As in GetImage3, a bitmap over the stream's memory uses it in place, so the returned
            ' bitmap is a copy and the stream is released.
            Using Frame As New Bitmap(frameSize.width, frameSize.height, stride, PixelFormat.Format24bppRgb, dataPointer)
                Picture = Frame.Clone(New Rectangle(0, 0, frameSize.width, frameSize.height), PixelFormat.Format24bppRgb)
            End Using
        Catch ex As Exception

        End Try
        EDSDK.EdsRelease(Pointer)
        Return Picture
    End Function

    ''' <summary>
    ''' Follows the same steps as GetImage3, but the caller chooses the SDK image source directly
    ''' instead of the RAW full view.
    ''' </summary>
    Public Function GetImage9(ByVal ImagePart As EDSDKTypes.EdsImageSource) As System.Drawing.Image

        Dim mImageType As UInt32
        Dim Err As UInteger
        Dim Info As EdsImageInfo
        Dim mSize As EdsSize
        Dim mLength As UInteger
        Dim mStream As IntPtr
        EDSDK.EdsGetImageInfo(
            _Pointer,
            ImagePart,
            Info
        )

        mSize = Info.effectiveRect.size
        Dim stride As Integer = (mSize.width * 3 + 3) And -4                                   ' Calculate the stride width. "*3" because RGB has three bytes.
        mLength = stride * mSize.height

        mImageType = EdsTargetImageType.kEdsTargetImageType_RGB

        Dim ByteArray() As Byte = New Byte(mLength) {}
        Dim Pin As GCHandle = GCHandle.Alloc(ByteArray, GCHandleType.Pinned)                    ' Pinned while the SDK writes it and the bitmap reads it.
        mStream = IntPtr.Zero

        Err = EDSDK.EdsCreateMemoryStreamFromPointer(ByteArray, mLength, mStream)

        EDSDK.EdsGetImage(
            _Pointer,
            ImagePart,
            mImageType,
            Info.effectiveRect,
            mSize,
            mStream
        )
        '
        ' Correct for endianness
        '

        Dim Offset As Integer
        Dim Red As Byte

        For Row As Integer = 0 To mSize.height - 1
            For Offset = Row * stride To Row * stride + mSize.width * 3 - 3 Step 3
                Red = ByteArray(Offset)
                ByteArray(Offset) = ByteArray(Offset + 2)
                ByteArray(Offset + 2) = Red
            Next
        Next
        Dim dataPointer As New IntPtr                                                          ' Declare a new pointer.
        Err = EDSDK.EdsGetPointer(mStream, dataPointer)

        Using Frame As New Bitmap(mSize.width, mSize.height, stride, PixelFormat.Format24bppRgb, dataPointer)
            GetImage9 = Frame.Clone(New Rectangle(0, 0, mSize.width, mSize.height), PixelFormat.Format24bppRgb)
        End Using                                                                              ' A copy, so the stream and the array can go.
        EDSDK.EdsRelease(mStream)
        Pin.Free()


    End Function

    ''' <summary>
    ''' ThrowOnError turns a failing SDK call into an exception, so GetBitmap stops before creating
    ''' its stream.
    ''' </summary>
    Public Function GetInfo(Optional ByVal ImagePart As ImagePartEnum = ImagePartEnum.Full) As EdsImageInfo
        Dim Info As New EdsImageInfo
        SDK.ThrowOnError(EDSDK.EdsGetImageInfo(_Pointer, ImagePart, Info))
        Return Info
    End Function

#End Region


End Class

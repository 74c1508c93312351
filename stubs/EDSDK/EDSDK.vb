' STAND-IN for the camera maker's driver SDK (the native EDSDK.dll), NOT the real one.
' Each connected camera is a folder under EDSDK_CAMERAS; see README.md.
' Only the functions EDSAL calls, in the forms it calls them.
Imports System.IO
Imports System.Runtime.InteropServices
Imports EDSDKTypes
Imports E = EDSDKTypes.EdsError
Imports DT = EDSDKTypes.EdsDataType

''' <summary>The driver's functions; each returns an error code (0 OK). Objects are handles.</summary>
Public NotInheritable Class EDSDK

    Private Sub New()
    End Sub

    ''' <summary>Reads EDSDK_CAMERAS (a folder that does not exist: DIR_NOT_FOUND) and starts the event thread.</summary>
    Public Shared Function EdsInitializeSDK() As UInteger
        Return Device.Initialize()
    End Function

    Public Shared Function EdsTerminateSDK() As UInteger
        Device.Terminate()
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>The handler is called on the event thread when a camera folder appears.</summary>
    Public Shared Function EdsSetCameraAddedHandler(inCameraAddedHandler As EdsCameraAddedHandler, inContext As IntPtr) As UInteger
        Device.SetAddedHandler(inCameraAddedHandler, inContext)
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>The cameras connected now; each EdsGetChildAtIndex on it gives a new camera handle.</summary>
    Public Shared Function EdsGetCameraList(ByRef outCameraListRef As IntPtr) As UInteger
        outCameraListRef = Device.NewHandle(Device.Cameras())
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>Children: of the camera list its cameras, of a camera its volumes, of a folder its entries.</summary>
    Public Shared Function EdsGetChildCount(inRef As IntPtr, ByRef outCount As Integer) As UInteger
        Dim items As Object() = Nothing
        Dim result As UInteger = ListChildren(inRef, items)
        If result = E.EDS_ERR_OK Then outCount = items.Length
        Return result
    End Function

    ''' <summary>A new handle each time, also for the same camera, volume or entry.</summary>
    Public Shared Function EdsGetChildAtIndex(inRef As IntPtr, inIndex As Integer, ByRef outRef As IntPtr) As UInteger
        Dim items As Object() = Nothing
        Dim result As UInteger = ListChildren(inRef, items)
        If result <> E.EDS_ERR_OK Then Return result
        If inIndex < 0 OrElse inIndex >= items.Length Then Return E.EDS_ERR_INVALID_INDEX
        outRef = Device.NewHandle(items(inIndex))
        Return E.EDS_ERR_OK
    End Function

    Private Shared Function ListChildren(inRef As IntPtr, ByRef items As Object()) As UInteger
        Dim item As Object = Device.Find(Of Object)(inRef)
        If TypeOf item Is List(Of SimCamera) Then
            items = DirectCast(item, List(Of SimCamera)).Select(Function(c) CObj(New CameraRef(c))).ToArray()
        ElseIf TypeOf item Is CameraRef Then
            Dim cam As SimCamera = DirectCast(item, CameraRef).Camera
            If cam.Gone Then Return E.EDS_ERR_DEVICE_NOT_FOUND
            items = cam.Volumes().Select(Function(v) CObj(New DirRef(v, True))).ToArray()
        ElseIf TypeOf item Is DirRef AndAlso Directory.Exists(DirectCast(item, DirRef).Path) Then
            Dim entries As String() = Directory.GetFileSystemEntries(DirectCast(item, DirRef).Path)
            Array.Sort(entries, StringComparer.Ordinal)
            items = entries.Select(Function(p) CObj(New DirRef(p, False))).ToArray()
        Else
            Return E.EDS_ERR_INVALID_HANDLE
        End If
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>
    ''' The handle is removed at once, however many references it has, and the result is an error
    ''' code (0 on success). The real EdsRelease counts references and returns the count that
    ''' remains, or 0xFFFFFFFF on failure.
    ''' </summary>
    Public Shared Function EdsRelease(inRef As IntPtr) As UInteger
        Return Device.Release(inRef)
    End Function

    Private Shared Function FindCamera(inRef As IntPtr, ByRef cam As CameraRef) As UInteger
        cam = Device.Find(Of CameraRef)(inRef)
        If cam Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        Return If(cam.Camera.Gone, E.EDS_ERR_DEVICE_NOT_FOUND, E.EDS_ERR_OK)
    End Function

    ''' <summary>Port name (the same for every handle of a camera), description (the folder's name).</summary>
    Public Shared Function EdsGetDeviceInfo(inCameraRef As IntPtr, ByRef outDeviceInfo As EdsDeviceInfo) As UInteger
        Dim cam As CameraRef = Device.Find(Of CameraRef)(inCameraRef)
        If cam Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        outDeviceInfo.szPortName = cam.Camera.PortName
        outDeviceInfo.szDeviceDescription = cam.Camera.Name
        outDeviceInfo.DeviceSubType = 1
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>The camera's events go to each handle with an open session.</summary>
    Public Shared Function EdsOpenSession(inCameraRef As IntPtr) As UInteger
        Dim cam As CameraRef = Nothing
        Dim result As UInteger = FindCamera(inCameraRef, cam)
        If result = E.EDS_ERR_OK Then Device.SetSession(cam, True)
        Return result
    End Function

    Public Shared Function EdsCloseSession(inCameraRef As IntPtr) As UInteger
        Dim cam As CameraRef = Device.Find(Of CameraRef)(inCameraRef)
        If cam Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        Device.SetSession(cam, False)
        Return E.EDS_ERR_OK
    End Function

    Private Shared Function SetHook(inCameraRef As IntPtr, kind As Integer, hook As Hook) As UInteger
        Dim cam As CameraRef = Device.Find(Of CameraRef)(inCameraRef)
        If cam Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        SyncLock Device.Lock
            cam.Hooks(kind) = hook
        End SyncLock
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>inEvent &amp;H100 takes every property event, else only that one. Per camera handle.</summary>
    Public Shared Function EdsSetPropertyEventHandler(inCameraRef As IntPtr, inEvent As UInteger, inPropertyEventHandler As EdsPropertyEventHandler, inContext As IntPtr) As UInteger
        Return SetHook(inCameraRef, 0, New Hook(inEvent, inPropertyEventHandler, inContext))
    End Function

    ''' <summary>inEvent &amp;H200 takes every object event, else only that one. Per camera handle.</summary>
    Public Shared Function EdsSetObjectEventHandler(inCameraRef As IntPtr, inEvent As UInteger, inObjectEventHandler As EdsObjectEventHandler, inContext As IntPtr) As UInteger
        Return SetHook(inCameraRef, 1, New Hook(inEvent, inObjectEventHandler, inContext))
    End Function

    ''' <summary>inEvent &amp;H300 takes every state event, else only that one. Per camera handle.</summary>
    Public Shared Function EdsSetCameraStateEventHandler(inCameraRef As IntPtr, inEvent As UInteger, inStateEventHandler As EdsStateEventHandler, inContext As IntPtr) As UInteger
        Return SetHook(inCameraRef, 2, New Hook(inEvent, inStateEventHandler, inContext))
    End Function

    Private Shared Function Table(inRef As IntPtr, ByRef props As Dictionary(Of Integer, PropValue), ByRef camera As SimCamera) As UInteger
        Dim item As Object = Device.Find(Of Object)(inRef)
        If TypeOf item Is CameraRef Then
            camera = DirectCast(item, CameraRef).Camera
            If camera.Gone Then Return E.EDS_ERR_DEVICE_NOT_FOUND
            props = camera.Props
        ElseIf TypeOf item Is SimImage Then
            props = DirectCast(item, SimImage).Props
        ElseIf TypeOf item Is EvfRef Then
            props = DirectCast(item, EvfRef).Props
        Else
            Return E.EDS_ERR_INVALID_HANDLE
        End If
        Return E.EDS_ERR_OK
    End Function

    Private Shared Function Lookup(inRef As IntPtr, id As UInteger, ByRef value As PropValue) As UInteger
        Dim props As Dictionary(Of Integer, PropValue) = Nothing
        Dim result As UInteger = Table(inRef, props, Nothing)
        If result <> E.EDS_ERR_OK Then Return result
        SyncLock Device.Lock
            Return If(props.TryGetValue(CInt(id), value), E.EDS_ERR_OK, E.EDS_ERR_PROPERTY_UNAVAILABLE)
        End SyncLock
    End Function

    ''' <summary>Type and size in bytes of a property; PROPERTY_UNAVAILABLE if there is none.</summary>
    Public Shared Function EdsGetPropertySize(inRef As IntPtr, inPropertyID As UInteger, inParam As Integer, ByRef outDataType As EdsDataType, ByRef outSize As Integer) As UInteger
        Dim value As PropValue = Nothing
        Dim result As UInteger = Lookup(inRef, inPropertyID, value)
        If result <> E.EDS_ERR_OK Then Return result
        outDataType = value.DataType
        outSize = value.Data.Length
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>Copies the value (ANSI string with zero, Int32s, EdsTime ...) into the caller's buffer.</summary>
    Public Shared Function EdsGetPropertyData(inRef As IntPtr, inPropertyID As UInteger, inParam As Integer, inPropertySize As Integer, outPropertyData As IntPtr) As UInteger
        Dim value As PropValue = Nothing
        Dim result As UInteger = Lookup(inRef, inPropertyID, value)
        If result <> E.EDS_ERR_OK Then Return result
        If outPropertyData = IntPtr.Zero Then Return E.EDS_ERR_INVALID_POINTER
        If inPropertySize < value.Data.Length Then Return E.EDS_ERR_INVALID_LENGTH
        Marshal.Copy(value.Data, 0, outPropertyData, value.Data.Length)
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>Writes a property from a byte array (a string with its zero terminator).</summary>
    Public Shared Function EdsSetPropertyData(inRef As IntPtr, inPropertyID As UInteger, inParam As Integer, inPropertySize As Integer, inPropertyData As Byte()) As UInteger
        If inPropertyData Is Nothing Then Return E.EDS_ERR_INVALID_POINTER
        Return Store(inRef, inPropertyID, inPropertyData.Take(inPropertySize).ToArray(), DT.kEdsDataType_String)
    End Function

    ''' <summary>Writes a property from inPropertySize bytes at a pointer.</summary>
    Public Shared Function EdsSetPropertyData(inRef As IntPtr, inPropertyID As UInteger, inParam As Integer, inPropertySize As Integer, inPropertyData As IntPtr) As UInteger
        If inPropertyData = IntPtr.Zero Then Return E.EDS_ERR_INVALID_POINTER
        If inPropertySize <= 0 Then Return E.EDS_ERR_INVALID_LENGTH
        Dim data As Byte() = New Byte(inPropertySize - 1) {}
        Marshal.Copy(inPropertyData, data, 0, inPropertySize)
        Return Store(inRef, inPropertyID, data, DT.kEdsDataType_Unknown)
    End Function

    ''' <summary>Writes a property from a structure (EdsPoint, EdsTime or EdsRational).</summary>
    Public Shared Function EdsSetPropertyData(inRef As IntPtr, inPropertyID As UInteger, inParam As Integer, inPropertySize As Integer, inPropertyData As Object) As UInteger
        If inPropertyData Is Nothing Then Return E.EDS_ERR_INVALID_POINTER
        Dim size As Integer = Marshal.SizeOf(inPropertyData)
        Dim buffer As IntPtr = Marshal.AllocHGlobal(size)
        Dim data As Byte() = New Byte(Math.Max(0, Math.Min(size, inPropertySize)) - 1) {}
        Try
            Marshal.StructureToPtr(inPropertyData, buffer, False)
            Marshal.Copy(buffer, data, 0, data.Length)
        Finally
            Marshal.FreeHGlobal(buffer)
        End Try
        Dim dataType As DT = If(TypeOf inPropertyData Is EdsPoint, DT.kEdsDataType_Point,
            If(TypeOf inPropertyData Is EdsTime, DT.kEdsDataType_Time,
            If(TypeOf inPropertyData Is EdsRational, DT.kEdsDataType_Rational, DT.kEdsDataType_Unknown)))
        Return Store(inRef, inPropertyID, data, dataType)
    End Function

    ' A camera has no property its table lacks; it keeps the type and raises PropertyChanged.
    Private Shared Function Store(inRef As IntPtr, id As UInteger, data As Byte(), newType As DT) As UInteger
        Dim props As Dictionary(Of Integer, PropValue) = Nothing
        Dim camera As SimCamera = Nothing
        Dim result As UInteger = Table(inRef, props, camera)
        If result <> E.EDS_ERR_OK Then Return result
        SyncLock Device.Lock
            Dim old As PropValue = Nothing
            If props.TryGetValue(CInt(id), old) Then
                newType = old.DataType
            ElseIf camera IsNot Nothing Then
                Return E.EDS_ERR_PROPERTY_UNAVAILABLE
            End If
            props(CInt(id)) = New PropValue(newType, data)
        End SyncLock
        If camera IsNot Nothing Then Device.RaiseProperty(camera, &H101, CInt(id))
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>The values of the camera's desc line (none: numElements 0, PROPERTY_UNAVAILABLE).</summary>
    Public Shared Function EdsGetPropertyDesc(inRef As IntPtr, inPropertyID As Integer, ByRef outPropertyDesc As EdsPropertyDesc) As UInteger
        outPropertyDesc.numElements = 0
        outPropertyDesc.propDesc = New Integer(127) {}
        Dim cam As CameraRef = Nothing
        Dim result As UInteger = FindCamera(inRef, cam)
        If result <> E.EDS_ERR_OK Then Return result
        SyncLock Device.Lock
            Dim values As Integer() = Nothing
            If Not cam.Camera.Descs.TryGetValue(inPropertyID, values) Then Return E.EDS_ERR_PROPERTY_UNAVAILABLE
            outPropertyDesc.numElements = Math.Min(values.Length, 128)
            Array.Copy(values, outPropertyDesc.propDesc, outPropertyDesc.numElements)
        End SyncLock
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>TakePicture (0), or BulbEnd (3) after BulbStart (2), takes a shot; 1 and &amp;H102-&amp;H104 answer OK.</summary>
    Public Shared Function EdsSendCommand(inCameraRef As IntPtr, inCommand As UInteger, inParam As Integer) As UInteger
        Dim cam As CameraRef = Nothing
        Dim result As UInteger = FindCamera(inCameraRef, cam)
        If result <> E.EDS_ERR_OK Then Return result
        Select Case inCommand
            Case 0
                Return Device.Shoot(cam.Camera)
            Case 2
                cam.Camera.BulbOpen = True
            Case 3
                If cam.Camera.BulbOpen Then
                    cam.Camera.BulbOpen = False
                    Return Device.Shoot(cam.Camera)
                End If
            ' These commands only answer OK here. Nothing extends the shutdown timer, focuses,
            ' drives the lens or sets a click white balance, as the real driver does for 1 and
            ' &H102 to &H104.
            Case 1, &H102, &H103, &H104
            Case Else
                Return E.EDS_ERR_NOT_SUPPORTED
        End Select
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>Every status command answers OK.</summary>
    Public Shared Function EdsSendStatusCommand(inCameraRef As IntPtr, inStatusCommand As UInteger, inParam As Integer) As UInteger
        ' The command and its parameter are ignored and only the handle is checked. The real
        ' driver acts on them, for example locking the camera's controls for a UI lock.
        Return FindCamera(inCameraRef, Nothing)
    End Function

    ''' <summary>Label: the folder's name; CF or SD by the name's start, else hard disk; its file system's space.</summary>
    Public Shared Function EdsGetVolumeInfo(inVolumeRef As IntPtr, ByRef outVolumeInfo As EdsVolumeInfo) As UInteger
        Dim volume As DirRef = Device.Find(Of DirRef)(inVolumeRef)
        If volume Is Nothing OrElse Not volume.IsVolume Then Return E.EDS_ERR_INVALID_HANDLE
        Dim label As String = Path.GetFileName(volume.Path).ToUpperInvariant()
        outVolumeInfo.szVolumeLabel = Path.GetFileName(volume.Path)
        outVolumeInfo.storageType = If(label.StartsWith("CF"), 1UI, If(label.StartsWith("SD"), 2UI, 4UI))
        outVolumeInfo.access = EdsAccess.kEdsAccess_ReadWrite
        ' The drive whose root is the longest start of the volume's path.
        Dim full As String = Path.GetFullPath(volume.Path) & Path.DirectorySeparatorChar
        Dim best As DriveInfo = DriveInfo.GetDrives().
            Where(Function(d) full.StartsWith(d.RootDirectory.FullName.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)).
            OrderByDescending(Function(d) d.RootDirectory.FullName.Length).FirstOrDefault()
        Try
            outVolumeInfo.maxCapacity = CULng(best.TotalSize)
            outVolumeInfo.freeSpaceInBytes = CULng(best.AvailableFreeSpace)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is NullReferenceException
        End Try
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>Empties the volume's folder.</summary>
    Public Shared Function EdsFormatVolume(inVolumeRef As IntPtr) As UInteger
        Dim volume As DirRef = Device.Find(Of DirRef)(inVolumeRef)
        If volume Is Nothing OrElse Not volume.IsVolume Then Return E.EDS_ERR_INVALID_HANDLE
        Try
            For Each folder As String In Directory.GetDirectories(volume.Path)
                Directory.Delete(folder, True)
            Next
            For Each file As String In Directory.GetFiles(volume.Path)
                IO.File.Delete(file)
            Next
        Catch ex As IOException
            Return E.EDS_ERR_FILE_IO_ERROR
        End Try
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>Name, size and isFolder (1 or 0) of a volume, folder or file.</summary>
    Public Shared Function EdsGetDirectoryItemInfo(inDirItemRef As IntPtr, ByRef outDirItemInfo As EdsDirectoryItemInfo) As UInteger
        Dim item As DirRef = Device.Find(Of DirRef)(inDirItemRef)
        If item Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        Dim isFolder As Boolean = Directory.Exists(item.Path)
        If Not isFolder AndAlso Not IO.File.Exists(item.Path) Then Return E.EDS_ERR_FILE_NOT_FOUND
        outDirItemInfo.szFileName = Path.GetFileName(item.Path)
        outDirItemInfo.isFolder = If(isFolder, 1, 0)
        outDirItemInfo.size = If(isFolder, 0UL, CULng(New FileInfo(item.Path).Length))
        outDirItemInfo.groupID = 0
        outDirItemInfo.opt = 0
        Return E.EDS_ERR_OK
    End Function

    Private Shared Function ReadItem(inDirItemRef As IntPtr, inStream As IntPtr, ByRef data As Byte(), ByRef stream As SimStream) As UInteger
        Dim item As DirRef = Device.Find(Of DirRef)(inDirItemRef)
        stream = Device.Find(Of SimStream)(inStream)
        If item Is Nothing OrElse stream Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        If Not IO.File.Exists(item.Path) Then Return E.EDS_ERR_FILE_NOT_FOUND
        data = IO.File.ReadAllBytes(item.Path)
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>Writes the file's first inReadSize bytes into the stream at its position.</summary>
    Public Shared Function EdsDownload(inDirItemRef As IntPtr, inReadSize As ULong, outStream As IntPtr) As UInteger
        Dim data As Byte() = Nothing, stream As SimStream = Nothing
        Dim result As UInteger = ReadItem(inDirItemRef, outStream, data, stream)
        If result <> E.EDS_ERR_OK Then Return result
        Return stream.Write(data.Take(CInt(Math.Min(inReadSize, CULng(data.Length)))).ToArray())
    End Function

    ''' <summary>Writes a small JPEG (at most 160 x 120) of the file into the stream.</summary>
    Public Shared Function EdsDownloadThumbnail(inDirItemRef As IntPtr, outStream As IntPtr) As UInteger
        Dim data As Byte() = Nothing, stream As SimStream = Nothing
        Dim result As UInteger = ReadItem(inDirItemRef, outStream, data, stream)
        If result <> E.EDS_ERR_OK Then Return result
        Dim small As Byte() = SimImage.Thumbnail(data)
        Return If(small Is Nothing, E.EDS_ERR_FILE_FORMAT_UNRECOGNIZED, stream.Write(small))
    End Function

    Public Shared Function EdsDownloadComplete(inDirItemRef As IntPtr) As UInteger
        ' Only the handle is checked, since the stub keeps no transfer in progress. Nothing is
        ' ended or cancelled here, whereas the real driver needs this call to finish or abort a
        ' download.
        Return If(Device.Find(Of DirRef)(inDirItemRef) Is Nothing, E.EDS_ERR_INVALID_HANDLE, E.EDS_ERR_OK)
    End Function

    Public Shared Function EdsDownloadCancel(inDirItemRef As IntPtr) As UInteger
        Return EdsDownloadComplete(inDirItemRef)
    End Function

    ''' <summary>A memory stream of length 0 that grows as written.</summary>
    Public Shared Function EdsCreateMemoryStream(inBufferSize As ULong, ByRef outStream As IntPtr) As UInteger
        outStream = Device.NewHandle(New SimStream(CLng(inBufferSize)))
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>A stream over the caller's own array, of length inBufferSize; it does not grow.</summary>
    Public Shared Function EdsCreateMemoryStreamFromPointer(inUserBuffer As Byte(), inBufferSize As ULong, ByRef outStream As IntPtr) As UInteger
        If inUserBuffer Is Nothing Then Return E.EDS_ERR_INVALID_POINTER
        outStream = Device.NewHandle(New SimStream(inUserBuffer, CLng(inBufferSize)))
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>A file stream that honours disposition and access.</summary>
    Public Shared Function EdsCreateFileStream(inFileName As String, inCreateDisposition As EdsFileCreateDisposition, inDesiredAccess As EdsAccess, ByRef outStream As IntPtr) As UInteger
        Dim modes As FileMode() = {FileMode.CreateNew, FileMode.Create, FileMode.Open, FileMode.OpenOrCreate, FileMode.Truncate}
        Dim accesses As FileAccess() = {FileAccess.Read, FileAccess.Write, FileAccess.ReadWrite}
        If inCreateDisposition > 4 OrElse inDesiredAccess > 2 Then Return E.EDS_ERR_INVALID_PARAMETER
        Try
            outStream = Device.NewHandle(New SimStream(New FileStream(inFileName, modes(inCreateDisposition), accesses(inDesiredAccess), FileShare.ReadWrite Or FileShare.Delete)))
        Catch ex As Exception When TypeOf ex Is FileNotFoundException OrElse TypeOf ex Is DirectoryNotFoundException
            Return E.EDS_ERR_FILE_NOT_FOUND
        Catch ex As UnauthorizedAccessException
            Return E.EDS_ERR_FILE_PERMISSION_ERROR
        Catch ex As IOException
            Return If(IO.File.Exists(inFileName), E.EDS_ERR_FILE_ALREADY_EXISTS, E.EDS_ERR_FILE_OPEN_ERROR)
        Catch ex As ArgumentException
            Return E.EDS_ERR_INVALID_PARAMETER
        End Try
        Return E.EDS_ERR_OK
    End Function

    Public Shared Function EdsCreateFileStreamEx(inFileName As String, inCreateDisposition As EdsFileCreateDisposition, inDesiredAccess As EdsAccess, ByRef outStream As IntPtr) As UInteger
        Return EdsCreateFileStream(inFileName, inCreateDisposition, inDesiredAccess, outStream)
    End Function

    ''' <summary>Pointer to the stream's first byte; valid while the stream lives and does not grow.</summary>
    Public Shared Function EdsGetPointer(inStream As IntPtr, ByRef outPointer As IntPtr) As UInteger
        Dim stream As SimStream = Device.Find(Of SimStream)(inStream)
        If stream Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        outPointer = stream.Pointer()
        Return If(outPointer = IntPtr.Zero, E.EDS_ERR_STREAM_PERMISSION_ERROR, E.EDS_ERR_OK)
    End Function

    ''' <summary>Bytes written (not the initial capacity).</summary>
    Public Shared Function EdsGetLength(inStream As IntPtr, ByRef outLength As ULong) As UInteger
        Dim stream As SimStream = Device.Find(Of SimStream)(inStream)
        If stream Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        outLength = CULng(stream.Length)
        Return E.EDS_ERR_OK
    End Function

    Public Shared Function EdsGetPosition(inStream As IntPtr, ByRef outPosition As ULong) As UInteger
        Dim stream As SimStream = Device.Find(Of SimStream)(inStream)
        If stream Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        outPosition = CULng(stream.Position)
        Return E.EDS_ERR_OK
    End Function

    Public Shared Function EdsSeek(inStream As IntPtr, inSeekOffset As Long, inSeekOrigin As EdsSeekOrigin) As UInteger
        Dim stream As SimStream = Device.Find(Of SimStream)(inStream)
        Return If(stream Is Nothing, E.EDS_ERR_INVALID_HANDLE, stream.Seek(inSeekOffset, inSeekOrigin))
    End Function

    ''' <summary>Decodes the stream's whole content (JPEG, PNG or TIFF stand in for RAW).</summary>
    Public Shared Function EdsCreateImageRef(inStream As IntPtr, ByRef outImageRef As IntPtr) As UInteger
        Dim stream As SimStream = Device.Find(Of SimStream)(inStream)
        If stream Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        Dim data As Byte() = stream.ReadAll()
        If data Is Nothing Then Return E.EDS_ERR_STREAM_PERMISSION_ERROR
        Dim picture As SimImage = SimImage.Decode(data)
        If picture Is Nothing Then Return E.EDS_ERR_FILE_FORMAT_UNRECOGNIZED
        outImageRef = Device.NewHandle(picture)
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>Its size, 3 components, effective rect the whole picture (for every source).</summary>
    Public Shared Function EdsGetImageInfo(inImageRef As IntPtr, inImageSource As EdsImageSource, ByRef outImageInfo As EdsImageInfo) As UInteger
        ' inImageSource is ignored, so every source reports the whole decoded picture. The real
        ' driver reports different sizes for the full image, the thumbnail and the preview.
        Dim picture As SimImage = Device.Find(Of SimImage)(inImageRef)
        If picture Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        outImageInfo.width = picture.Bitmap.Width
        outImageInfo.height = picture.Bitmap.Height
        outImageInfo.numOfComponents = 3
        outImageInfo.effectiveRect = New EdsRect()
        outImageInfo.effectiveRect.size.width = picture.Bitmap.Width
        outImageInfo.effectiveRect.size.height = picture.Bitmap.Height
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>RGB (8 bit) or RGB16 samples of inSrcRect scaled to inDstSize, rows padded to 4 bytes.</summary>
    Public Shared Function EdsGetImage(inImageRef As IntPtr, inImageSource As EdsImageSource, inImageType As EdsTargetImageType, inSrcRect As EdsRect, inDstSize As EdsSize, outStreamRef As IntPtr) As UInteger
        Dim picture As SimImage = Device.Find(Of SimImage)(inImageRef)
        Dim stream As SimStream = Device.Find(Of SimStream)(outStreamRef)
        If picture Is Nothing OrElse stream Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        If inImageType <> EdsTargetImageType.kEdsTargetImageType_RGB AndAlso inImageType <> EdsTargetImageType.kEdsTargetImageType_RGB16 Then Return E.EDS_ERR_INVALID_PARAMETER
        Return stream.Write(picture.Render(inSrcRect, inDstSize, inImageType = EdsTargetImageType.kEdsTargetImageType_RGB16))
    End Function

    ''' <summary>The picture as JPEG (the setting's quality, 1 to 10) or TIFF, into the stream.</summary>
    Public Shared Function EdsSaveImage(inImageRef As IntPtr, inImageType As EdsTargetImageType, inSaveSetting As EdsSaveImageSetting, outStreamRef As IntPtr) As UInteger
        Dim picture As SimImage = Device.Find(Of SimImage)(inImageRef)
        Dim stream As SimStream = Device.Find(Of SimStream)(outStreamRef)
        If picture Is Nothing OrElse stream Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        Select Case inImageType
            Case EdsTargetImageType.kEdsTargetImageType_Jpeg
                Return stream.Write(SimImage.Encode(picture.Bitmap, True, inSaveSetting.JPEGQuality))
            Case EdsTargetImageType.kEdsTargetImageType_TIFF, EdsTargetImageType.kEdsTargetImageType_TIFF16
                ' TIFF16 gives the same bytes as TIFF here, as both make the same Encode call. The
                ' real driver writes 16 bits per sample for TIFF16.
                Return stream.Write(SimImage.Encode(picture.Bitmap, False, 0))
        End Select
        Return E.EDS_ERR_INVALID_PARAMETER
    End Function

    Public Shared Function EdsCreateEvfImageRef(inStreamRef As IntPtr, ByRef outEvfImageRef As IntPtr) As UInteger
        Dim stream As SimStream = Device.Find(Of SimStream)(inStreamRef)
        If stream Is Nothing Then Return E.EDS_ERR_INVALID_HANDLE
        outEvfImageRef = Device.NewHandle(New EvfRef(stream))
        Return E.EDS_ERR_OK
    End Function

    ''' <summary>
    ''' While Evf_Mode is 1 and Evf_OutputDevice has the PC bit: a frame (about 30 a second)
    ''' replaces the stream's content with scene.jpg, and the evf image takes Evf_Zoom,
    ''' Evf_ZoomPosition and Evf_ImagePosition from the camera. Otherwise OBJECT_NOTREADY.
    ''' </summary>
    Public Shared Function EdsDownloadEvfImage(inCameraRef As IntPtr, inEvfImageRef As IntPtr) As UInteger
        Dim cam As CameraRef = Nothing
        Dim result As UInteger = FindCamera(inCameraRef, cam)
        Dim evf As EvfRef = Device.Find(Of EvfRef)(inEvfImageRef)
        If result <> E.EDS_ERR_OK OrElse evf Is Nothing Then Return If(evf Is Nothing, E.EDS_ERR_INVALID_HANDLE, result)
        Dim camera As SimCamera = cam.Camera
        Dim mode As PropValue = Nothing, output As PropValue = Nothing
        SyncLock Device.Lock
            camera.Props.TryGetValue(&H501, mode)
            camera.Props.TryGetValue(&H500, output)
        End SyncLock
        If mode Is Nothing OrElse output Is Nothing OrElse mode.AsInt() <> 1 OrElse (output.AsInt() And 2) = 0 Then Return E.EDS_ERR_OBJECT_NOTREADY
        If Not IO.File.Exists(camera.ScenePath) Then Return E.EDS_ERR_FILE_NOT_FOUND
        Threading.Thread.Sleep(30)
        evf.Stream.Clear()
        result = evf.Stream.Write(IO.File.ReadAllBytes(camera.ScenePath))
        SyncLock Device.Lock
            For Each id As Integer In New Integer() {&H507, &H508, &H50B}
                Dim value As PropValue = Nothing
                If camera.Props.TryGetValue(id, value) Then evf.Props(id) = value Else evf.Props.Remove(id)
            Next
        End SyncLock
        Return result
    End Function

End Class

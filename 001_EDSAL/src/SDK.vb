Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection

''' <summary>
''' A process-wide wrapper around EDSDK. Its only instance is built by the shared field initializer,
''' so EdsInitializeSDK runs once, on first use of any shared member.
''' </summary>
Public Class SDK : Implements IDisposable
    Private Sub New()
        Me.Initialize()
    End Sub

    ''' <summary>Singleton instance of the <see cref="SDK"/> class.</summary>
    Private Shared _Instance As SDK = New SDK

#Region " Events "

    ''' <summary>Event raised when a camera is connected.</summary>
    Public Shared Event CameraAdded As CameraAddedEventHandler

    ''' <summary>Event raised when a camera is disconnected.</summary>
    Public Shared Event CameraRemoved As CameraRemovedEventHandler

    ''' <summary>Event raised when a camera is going to be disconnected.</summary>
    Public Shared Event CameraRemoving As CameraRemovingEventHandler

#End Region

#Region " Public static properties "

    ''' <summary>Error that may happen during initialization of the <see cref="SDK"/> class.</summary>
    Private _InitializationException As Exception

    ''' <summary>Indicates whether the <see cref="SDK"/> class has been initialized.</summary>
    Public Shared ReadOnly Property Initialized() As Boolean
        Get
            ' Initialization errors are stored rather than thrown, so callers check this or
            ' InitializationException before using cameras.
            Return Instance._InitializationException Is Nothing
        End Get
    End Property

    ''' <summary>List of all connected cameras.</summary>
    Private _Cameras As DisposableList(Of Camera) = Nothing

    ''' <summary>List of all connected cameras, the list can only be read.</summary>
    Public Shared ReadOnly Property Cameras() As Collections.Generic.IList(Of Camera)
        Get
            ' The first read enumerates the connected cameras. Later additions come from
            ' RefreshCameraList, and removals come from the Shutdown handler.
            With Instance
                SyncLock Instance
                    If ._Cameras Is Nothing Then
                        'get the initial list of cameras
                        ._Cameras = New DisposableList(Of Camera)
                        .RegisterCameras(.GetCameraList)
                    End If
                End SyncLock
                ' This is a read-only view over the live list, so callers see later additions and
                ' removals but cannot change the list.
                Return ._Cameras.AsReadOnly
            End With
        End Get
    End Property

    ''' <summary>Version of the EDSDK library.</summary>
    Private _EDSDKVersion As String

    ''' <summary>This object will be used for processing camera events synchronously.</summary>
    Private _SyncInvoke As Object = Nothing

    ''' <summary>This object will be used for processing camera events synchronously.</summary>
    Public Shared Property SyncInvoke() As System.ComponentModel.ISynchronizeInvoke
        Get
            Return Instance._SyncInvoke
        End Get
        Set(ByVal value As System.ComponentModel.ISynchronizeInvoke)
            ' When this is set and InvokeRequired is true, the On* methods post CameraAdded,
            ' CameraRemoving and CameraRemoved to its thread with BeginInvoke and do not wait for
            ' handlers. When it is Nothing, events run on the calling thread, which for additions
            ' is a thread-pool thread.
            Instance._SyncInvoke = value
        End Set
    End Property
#End Region

#Region " Initialization and termination methods "

    ''' <summary>
    ''' After this, Instance is Nothing and the singleton is never rebuilt, so any later use of a
    ''' shared member that reads Instance throws NullReferenceException.
    ''' </summary>
    Public Shared Sub Terminate()
        Instance.Dispose()
        _Instance = Nothing
    End Sub

    ''' <summary>Error that happened during initialization of the <see cref="SDK"/> class.</summary>
    Public Shared ReadOnly Property InitializationException() As Exception
        Get
            Return Instance._InitializationException
        End Get
    End Property

    ''' <summary>File version of the EDSDK library next to this assembly, empty when it cannot be determined.</summary>
    Public Shared ReadOnly Property EDSDKVersion() As String
        Get
            ' The result is computed once. Caching the empty string means a failed lookup is not
            ' retried either.
            If Instance._EDSDKVersion Is Nothing Then
                Instance._EDSDKVersion = String.Empty
                ' Any error while locating the file or reading its version leaves the empty
                ' string.
                Try
                    Dim FileName As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "EDSDK.dll")
                    If IO.File.Exists(FileName) Then
                        Dim VersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(FileName)
                        Instance._EDSDKVersion = String.Format("{0}.{1}.{2}.{3}", VersionInfo.FileMajorPart, VersionInfo.FileMinorPart, VersionInfo.FileBuildPart, VersionInfo.FilePrivatePart)
                        VersionInfo = Nothing
                    End If
                Catch Ex As Exception
                End Try
            End If
            Return Instance._EDSDKVersion
        End Get
    End Property

    ''' <summary>Version of this assembly.</summary>
    Public Shared ReadOnly Property Version() As String
        Get
            Return Assembly.GetExecutingAssembly().GetName().Version.ToString()
        End Get
    End Property

    ''' <summary>Initialize the manager class.</summary>
    Private Sub Initialize()
        Try
            '**************************
            '* Initialize the manager class.
            '**************************
            Me._InitializationException = Nothing

            'initialize the sdk
            Dim Result As Integer = 0
            ' EdsInitializeSDK must succeed before the camera-added handler is set. The handler
            ' delegate is kept in a field so it outlives this method while native code holds it.
            Result = EDSDK.EdsInitializeSDK()

            'check for error
            If IsError(Result) Then _
                Throw New SdkInitializationException(My.Resources.InitializeSDKException)

            'assign the added handler
            Me._CameraAddedDelegate = AddressOf CameraAddedHandler

            'set the added handler
            If IsError(EDSDK.EdsSetCameraAddedHandler(Me._CameraAddedDelegate, IntPtr.Zero)) Then _
                Throw New SdkInitializationException(My.Resources.SetCameraAddedHandlerException)
        Catch Ex As Exception
            ' Any exception ends initialization here and is exposed through
            ' InitializationException, leaving Initialized False.
            Me._InitializationException = Ex
        End Try
    End Sub

    ''' <summary>Execute camera refresh list on different thread to avoid some deadlock in EDSDK.</summary>
    ''' <param name="Context">This parameter is currently not used, and is set to 0.</param>
    ''' <remarks>This method is the callback from the camera. The method runs in the same thread as the main thread of the application.</remarks>
    Private Function CameraAddedHandler(ByVal Context As System.IntPtr) As Long
        ' BeginInvoke queues the refresh on a thread-pool thread and returns at once, because
        ' EDSDK methods may not be called inside this callback.
        Dim RefreshAction As SDK.ActionDelegate = New SDK.ActionDelegate(AddressOf Me.RefreshCameraList)
        RefreshAction.BeginInvoke(Nothing, Nothing)

        ' Zero is returned before the refresh has run. New cameras show up only once
        ' RefreshCameraList finishes.
        Return 0
    End Function

    ''' <summary>This delegate is used to pass the callback request to another thread, because we are not allowed to call EDSDK methods in the EdsCameraAddedHandler.</summary>
    Private _CameraAddedDelegate As EDSDKTypes.EdsCameraAddedHandler

    ''' <summary>Refresh the list of connected cameras.</summary>
    Protected Sub RefreshCameraList()
        ' Cameras is read on the caller's thread while this runs on a pool thread.
        SyncLock Me
            'do we have at least one camera connected
            Dim CameraList As List(Of Camera) = Me.GetCameraList

            'check #cameras
            If CameraList.Count > 0 Then
                'check for first initialization
                If Me._Cameras Is Nothing Then
                    'get the initial list of cameras
                    Me._Cameras = New DisposableList(Of Camera)
                    ' This branch is used when a camera connects before Cameras was ever read.
                    Me.RegisterCameras(CameraList)
                Else
                    'get a list of all new cameras
                    Dim NewCameras As New List(Of Camera)
                    For Each Camera As Camera In CameraList
                        ' GetCameraList builds new Camera objects on every call, so an already
                        ' registered camera is skipped only if Camera.Equals matches it. Cameras
                        ' missing from CameraList are not removed here; removal happens only through
                        ' their Shutdown event.
                        If Me._Cameras.Contains(Camera) = False Then NewCameras.Add(Camera) Else Camera.Dispose()
                    Next

                    'check #new cameras
                    If NewCameras.Count > 0 Then
                        Me.RegisterCameras(NewCameras)
                    End If
                End If
            End If
        End SyncLock
    End Sub

    ''' <summary>Registers a list of cameras.</summary>
    ''' <param name="CameraList">Cameras to register.</param>
    Protected Sub RegisterCameras(ByVal CameraList As List(Of Camera))
        ' Each camera is added to _Cameras before its CameraAdded event, so handlers already find
        ' it in Cameras. Its Shutdown handler is attached after the event.
        For Each Camera As Camera In CameraList
            Me.RegisterCamera(Camera)
        Next
    End Sub

    ''' <summary>The given camera will be connected with the manager.</summary>
    ''' <param name="Camera">Camera that has to be connected.</param>
    Protected Sub RegisterCamera(ByVal Camera As Camera)
        '**************************
        '* Connect with the given camera.
        '**************************
        'add the camera to the list
        Me._Cameras.Add(Camera)

        'raise an added event
        OnCameraAdded(New CameraAddedEventArgs(Camera))

        'start listening to the camera
        AddHandler Camera.Shutdown, AddressOf CameraShutDownHandler
    End Sub

    ''' <summary>The given camera will be disconnected with the manager.</summary>
    ''' <param name="Camera">Camera that has to be disconnected.</param>
    Protected Sub UnregisterCamera(ByVal Camera As Camera)
        ' This only detaches the handler. CameraShutDownHandler calls it first, raises
        ' CameraRemoving while the camera is still listed, removes the camera, and then raises
        ' CameraRemoved.
        RemoveHandler Camera.Shutdown, AddressOf CameraShutDownHandler
    End Sub

    ''' <summary>Event handler that handles the shutdown event of the camera.</summary>
    ''' <param name="Sender">Camera that raised the shutdown event.</param>
    ''' <param name="e">Camera related arguments.</param>
    Protected Sub CameraShutDownHandler(ByVal Sender As Object, ByVal e As CameraEventArgs)
        'unregister the camera
        Me.UnregisterCamera(e.Camera)

        'raise the removing event
        Me.OnCameraRemoving(New CameraAddedEventArgs(e.Camera))

        'remove the camera from the list
        Me._Cameras.Remove(e.Camera)

        'raise the removed event
        Me.OnCameraRemoved(New CameraAddedEventArgs(e.Camera))
    End Sub

    ''' <summary>Raise the CameraRemoving event.</summary>
    ''' <param name="EventArgs">Data passed as parameter.</param>
    Protected Overridable Sub OnCameraRemoving(ByVal EventArgs As CameraAddedEventArgs)
        'do we need to invoke the event in a different thread
        If Not Me.SyncInvoke Is Nothing AndAlso Me.SyncInvoke.InvokeRequired Then
            'invoke an asynchronous event
            Me.SyncInvoke.BeginInvoke(New SubDelegate1(Of CameraAddedEventArgs)(AddressOf OnCameraRemoving), New Object() {EventArgs})
        Else
            'normal invoke of the event
            RaiseEvent CameraRemoving(Me, EventArgs)
        End If
    End Sub

    ''' <summary>Raise the CameraRemoved event.</summary>
    ''' <param name="EventArgs">Data passed as parameter.</param>
    Protected Overridable Sub OnCameraRemoved(ByVal EventArgs As CameraAddedEventArgs)
        'do we need to invoke the event in a different thread
        If Not Me.SyncInvoke Is Nothing AndAlso Me.SyncInvoke.InvokeRequired Then
            'invoke an asynchronous event
            Me.SyncInvoke.BeginInvoke(New SubDelegate1(Of CameraAddedEventArgs)(AddressOf OnCameraRemoved), New Object() {EventArgs})
        Else
            'normal invoke of the event
            RaiseEvent CameraRemoved(Me, EventArgs)
        End If
    End Sub

    ''' <summary>Raise the CameraAdded event.</summary>
    ''' <param name="EventArgs">Data passed as parameter.</param>
    Protected Overridable Sub OnCameraAdded(ByVal EventArgs As CameraAddedEventArgs)
        'do we need to invoke the event in a different thread
        If Not Me.SyncInvoke Is Nothing AndAlso Me.SyncInvoke.InvokeRequired Then
            'invoke an asynchronous event
            Me.SyncInvoke.BeginInvoke(New SubDelegate1(Of CameraAddedEventArgs)(AddressOf OnCameraAdded), New Object() {EventArgs})
        Else
            'normal invoke of the event
            RaiseEvent CameraAdded(Me, EventArgs)
        End If
    End Sub

#End Region

#Region " Support methods "

    ''' <summary>Makes a list of all connected cameras.</summary>
    ''' <returns>List of all connected cameras.</returns>
    Private Function GetCameraList() As List(Of Camera)
        '**************************
        '* Get a list of all cameras.
        '**************************
        'get a list of all connected cameras
        Dim CameraList As IntPtr

        'check for error
        If IsError(EDSDK.EdsGetCameraList(CameraList)) Then Throw New Exception("Error performing EdsGetCameraList")

        'allocate the list of cameras to be returned
        Dim Cameras As New List(Of Camera)

        ' The Finally releases the list handle even if a Camera constructor throws.
        Try
            'get the number of connected cameras, can be 0
            Dim CameraCount As Integer = 0

            ' If the child count cannot be read, an empty list is returned instead of raising an
            ' error.
            If Not IsError(EDSDK.EdsGetChildCount(CameraList, CameraCount)) Then
                'loop through al connected cameras
                Dim CameraIndex As Integer
                For CameraIndex = 0 To CameraCount - 1
                    '***************************
                    '* Get reference to single camera
                    '***************************
                    'get a reference to a connected camera
                    Dim CameraReference As IntPtr = IntPtr.Zero
                    ' An index whose reference cannot be fetched is skipped without error.
                    If Not IsError(EDSDK.EdsGetChildAtIndex(CameraList, CameraIndex, CameraReference)) Then
                        'allocate a new camera oject and add it to the list
                        Dim Camera As New Camera(CameraReference)
                        Cameras.Add(Camera)
                    End If
                Next
            End If
        Finally
            'release the camera list pointer
            If CameraList <> IntPtr.Zero Then EDSDK.EdsRelease(CameraList)
        End Try

        ' The list may be empty when no camera is connected.
        Return Cameras
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private _Disposed As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' This guard ensures EdsTerminateSDK runs at most once, even if Dispose is called
        ' repeatedly.
        If Not Me._Disposed Then
            If disposing Then
                ' The cameras are disposed before EdsTerminateSDK is called.
                If Me._Cameras IsNot Nothing Then Me._Cameras.Dispose()
            End If
            EDSDK.EdsTerminateSDK()
        End If
        Me._Disposed = True
    End Sub

    ''' <summary>
    ''' This returns Nothing after Terminate.
    ''' </summary>
    Private Shared ReadOnly Property Instance() As SDK
        Get
            Return _Instance
        End Get
    End Property

#End Region

#Region " Static members "

    ''' <summary>Checks if the given error code results in an error.</summary>
    ''' <param name="ErrorCode">Error code returned by EDSDK method.</param>
    Public Shared Function IsError(ByVal ErrorCode As UInt32) As Boolean
        ' Every code other than EDS_ERR_OK counts as an error, including OBJECT_NOTREADY.
        Return ErrorCode <> EDSDKTypes.EdsError.EDS_ERR_OK
    End Function

    ''' <summary>Throws an exception if the given error code results in an error.</summary>
    ''' <param name="ErrorCode">Error code returned by EDSDK method.</param>
    Public Shared Sub ThrowOnError(ByVal ErrorCode As UInt32)
        ' For example, code 129 produces "Error DEVICE_BUSY in camera object (Hex 81)".
        If IsError(ErrorCode) Then _
            Throw New Exception(String.Format("Error {0} in camera object (Hex {1})", GetErrorDescription(ErrorCode), Hex(ErrorCode)))
    End Sub

#End Region

#Region " Type definitions "

    Public Delegate Sub CameraAddedEventHandler(ByVal sender As Object, ByVal e As CameraAddedEventArgs)

    Public Delegate Sub CameraRemovedEventHandler(ByVal sender As Object, ByVal e As CameraAddedEventArgs)

    Public Delegate Sub CameraRemovingEventHandler(ByVal sender As Object, ByVal e As CameraAddedEventArgs)

    Public Delegate Sub ActionDelegate()

#End Region

#Region " Support methods for accessing DLL "

    Public Shared Function GetErrorDescription(ByVal ErrorCode As Integer) As String
        Dim Result As String = "Unknown Error"

        Try
            ' Casting a code with no matching member does not throw; ToString returns the number
            ' as text, for example "999".
            Result = CType(ErrorCode, SDK.EDSDKErrorEnum).ToString()
        Catch Ex As Exception
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Returns 0 when the SDK call fails, which cannot be told apart from a stored value of 0.
    ''' </summary>
    Public Shared Function GetIntegerProperty(ByVal Pointer As IntPtr, ByVal PropertyId As PropertyIDEnum, Optional ByVal InParam As Integer = 0) As Object
        Dim Value As Integer = 0
        Dim Size As Integer = 4
        Dim BufferIntPtr As IntPtr

        'get the value (using an integer pointer)
        BufferIntPtr = Marshal.AllocHGlobal(Size)

        Try
            'if no error
            If Not SDK.IsError(EDSDK.EdsGetPropertyData(Pointer, PropertyId, InParam, Size, BufferIntPtr)) Then
                Value = CType(Marshal.PtrToStructure(BufferIntPtr, GetType(Integer)), Integer)
            End If
        Finally
            Marshal.FreeHGlobal(BufferIntPtr)
        End Try

        Return Value
    End Function

    ''' <summary>
    ''' True only when the size query succeeds. The reported type and size are discarded.
    ''' </summary>
    Public Shared Function HasProperty(ByVal Pointer As IntPtr, ByVal PropertyId As PropertyIDEnum, Optional ByVal InParam As Integer = 0) As Boolean
        Dim Size As Integer
        Dim DataType As EDSDKTypes.EdsDataType = EDSDKTypes.EdsDataType.kEdsDataType_Unknown
        Return EDSDK.EdsGetPropertySize(Pointer, PropertyId, InParam, DataType, Size) = EDSDKTypes.EdsError.EDS_ERR_OK
    End Function

    ''' <summary>
    ''' Returns Nothing when the size or data query fails. For an unmapped type it returns a message
    ''' string instead of throwing, so callers that cast the result must expect that.
    ''' </summary>
    Public Shared Function GetProperty(ByVal Pointer As IntPtr, ByVal PropertyId As PropertyIDEnum, Optional ByVal InParam As Integer = 0) As Object
        Trace.TraceInformation("SDK.GetProperty {0} InParam {1}", PropertyId, InParam)
        Trace.Indent()

        Dim Result As IntPtr
        Dim Value As Object = Nothing
        Dim Size As Integer
        Dim ErrorCode As Integer
        Dim DataType As EDSDKTypes.EdsDataType = EDSDKTypes.EdsDataType.kEdsDataType_Unknown

        ' The size and type are queried first so the buffer matches the property exactly and the
        ' type picks the conversion.
        ErrorCode = EDSDK.EdsGetPropertySize(Pointer, PropertyId, InParam, DataType, Size)

        If ErrorCode = EDSDKTypes.EdsError.EDS_ERR_OK Then
            Trace.TraceInformation("DataType {0} DataSize {1}", DataType, Size)

            ' The buffer is freed in the Finally, including on the early Return below.
            Result = Marshal.AllocHGlobal(Size)
            Try
                If Not SDK.IsError(EDSDK.EdsGetPropertyData(Pointer, PropertyId, InParam, Size, Result)) Then
                    Dim ResultType As Type = Nothing
                    Select Case DataType

                        Case EDSDKTypes.EdsDataType.kEdsDataType_String
                            ResultType = GetType(String)
                            Value = Marshal.PtrToStringAnsi(Result)
                        Case EDSDKTypes.EdsDataType.kEdsDataType_Int32_Array
                            ResultType = GetType(Integer())
                            ' The byte size divided by four gives the element count, for example
                            ' 12 bytes gives 3 Int32 values.
                            Dim Items As Integer = CInt(Size / 4)
                            Value = New Int32(Items - 1) {}
                            Marshal.Copy(Result, Value, 0, Items)
                        Case EDSDKTypes.EdsDataType.kEdsDataType_Rational
                            ResultType = GetType(Double)
                            Dim rat As EDSDKTypes.EdsRational = DirectCast(Marshal.PtrToStructure(Result, GetType(EDSDKTypes.EdsRational)), EDSDKTypes.EdsRational)
                            ' This uses floating-point division: 1/250 gives 0.004, and a zero
                            ' denominator gives Infinity or NaN instead of throwing.
                            Value = rat.numerator / rat.denominator
                        Case EDSDKTypes.EdsDataType.kEdsDataType_Rational_Array
                            ResultType = GetType(Double())
                            ' Each rational is 8 bytes, so 24 bytes gives 3 Double values, each
                            ' divided as the single Rational above.
                            Dim Items As Integer = CInt(Size / 8)
                            Dim Rationals As Double() = New Double(Items - 1) {}
                            For i As Integer = 0 To Items - 1
                                Dim rat As EDSDKTypes.EdsRational = DirectCast(Marshal.PtrToStructure(IntPtr.Add(Result, i * 8), GetType(EDSDKTypes.EdsRational)), EDSDKTypes.EdsRational)
                                Rationals(i) = rat.numerator / rat.denominator
                            Next
                            Value = Rationals
                        Case Else
                            Select Case DataType
                                Case EDSDKTypes.EdsDataType.kEdsDataType_Int32
                                    ResultType = GetType(Integer)
                                Case EDSDKTypes.EdsDataType.kEdsDataType_UInt32
                                    ResultType = GetType(UInteger)
                                Case EDSDKTypes.EdsDataType.kEdsDataType_Time
                                    ResultType = GetType(EDSDKTypes.EdsTime)
                                Case EDSDKTypes.EdsDataType.kEdsDataType_Point
                                    ResultType = GetType(Point)
                                ' Live-view properties can report an Unknown type, so their layout
                                ' is chosen by property id.
                                Case EDSDKTypes.EdsDataType.kEdsDataType_Unknown
                                    Select Case PropertyId
                                        Case PropertyIDEnum.Evf_Zoom
                                            ResultType = GetType(Integer)
                                        Case PropertyIDEnum.Evf_ZoomPosition, PropertyIDEnum.Evf_ImagePosition
                                            ResultType = GetType(Point)
                                    End Select
                            End Select

                            If ResultType Is Nothing Then
                                Trace.Unindent()
                                Return "Unknown ResultType in SDK.GetProperty"
                            End If

                            ' Point is read as two consecutive Int32 values, x then y.
                            Value = Marshal.PtrToStructure(Result, ResultType)

                    End Select
                End If
            Finally
                Marshal.FreeHGlobal(Result)
            End Try
        Else
            Trace.TraceInformation("GetPropertySize returned {0} ({1})", SDK.GetErrorDescription(ErrorCode), ErrorCode)
        End If

        Trace.Unindent()

        Return Value
    End Function

#End Region

#Region " Support methods for converting names "

    Public Shared Function GetPropertyNameString(ByVal PropertyId As Integer) As String
        ' An id with no member of the enum returns its number as text.
        Return CType(PropertyId, PropertyIDEnum).ToString()
    End Function

    Public Shared Function GetStateEventString(ByVal StateEventId As Integer) As String
        Return CType(StateEventId, Camera.StateEventTypeEnum).ToString()
    End Function

    Public Shared Function GetObjectEventString(ByVal ObjectEventId As Integer) As String
        Return CType(ObjectEventId, ObjectEventTypeEnum).ToString()
    End Function

    Public Shared Function GetPropertyEventString(ByVal PropertyEventId As Integer) As String
        Return CType(PropertyEventId, PropertyEventTypeEnum).ToString()
    End Function

#End Region

#Region " EDSDK types to Framework types "
    Public Shared Function ToFrameworkPoint(ByVal Point As EDSDKTypes.EdsPoint) As System.Drawing.Point
        Return New System.Drawing.Point(Point.x, Point.y)
    End Function

    Public Shared Function ToSDKPoint(ByVal Point As System.Drawing.Point) As EDSDKTypes.EdsPoint
        Return New EDSDKTypes.EdsPoint() With {.x = Point.X, .y = Point.Y}
    End Function
#End Region

#Region " Enum "

    Public Enum AccessEnum As Integer
        Read = 0
        Write = 1
        ReadWrite = 2
        AccessError = -1
    End Enum

    ''' <summary>
    ''' Members are matched by value to the codes EDSDK calls return, and GetErrorDescription shows
    ''' their names. A code without a member prints as its number.
    ''' </summary>
    Public Enum EDSDKErrorEnum As Integer
        OK = 0
        NOT_IMPLEMENTED = 1
        INTERNAL_ERROR = 2
        MEM_ALLOC_FAILED = 3
        MEM_FREE_FAILED = 4
        OPERATION_CANCELLED = 5
        INCOMPATIBLE_VERSION = 6
        NOT_SUPPORTED = 7
        UNEXPECTED_EXCEPTION = 8
        PROTECTION_VIOLATION = 9
        MISSING_SUBCOMPONENT = 10
        SELECTION_UNAVAILABLE = 11
        FILE_IO_ERROR = 32
        FILE_TOO_MANY_OPEN = 33
        FILE_NOT_FOUND = 34
        FILE_OPEN_ERROR = 35
        FILE_CLOSE_ERROR = 36
        FILE_SEEK_ERROR = 37
        FILE_TELL_ERROR = 38
        FILE_READ_ERROR = 39
        FILE_WRITE_ERROR = 40
        FILE_PERMISSION_ERROR = 41
        FILE_DISK_FULL_ERROR = 42
        FILE_ALREADY_EXISTS = 43
        FILE_FORMAT_UNRECOGNIZED = 44
        FILE_DATA_CORRUPT = 45
        FILE_NAMING_NA = 46
        DIR_NOT_FOUND = 64
        DIR_IO_ERROR = 65
        DIR_ENTRY_NOT_FOUND = 66
        DIR_ENTRY_EXISTS = 67
        DIR_NOT_EMPTY = 68
        PROPERTY_UNAVAILABLE = 80
        PROPERTY_MISMATCH = 81
        PROPERTY_NOT_LOADED = 83
        INVALID_PARAMETER = 96
        INVALID_HANDLE = 97
        INVALID_POINTER = 98
        INVALID_INDEX = 99
        INVALID_LENGTH = 100
        INVALID_FN_POINTER = 101
        INVALID_SORT_FN = 102
        DEVICE_NOT_FOUND = 128
        DEVICE_BUSY = 129
        DEVICE_INVALID = 130
        DEVICE_EMERGENCY = 131
        DEVICE_MEMORY_FULL = 132
        DEVICE_INTERNAL_ERROR = 133
        DEVICE_INVALID_PARAMETER = 134
        DEVICE_NO_DISK = 135
        DEVICE_DISK_ERROR = 136
        DEVICE_CF_GATE_CHANGED = 137
        DEVICE_DIAL_CHANGED = 138
        DEVICE_NOT_INSTALLED = 139
        DEVICE_STAY_AWAKE = 140
        DEVICE_NOT_RELEASED = 141
        STREAM_IO_ERROR = 160
        STREAM_NOT_OPEN = 161
        STREAM_ALREADY_OPEN = 162
        STREAM_OPEN_ERROR = 163
        STREAM_CLOSE_ERROR = 164
        STREAM_SEEK_ERROR = 165
        STREAM_TELL_ERROR = 166
        STREAM_READ_ERROR = 167
        STREAM_WRITE_ERROR = 168
        STREAM_PERMISSION_ERROR = 169
        STREAM_COULDNT_BEGIN_THREAD = 170
        STREAM_BAD_OPTIONS = 171
        STREAM_END_OF_STREAM = 172
        COMM_PORT_IS_IN_USE = 192
        COMM_DISCONNECTED = 193
        COMM_DEVICE_INCOMPATIBLE = 194
        COMM_BUFFER_FULL = 195
        COMM_USB_BUS_ERR = 196
        USB_DEVICE_LOCK_ERROR = 208
        USB_DEVICE_UNLOCK_ERROR = 209
        STI_UNKNOWN_ERROR = 224
        STI_INTERNAL_ERROR = 225
        STI_DEVICE_CREATE_ERROR = 226
        STI_DEVICE_RELEASE_ERROR = 227
        DEVICE_NOT_LAUNCHED = 228
        ENUM_NA = 240
        INVALID_FN_CALL = 241
        HANDLE_NOT_FOUND = 242
        INVALID_ID = 243
        WAIT_TIMEOUT_ERROR = 244
        SESSION_NOT_OPEN = 8195
        INVALID_TRANSACTIONID = 8196
        INCOMPLETE_TRANSFER = 8199
        INVALID_STRAGEID = 8200
        DEVICEPROP_NOT_SUPPORTED = 8202
        INVALID_OBJECTFORMATCODE = 8203
        SELF_TEST_FAILED = 8209
        PARTIAL_DELETION = 8210
        SPECIFICATION_BY_FORMAT_UNSUPPORTED = 8212
        NO_VALID_OBJECTINFO = 8213
        INVALID_CODE_FORMAT = 8214
        UNKNOWN_VENDER_CODE = 8215
        CAPTURE_ALREADY_TERMINATED = 8216
        INVALID_PARENTOBJECT = 8218
        INVALID_DEVICEPROP_FORMAT = 8219
        INVALID_DEVICEPROP_VALUE = 8220
        SESSION_ALREADY_OPEN = 8222
        TRANSACTION_CANCELLED = 8223
        SPECIFICATION_OF_DESTINATION_UNSUPPORTED = 8224
        UNKNOWN_COMMAND = 40961
        OPERATION_REFUSED = 40965
        LENS_COVER_CLOSE = 40966
        LOW_BATTERY = 41217
        OBJECT_NOTREADY = 41218

        ''' <summary>
        ''' This is one past WAIT_TIMEOUT_ERROR (244). Its position in the list does not affect its
        ''' value.
        ''' </summary>
        LAST_GENERIC_ERROR_PLUS_ONE = 245

        EDS_ERR_TAKE_PICTURE_AF_NG = 36097
        EDS_ERR_TAKE_PICTURE_RESERVED = 36098
        EDS_ERR_TAKE_PICTURE_MIRROR_UP_NG = 36099
        EDS_ERR_TAKE_PICTURE_SENSOR_CLEANING_NG = 36100
        EDS_ERR_TAKE_PICTURE_SILENCE_NG = 36101
        EDS_ERR_TAKE_PICTURE_NO_CARD_NG = 36102
        EDS_ERR_TAKE_PICTURE_CARD_NG = 36103
        EDS_ERR_TAKE_PICTURE_CARD_PROTECT_NG = 36104

    End Enum

#End Region

End Class

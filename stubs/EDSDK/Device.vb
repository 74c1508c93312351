' STAND-IN for the camera maker's driver SDK (native EDSDK), NOT the real one.
' The simulated device: the handle table, the cameras (folders under EDSDK_CAMERAS) with their
' property tables, and the one background thread that polls the folders and delivers events.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Threading
Imports E = EDSDKTypes.EdsError
Imports DT = EDSDKTypes.EdsDataType

''' <summary>A property value: its type and its bytes as they are copied to the caller.</summary>
Friend Class PropValue
    Friend ReadOnly DataType As DT
    Friend ReadOnly Data As Byte()

    Friend Sub New(dataType As DT, data As Byte())
        Me.DataType = dataType
        Me.Data = data
    End Sub

    Friend Function AsInt() As Integer
        Return If(Data.Length < 4, 0, BitConverter.ToInt32(Data, 0))
    End Function

    ''' <summary>The low 32 bits of a value as Int32 (0xFFFFFFFF gives -1).</summary>
    Friend Shared Function Low32(value As Long) As Integer
        Return BitConverter.ToInt32(BitConverter.GetBytes(CUInt(value And &HFFFFFFFFL)), 0)
    End Function

    Friend Shared Function FromInts(dataType As DT, ParamArray values As Long()) As PropValue
        Return New PropValue(dataType, values.SelectMany(Function(v) BitConverter.GetBytes(Low32(v))).ToArray())
    End Function

    Friend Shared Function FromString(text As String) As PropValue
        Return New PropValue(DT.kEdsDataType_String, Encoding.Default.GetBytes(text & ChrW(0)))
    End Function

    Friend Shared Function FromTime(t As DateTime) As PropValue
        Return FromInts(DT.kEdsDataType_Time, t.Year, t.Month, t.Day, t.Hour, t.Minute, t.Second, t.Millisecond)
    End Function

    ''' <summary>Integers in decimal or 0x hex, split by the separator.</summary>
    Friend Shared Function ParseInts(text As String, separator As Char) As Long()
        Return text.Split(separator).Select(Function(s) If(s.Trim().StartsWith("0x", StringComparison.OrdinalIgnoreCase),
            Convert.ToInt64(s.Trim().Substring(2), 16), Long.Parse(s, CultureInfo.InvariantCulture))).ToArray()
    End Function

    ''' <summary>Parses TYPE VALUE of a properties.txt line.</summary>
    Friend Shared Function Parse(typeName As String, text As String) As PropValue
        Select Case typeName.ToLowerInvariant()
            Case "string" : Return FromString(text)
            Case "int32" : Return FromInts(DT.kEdsDataType_Int32, ParseInts(text, ","c)(0))
            Case "uint32" : Return FromInts(DT.kEdsDataType_UInt32, ParseInts(text, ","c)(0))
            Case "int32_array" : Return FromInts(DT.kEdsDataType_Int32_Array, ParseInts(text, ","c))
            Case "point" : Return FromInts(DT.kEdsDataType_Point, ParseInts(text, ","c))
            Case "rational" : Return FromInts(DT.kEdsDataType_Rational, ParseInts(text, "/"c))
            Case "time" : Return FromTime(DateTime.ParseExact(text.Trim(), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
        End Select
        Throw New FormatException("unknown type " & typeName)
    End Function
End Class

''' <summary>One connected camera: a subfolder of EDSDK_CAMERAS.</summary>
Friend Class SimCamera
    Friend ReadOnly Folder As String
    Friend ReadOnly Name As String
    Friend ReadOnly PortName As String
    Friend Gone As Boolean
    Friend BulbOpen As Boolean
    ''' <summary>Values as the camera holds them now (file and writes). Guarded by Device.Lock.</summary>
    Friend ReadOnly Props As New Dictionary(Of Integer, PropValue)
    Friend ReadOnly Descs As New Dictionary(Of Integer, Integer())
    ''' <summary>Handles with an open session; they get the camera's events.</summary>
    Friend ReadOnly Sessions As New List(Of CameraRef)
    Private _Content As String
    Private _Lines As New Dictionary(Of String, String)

    Friend Sub New(folder As String, portName As String)
        Me.Folder = folder
        Me.Name = Path.GetFileName(folder)
        Me.PortName = portName
        Reload(False)
    End Sub

    Friend ReadOnly Property ScenePath As String
        Get
            Return Path.Combine(Folder, "scene.jpg")
        End Get
    End Property

    ''' <summary>The volumes: every subfolder, by name.</summary>
    Friend Function Volumes() As String()
        Dim list As String() = Directory.GetDirectories(Folder)
        Array.Sort(list, StringComparer.Ordinal)
        Return list
    End Function

    ''' <summary>Re-reads a changed properties.txt; each changed line raises PropertyChanged or PropertyDescChanged.</summary>
    Friend Sub Reload(raise As Boolean)
        Dim file As String = Path.Combine(Folder, "properties.txt")
        Dim content As String
        Try
            content = If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
        Catch ex As IOException
            Return
        End Try
        If content = _Content Then Return
        _Content = content
        ' Key "desc 1026" or "1026", value the rest of the line.
        Dim lines As New Dictionary(Of String, String)
        For Each raw As String In content.Split(ControlChars.Lf)
            Dim parts As String() = raw.Trim().Split(New Char() {" "c, ControlChars.Tab}, 3, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length < 2 OrElse parts(0).StartsWith("#") Then Continue For
            Try
                If parts(0).ToLowerInvariant() = "desc" Then
                    lines("desc " & PropValue.ParseInts(parts(1), ","c)(0)) = If(parts.Length > 2, parts(2), "")
                Else
                    lines(PropValue.ParseInts(parts(0), ","c)(0).ToString()) = parts(1) & " " & If(parts.Length > 2, parts(2), "")
                End If
            Catch ex As FormatException
                Console.WriteLine("EDSDK stand-in: {0}: bad line '{1}'", file, raw.Trim())
            End Try
        Next
        Dim events As New List(Of Integer())
        SyncLock Device.Lock
            For Each key As String In lines.Keys.Union(_Lines.Keys).ToList()
                Dim before As String = Nothing, after As String = Nothing
                _Lines.TryGetValue(key, before)
                lines.TryGetValue(key, after)
                If before = after Then Continue For
                Dim isDesc As Boolean = key.StartsWith("desc")
                Dim id As Integer = CInt(key.Substring(If(isDesc, 5, 0)))
                events.Add(New Integer() {If(isDesc, &H102, &H101), id})
                If isDesc Then Descs.Remove(id) Else Props.Remove(id)
                If after Is Nothing Then Continue For
                Try
                    If isDesc Then
                        Descs(id) = If(after.Trim() = "", New Integer() {}, PropValue.ParseInts(after, ","c).Select(AddressOf PropValue.Low32).ToArray())
                    Else
                        Props(id) = PropValue.Parse(after.Split(" "c)(0), after.Substring(after.IndexOf(" "c) + 1))
                    End If
                Catch ex As FormatException
                    Console.WriteLine("EDSDK stand-in: {0}: bad value for 0x{1:X}", file, id)
                End Try
            Next
            _Lines = lines
        End SyncLock
        If Not raise Then Return
        For Each e As Integer() In events
            Device.RaiseProperty(Me, e(0), e(1))
        Next
    End Sub
End Class

''' <summary>A handler set on a camera handle: the event it takes (or all), and its context.</summary>
Friend Class Hook
    Friend ReadOnly Filter As UInteger
    Friend ReadOnly Handler As [Delegate]
    Friend ReadOnly Context As IntPtr

    Friend Sub New(filter As UInteger, handler As [Delegate], context As IntPtr)
        Me.Filter = filter
        Me.Handler = handler
        Me.Context = context
    End Sub
End Class

''' <summary>A camera handle. Each keeps its own session and handlers (property, object, state).</summary>
Friend Class CameraRef
    Friend ReadOnly Camera As SimCamera
    Friend SessionOpen As Boolean
    Friend ReadOnly Hooks(2) As Hook

    Friend Sub New(camera As SimCamera)
        Me.Camera = camera
    End Sub
End Class

''' <summary>A volume, folder or file on a camera's card.</summary>
Friend Class DirRef
    Friend ReadOnly Path As String
    Friend ReadOnly IsVolume As Boolean

    Friend Sub New(path As String, isVolume As Boolean)
        Me.Path = path
        Me.IsVolume = isVolume
    End Sub
End Class

''' <summary>A live-view image: its stream and the zoom values of the last frame.</summary>
Friend Class EvfRef
    Friend ReadOnly Stream As SimStream
    Friend ReadOnly Props As New Dictionary(Of Integer, PropValue)

    Friend Sub New(stream As SimStream)
        Me.Stream = stream
    End Sub
End Class

''' <summary>The stand-in's shared state and its event thread.</summary>
Friend NotInheritable Class Device
    ''' <summary>Guards the tables here and the cameras' tables. Never held while calling a handler.</summary>
    Friend Shared ReadOnly Lock As New Object
    ''' <summary>ID of the shutter counter property (the spec names none; EDSAL uses the same).</summary>
    Friend Const ShutterCounterId As Integer = &H422
    Private Shared ReadOnly _Handles As New Dictionary(Of IntPtr, Object)
    Private Shared _LastHandle As Long = &H1000
    Private Shared ReadOnly _Cameras As New Dictionary(Of String, SimCamera)
    Private Shared ReadOnly _Ports As New Dictionary(Of String, String)
    Private Shared ReadOnly _Queue As New Queue(Of Action)
    Private Shared _Root As String
    Private Shared _Running As Boolean
    Private Shared _Generation As Integer
    Private Shared _Added As Hook

    Friend Shared Function NewHandle(item As Object) As IntPtr
        SyncLock Lock
            _LastHandle += 1
            _Handles(New IntPtr(_LastHandle)) = item
            Return New IntPtr(_LastHandle)
        End SyncLock
    End Function

    ''' <summary>The object behind a handle, or Nothing if there is none of that kind.</summary>
    Friend Shared Function Find(Of T As Class)(handle As IntPtr) As T
        Dim item As Object = Nothing
        SyncLock Lock
            _Handles.TryGetValue(handle, item)
        End SyncLock
        Return TryCast(item, T)
    End Function

    Friend Shared Function Release(handle As IntPtr) As UInteger
        Dim item As Object = Nothing
        SyncLock Lock
            If Not _Handles.TryGetValue(handle, item) Then Return E.EDS_ERR_INVALID_HANDLE
            _Handles.Remove(handle)
            If TypeOf item Is CameraRef Then SetSession(DirectCast(item, CameraRef), False)
        End SyncLock
        If TypeOf item Is SimStream Then DirectCast(item, SimStream).Close()
        If TypeOf item Is SimImage Then DirectCast(item, SimImage).Bitmap.Dispose()
        Return E.EDS_ERR_OK
    End Function

    Friend Shared Sub SetSession(cam As CameraRef, open As Boolean)
        SyncLock Lock
            cam.SessionOpen = open
            cam.Camera.Sessions.Remove(cam)
            If open Then cam.Camera.Sessions.Add(cam)
        End SyncLock
    End Sub

    ''' <summary>Reads EDSDK_CAMERAS, finds the cameras and starts the event thread.</summary>
    Friend Shared Function Initialize() As UInteger
        Dim root As String = Environment.GetEnvironmentVariable("EDSDK_CAMERAS")
        If Not String.IsNullOrEmpty(root) AndAlso Not Directory.Exists(root) Then Return E.EDS_ERR_DIR_NOT_FOUND
        Dim generation As Integer
        SyncLock Lock
            If _Running Then Return E.EDS_ERR_OK
            _Root = If(String.IsNullOrEmpty(root), Nothing, Path.GetFullPath(root))
            _Running = True
            _Generation += 1
            generation = _Generation
        End SyncLock
        Poll(False)
        ' A windowed caller gets its events through its thread's message loop, as from the driver.
        Dim context As SynchronizationContext = TryCast(SynchronizationContext.Current, Windows.Forms.WindowsFormsSynchronizationContext)
        Dim worker As New Thread(Sub() Run(generation, context))
        worker.IsBackground = True
        worker.Name = "EDSDK stand-in"
        worker.Start()
        Return E.EDS_ERR_OK
    End Function

    Friend Shared Sub Terminate()
        Dim items As List(Of Object)
        SyncLock Lock
            _Running = False
            _Queue.Clear()
            _Cameras.Clear()
            _Added = Nothing
            items = _Handles.Values.ToList()
            _Handles.Clear()
            Monitor.PulseAll(Lock)
        End SyncLock
        For Each s As SimStream In items.OfType(Of SimStream)()
            s.Close()
        Next
    End Sub

    Friend Shared Sub SetAddedHandler(handler As EDSDKTypes.EdsCameraAddedHandler, context As IntPtr)
        SyncLock Lock
            _Added = New Hook(0, handler, context)
        End SyncLock
    End Sub

    ''' <summary>The connected cameras, by folder name.</summary>
    Friend Shared Function Cameras() As List(Of SimCamera)
        SyncLock Lock
            Return _Cameras.Values.OrderBy(Function(c) c.Name, StringComparer.Ordinal).ToList()
        End SyncLock
    End Function

    ''' <summary>Delivers queued events in order, through context when there is one; polls the camera folders every 150 ms.</summary>
    Private Shared Sub Run(generation As Integer, context As SynchronizationContext)
        Dim nextPoll As Integer = Environment.TickCount + 150
        Do
            Dim work As Action = Nothing
            SyncLock Lock
                If _Running AndAlso generation = _Generation AndAlso _Queue.Count = 0 Then Monitor.Wait(Lock, 150)
                If Not _Running OrElse generation <> _Generation Then Exit Do
                If _Queue.Count > 0 Then work = _Queue.Dequeue()
            End SyncLock
            Try
                If work IsNot Nothing Then
                    ' Without a Windows Forms context, the handlers run here on this background
                    ' thread, so a console caller gets camera events without pumping messages. The
                    ' real driver on Windows delivers them through the message loop of the thread
                    ' that started it.
                    If context Is Nothing Then work() Else context.Send(Sub(state) work(), Nothing)
                End If
                If Environment.TickCount - nextPoll >= 0 Then
                    nextPoll = Environment.TickCount + 150
                    Poll(True)
                End If
            Catch ex As Exception
                Console.WriteLine("EDSDK stand-in: " & ex.ToString())
            End Try
        Loop
    End Sub

    Private Shared Sub Enqueue(work As Action)
        SyncLock Lock
            If Not _Running Then Return
            _Queue.Enqueue(work)
            Monitor.PulseAll(Lock)
        End SyncLock
    End Sub

    ''' <summary>Finds cameras plugged in or out and properties.txt files that changed.</summary>
    Private Shared Sub Poll(raise As Boolean)
        Dim root As String
        SyncLock Lock
            root = _Root
        End SyncLock
        If root Is Nothing Then Return
        Dim folders As String() = If(Directory.Exists(root), Directory.GetDirectories(root), New String() {})
        Dim gone As New List(Of SimCamera)
        Dim added As New List(Of String)
        SyncLock Lock
            added = folders.Where(Function(f) Not _Cameras.ContainsKey(f)).ToList()
            For Each cam As SimCamera In _Cameras.Values.Where(Function(c) Not folders.Contains(c.Folder)).ToList()
                cam.Gone = True
                _Cameras.Remove(cam.Folder)
                gone.Add(cam)
            Next
        End SyncLock
        For Each cam As SimCamera In gone
            RaiseState(cam, &H301, 0)
        Next
        For Each cam As SimCamera In Cameras()
            cam.Reload(raise)
        Next
        For Each folder As String In added
            Dim port As String = Nothing
            SyncLock Lock
                ' The same folder always gets the same port.
                If Not _Ports.TryGetValue(folder, port) Then port = String.Format("USB:SIM{0:0000}", _Ports.Count + 1)
                _Ports(folder) = port
            End SyncLock
            Dim cam As New SimCamera(folder, port)
            SyncLock Lock
                _Cameras(folder) = cam
            End SyncLock
        Next
        If raise AndAlso added.Count > 0 Then
            Enqueue(Sub()
                        Dim hook As Hook
                        SyncLock Lock
                            hook = _Added
                        End SyncLock
                        If hook IsNot Nothing Then DirectCast(hook.Handler, EDSDKTypes.EdsCameraAddedHandler)(hook.Context)
                    End Sub)
        End If
    End Sub

    ' Queues an event for each open session whose hook (0 property, 1 object, 2 state) takes it.
    Private Shared Sub Raise(cam As SimCamera, kind As Integer, eventId As Integer, deliver As Action(Of [Delegate], IntPtr))
        Dim targets As List(Of CameraRef)
        SyncLock Lock
            targets = cam.Sessions.ToList()
        End SyncLock
        For Each target As CameraRef In targets
            Dim r As CameraRef = target
            Enqueue(Sub()
                        Dim hook As Hook = r.Hooks(kind)
                        If r.SessionOpen AndAlso hook IsNot Nothing AndAlso hook.Handler IsNot Nothing AndAlso
                                (hook.Filter = &H100 * (kind + 1) OrElse hook.Filter = eventId) Then deliver(hook.Handler, hook.Context)
                    End Sub)
        Next
    End Sub

    Friend Shared Sub RaiseProperty(cam As SimCamera, eventId As Integer, propertyId As Integer)
        Raise(cam, 0, eventId, Sub(h, c) DirectCast(h, EDSDKTypes.EdsPropertyEventHandler)(eventId, propertyId, 0, c))
    End Sub

    ''' <summary>Object event; each session gets a fresh handle for the item.</summary>
    Friend Shared Sub RaiseObject(cam As SimCamera, eventId As Integer, itemPath As String)
        Raise(cam, 1, eventId, Sub(h, c) DirectCast(h, EDSDKTypes.EdsObjectEventHandler)(eventId, NewHandle(New DirRef(itemPath, False)), c))
    End Sub

    Friend Shared Sub RaiseState(cam As SimCamera, eventId As Integer, param As Integer)
        Raise(cam, 2, eventId, Sub(h, c) DirectCast(h, EDSDKTypes.EdsStateEventHandler)(eventId, param, c))
    End Sub

    ''' <summary>A shot: scene.jpg to DCIM/100CANON/IMG_nnnn.JPG, shutter counter + 1, object event.</summary>
    Friend Shared Function Shoot(cam As SimCamera) As UInteger
        Dim volumes As String() = cam.Volumes()
        If volumes.Length = 0 Then Return E.EDS_ERR_TAKE_PICTURE_NO_CARD_NG
        If Not File.Exists(cam.ScenePath) Then Return E.EDS_ERR_FILE_NOT_FOUND
        Dim folder As String = Path.Combine(volumes(0), "DCIM", "100CANON")
        Directory.CreateDirectory(folder)
        Dim last As Integer = 0
        For Each existing As String In Directory.GetFiles(folder, "IMG_*.JPG")
            Dim n As Integer
            If Integer.TryParse(Path.GetFileNameWithoutExtension(existing).Substring(4), n) Then last = Math.Max(last, n)
        Next
        Dim target As String = Path.Combine(folder, String.Format("IMG_{0:0000}.JPG", last + 1))
        File.Copy(cam.ScenePath, target)
        Dim counter As PropValue = Nothing, saveTo As PropValue = Nothing
        SyncLock Lock
            If cam.Props.TryGetValue(ShutterCounterId, counter) Then
                cam.Props(ShutterCounterId) = PropValue.FromInts(counter.DataType, counter.AsInt() + 1L)
            End If
            cam.Props.TryGetValue(&HB, saveTo)
        End SyncLock
        If counter IsNot Nothing Then RaiseProperty(cam, &H101, ShutterCounterId)
        RaiseObject(cam, If(saveTo IsNot Nothing AndAlso (saveTo.AsInt() And 2) <> 0, &H208, &H204), target)
        Return E.EDS_ERR_OK
    End Function

End Class

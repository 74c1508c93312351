Imports System.IO
Imports Xunit
Imports EDSAL

''' <summary>
''' The SDK class: starting the driver, the list of connected cameras with its plug and unplug
''' events, and the error codes.
''' </summary>
Public Class SdkTests

    <Fact>
    Public Sub StartsAndListsTheCameras()
        TestCameras.Camera()

        Assert.True(SDK.Initialized)
        Assert.Null(SDK.InitializationException)
        Assert.Equal(1, SDK.Cameras.Count)
        Assert.Equal("Camera A", SDK.Cameras(0).ToString())
        Assert.Matches("^\d+\.\d+\.\d+\.\d+$", SDK.Version)
        Dim Driver As String = Path.Combine(Path.GetDirectoryName(GetType(SDK).Assembly.Location), "EDSDK.dll")
        Assert.Equal(FileVersionInfo.GetVersionInfo(Driver).FileVersion, SDK.EDSDKVersion)
    End Sub

    <Fact>
    Public Sub APluggedCameraIsAddedOnceAndRemovedWithItsEvents()
        Dim First As Camera = TestCameras.Camera()
        Dim Added As New List(Of Camera)
        Dim Removing As Camera = Nothing, Removed As Camera = Nothing
        Dim CountWhileRemoving As Integer = -1
        Dim OnAdded As SDK.CameraAddedEventHandler = Sub(s, e) Added.Add(e.Camera)
        Dim OnRemoving As SDK.CameraRemovingEventHandler =
            Sub(s, e)
                CountWhileRemoving = SDK.Cameras.Count
                Removing = e.Camera
            End Sub
        Dim OnRemoved As SDK.CameraRemovedEventHandler = Sub(s, e) Removed = e.Camera
        AddHandler SDK.CameraAdded, OnAdded
        AddHandler SDK.CameraRemoving, OnRemoving
        AddHandler SDK.CameraRemoved, OnRemoved
        Try
            Dim Folder As String = MakeCamera(Root, "Camera B")
            Try
                ' SDK.Cameras lists a camera just before CameraAdded is raised for it: wait for both.
                Assert.True(WaitFor(Function() Find("Camera B") IsNot Nothing AndAlso Added.Count > 0))
                ' Camera A is listed again by the driver, but must not be added a second time.
                Assert.Equal(2, SDK.Cameras.Count)
                Assert.Equal({"Camera B"}, Added.Select(Function(c) c.ToString()))
                Assert.Same(First, SDK.Cameras(0))
            Finally
                Directory.Delete(Folder, True)
            End Try
            Assert.True(WaitFor(Function() Removed IsNot Nothing))
            Assert.Same(Added(0), Removing)
            Assert.Same(Added(0), Removed)
            Assert.Equal(2, CountWhileRemoving)
            Assert.Equal(1, SDK.Cameras.Count)
            Assert.Same(First, SDK.Cameras(0))
        Finally
            RemoveHandler SDK.CameraAdded, OnAdded
            RemoveHandler SDK.CameraRemoving, OnRemoving
            RemoveHandler SDK.CameraRemoved, OnRemoved
        End Try
    End Sub

    <Fact>
    Public Sub InitializedIsFalseWhenTheDriverCannotStart()
        Dim Missing As SdkPart = Isolated.Create(Of SdkPart)(Path.Combine(NewFolder(), "missing"))
        Assert.Equal("False SdkInitializationException", Missing.State())

        Dim NoCameras As SdkPart = Isolated.Create(Of SdkPart)(Nothing)
        Assert.Equal("True 0", NoCameras.State())
    End Sub

    <Fact>
    Public Sub ErrorCodesThrowWithTheirNames()
        SDK.ThrowOnError(0)
        Dim Thrown As Exception = Assert.Throws(Of Exception)(Sub() SDK.ThrowOnError(129))
        Assert.Equal("Error DEVICE_BUSY in camera object (Hex 81)", Thrown.Message)
        Thrown = Assert.Throws(Of Exception)(Sub() SDK.ThrowOnError(&HA102UI))
        Assert.Equal("Error OBJECT_NOTREADY in camera object (Hex A102)", Thrown.Message)

        Assert.Equal("PROPERTY_UNAVAILABLE", SDK.GetErrorDescription(80))
        Assert.Equal("999", SDK.GetErrorDescription(999))
    End Sub
End Class

''' <summary>The SDK of an AppDomain of its own, reporting how it started.</summary>
Public Class SdkPart
    Inherits Isolated

    ''' <summary>"False" and the initialization error's type, or "True" and the number of cameras.</summary>
    Public Function State() As String
        If Not SDK.Initialized Then Return "False " & SDK.InitializationException.GetType().Name
        Return "True " & SDK.Cameras.Count
    End Function
End Class

''' <summary>Finding, plugging and unplugging extra cameras under TestCameras.Root; waiting for events.</summary>
Public Module CameraHelpers
    ''' <summary>The listed camera of that folder name, or Nothing.</summary>
    Public Function Find(ByVal Name As String) As Camera
        Try
            Return SDK.Cameras.FirstOrDefault(Function(c) c.ToString() = Name)
        Catch Ex As InvalidOperationException
            ' The list changed while being read on the driver's thread.
            Return Nothing
        End Try
    End Function

    ''' <summary>Makes the camera folder Name and returns the camera once SDK.Cameras lists it.</summary>
    Public Function Plug(ByVal Name As String, Optional ByVal Text As String = Properties) As Camera
        MakeCamera(Root, Name, Text)
        Assert.True(WaitFor(Function() Find(Name) IsNot Nothing), Name & " was not added")
        Return Find(Name)
    End Function

    ''' <summary>Deletes the camera folder Name and waits until SDK.Cameras no longer lists it.</summary>
    Public Sub Unplug(ByVal Name As String)
        Dim Folder As String = Path.Combine(Root, Name)
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Assert.True(WaitFor(Function() Find(Name) Is Nothing), Name & " was not removed")
    End Sub

    ''' <summary>
    ''' Waits until the driver has delivered the events queued so far: a write queues one more
    ''' event behind them.
    ''' </summary>
    Public Sub Drain(ByVal Camera As Camera)
        Dim Done As Boolean = False
        Dim OnChange As Camera.DriveModeChangedEventHandler = Sub() Done = True
        AddHandler Camera.DriveModeChanged, OnChange
        Camera.DriveMode = Camera.DriveMode
        Assert.True(WaitFor(Function() Done))
        RemoveHandler Camera.DriveModeChanged, OnChange
    End Sub
End Module

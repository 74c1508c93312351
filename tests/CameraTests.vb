Imports System.Drawing
Imports System.IO
Imports Xunit
Imports EDSAL

''' <summary>
''' A camera's identity, its settings read and written on the camera, its Valid lists, the
''' driver's events as .NET events, live view and the UI lock.
''' </summary>
Public Class CameraTests
    ''' <summary>
    ''' Every test works on this camera and restores what it changes, because other tests assert the
    ''' defaults: the ISO code &amp;H48 and JPEG quality 8 checked in
    ''' CaptureSettingsRejectValuesOutsideTheirRange are the values
    ''' ChangesCaptureSettingsOnTheCamera puts back in its Finally block.
    ''' </summary>
    Private ReadOnly _Camera As Camera = TestCameras.Camera()
    ''' <summary>
    ''' EditProperty gets this folder together with a line's key and the line that replaces it, and
    ''' the tests then wait for the event that the change raises.
    ''' </summary>
    Private ReadOnly _Folder As String = Path.Combine(Root, "Camera A")

    ''' <summary>The camera's own value, as a number whatever its type.</summary>
    Private Function Read(ByVal Id As PropertyIDEnum) As Long
        ' CLng turns whatever GetProperty returns into Long, so assertions compare against Long
        ' literals such as &H58L. It is only meant for numeric properties, since a string or array
        ' value cannot be converted.
        Return CLng(_Camera.GetProperty(Id))
    End Function

    <Fact>
    Public Sub ReadsIdentityAndStatus()
        Assert.Equal("Test Camera", _Camera.Name)
        Assert.Equal(4242UL, _Camera.BodyID)
        Assert.Equal("Test Owner", _Camera.OwnerName)
        Assert.Equal("2.0.1", _Camera.FirmwareVersion)
        Assert.Equal(New Date(2025, 3, 4, 5, 6, 7), _Camera.DateTime)
        ' 100 in properties.txt, one more for each shot the other tests take.
        Assert.InRange(_Camera.ShutterCounter, 100L, 200L)
        ' The level is checked twice: through the Battery object, and then through
        ' SDK.GetIntegerProperty on the camera's native pointer, so the wrapper and the raw call
        ' must agree.
        Assert.Equal(75, _Camera.Battery.Level)
        Assert.Equal(2, _Camera.Battery.Quality)
        Assert.Equal(75, SDK.GetIntegerProperty(_Camera.Pointer, PropertyIDEnum.BatteryLevel))
    End Sub

    <Fact>
    Public Sub BatteryIsNothingOnTheACAdapter()
        ' Counts BatteryLevelChanged events. WaitFor polls this count because the event arrives
        ' after the edit, not during it.
        Dim Changes As Integer = 0
        Dim OnChange As Camera.BatteryLevelChangedEventHandler = Sub() Changes += 1
        AddHandler _Camera.BatteryLevelChanged, OnChange
        Try
            ' Replacing the numeric value with the string AC makes OnACAdapter True and Battery
            ' Nothing, instead of an object holding a level.
            EditProperty(_Folder, "0x8", "0x8 String AC")
            Assert.True(WaitFor(Function() Changes = 1))
            Assert.True(_Camera.OnACAdapter)
            Assert.Null(_Camera.Battery)
        Finally
            EditProperty(_Folder, "0x8", "0x8 UInt32 75")
            ' The restore's event is awaited but not asserted. A count of 2 means both the change
            ' and the restore have been seen before the handler is removed.
            WaitFor(Function() Changes = 2)
            RemoveHandler _Camera.BatteryLevelChanged, OnChange
        End Try
        ' This is checked after Finally, so it shows that Battery comes back as an object once the
        ' numeric value returns.
        Assert.Equal(75, _Camera.Battery.Level)
    End Sub

    <Fact>
    Public Sub WritesOwnerArtistAndCopyrightCutToTheirLength()
        ' Seventy capital letters cycling from A to Z (65 + i Mod 26, where Mod binds tighter than
        ' +). Each cut therefore leaves a checkable prefix; for example, 31 characters are A to Z
        ' followed by ABCDE.
        Dim Text As String = String.Concat(Enumerable.Range(0, 70).Select(Function(i) ChrW(65 + i Mod 26)))
        ' On the sample camera of the README's start command, as it ships.
        Dim Sample As Camera = Plug("Sample Camera", IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample Camera", "properties.txt")))
        Try
            Sample.OwnerName = Text
            Sample.Artist = Text
            Sample.Copyright = "(c) " & Text
            Assert.Equal(Text.Substring(0, 31), Sample.GetProperty(PropertyIDEnum.OwnerName))
            Assert.Equal(Text.Substring(0, 63), Sample.GetProperty(PropertyIDEnum.Artist))
            Assert.Equal(("(c) " & Text).Substring(0, 63), Sample.GetProperty(PropertyIDEnum.Copyright))
            ' The OwnerName property reads back the same cut value that GetProperty returns.
            Assert.Equal(Text.Substring(0, 31), Sample.OwnerName)
            ' A write that cannot be made reports an error, not 0.
            Assert.NotEqual(0UI, Sample.SetProperty(&H4UI, Nothing, 0))
        Finally
            ' Unplugged in Finally, so a failing assertion does not leave Sample Camera plugged in
            ' for other tests.
            Unplug("Sample Camera")
        End Try
    End Sub

    <Fact>
    Public Sub ChangesCaptureSettingsOnTheCamera()
        Try
            ' ISO takes a plain number and stores the camera's code: 400 is stored as &H58, and
            ' the getter turns it back into 400. The ISOSpeed enum setter below stores &H50 for
            ' ISO_200.
            _Camera.ISO = 400
            Assert.Equal(&H58L, Read(PropertyIDEnum.ISOSpeed))
            Assert.Equal(400, _Camera.ISO)
            _Camera.ISOSpeed = CameraISOSpeedEnum.ISO_200
            Assert.Equal(&H50L, Read(PropertyIDEnum.ISOSpeed))
            _Camera.DriveMode = DriveModeEnum.Continuous
            Assert.Equal(1L, Read(PropertyIDEnum.DriveMode))
            _Camera.MeteringMode = MeteringModeEnum.Spot
            Assert.Equal(1L, Read(PropertyIDEnum.MeteringMode))
            _Camera.AutofocusMode = AutoFocusModeEnum.AIServo
            Assert.Equal(1L, Read(PropertyIDEnum.AutofocusMode))
            _Camera.Aperture = ApertureValuesEnum.F8
            Assert.Equal(&H38L, Read(PropertyIDEnum.Aperture))
            _Camera.ShutterSpeed = ShutterSpeedEnum.Over250
            Assert.Equal(&H78L, Read(PropertyIDEnum.ShutterSpeed))
            _Camera.ExposureCompensation = ExposureCompensationEnum.Minus1
            Assert.Equal(&HF8L, Read(PropertyIDEnum.ExposureCompensation))
            _Camera.WhiteBalance = WhiteBalanceEnum.Cloudy
            Assert.Equal(2L, Read(PropertyIDEnum.WhiteBalance))
            _Camera.WhiteBalanceShiftAmberBlue = 3
            _Camera.WhiteBalanceShiftGreenMagenta = 5
            ' The two shift properties are written separately but land in one two-element
            ' property, with amber-blue first and green-magenta second.
            Assert.Equal({3, 5}, _Camera.GetProperty(PropertyIDEnum.WhiteBalanceShift))
            _Camera.JPEGQuality = 10
            Assert.Equal(10L, Read(PropertyIDEnum.JpegQuality))
            _Camera.SaveTarget = SaveToEnum.Both
            Assert.Equal(3L, Read(PropertyIDEnum.SaveToLocation))

            ' Everything is read back through the typed properties only after all writes are done,
            ' which shows that no later write disturbed an earlier one.
            Assert.Equal(CameraISOSpeedEnum.ISO_200, _Camera.ISOSpeed)
            Assert.Equal(DriveModeEnum.Continuous, _Camera.DriveMode)
            Assert.Equal(MeteringModeEnum.Spot, _Camera.MeteringMode)
            Assert.Equal(AutoFocusModeEnum.AIServo, _Camera.AutofocusMode)
            Assert.Equal(ApertureValuesEnum.F8, _Camera.Aperture)
            Assert.Equal(ShutterSpeedEnum.Over250, _Camera.ShutterSpeed)
            Assert.Equal(ExposureCompensationEnum.Minus1, _Camera.ExposureCompensation)
            Assert.Equal(WhiteBalanceEnum.Cloudy, _Camera.WhiteBalance)
            Assert.Equal(3UI, _Camera.WhiteBalanceShiftAmberBlue)
            Assert.Equal(5UI, _Camera.WhiteBalanceShiftGreenMagenta)
            Assert.Equal(10, _Camera.JPEGQuality)
            Assert.Equal(SaveToEnum.Both, _Camera.SaveTarget)
        Finally
            _Camera.ISOSpeed = CameraISOSpeedEnum.ISO_100
            _Camera.DriveMode = DriveModeEnum.SingleFrame
            _Camera.MeteringMode = MeteringModeEnum.Evaluative
            _Camera.AutofocusMode = AutoFocusModeEnum.OneShot
            _Camera.Aperture = ApertureValuesEnum.F5_6
            _Camera.ShutterSpeed = ShutterSpeedEnum.Over125
            _Camera.ExposureCompensation = ExposureCompensationEnum.Zero
            _Camera.WhiteBalance = WhiteBalanceEnum.Auto
            _Camera.WhiteBalanceShiftAmberBlue = 0
            _Camera.WhiteBalanceShiftGreenMagenta = 0
            _Camera.JPEGQuality = 8
            _Camera.SaveTarget = SaveToEnum.Camera
        End Try
    End Sub

    <Fact>
    Public Sub CaptureSettingsRejectValuesOutsideTheirRange()
        ' A number with no camera code throws ArgumentException, and the stored code stays &H48,
        ' the one written for ISO_100.
        Assert.Throws(Of ArgumentException)(Sub() _Camera.ISO = 123)
        Assert.Equal(&H48L, Read(PropertyIDEnum.ISOSpeed))
        ' Both 11 and -1 lie outside the accepted quality range and throw
        ' ArgumentOutOfRangeException; the stored 8 is left untouched.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() _Camera.JPEGQuality = 11)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() _Camera.JPEGQuality = -1)
        Assert.Equal(8L, Read(PropertyIDEnum.JpegQuality))

        ' The camera reports no valid ISO speed as 0xFFFFFFFF.
        Dim Changes As Integer = 0
        Dim OnChange As Camera.ISOSpeedChangedEventHandler = Sub() Changes += 1
        AddHandler _Camera.ISOSpeedChanged, OnChange
        Try
            EditProperty(_Folder, "0x402", "0x402 UInt32 0xFFFFFFFF")
            Assert.True(WaitFor(Function() Changes = 1))
            ' A raw 0xFFFFFFFF does not overflow the Integer ISO property; it reads as
            ' Integer.MaxValue.
            Assert.Equal(Integer.MaxValue, _Camera.ISO)
        Finally
            EditProperty(_Folder, "0x402", "0x402 UInt32 0x48")
            WaitFor(Function() Changes = 2)
            RemoveHandler _Camera.ISOSpeedChanged, OnChange
        End Try
    End Sub

    <Fact>
    Public Sub ListsValidValuesAndRefreshesThemOnADescChange()
        ' These lists follow the camera's desc lines. For ISO, the desc 0,0x48,0x58 (restored
        ' below) yields only ISO_100 and ISO_400, so code 0 does not appear in the list.
        Assert.Equal(New List(Of AEModeEnum) From {AEModeEnum.Program, AEModeEnum.ShutterSpeedPriority, AEModeEnum.AperturePriority, AEModeEnum.Manual}, _Camera.ValidAEModes)
        Assert.Equal(New List(Of CameraISOSpeedEnum) From {CameraISOSpeedEnum.ISO_100, CameraISOSpeedEnum.ISO_400}, _Camera.ValidISOSpeeds)
        Assert.Equal(New List(Of MeteringModeEnum) From {MeteringModeEnum.Spot, MeteringModeEnum.Evaluative}, _Camera.ValidMeteringModes)
        Assert.Equal(New List(Of ApertureValuesEnum) From {ApertureValuesEnum.F5_6, ApertureValuesEnum.F8}, _Camera.ValidApertureValues)
        Assert.Equal(New List(Of ShutterSpeedEnum) From {ShutterSpeedEnum.Over125, ShutterSpeedEnum.Over250}, _Camera.ValidShutterSpeeds)
        Assert.Equal(New List(Of ExposureCompensationEnum) From {ExposureCompensationEnum.Minus1, ExposureCompensationEnum.Zero, ExposureCompensationEnum.Plus1}, _Camera.ValidExposureCompensations)

        Dim Changes As Integer = 0
        Dim OnChange As Camera.ValidISOSpeedsChangedEventHandler = Sub() Changes += 1
        AddHandler _Camera.ValidISOSpeedsChanged, OnChange
        Try
            ' Replacing the desc raises ValidISOSpeedsChanged and the list is read again: the
            ' codes 0x48, 0x50 and 0x60 give ISO_100, ISO_200 and ISO_800.
            EditProperty(_Folder, "desc 0x402", "desc 0x402 0x48,0x50,0x60")
            Assert.True(WaitFor(Function() Changes = 1))
            Assert.Equal(New List(Of CameraISOSpeedEnum) From {CameraISOSpeedEnum.ISO_100, CameraISOSpeedEnum.ISO_200, CameraISOSpeedEnum.ISO_800}, _Camera.ValidISOSpeeds)
        Finally
            EditProperty(_Folder, "desc 0x402", "desc 0x402 0,0x48,0x58")
            WaitFor(Function() Changes = 2)
            RemoveHandler _Camera.ValidISOSpeedsChanged, OnChange
        End Try
        ' After the restore the list has two entries again, so it follows every desc change, not
        ' only the first one.
        Assert.Equal(New List(Of CameraISOSpeedEnum) From {CameraISOSpeedEnum.ISO_100, CameraISOSpeedEnum.ISO_400}, _Camera.ValidISOSpeeds)
    End Sub

    <Fact>
    Public Sub RaisesPropertyObjectAndStateEvents()
        ' Collects property ids only from events with id &H101, which is the id delivered when the
        ' owner name is written below.
        Dim Generic As New List(Of Integer)
        Dim OwnerChanges As Integer = 0
        Dim Created As DirectoryItemEventArgs = Nothing
        Dim OnGeneric As Camera.GenericPropertyEventEventHandler =
            Sub(s, e)
                If e.EventId = &H101 Then Generic.Add(e.PropertyId)
            End Sub
        Dim OnOwner As Camera.OwnerNameChangedEventHandler = Sub() OwnerChanges += 1
        Dim OnCreated As Camera.DirectoryItemCreatedEventHandler = Sub(s, e) Created = e
        AddHandler _Camera.GenericPropertyEvent, OnGeneric
        AddHandler _Camera.OwnerNameChanged, OnOwner
        AddHandler _Camera.DirectoryItemCreated, OnCreated
        Dim Shot As String = Nothing
        Try
            ' Writing the value the camera already holds still raises OwnerNameChanged, and also a
            ' generic &H101 event for property &H4.
            _Camera.OwnerName = "Test Owner"
            Assert.True(WaitFor(Function() OwnerChanges = 1))
            Assert.Contains(&H4, Generic)
            ' A change made on the camera's side raises the same event, and GetProperty then
            ' returns the new text.
            EditProperty(_Folder, "0x4", "0x4 String Dial Owner")
            Assert.True(WaitFor(Function() OwnerChanges = 2))
            Assert.Equal("Dial Owner", _Camera.GetProperty(PropertyIDEnum.OwnerName))

            ' TakePicture returns 0 on success. The new file arrives as DirectoryItemCreated
            ' carrying this camera, and its pointer is wrapped in EDSAL.File only to read the file
            ' name.
            Assert.Equal(0UI, _Camera.TakePicture())
            Assert.True(WaitFor(Function() Created IsNot Nothing))
            Assert.Same(_Camera, Created.Camera)
            Shot = New EDSAL.File(CType(Created.DirectoryItemPointer, IntPtr)).Name
            Assert.Matches("^IMG_\d{4}\.JPG$", Shot)
        Finally
            EditProperty(_Folder, "0x4", "0x4 String Test Owner")
            WaitFor(Function() OwnerChanges = 3)
            RemoveHandler _Camera.GenericPropertyEvent, OnGeneric
            RemoveHandler _Camera.OwnerNameChanged, OnOwner
            RemoveHandler _Camera.DirectoryItemCreated, OnCreated
            ' File.Delete does not throw for a missing file, so this cleanup runs even when the
            ' shot never arrived; otherwise shots would pile up in Camera A's card folder.
            If Shot IsNot Nothing Then IO.File.Delete(Path.Combine(_Folder, "CF", "DCIM", "100CANON", Shot))
        End Try

        ' Shutdown is raised when a plugged camera is unplugged, and e.Camera is the very object
        ' that was plugged in. This handler stays attached because the camera is gone afterwards.
        Dim Other As Camera = Plug("Camera B")
        Dim ShutDown As Boolean = False
        AddHandler Other.Shutdown, Sub(s, e) ShutDown = e.Camera Is Other
        Unplug("Camera B")
        Assert.True(WaitFor(Function() ShutDown))
    End Sub

    <Fact>
    Public Sub LiveViewDeliversFramesWithTheirZoomData()
        Dim Frame As LiveViewImage = Nothing
        Dim OnFrame As Camera.LiveViewImageChangedEventHandler =
            Sub(s, e)
                ' Only the first frame is kept, since later frames may arrive while the test is
                ' still reading this one.
                If Frame Is Nothing Then Frame = e.Image
            End Sub
        AddHandler _Camera.LiveViewImageChanged, OnFrame
        Try
            ' Both live view and the PC output device are switched on before waiting. The frame
            ' then decodes to the camera's 40x30 picture.
            _Camera.LiveViewEnabled = True
            _Camera.LiveViewDevice = LiveViewDeviceEnum.PC
            Assert.True(WaitFor(Function() Frame IsNot Nothing))
            Using Picture As Drawing.Image = Frame.GetImage()
                Assert.Equal(New Size(40, 30), Picture.Size)
            End Using
            ' ZoomReader is a fresh LiveViewImage on the same camera. Fill returns True once it
            ' has read a frame and exposes the zoom factor and the two positions it parsed.
            Dim Zoom As New ZoomReader(_Camera)
            Assert.True(Zoom.Fill())
            Assert.Equal(5, Zoom.Zoom)
            Assert.Equal(New Point(10, 20), Zoom.ZoomPosition)
            Assert.Equal(New Point(30, 40), Zoom.ImagePosition)
        Finally
            ' Restored in Finally because LiveViewGivesNoFrameWhileSwitchedOff expects live view
            ' to be off.
            _Camera.LiveViewDevice = LiveViewDeviceEnum.TFT
            _Camera.LiveViewEnabled = False
            RemoveHandler _Camera.LiveViewImageChanged, OnFrame
        End Try
    End Sub

    <Fact>
    Public Sub LiveViewGivesNoFrameWhileSwitchedOff()
        Assert.False(_Camera.LiveViewEnabled)
        ' With live view off, Fill on a new frame object returns False instead of throwing.
        Assert.False(New ZoomReader(_Camera).Fill())
    End Sub

    <Fact>
    Public Sub LocksTheUIAndEntersDirectTransfer()
        Try
            ' Both flags are cleared again in Finally, and the checks after it show that clearing
            ' them takes effect.
            _Camera.UILocked = True
            _Camera.InTransfer = True
            Assert.True(_Camera.UILocked)
            Assert.True(_Camera.InTransfer)
        Finally
            _Camera.UILocked = False
            _Camera.InTransfer = False
        End Try
        Assert.False(_Camera.UILocked)
        Assert.False(_Camera.InTransfer)
    End Sub

    <Fact>
    Public Sub AGoneCameraRefusesRequestsAndKeepsItsValues()
        ' The owner name is read while the camera is still plugged in; this is the value it must
        ' keep once it is gone.
        Dim Gone As Camera = Plug("Camera B")
        Assert.Equal("Test Owner", Gone.OwnerName)
        Unplug("Camera B")

        ' On an unplugged camera the setters neither throw nor take effect: both flags read False
        ' and the owner name keeps its last value.
        Gone.UILocked = True
        Gone.InTransfer = True
        Gone.OwnerName = "Nobody"
        Assert.False(Gone.UILocked)
        Assert.False(Gone.InTransfer)
        Assert.Equal("Test Owner", Gone.OwnerName)
    End Sub
End Class

''' <summary>A live-view frame that shows the zoom data Fill reads into its protected fields.</summary>
Public Class ZoomReader
    Inherits LiveViewImage

    ''' <summary>
    ''' Passes the camera to LiveViewImage, whose Fill sets the protected _Zoom, _ZoomPosition and
    ''' _ImagePosition fields that these properties expose.
    ''' </summary>
    Public Sub New(ByVal Camera As Camera)
        MyBase.New(Camera)
    End Sub

    Public ReadOnly Property Zoom As Integer
        Get
            Return _Zoom
        End Get
    End Property

    Public ReadOnly Property ZoomPosition As Point
        Get
            Return _ZoomPosition
        End Get
    End Property

    Public ReadOnly Property ImagePosition As Point
        Get
            Return _ImagePosition
        End Get
    End Property
End Class

Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports EDSAL

''' <summary>
''' EOSInfo's window over the stand-in's cameras. Form1 hands itself to SDK.SyncInvoke and never
''' takes itself back, so each case runs the window in an AppDomain of its own, with its own SDK
''' and camera folder, and hands plain values back to be checked here.
''' </summary>
Public Class EOSInfoTests

    ''' <summary>Form1 in its own AppDomain.</summary>
    Public Class Window
        Inherits Isolated

        ''' <summary>
        ''' The Form1 that Open creates and shows. Showing, Layout, Edit, ClickRefresh and Close all
        ''' read it, so Open must run before any of them.
        ''' </summary>
        Private _Form As EOSInfo.Form1
        ''' <summary>
        ''' Counts PropertyGrid1.Invalidated events through the handler that Open attaches.
        ''' ClickRefresh and InvalidationsDuring reset it to zero before the step they measure.
        ''' </summary>
        Private _Invalidated As Integer

        ''' <summary>Starts the SDK as Form1's Load does: on the window's thread, with its message loop.</summary>
        Public Overrides Sub StartSdk(ByVal Cameras As String)
            ' This Windows Forms context is made current on this thread before MyBase.StartSdk, so
            ' the SDK starts as it would under Form1's Load.
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
            MyBase.StartSdk(Cameras)
        End Sub

        ''' <summary>Shows Form1. When the start failed, closes the error dialog and returns what it showed.</summary>
        Public Function Open() As String()
            Dim Shown As String() = Nothing
            ' The timer starts before Show and stops after it, so Shown is filled only if a tick
            ' runs while Show is still running. That requires a message loop inside Show, such as
            ' the one of a dialog shown during the form's load.
            Dim Timer As New Timer With {.Interval = 50}
            AddHandler Timer.Tick, Sub()
                                       For Each OpenForm As Form In Application.OpenForms
                                           Dim Dialog As EOSInfo.ErrorDialog = TryCast(OpenForm, EOSInfo.ErrorDialog)
                                           If Dialog Is Nothing Then Continue For
                                           ' The timer is stopped first, so no later tick handles
                                           ' the same dialog again while this one is still being
                                           ' read and closed.
                                           Timer.Stop()
                                           ' This is read before the link is clicked. Shown(3) is
                                           ' "True" only if the details were hidden and became
                                           ' visible because of the click.
                                           Dim Collapsed As Boolean = Not Dialog.rtDetail.Visible
                                           ' LinkLabel offers no public click, so its protected
                                           ' OnLinkClicked is invoked by reflection with the first
                                           ' link. This raises LinkClicked the way a user's click
                                           ' would.
                                           GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(
                                               Dialog.lnkDetails, {New LinkLabelLinkClickedEventArgs(Dialog.lnkDetails.Links(0))})
                                           ' The order is fixed and the tests index into it: 0 is
                                           ' the title, 1 and 2 are what the dialog shows, 3 is
                                           ' whether the details opened, and 4 and 5 are the
                                           ' exception's message and formatted text to compare
                                           ' against.
                                           Shown = {Dialog.Text, Dialog.Message, Dialog.Details, (Collapsed AndAlso Dialog.rtDetail.Visible).ToString,
                                                    SDK.InitializationException.Message, EOSInfo.ExceptionManager.FormatException(SDK.InitializationException)}
                                           ' Closing the dialog lets Show continue and return.
                                           Dialog.cmdClose.PerformClick()
                                           Exit For
                                       Next
                                   End Sub
            Timer.Start()
            _Form = New EOSInfo.Form1
            ' The handler is attached before Show so that every invalidation of this grid is
            ' counted. Callers reset the count before the step they check.
            AddHandler _Form.PropertyGrid1.Invalidated, Sub() _Invalidated += 1
            _Form.Show()
            ' If no dialog appeared, Shown stays Nothing. A successful start therefore returns
            ' Nothing, which the tests assert.
            Timer.Stop()
            Return Shown
        End Function

        ''' <summary>What the grid shows: the camera's name, or "(status)" when the status label covers it.</summary>
        Public Function Showing() As String
            ' DoEvents first runs any messages already queued, such as camera events posted to the
            ' window, so the answer reflects them.
            Application.DoEvents()
            ' Child index 0 is the top of the z-order. The status label at index 0 therefore lies
            ' over the grid.
            If _Form.Controls.GetChildIndex(_Form.StatusLabel) = 0 Then
                Return If(_Form.PropertyGrid1.SelectedObject Is Nothing, "(status)", "(status over a camera)")
            End If
            ' The cast assumes the grid only ever holds an EDSAL Camera.
            Return If(_Form.PropertyGrid1.SelectedObject Is Nothing, "(nothing)", CType(_Form.PropertyGrid1.SelectedObject, Camera).Name)
        End Function

        Public Function WaitShowing(ByVal Expected As String) As String
            ' WaitFor's result is ignored. Showing is returned instead, so on a timeout the
            ' caller's Assert.Equal reports what was actually shown.
            TestCameras.WaitFor(Function() Showing() = Expected)
            Return Showing()
        End Function

        ''' <summary>The grid's rows, one flat list.</summary>
        Private Function Rows() As IEnumerable(Of GridItem)
            ' SelectedGridItem must not be Nothing. The code climbs from it to the root, whose
            ' GridItems are the top-level rows.
            Dim Root As GridItem = _Form.PropertyGrid1.SelectedGridItem
            Do While Root.Parent IsNot Nothing
                Root = Root.Parent
            Loop
            Return Root.GridItems.Cast(Of GridItem)
        End Function

        ''' <summary>The grid's rows, each as "Label=Value".</summary>
        Public Function Layout() As String()
            ' Convert.ToString turns a Nothing value into an empty string. For example, the Name
            ' row becomes "Name=Test Camera".
            Return Rows().Select(Function(Item) Item.Label & "=" & Convert.ToString(Item.Value)).ToArray()
        End Function

        ''' <summary>Sets a property as the grid does when it is edited.</summary>
        Public Sub Edit(ByVal Label As String, ByVal Value As Object)
            ' First throws if no row has this label. The value goes through the row's
            ' PropertyDescriptor, bypassing the grid's editor controls.
            Rows().First(Function(Item) Item.Label = Label).PropertyDescriptor.SetValue(_Form.PropertyGrid1.SelectedObject, Value)
        End Sub

        Public Function CameraValue(ByVal Id As PropertyIDEnum) As Object
            ' The camera is read directly, not through the grid, so a test can check that an edit
            ' actually reached it.
            Return SDK.Cameras(0).GetProperty(Id)
        End Function

        ''' <summary>Clicks Refresh; returns the times the grid was invalidated, to be painted with the values read then.</summary>
        Public Function ClickRefresh() As Integer
            ' The count is reset so it covers only this click. PerformClick runs the Refresh
            ' handler before returning.
            _Invalidated = 0
            _Form.RefreshButton.PerformClick()
            Return _Invalidated
        End Function

        ''' <summary>Times the grid was invalidated while Change ran, waiting for its events.</summary>
        Public Function InvalidationsDuring(ByVal Folder As String, ByVal Key As String, ByVal Line As String) As Integer
            ' A condition that never holds makes WaitFor pump messages for a full second. Events
            ' still pending from earlier steps are delivered before the count is reset.
            TestCameras.WaitFor(Function() False, 1)
            _Invalidated = 0
            TestCameras.EditProperty(Folder, Key, Line)
            ' This waits up to five seconds for the first invalidation. When none comes, it
            ' returns zero only after the full wait.
            TestCameras.WaitFor(Function() _Invalidated > 0, 5)
            Return _Invalidated
        End Function

        Public Function AboutBox() As String()
            Using About As New EOSInfo.AboutBox1
                About.Show()
                ' Collects the Text of each direct child control, to be joined by "|" so the test
                ' can match whole entries.
                Dim Shown As String() = About.Controls.Cast(Of Control).Select(Function(c) c.Text).ToArray()
                About.OKButton.PerformClick()
                ' Visible is read after the OK click, so "False" means the button closed the box.
                Return {About.Text, String.Join("|", Shown), About.Visible.ToString}
            End Using
        End Function

        Public Sub Close()
            _Form.Close()
        End Sub
    End Class

    ''' <summary>
    ''' Each call makes a new folder holding one "Camera A", so no two AppDomains share cameras.
    ''' </summary>
    Private Shared Function CameraFolder() As String
        Dim Folder As String = TestCameras.NewFolder()
        TestCameras.MakeCamera(Folder, "Camera A")
        Return Folder
    End Function

    <Fact>
    Public Sub ShowsTheFirstCamerasPropertiesAsTheDescriptorLaysThemOut()
        Dim Window As Window = Isolated.Create(Of Window)(CameraFolder())
        Assert.Null(Window.Open())
        Assert.Equal("Test Camera", Window.Showing())
        Dim Layout As String() = Window.Layout()
        ' The 21 properties that CameraTypeDescriptor.xml names, without category rows.
        Assert.Equal(21, Layout.Length)
        For Each Shown As String In {"Name=Test Camera", "BodyID=4242", "OwnerName=Test Owner", "FirmwareVersion=2.0.1", "ShutterCounter=100",
                                     "Battery.Level=75", "Battery.Quality=2", "OnACAdapter=False", "ISO=100", "DriveMode=SingleFrame", "Initialized=True"}
            Assert.Contains(Shown, Layout)
        Next
        Window.Close()
    End Sub

    <Fact>
    Public Sub WithNoCameraTheStatusLabelShows()
        ' Nothing leaves EDSDK_CAMERAS unset in the new domain; the test expects no camera and the
        ' status label on top.
        Dim Window As Window = Isolated.Create(Of Window)(Nothing)
        Assert.Null(Window.Open())
        Assert.Equal("(status)", Window.Showing())
        Window.Close()
    End Sub

    <Fact>
    Public Sub AFailedStartShowsTheErrorDialogWithItsDetails()
        ' The "missing" folder is never created; the test expects the SDK to fail to start on it.
        Dim Window As Window = Isolated.Create(Of Window)(Path.Combine(TestCameras.NewFolder(), "missing"))
        Dim Shown As String() = Window.Open()
        Assert.NotNull(Shown)
        Assert.Equal("EOSInfo Error", Shown(0))
        ' The dialog's message and details must equal the initialization exception's message and
        ' its formatted text.
        Assert.Equal(Shown(4), Shown(1))
        Assert.Equal(Shown(5), Shown(2))
        Assert.Contains("SdkInitializationException", Shown(5) & GetType(SdkInitializationException).Name)
        Assert.Equal("True", Shown(3))
        Window.Close()
    End Sub

    <Fact>
    Public Sub RefreshRereadsTheShownCamerasValues()
        Dim Folder As String = CameraFolder()
        Dim Window As Window = Isolated.Create(Of Window)(Folder)
        Window.Open()
        ' ISO turned on the camera raises no ShutterCounter event, so only Refresh shows it.
        TestCameras.EditProperty(Path.Combine(Folder, "Camera A"), "0x402", "0x402 UInt32 0x60")
        ' The test waits until the window's own domain reads the new value, so Refresh is sure to
        ' see it.
        Assert.True(TestCameras.WaitFor(Function() CUInt(Window.CameraValue(PropertyIDEnum.ISOSpeed)) = &H60UI))
        Assert.NotEqual(0, Window.ClickRefresh())
        Assert.Contains("ISO=800", Window.Layout())
        Window.Close()
    End Sub

    <Fact>
    Public Sub ACameraPluggedInOrUnpluggedChangesTheGrid()
        Dim Folder As String = TestCameras.NewFolder()
        Dim Window As Window = Isolated.Create(Of Window)(Folder)
        Window.Open()
        Assert.Equal("(status)", Window.Showing())
        Dim Camera As String = TestCameras.MakeCamera(Folder, "Camera A")
        Assert.Equal("Test Camera", Window.WaitShowing("Test Camera"))
        ' Deleting the camera folder recursively unplugs the camera.
        Directory.Delete(Camera, True)
        Assert.Equal("(status)", Window.WaitShowing("(status)"))
        Window.Close()
    End Sub

    <Fact>
    Public Sub AShutterCounterChangeRefreshesTheGrid()
        Dim Folder As String = CameraFolder()
        Dim Window As Window = Isolated.Create(Of Window)(Folder)
        Window.Open()
        Dim Camera As String = Path.Combine(Folder, "Camera A")
        ' The first call expects no invalidation, so it always waits the whole five-second timeout
        ' before returning zero.
        Assert.Equal(0, Window.InvalidationsDuring(Camera, "0x8", "0x8 UInt32 70"))
        Assert.NotEqual(0, Window.InvalidationsDuring(Camera, "0x422", "0x422 UInt32 101"))
        Assert.Contains("ShutterCounter=101", Window.Layout())
        Window.Close()
    End Sub

    <Fact>
    Public Sub ASettingEditedThroughTheGridReachesTheCamera()
        Dim Window As Window = Isolated.Create(Of Window)(CameraFolder())
        Window.Open()
        Window.Edit("DriveMode", DriveModeEnum.Continuous)
        Window.Edit("OwnerName", "New Owner")
        ' GetProperty returns the stored value, so the enum is compared as its UInt32 number.
        Assert.Equal(CUInt(DriveModeEnum.Continuous), Window.CameraValue(PropertyIDEnum.DriveMode))
        Assert.Equal("New Owner", Window.CameraValue(PropertyIDEnum.OwnerName))
        Window.Close()
    End Sub

    <Fact>
    Public Sub TheAboutBoxShowsTheProgramsNameAndVersion()
        ' The About box needs no camera, so this window is never opened or closed.
        Dim Window As Window = Isolated.Create(Of Window)(Nothing)
        Dim About As String() = Window.AboutBox()
        Assert.Equal("关于 EOSInfo", About(0))
        ' Wrapping both sides in "|" makes Contains match a whole control text, not part of one.
        Assert.Contains("|EOSInfo|", "|" & About(1) & "|")
        Assert.Contains("|版本 1.0.0.0|", "|" & About(1) & "|")
        Assert.Equal("False", About(2))
    End Sub
End Class

Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Camera folders for the driver stand-in. The SDK starts once per AppDomain and reads
''' EDSDK_CAMERAS then, so Root makes the folder and names it before any test touches the SDK.
''' </summary>
Public Module TestCameras
    Public Const Properties As String =
        "0x2 String Test Camera" & vbLf & "0x4 String Test Owner" & vbLf & "0x15 UInt32 4242" & vbLf &
        "0x7 String 2.0.1" & vbLf & "0x6 Time 2025-03-04 05:06:07" & vbLf & "0x422 UInt32 100" & vbLf &
        "0x8 UInt32 75" & vbLf & "0x10 UInt32 2" & vbLf & "0x100 UInt32 0x0013FF0F" & vbLf & "0x101 UInt32 8" & vbLf &
        "0x400 UInt32 2" & vbLf & "0x401 UInt32 0" & vbLf & "0x402 UInt32 0x48" & vbLf & "0x403 UInt32 3" & vbLf &
        "0x404 UInt32 0" & vbLf & "0x405 UInt32 0x30" & vbLf & "0x406 UInt32 0x70" & vbLf & "0x407 UInt32 0" & vbLf &
        "0x106 Int32 0" & vbLf & "0x108 Int32_Array 0,0" & vbLf & "0x40A UInt32 500" & vbLf & "0xB UInt32 1" & vbLf &
        "0x418 String Test Artist" & vbLf & "0x419 String Test Copyright" & vbLf &
        "0x500 UInt32 1" & vbLf & "0x501 UInt32 0" & vbLf & "0x507 Int32 5" & vbLf & "0x508 Point 10,20" & vbLf &
        "0x50B Point 30,40" & vbLf & "desc 0x400 0,1,2,3" & vbLf & "desc 0x402 0,0x48,0x58" & vbLf &
        "desc 0x403 1,3" & vbLf & "desc 0x405 0x30,0x38" & vbLf & "desc 0x406 0x70,0x78" & vbLf & "desc 0x407 0xF8,0,0x08" & vbLf

    Private _Root As String

    ''' <summary>The folder of this AppDomain's cameras, holding "Camera A" at first.</summary>
    Public ReadOnly Property Root As String
        Get
            If _Root Is Nothing Then
                _Root = NewFolder()
                MakeCamera(_Root, "Camera A")
                Environment.SetEnvironmentVariable("EDSDK_CAMERAS", _Root)
            End If
            Return _Root
        End Get
    End Property

    ''' <summary>The first connected camera, as EOSInfo and a library caller get it.</summary>
    Public Function Camera() As EDSAL.Camera
        Dim Folder As String = Root
        WaitFor(Function() EDSAL.SDK.Cameras.Count > 0)
        Return EDSAL.SDK.Cameras(0)
    End Function

    Public Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "eosinfo-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>
    ''' Makes a camera folder: properties.txt (Properties unless another text is given), a 40x30
    ''' scene.jpg, and card CF holding DCIM/100CANON/IMG_0001.JPG. Returns the folder.
    ''' </summary>
    Public Function MakeCamera(ByVal Parent As String, ByVal Name As String, Optional ByVal Text As String = Properties) As String
        Dim Folder As String = Path.Combine(NewFolder(), Name)
        Dim Card As String = Path.Combine(Folder, "CF", "DCIM", "100CANON")
        Directory.CreateDirectory(Card)
        File.WriteAllText(Path.Combine(Folder, "properties.txt"), Text)
        Using Scene As New Bitmap(40, 30)
            Using g As Graphics = Graphics.FromImage(Scene)
                g.Clear(Color.FromArgb(200, 40, 20))
            End Using
            Scene.Save(Path.Combine(Folder, "scene.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        File.Copy(Path.Combine(Folder, "scene.jpg"), Path.Combine(Card, "IMG_0001.JPG"))
        ' Made in a folder of its own and moved in when complete, so the stand-in never sees a
        ' half-made camera, nor one under another name.
        Directory.Move(Folder, Path.Combine(Parent, Name))
        Return Path.Combine(Parent, Name)
    End Function

    ''' <summary>Replaces the line of properties.txt that starts with Key, as a dial turned on the camera would.</summary>
    Public Sub EditProperty(ByVal Folder As String, ByVal Key As String, ByVal Line As String)
        Dim FileName As String = Path.Combine(Folder, "properties.txt")
        Dim Lines As String() = File.ReadAllLines(FileName)
        For i As Integer = 0 To Lines.Length - 1
            If Lines(i).StartsWith(Key & " ") Then Lines(i) = Line
        Next
        ' Written beside and moved in whole, so the stand-in never reads a half-written file.
        File.WriteAllLines(FileName & ".new", Lines)
        File.Replace(FileName & ".new", FileName, Nothing)
    End Sub

    ''' <summary>Pumps the message queue until Condition holds; False after Seconds.</summary>
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 10) As Boolean
        Dim Deadline As Date = Date.Now.AddSeconds(Seconds)
        Do Until Condition()
            If Date.Now > Deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function
End Module

''' <summary>
''' A test part that runs in an AppDomain of its own, whose SDK starts on another EDSDK_CAMERAS.
''' </summary>
Public MustInherit Class Isolated
    Inherits MarshalByRefObject

    ''' <summary>Makes T in a new AppDomain and starts that domain's SDK on Cameras (Nothing: unset).</summary>
    Public Shared Function Create(Of T As Isolated)(ByVal Cameras As String) As T
        Dim Folder As String = TestCameras.Root
        Dim Domain As AppDomain = AppDomain.CreateDomain(GetType(T).Name, Nothing, AppDomain.CurrentDomain.SetupInformation)
        Dim Part As T = CType(Domain.CreateInstanceFromAndUnwrap(GetType(T).Assembly.Location, GetType(T).FullName), T)
        Part.StartSdk(Cameras)
        Return Part
    End Function

    Public Overridable Sub StartSdk(ByVal Cameras As String)
        Dim Before As String = Environment.GetEnvironmentVariable("EDSDK_CAMERAS")
        Environment.SetEnvironmentVariable("EDSDK_CAMERAS", Cameras)
        Try
            Dim Started As Boolean = EDSAL.SDK.Initialized
        Finally
            Environment.SetEnvironmentVariable("EDSDK_CAMERAS", Before)
        End Try
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

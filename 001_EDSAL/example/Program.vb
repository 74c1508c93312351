Imports EDSAL

''' <summary>
''' Uses EDSAL as a caller would: lists the connected cameras, takes a picture with the first one
''' and stores it in the folder given on the command line.
''' </summary>
Module Program
    Private _ShotPath As String
    Private _ShotSize As Integer

    Function Main(ByVal Args As String()) As Integer
        If Not SDK.Initialized Then
            Console.WriteLine("The camera driver did not start: {0}", SDK.InitializationException.Message)
            Return 1
        End If
        Console.WriteLine("EDSAL {0}, EDSDK {1}, {2} camera(s)", SDK.Version, SDK.EDSDKVersion, SDK.Cameras.Count)
        For Each Camera As Camera In SDK.Cameras
            Console.WriteLine("{0}: owner {1}, firmware {2}, {3} shots taken", Camera.Name, Camera.OwnerName, Camera.FirmwareVersion, Camera.ShutterCounter)
        Next
        If SDK.Cameras.Count = 0 OrElse Args.Length = 0 Then
            SDK.Terminate()
            Return 0
        End If

        Dim First As Camera = SDK.Cameras(0)
        First.SaveTarget = SaveToEnum.Host
        First.TransferFolder = Args(0)
        First.TransferDisposition = TransferDispositionEnum.Store
        AddHandler First.TransferRequested, AddressOf TransferRequested
        First.TakePicture()

        ' Store raises no event once the file is written, so wait for it to reach its full size.
        Dim Deadline As Date = Date.Now.AddSeconds(10)
        Do Until _ShotPath IsNot Nothing AndAlso IO.File.Exists(_ShotPath) AndAlso New IO.FileInfo(_ShotPath).Length >= _ShotSize
            If Date.Now > Deadline Then
                Console.WriteLine("No picture arrived.")
                SDK.Terminate()
                Return 1
            End If
            Threading.Thread.Sleep(100)
        Loop
        Console.WriteLine("The shot went to {0}", _ShotPath)
        SDK.Terminate()
        Return 0
    End Function

    Private Sub TransferRequested(ByVal sender As Object, ByVal e As TransferRequestedEventArgs)
        _ShotSize = e.File.Size
        _ShotPath = IO.Path.Combine(CType(sender, Camera).TransferFolder, e.File.Name)
    End Sub
End Module

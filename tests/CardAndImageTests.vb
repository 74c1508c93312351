Imports System.Drawing
Imports System.IO
Imports System.Text
Imports Xunit
Imports EDSAL

''' <summary>
''' Shots and their transfer, the card's volumes, folders and files, and photo files opened from
''' disk: their metadata, pixels and conversion.
''' </summary>
Public Class CardAndImageTests
    Private ReadOnly _Camera As Camera = TestCameras.Camera()
    Private ReadOnly _Folder As String = Path.Combine(Root, "Camera A")
    ''' <summary>
    ''' Every file announced by TransferRequested, whether or not it was transferred afterwards.
    ''' WithHostShots deletes each of them from the card folder.
    ''' </summary>
    Private ReadOnly _Requested As New List(Of EDSAL.File)
    ''' <summary>
    ''' Files whose transfer finished. In these tests only the Memory disposition adds to it; Store
    ''' and refused requests do not.
    ''' </summary>
    Private ReadOnly _Completed As New List(Of EDSAL.File)
    ''' <summary>
    ''' When True, OnRequested refuses the request itself. This is how a Memory transfer gets
    ''' cancelled from the handler side.
    ''' </summary>
    Private _CancelInHandler As Boolean

    Private Sub OnRequested(ByVal Sender As Object, ByVal e As TransferRequestedEventArgs)
        e.Cancel = _CancelInHandler
        _Requested.Add(CType(e.File, EDSAL.File))
    End Sub

    Private Sub OnCompleted(ByVal Sender As Object, ByVal e As FileEventArgs)
        _Completed.Add(e.File)
    End Sub

    ''' <summary>Takes shots sent to the host with the given disposition; restores the camera after Test.</summary>
    Private Sub WithHostShots(ByVal Disposition As TransferDispositionEnum, ByVal Target As String, ByVal Test As Action)
        ' The handlers are attached before the camera is switched to host saving, so no shot taken
        ' by Test is missed.
        AddHandler _Camera.TransferRequested, AddressOf OnRequested
        AddHandler _Camera.TransferCompleted, AddressOf OnCompleted
        Try
            _Camera.SaveTarget = SaveToEnum.Host
            _Camera.TransferDisposition = Disposition
            _Camera.TransferFolder = Target
            Test()
        Finally
            _Camera.SaveTarget = SaveToEnum.Camera
            _Camera.TransferDisposition = TransferDispositionEnum.Manual
            _Camera.TransferFolder = Nothing
            ' Drain is called while the handlers are still attached, after the camera has been set
            ' back to saving on itself.
            Drain(_Camera)
            RemoveHandler _Camera.TransferRequested, AddressOf OnRequested
            RemoveHandler _Camera.TransferCompleted, AddressOf OnCompleted
            ' Each announced name is deleted from Camera A's card folder. File.Delete does not
            ' throw when the file is not there.
            For Each Shot As EDSAL.File In _Requested
                IO.File.Delete(Path.Combine(_Folder, "CF", "DCIM", "100CANON", Shot.Name))
            Next
        End Try
    End Sub

    ''' <summary>A file's bytes, also while the library still holds it open for writing.</summary>
    Private Shared Function ReadShared(ByVal FileName As String) As Byte()
        ' Returns an empty array instead of throwing, so a polling caller comparing with
        ' SequenceEqual simply gets False until the file appears.
        If Not IO.File.Exists(FileName) Then Return New Byte() {}
        ' FileShare.ReadWrite Or FileShare.Delete lets this read succeed while another handle
        ' still has the file open for writing or deleting.
        Using Stream As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete), Copy As New MemoryStream()
            Stream.CopyTo(Copy)
            Return Copy.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub TakesAPictureIntoMemoryOrIntoTheTransferFolder()
        ' Each shot of the test camera carries the bytes of scene.jpg, so both transfers are
        ' compared against it.
        Dim Scene As Byte() = IO.File.ReadAllBytes(Path.Combine(_Folder, "scene.jpg"))
        Dim Target As String = NewFolder()
        WithHostShots(TransferDispositionEnum.Memory, Target,
            Sub()
                Assert.Equal(0UI, _Camera.TakePicture())
                Assert.True(WaitFor(Function() _Completed.Count = 1))
                Assert.Equal(Scene, _Completed(0).Bytes)

                ' With Store the second shot is written into Target under its requested name. The
                ' wait polls the file's content as well, because the file may still be growing
                ' while it is written.
                _Camera.TransferDisposition = TransferDispositionEnum.Store
                Assert.Equal(0UI, _Camera.TakePicture())
                Assert.True(WaitFor(Function() _Requested.Count = 2 AndAlso
                    ReadShared(Path.Combine(Target, _Requested(1).Name)).SequenceEqual(Scene)))
                ' Store raises no TransferCompleted, so the count stays at 1 from the first shot.
                Assert.Equal(1, _Completed.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub ATransferCancelledOrLeftToTheCallerTransfersNothing()
        Dim Target As String = NewFolder()
        WithHostShots(TransferDispositionEnum.Cancel, Target,
            Sub()
                ' Three ways of transferring nothing: Cancel; Manual, which leaves the transfer to
                ' a caller who does nothing here; and Memory refused by the handler setting
                ' e.Cancel.
                For Each Disposition As TransferDispositionEnum In {TransferDispositionEnum.Cancel, TransferDispositionEnum.Manual, TransferDispositionEnum.Memory}
                    _Camera.TransferDisposition = Disposition
                    _CancelInHandler = (Disposition = TransferDispositionEnum.Memory)
                    ' Before is taken for each shot, so each pass waits for exactly one new
                    ' request.
                    Dim Before As Integer = _Requested.Count
                    _Camera.TakePicture()
                    Assert.True(WaitFor(Function() _Requested.Count = Before + 1))
                    Drain(_Camera)
                Next
                ' No disposition completed a transfer, filled Bytes or wrote anything into Target.
                Assert.Empty(_Completed)
                Assert.All(_Requested, Sub(f) Assert.Null(f.Bytes))
                Assert.Empty(Directory.GetFileSystemEntries(Target))
            End Sub)
    End Sub

    <Fact>
    Public Sub ListsACardAndFormatsIt()
        ' Camera C has its own card folder, so formatting it does not touch Camera A's files.
        Dim Card As Camera = Plug("Camera C")
        Try
            Assert.Equal(1, Card.Volumes.Count)
            Dim Volume As Volume = Card.Volumes(0)
            Assert.Equal("CF", Volume.Label)
            Assert.Equal(Volume.StorageTypeEnum.CompactFlash, Volume.StorageType)
            Assert.Equal(SDK.AccessEnum.ReadWrite, Volume.Access)
            Dim Dcim As Folder = Assert.Single(Volume.Folders)
            Assert.Equal("DCIM", Dcim.Name)
            Dim Shots As Folder = Assert.Single(Dcim.Folders)
            Assert.Equal("100CANON", Shots.Name)
            Assert.Equal({"IMG_0001.JPG"}, Shots.Files.Select(Function(f) f.Name))

            ' Format empties the CF folder on disk, including its subfolders.
            Volume.Format()
            Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(Root, "Camera C", "CF")))
        Finally
            Unplug("Camera C")
        End Try
    End Sub

    <Fact>
    Public Sub DownloadsACardFileToMemoryAndToAFile()
        Dim Original As Byte() = IO.File.ReadAllBytes(Path.Combine(_Folder, "CF", "DCIM", "100CANON", "IMG_0001.JPG"))
        Dim Shot As EDSAL.File = _Camera.Volumes(0).Folders(0).Folders(0).Files.First(Function(f) f.Name = "IMG_0001.JPG")

        Shot.Transfer()
        Assert.Equal(Original, Shot.Bytes)
        ' The thumbnail keeps the full 40x30 scene. SimImage.Thumbnail scales by Min(1.0,
        ' Min(160/40, 120/30)) = 1, so a picture this small is neither shrunk nor enlarged.
        AssertScene(Shot.DownloadThumbnail().GetBitmap())

        Dim Target As String = Path.Combine(NewFolder(), "copy.jpg")
        Shot.Transfer(Target)
        Assert.Equal(Target, Shot.Path)
        Assert.Equal(Original, ReadShared(Target))

        ' A second transfer lets go of the first file, and so does a failed one of its own.
        Dim Second As String = Path.Combine(NewFolder(), "copy.jpg")
        ' After a second transfer to another place, opening the first target with FileShare.None
        ' only succeeds if no handle on it is left.
        Shot.Transfer(Second)
        IO.File.Open(Target, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        Dim Card As String = Path.Combine(_Folder, "CF", "DCIM", "100CANON", "IMG_0001.JPG")
        ' Moving the card file away makes the next transfer fail. Assert.Throws(Of Exception)
        ' matches the exact type, so the library must throw a plain Exception here.
        IO.File.Move(Card, Card & ".away")
        Try
            Assert.Throws(Of Exception)(Sub() Shot.Transfer(Target))
            ' Even the failed transfer aimed at Target leaves no handle open on it.
            IO.File.Open(Target, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
            Assert.Throws(Of Exception)(Function() Shot.DownloadThumbnail())
        Finally
            ' Moved back in Finally because other tests read IMG_0001.JPG from this folder.
            IO.File.Move(Card & ".away", Card)
        End Try
    End Sub

    <Fact>
    Public Sub OpensAPhotoAndReadsItsMetadataAndPixels()
        Dim FileName As String = Path.Combine(NewFolder(), "photo.jpg")
        IO.File.WriteAllBytes(FileName, ExifJpeg(Color.FromArgb(200, 40, 20)))
        Dim Photo As New EDSAL.File(FileName)

        ' Model (Exif Cam) becomes CameraName and Make (Exif Maker) becomes Manufacturer.
        ' Orientation 6 reads as RotatedRight, and GPS tag 1 is reported as GPSLatitudeRef.
        Assert.Equal("Exif Cam", Photo.Image.CameraName)
        Assert.Equal("Exif Maker", Photo.Image.Manufacturer)
        Assert.Equal(New Date(2024, 5, 1, 10, 30, 0), Photo.Image.DateTime)
        Assert.Equal(EDSAL.Image.OrientationEnum.RotatedRight, Photo.Image.Orientation)
        Assert.Equal("N", Photo.Image.GPS.GPSLatitudeRef)
        Assert.Equal("Exif Lens", Photo.Image.Lens.Name)
        ' The Flash value 1 has bit 0 set and bit &H40 clear, so the flash fired without red-eye
        ' reduction.
        Assert.True(Photo.Image.Flash.On)
        Assert.False(Photo.Image.Flash.RedEye)
        Dim Lens As EDSAL.Lens = Photo.Image.Lens
        ' FocalLength 50/1 plus the first two rationals of LensSpecification, 24/1 and 70/1, give
        ' the three lengths. Since wide and tele differ, the lens is not prime.
        Assert.Equal({50UI, 24UI, 70UI}, {Lens.FocalLength, Lens.FocalLengthWide, Lens.FocalLengthTele})
        Assert.False(Lens.Prime)
        Assert.Equal(400, Photo.Image.ISO)
        ' ExposureTime 1/250 gives 0.004. ExposureBiasValue is a signed rational whose halves are
        ' read as signed 32-bit numbers, so -1/3 stays negative.
        Assert.Equal(0.004, Photo.Image.ShutterSpeed, 6)
        Assert.Equal(-1 / 3, Photo.Image.ExposureCompensation, 6)

        Dim Info As EDSDKTypes.EdsImageInfo = Photo.Image.GetInfo()
        ' The data has no row padding here: a 40-pixel row is 120 bytes, already a multiple of 4,
        ' so the total is 40*30*3 = 3600.
        Assert.Equal({40, 30, 3}, {CInt(Info.width), CInt(Info.height), CInt(Info.numOfComponents)})
        Assert.Equal(40 * 30 * 3, Photo.Image.GetImageData().Length)
        AssertScene(Photo.Image.GetBitmap())
        AssertScene(Photo.Image.GetImage())
    End Sub

    <Fact>
    Public Sub ReadsThePixelsOfAPhotoWhoseRowsArePadded()
        Dim FileName As String = Path.Combine(NewFolder(), "photo.png")
        ' At 41 pixels wide each row holds 123 bytes of samples, and Render pads it to 124 ((123 +
        ' 3) And Not 3). Row 1 therefore starts at byte 124, not 123, and row 29 at 3596, not
        ' 3567; a reader ignoring the padding would show shifted channels there.
        Using Picture As New Bitmap(41, 30)
            Using g As Graphics = Graphics.FromImage(Picture)
                g.Clear(Color.FromArgb(200, 40, 20))
            End Using
            Picture.Save(FileName, Imaging.ImageFormat.Png)
        End Using
        Dim Photo As New EDSAL.File(FileName)
        ' Both GetImage3 and GetImage9 on the full view must step over the padded rows.
        For Each Picture As Bitmap In {Photo.Image.GetImage3(), Photo.Image.GetImage9(EDSDKTypes.EdsImageSource.kEdsImageSrc_FullView)}
            Assert.Equal(New Size(41, 30), Picture.Size)
            For Each Row As Integer In {0, 1, 29}
                Assert.Equal(Color.FromArgb(200, 40, 20).ToArgb(), Picture.GetPixel(0, Row).ToArgb())
            Next
        Next
    End Sub

    ''' <summary>A picture of the 40x30 test scene, coloured (200, 40, 20).</summary>
    Private Shared Sub AssertScene(ByVal Picture As Drawing.Image)
        Assert.Equal(New Size(40, 30), Picture.Size)
        ' Only the first pixel: libgdiplus steps 4 bytes a pixel through a 24-bit bitmap made on memory.
        Dim First As Color = CType(Picture, Bitmap).GetPixel(0, 0)
        ' Ranges of about 20 around (200, 40, 20) leave room for JPEG compression.
        Assert.InRange(First.R, 180, 220)
        Assert.InRange(First.G, 20, 60)
        Assert.InRange(First.B, 0, 40)
    End Sub

    <Fact>
    Public Sub ConvertsARawFileToATiffBesideIt()
        Dim Folder As String = NewFolder()
        Dim Raw As String = Path.Combine(Folder, "IMG_0042.CR2")
        IO.File.Copy(Path.Combine(_Folder, "scene.jpg"), Raw)

        Dim Profile As String = Path.Combine(Folder, "sRGB.icc")
        IO.File.WriteAllBytes(Profile, New Byte(127) {})
        ' A source that does not exist returns False and leaves no .tif behind. The existing
        ' source is converted to a file with the same base name in the same folder.
        Assert.False(EDSAL.Camera.Convert_RAW_2_TIF(Path.Combine(Folder, "IMG_0043.CR2"), Profile, 0, 0))
        Assert.False(IO.File.Exists(Path.Combine(Folder, "IMG_0043.tif")))
        Assert.True(EDSAL.Camera.Convert_RAW_2_TIF(Raw, Profile, 0, 0))

        ' The result really is TIFF-encoded and keeps the 40x30 size.
        Using Tiff As Drawing.Image = Drawing.Image.FromFile(Path.Combine(Folder, "IMG_0042.tif"))
            Assert.Equal(Imaging.ImageFormat.Tiff, Tiff.RawFormat)
            Assert.Equal(New Size(40, 30), Tiff.Size)
        End Using
    End Sub

    ''' <summary>
    ''' A 40x30 JPEG of one colour with EXIF tags: Make, Model, Orientation 6, ExposureTime 1/250,
    ''' ISO 400, DateTimeOriginal, ExposureBiasValue -1/3, Flash fired (no red-eye), FocalLength 50,
    ''' LensSpecification 24-70, LensModel and GPSLatitudeRef "N", in an APP1 segment made by hand.
    ''' </summary>
    Private Shared Function ExifJpeg(ByVal Fill As Color) As Byte()
        Dim Plain As Byte()
        Using Picture As New Bitmap(40, 30), Stream As New MemoryStream()
            Using g As Graphics = Graphics.FromImage(Picture)
                g.Clear(Fill)
            End Using
            Picture.Save(Stream, Imaging.ImageFormat.Jpeg)
            Plain = Stream.ToArray()
        End Using
        ' ASCII values end in a NUL, which EXIF counts in an ASCII tag's length.
        Dim Ascii = Function(Text As String) Encoding.ASCII.GetBytes(Text & ChrW(0))
        ' Each Integer becomes 4 little-endian bytes, numerator first, so {1, 250} is one
        ' RATIONAL; negative numerators serve the SRATIONAL tags.
        Dim Rationals = Function(Values As Integer()) Values.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
        ' IFD0 at 8; the Exif and GPS IFDs follow it, so their offsets need IFD0's length first.
        Dim Ifd0 = Function(ExifAt As Integer, GpsAt As Integer) Ifd(8,
            {&H10F, 2, Ascii("Exif Maker")}, {&H110, 2, Ascii("Exif Cam")},
            {&H112, 3, BitConverter.GetBytes(6US)},
            {&H8769, 4, BitConverter.GetBytes(ExifAt)}, {&H8825, 4, BitConverter.GetBytes(GpsAt)})
        ' IFD0 is first built with offsets 0 only to measure it; its length cannot change with the
        ' offsets, since they sit inside the entries. Five entries take 2 + 60 + 4 = 66 bytes, and
        ' the two padded ASCII values add 12 and 10, so ExifAt0 = 8 + 88 = 96.
        Dim ExifAt0 As Integer = 8 + Ifd0(0, 0).Length
        Dim ExifIfd As Byte() = Ifd(ExifAt0, {&H829A, 5, Rationals({1, 250})}, {&H8827, 3, BitConverter.GetBytes(400US)},
            {&H9003, 2, Ascii("2024:05:01 10:30:00")}, {&H9204, 10, Rationals({-1, 3})},
            {&H9209, 3, BitConverter.GetBytes(1US)}, {&H920A, 5, Rationals({50, 1})},
            {&HA432, 5, Rationals({24, 1, 70, 1, 4, 1, 4, 1})}, {&HA434, 2, Ascii("Exif Lens")})
        ' The GPS IFD starts where the Exif IFD ends. Like every offset here, its offset is
        ' counted from the start of the TIFF header.
        Dim GpsIfd As Byte() = Ifd(ExifAt0 + ExifIfd.Length, {&H0, 1, New Byte() {2, 2, 0, 0}}, {&H1, 2, Ascii("N")})
        ' A little-endian TIFF header whose first IFD is at offset 8, right after these eight
        ' bytes.
        Dim Tiff As Byte() = {&H49, &H49, 42, 0, 8, 0, 0, 0}
        ' IFD0 is rebuilt with the real offsets. It keeps the measured length, so the later IFDs
        ' land exactly where they were placed.
        Tiff = Tiff.Concat(Ifd0(ExifAt0, ExifAt0 + ExifIfd.Length)).Concat(ExifIfd).Concat(GpsIfd).ToArray()
        ' The APP1 length counts its own two bytes and the six identifier bytes ahead of the TIFF
        ' data, but not the two-byte marker.
        Dim Length As Integer = 2 + 6 + Tiff.Length
        Dim App1 As Byte() = {&HFF, &HE1, CByte(Length >> 8), CByte(Length And &HFF), &H45, &H78, &H69, &H66, 0, 0}
        ' APP1 is inserted right after the two-byte start-of-image marker, ahead of every segment
        ' the encoder wrote.
        Return Plain.Take(2).Concat(App1).Concat(Tiff).Concat(Plain.Skip(2)).ToArray()
    End Function

    ''' <summary>
    ''' A little-endian TIFF IFD placed at Start: entries of tag, type and value bytes (the count
    ''' follows from the type); values over 4 bytes go after the IFD.
    ''' </summary>
    Private Shared Function Ifd(ByVal Start As Integer, ParamArray Entries As Object()()) As Byte()
        ' Entries go to Stream, while values too long for an entry collect in Data, which is
        ' appended after the next-IFD offset.
        Using Stream As New MemoryStream(), Writer As New BinaryWriter(Stream), Data As New MemoryStream()
            Writer.Write(CUShort(Entries.Length))
            For Each Entry As Object() In Entries
                Dim Value As Byte() = CType(Entry(2), Byte())
                ' Bytes per count unit by TIFF type: SHORT 2, LONG and SLONG 4, RATIONAL and
                ' SRATIONAL 8, all others 1. LensSpecification's 32 bytes therefore give a count
                ' of 4.
                Dim Width As Integer = {1, 1, 1, 2, 4, 8, 1, 1, 1, 4, 8}(CInt(Entry(1)))
                Writer.Write(CUShort(Entry(0)))
                Writer.Write(CUShort(Entry(1)))
                Writer.Write(Value.Length \ Width)
                ' Values of up to 4 bytes sit inside the entry, left-aligned and padded with
                ' zeros; Orientation's 2 bytes, for example, are followed by 2 zeros.
                If Value.Length <= 4 Then
                    Writer.Write(Value)
                    Writer.Write(New Byte(3 - Value.Length) {})
                Else
                    ' The value's offset is the IFD start, plus 2 for the count field, plus 12 per
                    ' entry, plus 4 for the next-IFD offset, plus the bytes already in Data. For
                    ' IFD0 at 8 with 5 entries, the first value lands at 74.
                    Writer.Write(Start + 2 + 12 * Entries.Length + 4 + CInt(Data.Length))
                    Data.Write(Value, 0, Value.Length)
                    ' Odd-length values are padded so the next value starts at an even offset.
                    If Data.Length Mod 2 = 1 Then Data.WriteByte(0)
                End If
            Next
            ' A zero next-IFD offset ends the chain of IFDs.
            Writer.Write(0)
            Writer.Write(Data.ToArray())
            Return Stream.ToArray()
        End Using
    End Function
End Class

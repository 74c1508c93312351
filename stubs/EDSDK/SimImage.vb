' STAND-IN for the camera maker's driver SDK (native EDSDK), NOT the real one.
' Image references: a picture decoded with System.Drawing (a JPEG, PNG or TIFF stands in for a
' RAW file) and the properties read from its EXIF tags.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports DT = EDSDKTypes.EdsDataType

''' <summary>An image handle's object.</summary>
Friend Class SimImage
    Friend ReadOnly Bitmap As Bitmap
    ''' <summary>Properties from EXIF, plus the values written to the image. Guarded by Device.Lock.</summary>
    Friend ReadOnly Props As New Dictionary(Of Integer, PropValue)

    Private Sub New(bitmap As Bitmap)
        Me.Bitmap = bitmap
    End Sub

    ''' <summary>Decodes an encoded picture; Nothing when System.Drawing cannot read it.</summary>
    Friend Shared Function Decode(data As Byte()) As SimImage
        ' Read from a temporary file: under Mono, Image.FromStream gives no EXIF tags.
        Dim temp As String = Path.GetTempFileName()
        Try
            File.WriteAllBytes(temp, data)
            Using picture As Image = Image.FromFile(temp)
                Dim result As New SimImage(New Bitmap(picture))
                result.ReadExif(picture)
                Return result
            End Using
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is OutOfMemoryException
            Return Nothing
        Finally
            File.Delete(temp)
        End Try
    End Function

    ' Model, Make, DateTimeOriginal (else DateTime), Orientation, Artist, LensModel, Flash (fired
    ' and red-eye bits), ISOSpeedRatings, ExposureTime, ExposureBiasValue, FocalLength (with
    ' LensSpecification's ends), GPS tag n as &H800 + n.
    Private Sub ReadExif(picture As Image)
        Dim items As PropertyItem()
        Try
            items = picture.PropertyItems
        Catch ex As Exception
            Return
        End Try
        Dim hasOriginal As Boolean = items.Any(Function(i) i.Id = &H9003)
        For Each item As PropertyItem In items
            Dim id As Integer
            Select Case item.Id
                Case &H110 : id = &H2
                Case &H10F : id = &H5
                Case &H13B : id = &H4
                Case &H112 : id = &H102
                Case &H9003 : id = &H6
                Case &H132 : If hasOriginal Then Continue For Else id = &H6
                Case &HA434 : id = &H40D
                Case &H8827 : id = &H402
                Case &H829A : id = &H406
                Case &H9204 : id = &H407
                Case &H9209
                    Props(&H412) = PropValue.FromInts(DT.kEdsDataType_UInt32, If(item.Value(0) And 1, 1, 0))
                    Props(&H413) = PropValue.FromInts(DT.kEdsDataType_UInt32, If(item.Value(0) And &H40, 1, 0))
                    Continue For
                Case &H920A
                    ' Three rationals: the focal length, then the lens's shortest and longest (else
                    ' the focal length twice).
                    Dim spec As PropertyItem = items.FirstOrDefault(Function(i) i.Id = &HA432)
                    Dim ends As Byte() = If(spec IsNot Nothing AndAlso spec.Value.Length >= 16, spec.Value.Take(16), item.Value.Take(8).Concat(item.Value.Take(8))).ToArray()
                    Props(&H409) = New PropValue(DT.kEdsDataType_Rational_Array, item.Value.Take(8).Concat(ends).ToArray())
                    Continue For
                Case 0 To &H1F : id = &H800 + item.Id
                Case Else : Continue For
            End Select
            Try
                Props(id) = ToValue(item, id = &H6)
            Catch ex As Exception
                ' A tag that does not read as its type is left out.
            End Try
        Next
    End Sub

    ''' <summary>ASCII as String (or Time), one number as UInt32/Int32/Rational, more as Int32_Array.</summary>
    Private Shared Function ToValue(item As PropertyItem, isTime As Boolean) As PropValue
        Dim raw As Byte() = If(item.Value, New Byte() {})
        If item.Type = 2 Then
            Dim text As String = Encoding.ASCII.GetString(raw).TrimEnd(ChrW(0)).Trim()
            If isTime Then Return PropValue.FromTime(DateTime.ParseExact(text, "yyyy:MM:dd HH:mm:ss", CultureInfo.InvariantCulture))
            Return PropValue.FromString(text)
        End If
        ' Bytes per number: BYTE and UNDEFINED 1, SHORT 2, LONG, SLONG and each half of a RATIONAL 4.
        Dim width As Integer = If(item.Type = 3, 2, If(item.Type = 1 OrElse item.Type = 7, 1, 4))
        Dim values As New List(Of Long)
        For i As Integer = 0 To raw.Length - width Step width
            values.Add(If(width = 1, raw(i), If(width = 2, BitConverter.ToUInt16(raw, i),
                If(item.Type >= 9, BitConverter.ToInt32(raw, i), CLng(BitConverter.ToUInt32(raw, i))))))
        Next
        If (item.Type = 5 OrElse item.Type = 10) AndAlso values.Count = 2 Then Return PropValue.FromInts(DT.kEdsDataType_Rational, values.ToArray())
        If values.Count = 1 Then Return PropValue.FromInts(If(item.Type = 9, DT.kEdsDataType_Int32, DT.kEdsDataType_UInt32), values(0))
        Return PropValue.FromInts(DT.kEdsDataType_Int32_Array, values.ToArray())
    End Function

    ''' <summary>R,G,B samples (8 or 16 bit) of rect scaled to size, rows padded to 4 bytes.</summary>
    Friend Function Render(rect As EDSDKTypes.EdsRect, size As EDSDKTypes.EdsSize, sixteen As Boolean) As Byte()
        Dim source As New Rectangle(rect.point.x, rect.point.y, rect.size.width, rect.size.height)
        If source.Width <= 0 OrElse source.Height <= 0 Then source = New Rectangle(0, 0, Bitmap.Width, Bitmap.Height)
        Dim width As Integer = If(size.width > 0, size.width, source.Width)
        Dim height As Integer = If(size.height > 0, size.height, source.Height)
        Dim sampleBytes As Integer = If(sixteen, 2, 1)
        Dim stride As Integer = (width * 3 * sampleBytes + 3) And Not 3
        Dim result As Byte() = New Byte(stride * height - 1) {}
        Using frame As New Bitmap(width, height, PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(frame), attributes As New ImageAttributes()
                attributes.SetWrapMode(WrapMode.TileFlipXY)
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.PixelOffsetMode = PixelOffsetMode.Half
                g.DrawImage(Bitmap, New Rectangle(0, 0, width, height), source.X, source.Y, source.Width, source.Height, GraphicsUnit.Pixel, attributes)
            End Using
            Dim bits As BitmapData = frame.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            Try
                Dim row As Byte() = New Byte(width * 3 - 1) {}
                For y As Integer = 0 To height - 1
                    Marshal.Copy(IntPtr.Add(bits.Scan0, y * bits.Stride), row, 0, row.Length)
                    Dim o As Integer = y * stride
                    For x As Integer = 0 To width - 1
                        ' GDI+ keeps B,G,R; the driver gives R,G,B.
                        For c As Integer = 2 To 0 Step -1
                            Dim v As Byte = row(x * 3 + c)
                            If sixteen Then
                                result(o) = v
                                result(o + 1) = v
                                o += 2
                            Else
                                result(o) = v
                                o += 1
                            End If
                        Next
                    Next
                Next
            Finally
                frame.UnlockBits(bits)
            End Try
        End Using
        Return result
    End Function

    ''' <summary>The picture encoded as JPEG (quality 1 to 10) or TIFF.</summary>
    Friend Shared Function Encode(picture As Image, jpeg As Boolean, quality As Integer) As Byte()
        Using stream As New MemoryStream()
            If jpeg Then
                Dim codec As ImageCodecInfo = ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Jpeg.Guid)
                Using parameters As New EncoderParameters(1)
                    parameters.Param(0) = New EncoderParameter(Imaging.Encoder.Quality, CLng(Math.Max(1, Math.Min(10, quality)) * 10))
                    picture.Save(stream, codec, parameters)
                End Using
            Else
                picture.Save(stream, ImageFormat.Tiff)
            End If
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>A small JPEG (at most 160 x 120) of an encoded picture; Nothing if it cannot be read.</summary>
    Friend Shared Function Thumbnail(data As Byte()) As Byte()
        Dim picture As SimImage = Decode(data)
        If picture Is Nothing Then Return Nothing
        Using picture.Bitmap
            Dim scale As Double = Math.Min(1.0, Math.Min(160.0 / picture.Bitmap.Width, 120.0 / picture.Bitmap.Height))
            Dim w As Integer = Math.Max(1, CInt(picture.Bitmap.Width * scale))
            Dim h As Integer = Math.Max(1, CInt(picture.Bitmap.Height * scale))
            Using small As New Bitmap(picture.Bitmap, w, h)
                Return Encode(small, True, 8)
            End Using
        End Using
    End Function

End Class

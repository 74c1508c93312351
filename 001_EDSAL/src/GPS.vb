''' <summary>
''' Exposes the GPS metadata of an owning Image as read-only properties, each a direct GetProperty
''' call with a numeric property id and index 0. Nothing is cached, so every read goes back to the
''' image. Each value comes back as Object, in whatever type GetProperty produced for that id.
''' </summary>
Public Class GPS
#Region "Fields"
    ''' <summary>
    ''' Every property reads through this reference, so it must be a live Image.
    ''' </summary>
    Private _Image As Image

#End Region

#Region "Constructor"
    Public Sub New(ByVal Image As Image)
        _Image = Image
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Overridable, so a subclass can supply values from another source while keeping the same set
    ''' of properties.
    ''' </summary>
    Public Overridable ReadOnly Property Altitude As Object
        Get
            Return _Image.GetProperty(&H806, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property AltitudeRef As Object
        Get
            Return _Image.GetProperty(&H805, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property DataStamp As Object
        Get
            Return _Image.GetProperty(&H81D, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property GPSLatitude As Object
        Get
            Return _Image.GetProperty(&H802, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property GPSLatitudeRef As Object
        Get
            Return _Image.GetProperty(&H801, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property GPSLongitude As Object
        Get
            Return _Image.GetProperty(&H804, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property GPSLongitudeRef As Object
        Get
            Return _Image.GetProperty(&H803, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property GPSMapDatum As Object
        Get
            Return _Image.GetProperty(&H812, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property GPSSatellites As Object
        Get
            Return _Image.GetProperty(&H808, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property GPSTimeStamp As Object
        Get
            Return _Image.GetProperty(&H807, 0)
        End Get
    End Property
    Public Overridable ReadOnly Property VersionId As Object
        Get
            Return _Image.GetProperty(&H800, 0)
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Reads lens metadata from an owning Image. Name, Status and Aperture are read on every access.
''' The FocalLength array is fetched once and cached: element 0 gives the current focal length,
''' element 1 the wide end and element 2 the tele end.
''' </summary>
Public Class Lens
#Region "Fields"
    Private _Image As Image
    Private _FocalLengths As Double()
#End Region
    Public Sub New(ByVal Image As Image)
        _Image = Image
    End Sub

#Region "Properties"
    Public Overridable ReadOnly Property Name As String
        Get
            Return _Image.GetProperty(PropertyIDEnum.LensName, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property Status As UInteger
        Get
            Return _Image.GetProperty(PropertyIDEnum.LensStatus, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property Aperture As UInteger
        Get
            Return _Image.GetProperty(PropertyIDEnum.Aperture, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property Prime As Boolean
        Get
            ' A lens counts as prime when both ends are equal: 50 and 50 give True, while 24 and
            ' 70 give False.
            Return (FocalLengthWide = FocalLengthTele)
        End Get
    End Property

    Public Overridable ReadOnly Property FocalLength As UInteger
        Get
            ' CUInt rounds the Double with halves going to even, so 24.5 gives 24, and a negative
            ' value throws OverflowException.
            Return CUInt(FocalLengths(0))
        End Get
    End Property

    Public Overridable ReadOnly Property FocalLengthWide As UInteger
        Get
            Return CUInt(FocalLengths(1))
        End Get
    End Property

    Public Overridable ReadOnly Property FocalLengthTele As UInteger
        Get
            Return CUInt(FocalLengths(2))
        End Get
    End Property
#End Region

#Region "Private Methods"
    Private ReadOnly Property FocalLengths As Double()
        Get
            If _FocalLengths Is Nothing Then
                _FocalLengths = _Image.GetProperty(PropertyIDEnum.FocalLength, 0)
            End If
            Return _FocalLengths
        End Get
    End Property
#End Region

End Class

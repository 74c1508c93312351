''' <summary>
''' Reads flash metadata from an Image through GetProperty with index 0. FlashOn and RedEye become
''' Boolean by comparing with 1, so any other value reads as False. FlashMode arrives as one array:
''' element 0 gives Timing and element 1 gives Type.
''' </summary>
Public Class Flash
#Region "Fields"
    Private _Image As Image
    Private _Mode As UInteger()

#End Region

    Public Sub New(ByVal Image As Image)
        _Image = Image
    End Sub

#Region "Properties"
    Public Overridable ReadOnly Property Compensation As UInteger
        Get
            Return _Image.GetProperty(PropertyIDEnum.FlashCompensation, 0)
        End Get
    End Property

    Public Overridable ReadOnly Property [On] As Boolean
        Get
            Return (CUInt(_Image.GetProperty(PropertyIDEnum.FlashOn, 0)) = 1)
        End Get
    End Property

    Public Overridable ReadOnly Property RedEye() As Boolean
        Get
            Return (CUInt(_Image.GetProperty(PropertyIDEnum.RedEye, 0)) = 1)
        End Get
    End Property


    Public Overridable ReadOnly Property Timing As FlashTimingEnum
        Get
            Return Mode(0)
        End Get
    End Property

    Public Overridable ReadOnly Property Type As FlashTypeEnum
        Get
            Return Mode(1)
        End Get
    End Property
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Fetched once and cached, so Timing and Type share a single property read.
    ''' </summary>
    Private ReadOnly Property Mode As UInteger()
        Get
            If _Mode Is Nothing Then
                _Mode = _Image.GetProperty(PropertyIDEnum.FlashMode, 0)
            End If
            Return _Mode
        End Get
    End Property
#End Region

End Class

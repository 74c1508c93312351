''' <summary>
''' Exposes a camera's battery readings as read-only properties, each fetched fresh on every access
''' through the held Camera's GetProperty with a second argument of 0, so nothing is cached.
''' </summary>
Public Class Battery
    Private _Camera As Camera

    Public Sub New(ByVal Camera As Camera)
        _Camera = Camera
    End Sub

    <System.ComponentModel.Browsable(True)> _
    Public ReadOnly Property Calibration() As Integer
        Get
            Return GetProperty(PropertyIDEnum.BatteryCalibration)
        End Get
    End Property

    Public ReadOnly Property Level() As Integer
        Get
            Return GetProperty(PropertyIDEnum.BatteryLevel)
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return GetProperty(PropertyIDEnum.BatteryName)
        End Get
    End Property

    Public ReadOnly Property Quality() As Integer
        Get
            Return GetProperty(PropertyIDEnum.BatteryQuality)
        End Get
    End Property

    Public ReadOnly Property ShutterCount() As Integer
        Get
            Return GetProperty(PropertyIDEnum.BatteryShutterCount)
        End Get
    End Property

    ''' <summary>
    ''' Returns Object, so the Integer and String properties rely on Visual Basic's implicit
    ''' conversion, and a value that cannot convert throws in the calling property.
    ''' </summary>
    Private Function GetProperty(ByVal PropertyID As PropertyIDEnum) As Object
        If _Camera IsNot Nothing Then
            Return _Camera.GetProperty(PropertyID, 0)
        Else
            ' _Camera is assigned in the constructor, so this fires when New received Nothing.
            Throw New System.Exception("Camera not set in Battery functions")
        End If
    End Function

End Class

''' <summary>
''' Wraps one connected camera handle from the camera SDK. Construction reads device info, opens a
''' session and registers property, object and state callbacks, and Dispose closes that session.
''' Native callbacks enter through OnPropertyEvent, OnObjectEvent and OnStateEvent, which map SDK
''' event and property IDs to .NET events through overridable On... methods, some of which also
''' clear cached values. Many properties read and write camera settings through GetProperty and
''' SetProperty on the shared handle, caching a few strings, arrays and the Valid value lists until
''' a change event or an empty value forces a reread. Commands and UI or transfer states go through
''' SendCommand and SendStateRequest, and a shared helper converts RAW files to TIFF without a
''' camera.
''' </summary>
Public Class Camera
    Inherits SDKObject

    ''' <summary>
    ''' Volumes is filled lazily. The first read creates the list, and any read that finds it empty
    ''' calls GetVolumes again, so a camera that reports no volumes, or whose volume queries all
    ''' fail, is queried on every read. The same list instance is returned each time, so a caller
    ''' holding it sees it cleared and refilled by later GetVolumes calls.
    ''' </summary>
    <System.ComponentModel.Category("Storage")>
    Public ReadOnly Property Volumes() As List(Of Volume)
        Get
            If _Volumes Is Nothing Then _Volumes = New List(Of Volume)
            If _Volumes.Count = 0 Then GetVolumes()
            Return _Volumes
        End Get
    End Property

    ''' <summary>
    ''' Order matters here. Device info is read and the session opened before anything else, so a
    ''' failure in either throws CameraInitializationException before any callback is registered.
    ''' The handlers are hooked up only after both calls succeed, with a zero context, because each
    ''' callback is an instance method that already knows its Camera.
    ''' </summary>
    Sub New(ByVal Pointer As IntPtr)
        MyBase.New(Pointer)

        ' EdsGetDeviceInfo fills this structure, and its port name, description and subtype are
        ' copied into fields only after the session has opened.
        Dim DeviceInfo As EDSDKTypes.EdsDeviceInfo
        DeviceInfo = New EDSDKTypes.EdsDeviceInfo
        If SDK.IsError(EDSDK.EdsGetDeviceInfo(Pointer, DeviceInfo)) Then
            Throw New CameraInitializationException(My.Resources.GetDeviceInfoException)
        End If

        If SDK.IsError(EDSDK.EdsOpenSession(Pointer)) Then
            Throw New CameraInitializationException(My.Resources.OpenSessionException)
        End If

        _Pointer = Pointer
        _PortName = DeviceInfo.szPortName
        _Description = DeviceInfo.szDeviceDescription
        _SubType = DeviceInfo.DeviceSubType

        ' Each registration passes a delegate held in a field of this instance. That managed
        ' reference stops the garbage collector from collecting a delegate the native side still
        ' calls, for as long as the Camera itself is reachable. All three registrations use the
        ' All value of their event-type enum, and the dispatch functions then decide what to
        ' raise.
        EDSDK.EdsSetPropertyEventHandler(_Pointer, PropertyEventTypeEnum.All, PropertyEventHandler, 0)
        EDSDK.EdsSetObjectEventHandler(_Pointer, ObjectEventTypeEnum.All, ObjectEventHandler, 0)
        EDSDK.EdsSetCameraStateEventHandler(_Pointer, StateEventTypeEnum.All, StateEventHandler, 0)
    End Sub

    ''' <summary>
    ''' The session opened in the constructor is closed here before the base class disposes, so the
    ''' handle is still the one that opened it when EdsCloseSession receives it. The result code of
    ''' the close is not examined.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        EDSDK.EdsCloseSession(Pointer)
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Returns the device description captured at construction, so displaying a camera costs no SDK
    ''' call.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _Description
    End Function
    ''' <summary>
    ''' Two Camera objects are equal when they stand for the same device, that is when their port
    ''' names match, so a camera listed again is found in SDK.Cameras.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' TryCast yields Nothing for null or for any object that is not a Camera, so those
        ' comparisons return False instead of throwing.
        Dim Other As Camera = TryCast(obj, Camera)
        Return Other IsNot Nothing AndAlso Other._PortName = _PortName
    End Function
    ''' <summary>
    ''' Hashes the same port name that Equals compares, so cameras that are equal land in the same
    ''' hash bucket, as dictionaries and lookups require.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return _PortName.GetHashCode()
    End Function

#Region "Events"
    ''' <summary>
    ''' DownloadLiveViewImage raises LiveViewImageChanged only when a frame was filled.
    ''' OnTransferRequested raises TransferCompleted only after an in-memory transfer.
    ''' </summary>
    Public Event LiveViewImageChanged(ByVal sender As Object, ByVal e As LiveViewImageChangedEventArgs)
    Public Event TransferCompleted(ByVal sender As Object, ByVal e As FileEventArgs)

#Region "Object Events"
    ''' <summary>
    ''' OnObjectEvent is the source of these events. OnDirectoryItemCreated raises
    ''' DirectoryItemCreated and OnTransferRequested raises TransferRequested, and both wrap the
    ''' native item pointer in their event args.
    ''' </summary>
    Public Event GenericObjectEvent(ByVal Sender As Object, ByVal e As GenericObjectEventArgs)
    Public Event DirItemCancelTransferDirect(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event DirItemContentChanged(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event DirectoryItemCreated(ByVal Sender As Object, ByVal e As DirectoryItemEventArgs)
    Public Event DirItemInfoChanged(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event DirItemRemoved(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event DirItemRequestTransferDirect(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event FolderUpdateItems(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event VolumeAdded(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event TransferRequested(ByVal sender As Object, ByVal e As TransferRequestedEventArgs)
#End Region

#Region "Property Events"
    ''' <summary>
    ''' Apart from the generic event, property events carry no arguments. A subscriber learns only
    ''' that something changed and must read the matching property, which asks the camera again
    ''' unless that property caches.
    ''' </summary>
    Public Event GenericPropertyEvent(ByVal Sender As Object, ByVal e As GenericPropertyEventArgs)
    ''' <summary>
    ''' A Valid...Changed event follows a PropertyDescChanged notification and is raised after the
    ''' cached list has been set to Nothing, so a handler that reads the Valid list gets one rebuilt
    ''' from the camera.
    ''' </summary>
    Public Event ValidAEModesChanged()
    Public Event ValidISOSpeedsChanged()
    Public Event ValidMeteringModesChanged()
    Public Event ValidAperturesChanged()
    Public Event ValidShutterSpeedsChanged()
    Public Event ValidExposureCompensationsChanged()

    Public Event AEBracketChanged()
    Public Event AeModeChanged()
    Public Event ApertureChanged()
    Public Event AutofocusModeChanged()
    Public Event AvailableShotsChanged()
    Public Event BatteryCalibrationChanged()
    Public Event BatteryLevelChanged()
    Public Event BatteryNameChanged()
    Public Event BatteryQualityChanged()
    Public Event BatteryShutterCountChanged()
    Public Event BracketChanged()
    Public Event ClickWBPointChanged()
    Public Event ColorMatrixChanged()
    Public Event ColorSaturationChanged()
    Public Event ColorSpaceChanged()
    Public Event ColorTemperatureChanged()
    Public Event ColorToneChanged()
    Public Event ContrastChanged()
    Public Event CurrentFolderChanged()
    Public Event CurrentStorageChanged()
    Public Event CustomFunctionChanged()
    Public Event CustomWBCaptionChanged()
    Public Event DataInputTransmissionChanged()
    Public Event DateTimeChanged()
    Public Event DigitalExposureChanged()
    Public Event DriveModeChanged()
    Public Event ExposureCompensationChanged()
    Public Event FEBracketChanged()
    Public Event FilterEffectChanged()
    Public Event FirmwareVersionChanged()
    Public Event FlashCompensationChanged()
    Public Event FlashModeChanged()
    Public Event FlashOnChanged()
    Public Event FocalLengthChanged()
    Public Event FocusInfoChanged()
    Public Event HDDirectoryStructureChanged()
    Public Event ICCProfileChanged()
    Public Event ImageQualityChanged()
    Public Event ISOBracketChanged()
    Public Event ISOSpeedChanged()
    Public Event JpegQualityChanged()
    Public Event LensNameChanged()
    Public Event LensStatusChanged()
    Public Event LinearChanged()
    Public Event LiveViewClickWBCoeffsChanged()
    Public Event LiveViewColorTemperatureChanged()
    Public Event LiveViewDepthOfFieldPreviewChanged()
    Public Event LiveViewFocusAidChanged()
    Public Event LiveViewHistogramChanged()
    Public Event LiveViewHistogramStatusChanged()
    Public Event LiveViewImagePositionChanged()
    Public Event LiveViewDeviceChanged()
    Public Event LiveViewSharpnessChanged()
    Public Event LiveViewWhiteBalanceChanged()
    Public Event LiveViewZoomChanged()
    Public Event LiveViewZoomPositionChanged()
    Public Event MakerNameChanged()
    Public Event MeteringModeChanged()
    Public Event MyMenuChanged()
    Public Event NoiseReductionChanged()
    Public Event OrientationChanged()
    Public Event OwnerNameChanged()
    Public Event ParameterSetChanged()
    Public Event PersonalFunctionChanged()
    Public Event PhotoEffectChanged()
    Public Event PhotoStudioModeChanged()
    Public Event PictureStyleCaptionChanged()
    Public Event PictureStyleChanged()
    Public Event PictureStyleDescChanged()
    Public Event ProductNameChanged()
    Public Event QuickReviewTimeChanged()
    Public Event RedEyeChanged()
    Public Event SaveToLocationChanged()
    Public Event SharpnessChanged()
    Public Event ShutterCounterChanged()
    Public Event ShutterSpeedChanged()
    Public Event SpecialOptionChanged()
    Public Event TempStatusChanged()
    Public Event ToneCurveChanged()
    Public Event ToningEffectChanged()
    Public Event UnknownChanged()
    Public Event UserManualWhiteBalanceDataChanged()
    Public Event UserPictureStyleDataChanged()
    Public Event UserToneCurveDataChanged()
    Public Event UserWhiteBalanceDataChanged()
    Public Event WBCoeffsChanged()
    Public Event Wft_FTPConfigChanged()
    Public Event Wft_InfoChanged()
    Public Event Wft_ProfileLockConfigChanged()
    Public Event Wft_SettingsNameChanged()
    Public Event Wft_TCPIPConfigChanged()
    Public Event Wft_TransmissionConfigChanged()
    Public Event Wft_WiredConfigChanged()
    Public Event Wft_WirelessConfigChanged()
    Public Event WFTStatusChanged()
    Public Event WhiteBalanceChanged()
    Public Event WhiteBalanceBracketChanged()
    Public Event WhiteBalanceShiftChanged()
#End Region

#Region "State Events"
    ''' <summary>
    ''' OnStateEvent raises these events inside a Try whose Catch is empty, so an exception thrown
    ''' by any subscriber is dropped rather than carried back into the SDK callback.
    ''' </summary>
    Public Event GenericStateEvent(ByVal Sender As Object, ByVal e As GenericStateEventArgs)
    Public Event Autofocus(ByVal Sender As Object, ByVal e As CameraEventArgs)
    ''' <summary>
    ''' OnStateEvent compares the raw EventId against these values, and All is the value given to
    ''' EdsSetCameraStateEventHandler in the constructor.
    ''' </summary>
    Public Enum StateEventTypeEnum
        All = &H300
        JobStatusChange = &H302
        Shutdown = &H301
        ShutdownImminent = &H303
        ShutdownExtended = &H304
        CaptureError = &H305
        InternalError = &H306
        AfResult = &H309
        BulbExposureTime = &H310
    End Enum
    Public Event BulbTick(ByVal Sender As Object, ByVal e As CameraEventArgs)
    ''' <summary>
    ''' Of the detailed state events, CaptureError is the only one that carries the SDK parameter,
    ''' wrapped in StateEventArgs. ShutdownImminent is raised with a null e, so its subscribers must
    ''' not dereference it.
    ''' </summary>
    Public Event CaptureError(ByVal Sender As Object, ByVal e As StateEventArgs)
    Public Event InternalError(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event JobStatusChange(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event Shutdown(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event ShutdownImminent(ByVal Sender As Object, ByVal e As CameraEventArgs)
    Public Event ShutdownExtended(ByVal Sender As Object, ByVal e As CameraEventArgs)
#End Region

#End Region

    ''' <summary>
    ''' Port name and description come from the device info read in the constructor and are not
    ''' assigned anywhere else. The port name is the identity that Equals and GetHashCode use.
    ''' </summary>
    Private _PortName As String = String.Empty
    Private _Description As String = String.Empty
    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so the subtype is 0 until the constructor copies it
    ''' from the device info.
    ''' </summary>
    Private _SubType As Integer = Nothing
    ''' <summary>
    ''' _UILocked and _InTransfer only mirror the last state request the camera accepted. They are
    ''' never read back from the device.
    ''' </summary>
    Private _UILocked As Boolean = False
    Private _InTransfer As Boolean = False
    ''' <summary>
    ''' These back the lazily loaded information properties, where an empty string or zero means not
    ''' yet loaded. A camera that really reports an empty value or zero is therefore queried again
    ''' on every read.
    ''' </summary>
    Protected _BodyId As ULong = Nothing
    Protected _FirmwareVersion As String = String.Empty
    Protected _Manufacturer As String = String.Empty
    Protected _OwnerName As String = String.Empty
    Protected _ProductName As String = String.Empty
    Protected _Artist As String = String.Empty
    Protected _Copyright As String = String.Empty
    Protected _Volumes As List(Of Volume)

    ''' <summary>
    ''' OnTransferRequested reads _TransferFolder and _TransferDisposition to decide what happens to
    ''' a file the camera offers.
    ''' </summary>
    Protected _TransferFolder As String
    Protected _Busy As Boolean
    Protected _Battery As Battery
    ''' <summary>
    ''' These delegates are created once per instance, before the constructor body runs, and are the
    ''' objects handed to the SDK registration calls. They must stay fields rather than locals so
    ''' that they live as long as the callbacks can fire.
    ''' </summary>
    Private PropertyEventHandler As EDSDKTypes.EdsPropertyEventHandler = New EDSDKTypes.EdsPropertyEventHandler(AddressOf OnPropertyEvent)
    Private ObjectEventHandler As EDSDKTypes.EdsObjectEventHandler = New EDSDKTypes.EdsObjectEventHandler(AddressOf OnObjectEvent)
    Private StateEventHandler As EDSDKTypes.EdsStateEventHandler = New EDSDKTypes.EdsStateEventHandler(AddressOf OnStateEvent)
    ''' <summary>
    ''' Each dispatcher tests its disposition value before raising generic and detailed events. All
    ''' three start as Detailed, and nothing in this class assigns them again.
    ''' </summary>
    Private _PropertyEventDisposition As EventDispositionEnum = EventDispositionEnum.Detailed
    Private _ObjectEventDisposition As EventDispositionEnum = EventDispositionEnum.Detailed
    Private _StateEventDisposition As EventDispositionEnum = EventDispositionEnum.Detailed
    Private AutoDownload As Boolean = True

#Region "Properties below from PropertiesUS.xls"

    ''' <summary>
    ''' The bracket and shift arrays are cached here after the first read.
    ''' OnWhiteBalanceBracketChange clears the bracket cache, and the WhiteBalanceShift setter
    ''' clears the shift cache.
    ''' </summary>
    Protected _WhiteBalanceBracket As UInteger()
    Protected _WhiteBalanceShift As UInteger()
    Protected _TransferDisposition As TransferDispositionEnum
    ''' <summary>
    ''' The Valid... lists are null until first read. The PropertyDescChanged handlers reset them to
    ''' null so that the next read rebuilds them from the camera's current description.
    ''' </summary>
    Protected _ValidAEModes As List(Of AEModeEnum)
    Protected _ValidISOSpeeds As List(Of CameraISOSpeedEnum)
    Protected _ValidMeteringModes As List(Of MeteringModeEnum)
    Protected _ValidShutterSpeeds As List(Of ShutterSpeedEnum)
    Protected _ValidApertureValues As List(Of ApertureValuesEnum)
    Protected _ValidExposureCompensations As List(Of ExposureCompensationEnum)

#End Region

    Protected LiveViewThread As System.ComponentModel.BackgroundWorker

#Region "Property Event Handlers"
    ''' <summary>
    ''' Runs on the SDK callback. EventID names the kind of property event and PropertyID names the
    ''' property. The raw IDs are first offered through GenericPropertyEvent and then mapped to one
    ''' of the typed events, and a property ID with no Case raises no typed event. Returning Nothing
    ''' gives zero for the Long result the SDK receives.
    ''' </summary>
    Private Function OnPropertyEvent(ByVal EventID As Integer, ByVal PropertyID As Integer, ByVal Parameter As Integer, ByVal Context As IntPtr) As Long
        If _PropertyEventDisposition And EventDispositionEnum.Generic = EventDispositionEnum.Generic Then
            RaiseEvent GenericPropertyEvent(Me, New GenericPropertyEventArgs(EventID, PropertyID, Parameter))
        End If
        If _PropertyEventDisposition And EventDispositionEnum.Detailed = EventDispositionEnum.Detailed Then
            ' PropertyDescChanged events are treated as changes to the set of allowed values, not
            ' to the current value. Only the six properties that have a Valid list are handled, and
            ' each handler clears that list's cache. Any other property ID with this event ID is
            ' ignored apart from the generic event.
            If EventID = PropertyEventTypeEnum.PropertyDescChanged Then
                Select Case PropertyID
                    Case PropertyIDEnum.AEMode
                        OnValidAEModesChange()
                    Case PropertyIDEnum.ISOSpeed
                        OnValidISOSpeedsChange()
                    Case PropertyIDEnum.MeteringMode
                        OnValidMeteringModesChange()
                    Case PropertyIDEnum.Aperture
                        OnValidAperturesChange()
                    Case PropertyIDEnum.ShutterSpeed
                        OnValidShutterSpeedsChange()
                    Case PropertyIDEnum.ExposureCompensation
                        OnValidExposureCompensationsChange()
                End Select
            Else
                ' Any event other than PropertyDescChanged is treated as a change of the current
                ' value. The raw PropertyID is cast to the enum only for matching, so an ID
                ' missing from this list falls through silently.
                Select Case CType(PropertyID, PropertyIDEnum)
                    Case PropertyIDEnum.AEBracket
                        OnAEBracketChange()
                    Case PropertyIDEnum.AEMode
                        OnAEModeChange()
                    Case PropertyIDEnum.Aperture
                        OnApertureChange()
                    Case PropertyIDEnum.AutofocusMode
                        OnAutofocusModeChange()
                    Case PropertyIDEnum.AvailableShots
                        OnAvailableShotsChange()
                    Case PropertyIDEnum.BatteryCalibration
                        OnBatteryCalibrationChange()
                    Case PropertyIDEnum.BatteryLevel
                        OnBatteryLevelChange()
                    Case PropertyIDEnum.BatteryName
                        OnBatteryNameChange()
                    Case PropertyIDEnum.BatteryQuality
                        OnBatteryQualityChange()
                    Case PropertyIDEnum.BatteryShutterCount
                        OnBatteryShutterCountChange()
                    Case PropertyIDEnum.Bracket
                        OnBracketChange()
                    Case PropertyIDEnum.ClickWBPoint
                        OnClickWBPointChange()
                    Case PropertyIDEnum.ColorMatrix
                        OnColorMatrixChange()
                    Case PropertyIDEnum.ColorSaturation
                        OnColorSaturationChange()
                    Case PropertyIDEnum.ColorSpace
                        OnColorSpaceChange()
                    Case PropertyIDEnum.ColorTemperature
                        OnColorTemperatureChange()
                    Case PropertyIDEnum.ColorTone
                        OnColorToneChange()
                    Case PropertyIDEnum.Contrast
                        OnContrastChange()
                    Case PropertyIDEnum.CurrentFolder
                        OnCurrentFolderChange()
                    Case PropertyIDEnum.CurrentStorage
                        OnCurrentStorageChange()
                    Case PropertyIDEnum.CustomFunction
                        OnCustomFunctionChange()
                    ' This ID raises two events, CustomWBCaptionChanged and then
                    ' UserManualWhiteBalanceDataChanged, so subscribers to either one hear about
                    ' the same change.
                    Case PropertyIDEnum.UserManualWhiteBalanceData 'Lists as "CustomWBCaption" in the EDSDKTypes.vb class
                        OnCustomWBCaptionChange()
                        OnUserManualWhiteBalanceDataChange()
                    Case PropertyIDEnum.DataInputTransmission
                        OnDataInputTransmissionChange()
                    Case PropertyIDEnum.DateTime
                        OnDateTimeChange()
                    Case PropertyIDEnum.DigitalExposure
                        OnDigitalExposureChange()
                    Case PropertyIDEnum.DriveMode
                        OnDriveModeChange()
                    Case PropertyIDEnum.Evf_ClickWBCoeffs
                        OnLiveViewClickWBCoeffsChange()
                    Case PropertyIDEnum.Evf_ColorTemperature
                        OnLiveViewColorTemperatureChange()
                    Case PropertyIDEnum.Evf_DepthOfFieldPreview
                        OnLiveViewDepthOfFieldPreviewChange()
                    Case PropertyIDEnum.Evf_FocusAid
                        OnLiveViewFocusAidChange()
                    Case PropertyIDEnum.Evf_Histogram
                        OnLiveViewHistogramChange()
                    Case PropertyIDEnum.Evf_HistogramStatus
                        OnLiveViewHistogramStatusChange()
                    Case PropertyIDEnum.Evf_ImagePosition
                        OnLiveViewImagePositionChange()
                    Case PropertyIDEnum.Evf_OutputDevice
                        ' This call does not return while the camera reports the PC output flag,
                        ' so the property callback stays busy pulling live view frames until the
                        ' output device changes.
                        OnLiveViewDeviceChanged()
                    Case PropertyIDEnum.Evf_Sharpness
                        OnEvf_SharpnessChange()
                    Case PropertyIDEnum.Evf_WhiteBalance
                        OnEvf_WhiteBalanceChange()
                    Case PropertyIDEnum.Evf_Zoom
                        OnEvf_ZoomChange()
                    Case PropertyIDEnum.Evf_ZoomPosition
                        OnEvf_ZoomPositionChange()
                    Case PropertyIDEnum.ExposureCompensation
                        OnExposureCompensationChange()
                    Case PropertyIDEnum.FEBracket
                        OnFEBracketChange()
                    Case PropertyIDEnum.FilterEffect
                        OnFilterEffectChange()
                    Case PropertyIDEnum.FirmwareVersion
                        OnFirmwareVersionChange()
                    Case PropertyIDEnum.FlashCompensation
                        OnFlashCompensationChange()
                    Case PropertyIDEnum.FlashMode
                        OnFlashModeChange()
                    Case PropertyIDEnum.FlashOn
                        OnFlashOnChange()
                    Case PropertyIDEnum.FocalLength
                        OnFocalLengthChange()
                    Case PropertyIDEnum.FocusInfo
                        OnFocusInfoChange()
                    Case PropertyIDEnum.HDDirectoryStructure
                        OnHDDirectoryStructureChange()
                    Case PropertyIDEnum.ICCProfile
                        OnICCProfileChange()
                    Case PropertyIDEnum.ImageQuality
                        OnImageQualityChange()
                    Case PropertyIDEnum.ISOBracket
                        OnISOBracketChange()
                    Case PropertyIDEnum.ISOSpeed
                        OnISOSpeedChange()
                    Case PropertyIDEnum.JpegQuality
                        OnJPEGQualityChange()
                    Case PropertyIDEnum.LensName
                        OnLensNameChange()
                    Case PropertyIDEnum.LensStatus
                        OnLensStatusChange()
                    Case PropertyIDEnum.Linear
                        OnLinearChange()
                    Case PropertyIDEnum.MakerName
                        OnMakerNameChange()
                    Case PropertyIDEnum.MeteringMode
                        OnMeteringModeChange()
                    Case PropertyIDEnum.MyMenu
                        OnMyMenuChange()
                    Case PropertyIDEnum.NoiseReduction
                        OnNoiseReductionChange()
                    Case PropertyIDEnum.Orientation
                        OnOrientationChange()
                    Case PropertyIDEnum.OwnerName
                        OnOwnerNameChange()
                    Case PropertyIDEnum.ParameterSet
                        OnParameterSetChange()
                    Case PropertyIDEnum.PersonalFunction
                        OnPersonalFunctionChange()
                    Case PropertyIDEnum.PhotoEffect
                        OnPhotoEffectChange()
                    Case PropertyIDEnum.PhotoStudioMode
                        OnPhotoStudioModeChange()
                    Case PropertyIDEnum.PictureStyle
                        OnPictureStyleChange()
                    Case PropertyIDEnum.PictureStyleCaption
                        OnPictureStyleCaptionChange()
                    Case PropertyIDEnum.PictureStyleDesc
                        OnPictureStyleDescChange()
                    Case PropertyIDEnum.ProductName
                        OnProductNameChange()
                    Case PropertyIDEnum.QuickReviewTime
                        OnQuickReviewTimeChange()
                    Case PropertyIDEnum.RedEye
                        OnRedEyeChange()
                    Case PropertyIDEnum.SaveToLocation
                        OnSaveToLocationChange()
                    Case PropertyIDEnum.Sharpness
                        OnSharpnessChange()
                    Case PropertyIDEnum.ShutterCounter
                        OnShutterCounterChange()
                    Case PropertyIDEnum.ShutterSpeed
                        OnShutterSpeedChange()
                    Case PropertyIDEnum.SpecialOption
                        OnSpecialOptionChange()
                    Case PropertyIDEnum.TempStatus
                        OnTempStatusChange()
                    Case PropertyIDEnum.ToneCurve
                        OnToneCurveChange()
                    Case PropertyIDEnum.ToningEffect
                        OnToningEffectChange()
                    Case PropertyIDEnum.Unknown
                        OnUnknownChange()
                    Case PropertyIDEnum.UserManualWhiteBalanceData
                        OnUserManualWhiteBalanceDataChange()
                    Case PropertyIDEnum.UserPictureStyleData
                        OnUserPictureStyleDataChange()
                    Case PropertyIDEnum.UserToneCurveData 'as ToneCurveData in EDSDKTypes class
                        OnUserToneCurveDataChange()
                    Case PropertyIDEnum.UserWhiteBalanceData
                        OnUserWhiteBalanceDataChange()
                    Case PropertyIDEnum.WBCoeffs
                        OnWBCoeffsChange()
                    Case PropertyIDEnum.Wft_FTPConfig
                        OnWft_FTPConfigChange()
                    Case PropertyIDEnum.Wft_Info
                        OnWft_InfoChange()
                    Case PropertyIDEnum.Wft_ProfileLockConfig
                        OnWft_ProfileLockConfigChange()
                    Case PropertyIDEnum.Wft_SettingsName
                        OnWft_SettingsNameChange()
                    Case PropertyIDEnum.Wft_TCPIPConfig
                        OnWft_TCPIPConfigChange()
                    Case PropertyIDEnum.Wft_TransmissionConfig
                        OnWft_TransmissionConfigChange()
                    Case PropertyIDEnum.Wft_WiredConfig
                        OnWft_WiredConfigChange()
                    Case PropertyIDEnum.Wft_WirelessConfig
                        OnWft_WirelessConfigChange()
                    Case PropertyIDEnum.WFTStatus 'as WFTSetting in the documentation and EDSDKTypes class
                        OnWFTStatusChange()
                    Case PropertyIDEnum.WhiteBalance
                        OnWhiteBalanceChange()
                    Case PropertyIDEnum.WhiteBalanceBracket
                        OnWhiteBalanceBracketChange()
                    Case PropertyIDEnum.WhiteBalanceShift
                        OnWhiteBalanceShiftChange()
                End Select
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' An override should keep the reset to Nothing, because the ValidAEModes getter rebuilds the
    ''' list only when the field is null. The other five Valid handlers below follow the same rule
    ''' for their own lists.
    ''' </summary>
    Protected Overridable Sub OnValidAEModesChange()
        _ValidAEModes = Nothing
        RaiseEvent ValidAEModesChanged()
    End Sub
    Protected Overridable Sub OnValidISOSpeedsChange()
        _ValidISOSpeeds = Nothing
        RaiseEvent ValidISOSpeedsChanged()
    End Sub
    Protected Overridable Sub OnValidMeteringModesChange()
        _ValidMeteringModes = Nothing
        RaiseEvent ValidMeteringModesChanged()
    End Sub
    Protected Overridable Sub OnValidAperturesChange()
        _ValidApertureValues = Nothing
        RaiseEvent ValidAperturesChanged()
    End Sub
    Protected Overridable Sub OnValidShutterSpeedsChange()
        _ValidShutterSpeeds = Nothing
        RaiseEvent ValidShutterSpeedsChanged()
    End Sub
    Protected Overridable Sub OnValidExposureCompensationsChange()
        _ValidExposureCompensations = Nothing
        RaiseEvent ValidExposureCompensationsChanged()
    End Sub


    ''' <summary>
    ''' Each of these overridable handlers only raises its event. An override that does not call the
    ''' base method suppresses that event for all subscribers.
    ''' </summary>
    Protected Overridable Sub OnAEBracketChange()
        RaiseEvent AEBracketChanged()
    End Sub

    Protected Overridable Sub OnAEModeChange()
        RaiseEvent AeModeChanged()
    End Sub

    Protected Overridable Sub OnApertureChange()
        RaiseEvent ApertureChanged()
    End Sub
    Protected Overridable Sub OnAutofocusModeChange()
        RaiseEvent AutofocusModeChanged()
    End Sub
    Protected Overridable Sub OnAvailableShotsChange()
        RaiseEvent AvailableShotsChanged()
    End Sub
    Protected Overridable Sub OnBatteryCalibrationChange()
        RaiseEvent BatteryCalibrationChanged()
    End Sub
    Protected Overridable Sub OnBatteryLevelChange()
        RaiseEvent BatteryLevelChanged()
    End Sub
    Protected Overridable Sub OnBatteryNameChange()
        RaiseEvent BatteryNameChanged()
    End Sub
    Protected Overridable Sub OnBatteryQualityChange()
        RaiseEvent BatteryQualityChanged()
    End Sub
    Protected Overridable Sub OnBatteryShutterCountChange()
        RaiseEvent BatteryShutterCountChanged()
    End Sub
    Protected Overridable Sub OnBracketChange()
        RaiseEvent BracketChanged()
    End Sub
    Protected Overridable Sub OnClickWBPointChange()
        RaiseEvent ClickWBPointChanged()
    End Sub
    Protected Overridable Sub OnColorMatrixChange()
        RaiseEvent ColorMatrixChanged()
    End Sub
    Protected Overridable Sub OnColorSaturationChange()
        RaiseEvent ColorSaturationChanged()
    End Sub
    Protected Overridable Sub OnColorSpaceChange()
        RaiseEvent ColorSpaceChanged()
    End Sub
    Protected Overridable Sub OnColorTemperatureChange()
        RaiseEvent ColorTemperatureChanged()
    End Sub
    Protected Overridable Sub OnColorToneChange()
        RaiseEvent ColorToneChanged()
    End Sub
    Protected Overridable Sub OnContrastChange()
        RaiseEvent ContrastChanged()
    End Sub
    Protected Overridable Sub OnCurrentFolderChange()
        RaiseEvent CurrentFolderChanged()
    End Sub
    Protected Overridable Sub OnCurrentStorageChange()
        RaiseEvent CurrentStorageChanged()
    End Sub
    Protected Overridable Sub OnCustomFunctionChange()
        RaiseEvent CustomFunctionChanged()
    End Sub
    Protected Overridable Sub OnCustomWBCaptionChange()
        RaiseEvent CustomWBCaptionChanged()
    End Sub
    Protected Overridable Sub OnDataInputTransmissionChange()
        RaiseEvent DataInputTransmissionChanged()
    End Sub
    Protected Overridable Sub OnDateTimeChange()
        RaiseEvent DateTimeChanged()
    End Sub
    Protected Overridable Sub OnDigitalExposureChange()
        RaiseEvent DigitalExposureChanged()
    End Sub
    Protected Overridable Sub OnDriveModeChange()
        RaiseEvent DriveModeChanged()
    End Sub
    Protected Overridable Sub OnLiveViewClickWBCoeffsChange()
        RaiseEvent LiveViewClickWBCoeffsChanged()
    End Sub
    Protected Overridable Sub OnLiveViewColorTemperatureChange()
        RaiseEvent LiveViewColorTemperatureChanged()
    End Sub
    Protected Overridable Sub OnLiveViewDepthOfFieldPreviewChange()
        RaiseEvent LiveViewDepthOfFieldPreviewChanged()
    End Sub
    Protected Overridable Sub OnLiveViewFocusAidChange()
        RaiseEvent LiveViewFocusAidChanged()
    End Sub
    Protected Overridable Sub OnLiveViewHistogramChange()
        RaiseEvent LiveViewHistogramChanged()
    End Sub
    Protected Overridable Sub OnLiveViewHistogramStatusChange()
        RaiseEvent LiveViewHistogramStatusChanged()
    End Sub
    Protected Overridable Sub OnLiveViewImagePositionChange()
        RaiseEvent LiveViewImagePositionChanged()
    End Sub
    Protected Overridable Sub OnEvf_SharpnessChange()
        RaiseEvent LiveViewSharpnessChanged()
    End Sub
    Protected Overridable Sub OnEvf_WhiteBalanceChange()
        RaiseEvent LiveViewWhiteBalanceChanged()
    End Sub
    Protected Overridable Sub OnEvf_ZoomChange()
        RaiseEvent LiveViewZoomChanged()
    End Sub
    Protected Overridable Sub OnEvf_ZoomPositionChange()
        RaiseEvent LiveViewZoomPositionChanged()
    End Sub
    Protected Overridable Sub OnExposureCompensationChange()
        RaiseEvent ExposureCompensationChanged()
    End Sub
    Protected Overridable Sub OnFEBracketChange()
        RaiseEvent FEBracketChanged()
    End Sub
    Protected Overridable Sub OnFilterEffectChange()
        RaiseEvent FilterEffectChanged()
    End Sub
    Protected Overridable Sub OnFirmwareVersionChange()
        RaiseEvent FirmwareVersionChanged()
    End Sub
    Protected Overridable Sub OnFlashCompensationChange()
        RaiseEvent FlashCompensationChanged()
    End Sub
    Protected Overridable Sub OnFlashModeChange()
        RaiseEvent FlashModeChanged()
    End Sub
    Protected Overridable Sub OnFlashOnChange()
        RaiseEvent FlashOnChanged()
    End Sub
    Protected Overridable Sub OnFocalLengthChange()
        RaiseEvent FocalLengthChanged()
    End Sub
    Protected Overridable Sub OnFocusInfoChange()
        RaiseEvent FocusInfoChanged()
    End Sub
    Protected Overridable Sub OnHDDirectoryStructureChange()
        RaiseEvent HDDirectoryStructureChanged()
    End Sub
    Protected Overridable Sub OnICCProfileChange()
        RaiseEvent ICCProfileChanged()
    End Sub
    Protected Overridable Sub OnImageQualityChange()
        RaiseEvent ImageQualityChanged()
    End Sub
    Protected Overridable Sub OnISOBracketChange()
        RaiseEvent ISOBracketChanged()
    End Sub
    Protected Overridable Sub OnISOSpeedChange()
        RaiseEvent ISOSpeedChanged()
    End Sub
    Protected Overridable Sub OnJPEGQualityChange()
        RaiseEvent JpegQualityChanged()
    End Sub
    Protected Overridable Sub OnLensNameChange()
        RaiseEvent LensNameChanged()
    End Sub
    Protected Overridable Sub OnLensStatusChange()
        RaiseEvent LensStatusChanged()
    End Sub
    Protected Overridable Sub OnLinearChange()
        RaiseEvent LinearChanged()
    End Sub
    ''' <summary>
    ''' The event is raised first. The method then loops inside the SDK callback, rereading
    ''' LiveViewDevice from the camera on each pass and downloading a frame while the PC flag is
    ''' set. The loop ends only when a read shows the flag cleared.
    ''' </summary>
    Protected Overridable Sub OnLiveViewDeviceChanged()
        RaiseEvent LiveViewDeviceChanged()
        While ((Me.LiveViewDevice And LiveViewDeviceEnum.PC) = LiveViewDeviceEnum.PC)
            DownloadLiveViewImage()
        End While
    End Sub
    Protected Overridable Sub OnMakerNameChange()
        RaiseEvent MakerNameChanged()
    End Sub
    Protected Overridable Sub OnMyMenuChange()
        RaiseEvent MyMenuChanged()
    End Sub
    Protected Overridable Sub OnMeteringModeChange()
        RaiseEvent MeteringModeChanged()
    End Sub
    Protected Overridable Sub OnNoiseReductionChange()
        RaiseEvent NoiseReductionChanged()
    End Sub
    Protected Overridable Sub OnOrientationChange()
        RaiseEvent OrientationChanged()
    End Sub
    Protected Overridable Sub OnOwnerNameChange()
        RaiseEvent OwnerNameChanged()
    End Sub
    Protected Overridable Sub OnParameterSetChange()
        RaiseEvent ParameterSetChanged()
    End Sub
    Protected Overridable Sub OnPersonalFunctionChange()
        RaiseEvent PersonalFunctionChanged()
    End Sub
    Protected Overridable Sub OnPhotoEffectChange()
        RaiseEvent PhotoEffectChanged()
    End Sub
    Protected Overridable Sub OnPhotoStudioModeChange()
        RaiseEvent PhotoStudioModeChanged()
    End Sub
    Protected Overridable Sub OnPictureStyleChange()
        RaiseEvent PictureStyleChanged()
    End Sub
    Protected Overridable Sub OnPictureStyleCaptionChange()
        RaiseEvent PictureStyleCaptionChanged()
    End Sub
    Protected Overridable Sub OnPictureStyleDescChange()
        RaiseEvent PictureStyleDescChanged()
    End Sub
    Protected Overridable Sub OnProductNameChange()
        RaiseEvent ProductNameChanged()
    End Sub
    Protected Overridable Sub OnQuickReviewTimeChange()
        RaiseEvent QuickReviewTimeChanged()
    End Sub
    Protected Overridable Sub OnRedEyeChange()
        RaiseEvent RedEyeChanged()
    End Sub
    Protected Overridable Sub OnSaveToLocationChange()
        RaiseEvent SaveToLocationChanged()
    End Sub
    Protected Overridable Sub OnSharpnessChange()
        RaiseEvent SharpnessChanged()
    End Sub
    Protected Overridable Sub OnShutterCounterChange()
        RaiseEvent ShutterCounterChanged()
    End Sub
    Protected Overridable Sub OnShutterSpeedChange()
        RaiseEvent ShutterSpeedChanged()
    End Sub
    Protected Overridable Sub OnSpecialOptionChange()
        RaiseEvent SpecialOptionChanged()
    End Sub
    Protected Overridable Sub OnTempStatusChange()
        RaiseEvent TempStatusChanged()
    End Sub
    Protected Overridable Sub OnToneCurveChange()
        RaiseEvent ToneCurveChanged()
    End Sub
    Protected Overridable Sub OnToningEffectChange()
        RaiseEvent ToningEffectChanged()
    End Sub
    Protected Overridable Sub OnUnknownChange()
        RaiseEvent UnknownChanged()
    End Sub
    Protected Overridable Sub OnUserManualWhiteBalanceDataChange()
        RaiseEvent UserManualWhiteBalanceDataChanged()
    End Sub
    Protected Overridable Sub OnUserPictureStyleDataChange()
        RaiseEvent UserPictureStyleDataChanged()
    End Sub
    Protected Overridable Sub OnUserToneCurveDataChange()
        RaiseEvent UserToneCurveDataChanged()
    End Sub
    Protected Overridable Sub OnUserWhiteBalanceDataChange()
        RaiseEvent UserWhiteBalanceDataChanged()
    End Sub
    Protected Overridable Sub OnWBCoeffsChange()
        RaiseEvent WBCoeffsChanged()
    End Sub
    Protected Overridable Sub OnWft_FTPConfigChange()
        RaiseEvent Wft_FTPConfigChanged()
    End Sub
    Protected Overridable Sub OnWft_InfoChange()
        RaiseEvent Wft_InfoChanged()
    End Sub
    Protected Overridable Sub OnWft_ProfileLockConfigChange()
        RaiseEvent Wft_ProfileLockConfigChanged()
    End Sub
    Protected Overridable Sub OnWft_SettingsNameChange()
        RaiseEvent Wft_SettingsNameChanged()
    End Sub
    Protected Overridable Sub OnWft_TCPIPConfigChange()
        RaiseEvent Wft_TCPIPConfigChanged()
    End Sub
    Protected Overridable Sub OnWft_TransmissionConfigChange()
        RaiseEvent Wft_TransmissionConfigChanged()
    End Sub
    Protected Overridable Sub OnWft_WiredConfigChange()
        RaiseEvent Wft_WiredConfigChanged()
    End Sub
    Protected Overridable Sub OnWft_WirelessConfigChange()
        RaiseEvent Wft_WirelessConfigChanged()
    End Sub
    Protected Overridable Sub OnWFTStatusChange()
        RaiseEvent WFTStatusChanged()
    End Sub
    Protected Overridable Sub OnWhiteBalanceChange()
        RaiseEvent WhiteBalanceChanged()
    End Sub
    ''' <summary>
    ''' The event is raised before the cache is cleared, so a subscriber that reads the bracket
    ''' properties during the event still sees the old array. Reads after the event fetch fresh
    ''' values from the camera.
    ''' </summary>
    Protected Overridable Sub OnWhiteBalanceBracketChange()
        RaiseEvent WhiteBalanceBracketChanged()
        _WhiteBalanceBracket = Nothing
    End Sub
    Protected Overridable Sub OnWhiteBalanceShiftChange()
        RaiseEvent WhiteBalanceShiftChanged()
    End Sub

#End Region

#Region "Object Event Handlers"

    ''' <summary>
    ''' Object events carry a pointer to the item concerned. Only DirItemCreated and
    ''' DirItemRequestTransfer pass that pointer on, and the function returns zero to the SDK in
    ''' every case.
    ''' </summary>
    Private Function OnObjectEvent(ByVal EventID As Integer, ByVal ObjectPointer As IntPtr, ByVal Context As IntPtr) As Long
        If _ObjectEventDisposition And EventDispositionEnum.Generic = EventDispositionEnum.Generic Then
            RaiseEvent GenericObjectEvent(Me, New GenericObjectEventArgs(EventID, ObjectPointer))
        End If
        If _ObjectEventDisposition And EventDispositionEnum.Detailed = EventDispositionEnum.Detailed Then
            ' EventID is converted to ObjectEventTypeEnum only for matching, and an unlisted ID
            ' raises nothing beyond the generic event.
            Select Case CType(EventID, ObjectEventTypeEnum)
                Case ObjectEventTypeEnum.DirItemCancelTransferDT
                    OnDirItemCancelTransferDirect()
                Case ObjectEventTypeEnum.DirItemContentChanged
                    OnDirItemContentChanged()
                Case ObjectEventTypeEnum.DirItemCreated
                    OnDirectoryItemCreated(ObjectPointer)
                Case ObjectEventTypeEnum.DirItemInfoChanged
                    OnDirItemInfoChanged()
                Case ObjectEventTypeEnum.DirItemRemoved
                    OnDirItemRemoved()
                Case ObjectEventTypeEnum.DirItemRequestTransfer
                    OnTransferRequested(ObjectPointer)
                Case ObjectEventTypeEnum.DirItemRequestTransferDT
                    OnDirItemRequestTransferDirect()
                Case ObjectEventTypeEnum.FolderUpdateItems
                    OnFolderUpdateItems()
                Case ObjectEventTypeEnum.VolumeAdded
                    OnVolumeAdded()
            End Select
        End If
        Return Nothing
    End Function
    Protected Sub OnDirItemCancelTransferDirect()
    End Sub
    Protected Sub OnDirItemContentChanged()
    End Sub
    ''' <summary>
    ''' The pointer is wrapped in DirectoryItemEventArgs together with this camera, so subscribers
    ''' can reach both the new item and the device it came from.
    ''' </summary>
    Protected Sub OnDirectoryItemCreated(ByVal DirectoryItemPointer As IntPtr)
        Dim ie As DirectoryItemEventArgs = New DirectoryItemEventArgs(Me, DirectoryItemPointer)
        RaiseEvent DirectoryItemCreated(Me, ie)
    End Sub
    Protected Sub OnDirItemInfoChanged()
    End Sub
    Protected Sub OnDirItemRemoved()
    End Sub
    Protected Sub OnDirItemRequestTransferDirect()
    End Sub
    Protected Sub OnFolderUpdateItems()
    End Sub
    Protected Sub OnVolumeAdded()
    End Sub

#End Region


    ''' <summary>
    ''' Control runs in this order. The item is wrapped in a File, TransferRequested lets
    ''' subscribers inspect it or set Cancel, and only then does _TransferDisposition pick the
    ''' automatic action. A cancel from a subscriber takes precedence over every disposition.
    ''' </summary>
    Protected Sub OnTransferRequested(ByVal DirectoryItemPointer As IntPtr)
        Dim Dirobj As File = New File(DirectoryItemPointer)

        Dim ie As TransferRequestedEventArgs = New TransferRequestedEventArgs(Me, Dirobj)
        RaiseEvent TransferRequested(Me, ie)
        ' Cancelling calls EdsDownloadCancel directly on the raw pointer and returns, so no
        ' disposition runs and TransferCompleted is not raised.
        If ie.Cancel = True Then
            EDSDK.EdsDownloadCancel(DirectoryItemPointer)
            Exit Sub
        End If
        ' Manual leaves the file to whatever the TransferRequested subscribers did with it, and no
        ' automatic action runs.
        If _TransferDisposition = TransferDispositionEnum.Manual Then Exit Sub
        Select Case _TransferDisposition
            Case TransferDispositionEnum.Cancel
                ie.File.CancelTransfer()
            ' Memory calls Transfer with no path and then raises TransferCompleted with the same
            ' File object. The Store branch raises no completion event.
            Case TransferDispositionEnum.Memory
                ie.File.Transfer()
                RaiseEvent TransferCompleted(Me, New FileEventArgs(Me, Dirobj))
            Case TransferDispositionEnum.Store
                ' Store needs a folder. When TransferFolder is null or empty, this throws from
                ' within the object-event callback path. The target is the folder joined with the
                ' file's name, so TransferFolder "D:\Shots" and name "IMG_0001.JPG" give
                ' "D:\Shots\IMG_0001.JPG".
                If String.IsNullOrEmpty(TransferFolder) Then Throw New Exception("Transfer disposition is set to 'Store' yet no value given for 'TransferFolder'")
                ie.File.Transfer(IO.Path.Combine(TransferFolder, ie.File.Name))
        End Select
    End Sub

#Region "State Event Handlers"

    ''' <summary>
    ''' Parameter is the state event's payload. It goes into the generic event and, for
    ''' CaptureError, into StateEventArgs. The whole body sits in a Try whose Catch ignores the
    ''' exception, and the function returns zero to the SDK either way.
    ''' </summary>
    Private Function OnStateEvent(ByVal EventId As Integer, ByVal Parameter As Integer, ByVal Context As IntPtr) As Long
        Try
            If _StateEventDisposition And EventDispositionEnum.Generic = EventDispositionEnum.Generic Then
                RaiseEvent GenericStateEvent(Me, New GenericStateEventArgs(EventId, Parameter))
            End If
            ' This test is a bitwise And converted to Boolean. It is true whenever
            ' _StateEventDisposition shares a bit with Detailed, and only then is the Select
            ' entered.
            If _StateEventDisposition And EventDispositionEnum.Detailed Then
                ' EventId is compared as a plain Integer with the StateEventTypeEnum values. An ID
                ' with no Case raises only the generic event.
                Select Case EventId
                    Case StateEventTypeEnum.AfResult
                        OnAutofocus()
                    Case StateEventTypeEnum.BulbExposureTime
                        OnBulbTick()
                    Case StateEventTypeEnum.CaptureError
                        OnCaptureError(New StateEventArgs(Parameter))
                    Case StateEventTypeEnum.InternalError
                        OnInternalError()
                    Case StateEventTypeEnum.JobStatusChange
                        OnJobStatusChange()
                    Case StateEventTypeEnum.Shutdown
                        OnShutdown()
                    Case StateEventTypeEnum.ShutdownImminent
                        OnShutdownImminent()
                    Case StateEventTypeEnum.ShutdownExtended
                        OnShutdownExtended()
                End Select
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Each state handler creates fresh CameraEventArgs for every event, so subscribers never share
    ''' an args object between notifications.
    ''' </summary>
    Protected Overridable Sub OnAutofocus()
        RaiseEvent Autofocus(Me, New CameraEventArgs(Me))
    End Sub
    Protected Overridable Sub OnBulbTick()
        RaiseEvent BulbTick(Me, New CameraEventArgs(Me))
    End Sub
    Protected Overridable Sub OnCaptureError(ByVal e As StateEventArgs)
        RaiseEvent CaptureError(Me, e)
    End Sub
    Protected Overridable Sub OnInternalError()
        RaiseEvent InternalError(Me, New CameraEventArgs(Me))
    End Sub
    Protected Overridable Sub OnJobStatusChange()
        RaiseEvent JobStatusChange(Me, New CameraEventArgs(Me))
    End Sub
    Protected Overridable Sub OnShutdown()
        RaiseEvent Shutdown(Me, New CameraEventArgs(Me))
    End Sub
    ''' <summary>
    ''' Unlike the other state events, e is Nothing here.
    ''' </summary>
    Protected Overridable Sub OnShutdownImminent()
        RaiseEvent ShutdownImminent(Me, Nothing)
    End Sub
    Protected Overridable Sub OnShutdownExtended()
        RaiseEvent ShutdownExtended(Me, New CameraEventArgs(Me))
    End Sub

#End Region

    Protected Sub DownloadImage(ByVal DirItem As IntPtr)
        Dim DirItemInfo As EDSDKTypes.EdsDirectoryItemInfo
        DirItemInfo = New EDSDKTypes.EdsDirectoryItemInfo
        EDSDK.EdsGetDirectoryItemInfo(DirItem, DirItemInfo)
    End Sub

    ''' <summary>
    ''' FunctionId is passed as GetProperty's second argument, where every other property read in
    ''' this class passes 0. The result is returned as the untyped Object that GetProperty produces.
    ''' </summary>
    Public Function GetCustomFunction(ByVal FunctionId As Integer) As Object
        Return GetProperty(PropertyIDEnum.CustomFunction, FunctionId)
    End Function

    Public Function GetPersonalFunction() As Integer
        NYI()
    End Function

    ''' <summary>
    ''' Must run after _Volumes exists, which the Volumes getter guarantees. Clearing the list first
    ''' means a failed child count leaves it empty rather than stale. For each child index, the
    ''' volume info is read, and only the EdsGetVolumeInfo result decides whether a Volume is added.
    ''' For example, two children where the second info call fails give a one-item list.
    ''' </summary>
    Public Sub GetVolumes()
        _Volumes.Clear()
        Dim ChildCount As Integer
        Dim e As Integer = EDSDK.EdsGetChildCount(_Pointer, ChildCount)
        If e <> 0 Then Exit Sub
        Dim VolumeInfo As EDSDKTypes.EdsVolumeInfo
        Dim VolumePointer As IntPtr
        For i As Integer = 0 To ChildCount - 1
            e = EDSDK.EdsGetChildAtIndex(_Pointer, i, VolumePointer)
            VolumeInfo = New EDSDKTypes.EdsVolumeInfo
            e = EDSDK.EdsGetVolumeInfo(VolumePointer, VolumeInfo)
            If Not SDK.IsError(e) Then _Volumes.Add(New Volume(VolumePointer, VolumeInfo))
        Next
    End Sub

    ''' <summary>
    ''' Returns at once when LiveViewDevice lacks the PC flag, the same test that ends the loop in
    ''' OnLiveViewDeviceChanged. A LiveViewImage is built for this camera, and the event is raised
    ''' only when Fill reports success, so failed grabs raise nothing.
    ''' </summary>
    Protected Overridable Sub DownloadLiveViewImage()
        If (Me.LiveViewDevice And LiveViewDeviceEnum.PC) = 0 Then Return
        Dim lvi As LiveViewImage
        lvi = New LiveViewImage(Me)
        If lvi.Fill Then RaiseEvent LiveViewImageChanged(Me, New LiveViewImageChangedEventArgs(Me, lvi))
    End Sub

    ''' <summary>
    ''' These values are sent as the command code of EdsSendCommand. SendCommand is private and is
    ''' their only user, so the public wrappers below expose only some of them.
    ''' </summary>
    Private Enum CommandEnum
        TakePicture = 0  ' Take a photo
        ExtendShutdownTimer = 1  ' Execution of the sleep preventing command.
        BulbStart = 2  ' BULB Start
        BulbEnd = 3  ' BULB End
        DoAfEvf = &H102 ' EVF AF
        DriveLensEvf = &H103
        DoClickWBEvf = &H104 ' White Balance
        ReflectWftProfile = &H201 ' WFT Setup Update Notification
        PassThrough = &H1000  ' PassThrough
    End Enum

    ''' <summary>
    ''' The enum value is cast to UInteger for the SDK, and the SDK result code is returned
    ''' unchanged, so callers see the raw error number rather than an exception. Parameter defaults
    ''' to 0 when omitted.
    ''' </summary>
    Private Function SendCommand(ByVal Command As CommandEnum, Optional ByVal Parameter As Integer = 0) As UInteger
        Return EDSDK.EdsSendCommand(_Pointer, CUInt(Command), Parameter)
    End Function

    Public Function TakePicture() As UInteger

        Return SendCommand(CommandEnum.TakePicture)

    End Function

    ''' <summary>
    ''' BulbStart and BulbEnd are sent as two separate commands. The class keeps no record of
    ''' whether a bulb exposure is currently open.
    ''' </summary>
    Public Function BulbStart() As UInteger
        Return SendCommand(CommandEnum.BulbStart)
    End Function

    Public Function BulbEnd() As UInteger
        Return SendCommand(CommandEnum.BulbEnd)
    End Function

    ''' <summary>
    ''' The live view wrappers return the UInteger SDK result boxed as Object and pass value
    ''' straight through as the command parameter.
    ''' </summary>
    Public Function LiveViewAutoFocus(ByVal value As Integer) As Object
        Return SendCommand(CommandEnum.DoAfEvf, value)
    End Function

    Public Function LiveViewAdjustFocus(ByVal value As Integer) As Object
        Return SendCommand(CommandEnum.DriveLensEvf, value)
    End Function

    Public Function LiveViewSetWhiteBalance() As Object
        Return SendCommand(CommandEnum.DoClickWBEvf)
    End Function

    ''' <summary>
    ''' These codes are passed to EdsSendStatusCommand. The UILocked and InTransfer setters are the
    ''' only callers, and each picks a member of its pair from the Boolean it receives.
    ''' </summary>
    Private Enum StateEnum
        LockUI = 0
        UnlockUI = 1
        EnterDirectTransfer = 2
        ExitDirectTransfer = 3
    End Enum
    ''' <summary>
    ''' Parameter defaults to Nothing, which for an Integer is 0, so the one-argument calls and the
    ''' explicit zero in InTransfer send the same value. The UInteger result is boxed as Object, and
    ''' the setters unbox it again with CUInt.
    ''' </summary>
    Private Function SendStateRequest(ByVal State As StateEnum, Optional ByVal Parameter As Integer = Nothing) As Object
        Return EDSDK.EdsSendStatusCommand(_Pointer, CUInt(State), Parameter)
    End Function

    ''' <summary>
    ''' The getter returns the last value the camera accepted, not a live reading. The setter sends
    ''' LockUI or UnlockUI and updates _UILocked only when the result code is 0, so a refused
    ''' request leaves the old value in place.
    ''' </summary>
    Public Property UILocked As Boolean
        Get
            Return _UILocked
        End Get
        Set(value As Boolean)
            Dim err As UInteger
            If value Then
                err = CUInt(SendStateRequest(StateEnum.LockUI))
            Else
                err = CUInt(SendStateRequest(StateEnum.UnlockUI))
            End If
            If err = 0 Then _UILocked = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as UILocked, using the direct-transfer pair. On a nonzero result, _InTransfer
    ''' keeps its previous value.
    ''' </summary>
    Public Property InTransfer As Boolean
        Get
            Return _InTransfer
        End Get
        Set(value As Boolean)
            Dim err As UInteger
            If value Then
                err = CUInt(SendStateRequest(StateEnum.EnterDirectTransfer, 0))
            Else
                err = CUInt(SendStateRequest(StateEnum.ExitDirectTransfer, 0))
            End If
            If err = 0 Then _InTransfer = value
        End Set
    End Property

    Public Sub NYI()
        Throw New Exception("not yet implemented")
    End Sub

    ''' <summary>
    ''' The product name is read once and cached in _ProductName. Only a null or empty result is
    ''' fetched again on the next read.
    ''' </summary>
    <System.ComponentModel.Category("Information")>
    Public ReadOnly Property Name As String
        Get
            If String.IsNullOrEmpty(_ProductName) Then _ProductName = CStr(GetProperty(PropertyIDEnum.ProductName, 0))
            Return _ProductName
        End Get
    End Property
    ''' <summary>
    ''' Zero stands for not yet loaded, so the body ID is read on first access and kept. A body that
    ''' really reports 0 is read on every access.
    ''' </summary>
    <System.ComponentModel.Category("Information")>
    Public ReadOnly Property BodyID As ULong
        Get
            If _BodyId = 0 Then _BodyId = CULng(GetProperty(PropertyIDEnum.BodyID, 0))
            Return _BodyId
        End Get
    End Property
    ''' <summary>
    ''' The getter caches like Name. The setter cuts values longer than 31 characters (&amp;H1F)
    ''' before sending, so a 40-character name is sent as its first 31 characters, and null is
    ''' passed through untrimmed. The cache changes only when SetProperty returns 0, and otherwise
    ''' the old value stays.
    ''' </summary>
    <System.ComponentModel.Category("Information")>
    Public Property OwnerName As String
        Get
            If String.IsNullOrEmpty(_OwnerName) Then _OwnerName = CStr(GetProperty(PropertyIDEnum.OwnerName, 0))
            Return _OwnerName
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                If value.Length > &H1F Then value = value.Substring(0, &H1F)
            End If
            If SetProperty(PropertyIDEnum.OwnerName, value, 0) = 0 Then _OwnerName = value
        End Set
    End Property
    ''' <summary>
    ''' Not cached, because the clock moves. Each read fetches an EdsTime and builds a Local-kind
    ''' Date from its fields. Field values outside the Date constructor's ranges, such as month 0,
    ''' make it throw ArgumentOutOfRangeException.
    ''' </summary>
    <System.ComponentModel.Category("Information")>
    Public ReadOnly Property DateTime As System.DateTime
        Get
            Dim d As EDSDKTypes.EdsTime = GetProperty(PropertyIDEnum.DateTime, 0)
            Return New Date(d.year, d.month, d.day, d.hour, d.minute, d.second, d.milliseconds, DateTimeKind.Local)
        End Get
    End Property

    ''' <summary>
    ''' Cached like Name. An empty result is read again on the next access.
    ''' </summary>
    <System.ComponentModel.Category("Information")>
    Public ReadOnly Property FirmwareVersion As String
        Get
            If String.IsNullOrEmpty(_FirmwareVersion) Then _FirmwareVersion = CStr(GetProperty(PropertyIDEnum.FirmwareVersion, 0))
            Return _FirmwareVersion
        End Get
    End Property
    Public Property Artist As String
        Get
            If String.IsNullOrEmpty(_Artist) Then _Artist = CStr(GetProperty(PropertyIDEnum.Artist, 0))
            Return _Artist
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                If value.Length > &H3F Then value = value.Substring(0, &H3F)
            End If
            If SetProperty(PropertyIDEnum.Artist, value, 0) = 0 Then _Artist = value
        End Set
    End Property
    Public Property Copyright As String
        Get
            If String.IsNullOrEmpty(_Copyright) Then _Copyright = CStr(GetProperty(PropertyIDEnum.Copyright, 0))
            Return _Copyright
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                If value.Length > &H3F Then value = value.Substring(0, &H3F)
            End If
            If SetProperty(PropertyIDEnum.Copyright, value, 0) = 0 Then _Copyright = value
        End Set
    End Property
    ''' <summary>
    ''' Not cached, so every read asks the camera for the current count.
    ''' </summary>
    <System.ComponentModel.Category("Information")>
    Public ReadOnly Property ShutterCounter As Long
        Get
            Return GetProperty(PropertyIDEnum.ShutterCounter, 0)
        End Get
    End Property
    ''' <summary>
    ''' Decided by the runtime type that GetProperty returns for BatteryLevel. A String result is
    ''' taken to mean an AC adapter, and any other type means a battery reading. Each call costs one
    ''' property read.
    ''' </summary>
    <System.ComponentModel.Category("Power")>
    Public ReadOnly Property OnACAdapter As Boolean
        Get
            Return (GetProperty(PropertyIDEnum.BatteryLevel, 0).GetType Is GetType(System.String))
        End Get
    End Property

    ''' <summary>
    ''' Each read first checks OnACAdapter, which costs a property read. On external power the
    ''' cached Battery is dropped and null is returned. Otherwise one Battery bound to this camera
    ''' is created and reused until a later AC reading clears it.
    ''' </summary>
    <System.ComponentModel.Category("Power")>
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Property Battery As Battery
        Get
            If OnACAdapter Then
                _Battery = Nothing
            Else
                If _Battery Is Nothing Then _Battery = New Battery(Me)
            End If
            Return _Battery
        End Get
        Set(value As Battery)
        End Set
    End Property


#Region "Properties above from PropertiesUS.xls"

    ''' <summary>
    ''' ImageQuality is the single camera value behind ImageQualityHex, PTPQuality and
    ''' LegacyQuality, and each of those reads or writes the camera through this property. The
    ''' getter converts the returned value with CUInt.
    ''' </summary>
    <System.ComponentModel.Category("Capture")>
    Public Property ImageQuality As UInteger
        Get
            Return CUInt(GetProperty(PropertyIDEnum.ImageQuality, 0))
        End Get
        Set(value As UInteger)
            SetProperty(PropertyIDEnum.ImageQuality, value)
        End Set
    End Property
    ''' <summary>
    ''' Formats the quality code as uppercase hexadecimal with no prefix or padding, so a value of
    ''' 255 shows as "FF". Each read goes to the camera through ImageQuality.
    ''' </summary>
    <System.ComponentModel.Category("Capture")>
    Public ReadOnly Property ImageQualityHex As String
        Get
            Return ImageQuality.ToString("X")
        End Get
    End Property
    ''' <summary>
    ''' PTPQuality and LegacyQuality are two enum views of the same ImageQuality code. Setting
    ''' either one writes the whole code, so the two can never hold different values.
    ''' </summary>
    <System.ComponentModel.Category("Capture")>
    Public Property PTPQuality As PTPPictureQualityEnum
        Get
            Return ImageQuality
        End Get
        Set(value As PTPPictureQualityEnum)
            ImageQuality = value
        End Set
    End Property
    <System.ComponentModel.Category("Capture")>
    Public Property LegacyQuality As LegacyPictureQualityEnum
        Get
            Return ImageQuality
        End Get
        Set(value As LegacyPictureQualityEnum)
            ImageQuality = value
        End Set
    End Property
    ''' <summary>
    ''' The 0 to 10 range is checked before any SDK call, so 11 or -1 throws
    ''' ArgumentOutOfRangeException without touching the camera.
    ''' </summary>
    <System.ComponentModel.Category("Capture")>
    Public Property JPEGQuality As Integer
        Get
            Return GetProperty(PropertyIDEnum.JpegQuality, 0)
        End Get
        Set(value As Integer)
            If value < 0 OrElse value > 10 Then Throw New ArgumentOutOfRangeException("JPEGQuality", value, "Must be between 0 and 10")
            SetProperty(PropertyIDEnum.JpegQuality, value, 0)
        End Set
    End Property
    <System.ComponentModel.Category("Capture")>
    Public Property AEMode As AEModeEnum
        Get
            Return CInt(GetProperty(PropertyIDEnum.AEMode, 0))
        End Get
        Set(value As AEModeEnum)
            NYI()
        End Set
    End Property
    ''' <summary>
    ''' Enum settings are sent as their numeric value, and the getters rely on implicit conversion
    ''' of the returned Object to the enum type. None of them caches, so every read is an SDK call.
    ''' </summary>
    <System.ComponentModel.Category("Capture")>
    Public Property DriveMode As DriveModeEnum
        Get
            Return GetProperty(PropertyIDEnum.DriveMode, 0)
        End Get
        Set(value As DriveModeEnum)
            SetProperty(PropertyIDEnum.DriveMode, CUInt(value), 0)
        End Set
    End Property
    <System.ComponentModel.Category("Capture")>
    Public Property ISOSpeed As CameraISOSpeedEnum
        Get
            ' The camera's UInt32 is read as Int32 (its low 32 bits), so 0xFFFFFFFF is Invalid.
            Return CInt(CLng(GetProperty(PropertyIDEnum.ISOSpeed, 0)) << 32 >> 32)
        End Get
        Set(value As CameraISOSpeedEnum)
            SetProperty(PropertyIDEnum.ISOSpeed, value, 0)
        End Set
    End Property
    ''' <summary>
    ''' ISO translates through enum member names of the form ISO_nnn. A member named ISO_400 gives
    ''' "400" after the first four characters are dropped, and so the number 400. Invalid maps to
    ''' Integer.MaxValue. The setter builds "ISO_" plus the number and parses it, so 450 throws from
    ''' Enum.Parse, before anything is sent, when no member named ISO_450 exists.
    ''' </summary>
    <System.ComponentModel.Category("Capture")>
    Public Property ISO As Integer
        Get
            Dim speed = ISOSpeed
            If speed = CameraISOSpeedEnum.Invalid Then Return Integer.MaxValue
            Return Integer.Parse(speed.ToString.Substring(4))
        End Get
        Set(value As Integer)
            Dim speed As CameraISOSpeedEnum = [Enum].Parse(GetType(CameraISOSpeedEnum), "ISO_" & value.ToString)
            ISOSpeed = speed
        End Set
    End Property
    <System.ComponentModel.Category("Capture")>
    Public Property MeteringMode As MeteringModeEnum
        Get
            Return GetProperty(PropertyIDEnum.MeteringMode, 0)
        End Get
        Set(value As MeteringModeEnum)
            SetProperty(PropertyIDEnum.MeteringMode, CInt(value), 0)
        End Set
    End Property
    Public Property AutofocusMode As AutoFocusModeEnum
        Get
            Return GetProperty(PropertyIDEnum.AutofocusMode, 0)
        End Get
        Set(value As AutoFocusModeEnum)
            SetProperty(PropertyIDEnum.AutofocusMode, CInt(value), 0)
        End Set
    End Property
    ''' <summary>
    ''' Aperture, ShutterSpeed and ExposureCompensation write the enum value as UInteger. The
    ''' matching Valid... lists are built from the camera's description of these same properties.
    ''' </summary>
    Public Property Aperture As ApertureValuesEnum
        Get
            Return GetProperty(PropertyIDEnum.Aperture, 0)
        End Get
        Set(value As ApertureValuesEnum)
            SetProperty(PropertyIDEnum.Aperture, CUInt(value))
        End Set
    End Property

    Public Property ShutterSpeed As ShutterSpeedEnum
        Get
            Return GetProperty(PropertyIDEnum.ShutterSpeed, 0)
        End Get
        Set(value As ShutterSpeedEnum)
            SetProperty(PropertyIDEnum.ShutterSpeed, CUInt(value))
        End Set
    End Property
    Public Property ExposureCompensation As ExposureCompensationEnum
        Get
            Return CType(GetProperty(PropertyIDEnum.ExposureCompensation, 0), ExposureCompensationEnum)
        End Get
        Set(value As ExposureCompensationEnum)
            SetProperty(PropertyIDEnum.ExposureCompensation, CUInt(value))
        End Set
    End Property

    ''' <summary>
    ''' Returns the same raw property value as ExposureCompensation, converted to Double. No scaling
    ''' to exposure steps happens here.
    ''' </summary>
    Public ReadOnly Property ExposureCompensationValue As Double
        Get
            Return GetProperty(PropertyIDEnum.ExposureCompensation, 0)
        End Get
    End Property

    Public ReadOnly Property FlashCompensation As Integer
        Get
            Return CInt(GetProperty(PropertyIDEnum.FlashCompensation, 0))
        End Get
    End Property
    Public ReadOnly Property AvailableShots As Integer
        Get
            Return CInt(GetProperty(PropertyIDEnum.AvailableShots, 0))
        End Get
    End Property
    Public ReadOnly Property BracketType As BracketTypeEnum
        Get
            Return CInt(GetProperty(PropertyIDEnum.Bracket, 0))
        End Get
    End Property
    ''' <summary>
    ''' The three bracket properties index one cached array. Element 0 is read as the mode, 1 as
    ''' amber-blue and 2 as blue-magenta, so all three share one SDK read until
    ''' OnWhiteBalanceBracketChange clears the cache. An array shorter than three makes the higher
    ''' indexes throw IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property WhiteBalanceBracketMode As WhiteBalanceBracketModeEnum
        Get
            Return CInt(WhiteBalanceBracket(0))
        End Get
    End Property
    Public ReadOnly Property WhiteBalanceBracketAmberBlue As Integer
        Get
            Return CInt(WhiteBalanceBracket(1))
        End Get
    End Property
    Public ReadOnly Property WhiteBalanceBracketBlueMagenta As Integer
        Get
            Return CInt(WhiteBalanceBracket(2))
        End Get
    End Property
    ''' <summary>
    ''' Loaded on first use by casting GetProperty's result to a UInteger array. It stays cached
    ''' until the change handler sets the field to Nothing.
    ''' </summary>
    Private ReadOnly Property WhiteBalanceBracket As UInteger()
        Get
            If _WhiteBalanceBracket Is Nothing Then _WhiteBalanceBracket = CType(GetProperty(PropertyIDEnum.WhiteBalanceBracket, 0), UInteger())
            Return _WhiteBalanceBracket
        End Get
    End Property
    Public Property WhiteBalance As WhiteBalanceEnum
        Get
            Return GetProperty(PropertyIDEnum.WhiteBalance, 0)
        End Get
        Set(value As WhiteBalanceEnum)
            SetProperty(PropertyIDEnum.WhiteBalance, value)
        End Set
    End Property
    Public Property ColorTemperature As Integer
        Get
            Return GetProperty(PropertyIDEnum.ColorTemperature, 0)
        End Get
        Set(value As Integer)
            SetProperty(PropertyIDEnum.ColorTemperature, value)
        End Set
    End Property
    ''' <summary>
    ''' The getter caches the array. The setter sends _WhiteBalanceShift itself and then drops the
    ''' cache, so the next read fetches the camera's value again. The component setters below rely
    ''' on this, because they edit the cached array in place through the getter, and the field
    ''' already holds the new element when it is sent.
    ''' </summary>
    Private Property WhiteBalanceShift As UInteger()
        Get
            If _WhiteBalanceShift Is Nothing Then _WhiteBalanceShift = CType(GetProperty(PropertyIDEnum.WhiteBalanceShift, 0), UInteger())
            Return _WhiteBalanceShift
        End Get
        Set(value As UInteger())
            SetProperty(PropertyIDEnum.WhiteBalanceShift, _WhiteBalanceShift)
            _WhiteBalanceShift = Nothing
        End Set
    End Property
    ''' <summary>
    ''' This is a read-modify-write. The array is fetched from cache or camera, element 0 is
    ''' changed, and the array is assigned back, so both elements are sent together and the other
    ''' one keeps its current value. Setting amber-blue to 3 with a cached {0, 5} sends {3, 5}.
    ''' </summary>
    Public Property WhiteBalanceShiftAmberBlue As UInteger
        Get
            Return WhiteBalanceShift(0)
        End Get
        Set(value As UInteger)
            Dim shift As UInteger() = WhiteBalanceShift
            shift(0) = value
            WhiteBalanceShift = shift
        End Set
    End Property
    ''' <summary>
    ''' Works like amber-blue but on element 1. With a cached {3, 5}, setting 2 sends {3, 2}.
    ''' </summary>
    Public Property WhiteBalanceShiftGreenMagenta As UInteger
        Get
            Return WhiteBalanceShift(1)
        End Get
        Set(value As UInteger)
            Dim shift As UInteger() = WhiteBalanceShift
            shift(1) = value
            WhiteBalanceShift = shift
        End Set
    End Property
    ''' <summary>
    ''' Sharpness, ColorSaturation and ColorMatrix read and write the camera on every access, with
    ''' no cache.
    ''' </summary>
    Public Property Sharpness As Integer
        Get
            Return GetProperty(PropertyIDEnum.Sharpness, 0)
        End Get
        Set(value As Integer)
            SetProperty(PropertyIDEnum.Sharpness, value, 0)
        End Set
    End Property

    Public Property ParameterSet As Object
        Get
            Return Nothing
        End Get
        Set(value As Object)
        End Set
    End Property

    Public Property ColorSaturation As UInteger
        Get
            Return GetProperty(PropertyIDEnum.ColorSaturation, 0)
        End Get
        Set(value As UInteger)
            SetProperty(PropertyIDEnum.ColorSaturation, value)
        End Set
    End Property

    Public Property ColorMatrix As ColorMatrixEnum
        Get
            Return GetProperty(PropertyIDEnum.ColorMatrix, 0)
        End Get
        Set(value As ColorMatrixEnum)
            SetProperty(PropertyIDEnum.ColorMatrix, value)
        End Set
    End Property
    Public Property ColorTone As Integer
        Get
            Return Nothing
        End Get
        Set(value As Integer)

        End Set
    End Property
    Public Property ColorSpace As UInteger
        Get
            Return Nothing
        End Get
        Set(value As UInteger)
        End Set
    End Property
    Public Property FilterEffect As UInteger
        Get
            Return Nothing
        End Get
        Set(value As UInteger)
        End Set
    End Property
    Public Property ToningEffect As UInteger
        Get
            Return Nothing
        End Get
        Set(value As UInteger)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' True once a nonzero device handle is held.
    ''' </summary>
    <System.ComponentModel.Category("Status")>
    Public ReadOnly Property Initialized As Boolean
        Get
            Return (_Pointer <> IntPtr.Zero)
        End Get
    End Property
    ''' <summary>
    ''' SaveTarget reads and writes the camera's save-to-location property on each access.
    ''' </summary>
    Public Property SaveTarget As SaveToEnum
        Get
            Return GetProperty(PropertyIDEnum.SaveToLocation, 0)
        End Get
        Set(value As SaveToEnum)
            SetProperty(PropertyIDEnum.SaveToLocation, CUInt(value), 0)
        End Set
    End Property
    ''' <summary>
    ''' Read from the camera on every access, including once per frame in the live view loop. A
    ''' change of output device is therefore seen on the next iteration.
    ''' </summary>
    Public Property LiveViewDevice As LiveViewDeviceEnum
        Get
            Return GetProperty(PropertyIDEnum.Evf_OutputDevice, 0)
        End Get
        Set(value As LiveViewDeviceEnum)
            SetProperty(PropertyIDEnum.Evf_OutputDevice, CUInt(value))
        End Set
    End Property
    ''' <summary>
    ''' Live view mode is stored as an integer where 1 means on, so any other value reads as False.
    ''' The setter writes 1 or 0.
    ''' </summary>
    Public Property LiveViewEnabled As Boolean
        Get
            Dim t As Integer = GetProperty(PropertyIDEnum.Evf_Mode, 0)
            Return (t = 1)
        End Get
        Set(value As Boolean)
            Dim lvinteger As Integer = 0
            If value Then lvinteger = 1
            SetProperty(PropertyIDEnum.Evf_Mode, lvinteger)
        End Set
    End Property

    Public Property LiveViewWhiteBalance As Double
        Get
            Return Nothing
        End Get
        Set(value As Double)
        End Set
    End Property
    Public Property LiveViewColorTemperature As Integer
        Get
            Return Nothing
        End Get
        Set(value As Integer)
        End Set
    End Property
    Public Property LiveViewDepthOfFieldPreview As Boolean
        Get
            Return Nothing
        End Get
        Set(value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Zoom is read from and written to the camera on every access.
    ''' </summary>
    Public Property LiveViewZoom As Integer
        Get
            Return GetProperty(PropertyIDEnum.Evf_Zoom, 0)
        End Get
        Set(value As Integer)
            SetProperty(PropertyIDEnum.Evf_Zoom, value)
        End Set
    End Property
    Public Property LiveViewZoomPosition As Object
        Get
            Return Nothing
        End Get
        Set(value As Object)
        End Set
    End Property
    Public ReadOnly Property LiveViewHistogram As UInteger()
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Friend access gives other types in the assembly the raw handle. Dispose uses it for
    ''' EdsCloseSession.
    ''' </summary>
    Friend ReadOnly Property Pointer As IntPtr
        Get
            Return _Pointer
        End Get
    End Property

    ''' <summary>
    ''' Plain storage. Nothing checks it until a Store transfer needs it.
    ''' </summary>
    Public Property TransferFolder As String
        Get
            Return _TransferFolder
        End Get
        Set(value As String)
            _TransferFolder = value
        End Set
    End Property
    ''' <summary>
    ''' Plain storage that OnTransferRequested reads for each request, so a change affects only
    ''' later transfers.
    ''' </summary>
    Public Property TransferDisposition As TransferDispositionEnum
        Get
            Return _TransferDisposition
        End Get
        Set(value As TransferDispositionEnum)
            _TransferDisposition = value
        End Set
    End Property


    ' Note: PropertyID is the same value as EdsPropertyID enumeration in EDSDKTypes.vb.
    Private Function GetPropertyDescriptions(PropertyId As PropertyIDEnum) As EDSDKTypes.EdsPropertyDesc
        Dim PropertyDesc As EDSDKTypes.EdsPropertyDesc
        PropertyDesc = New EDSDKTypes.EdsPropertyDesc
        ' EdsGetPropertyDesc fills a freshly created structure, and the Valid lists take
        ' numElements and the leading propDesc entries from it.
        EDSDK.EdsGetPropertyDesc(_Pointer, PropertyId, PropertyDesc)
        Return PropertyDesc
    End Function
    ''' <summary>
    ''' Each Valid list is built on first read from the camera's property description, with
    ''' numElements entries. It stays cached until the matching PropertyDescChanged event clears it.
    ''' </summary>
    Public ReadOnly Property ValidAEModes As List(Of AEModeEnum)
        Get
            ' An empty description still leaves a non-null empty list. That list counts as cached
            ' and is not read again until PropertyDescChanged arrives for AEMode.
            If _ValidAEModes Is Nothing Then
                _ValidAEModes = New List(Of AEModeEnum)
                Dim pd = GetPropertyDescriptions(PropertyIDEnum.AEMode)
                For li = 0 To pd.numElements - 1
                    _ValidAEModes.Add(pd.propDesc(li))
                Next
            End If
            Return _ValidAEModes
        End Get
    End Property
    ''' <summary>
    ''' Entries are converted to the enum as they are, with no filtering, so the list length always
    ''' equals numElements.
    ''' </summary>
    Public ReadOnly Property ValidExposureCompensations As List(Of ExposureCompensationEnum)
        Get
            If _ValidExposureCompensations Is Nothing Then
                _ValidExposureCompensations = New List(Of ExposureCompensationEnum)
                Dim pd = GetPropertyDescriptions(PropertyIDEnum.ExposureCompensation)
                For li = 0 To pd.numElements - 1
                    _ValidExposureCompensations.Add(pd.propDesc(li))
                Next
            End If
            Return _ValidExposureCompensations
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other Valid lists, entries of 0 or below are skipped, so this list can be shorter
    ''' than numElements. A description {0, a, b}, where a and b are positive, yields two speeds.
    ''' </summary>
    Public ReadOnly Property ValidISOSpeeds As List(Of CameraISOSpeedEnum)
        Get
            If _ValidISOSpeeds Is Nothing Then
                _ValidISOSpeeds = New List(Of CameraISOSpeedEnum)
                Dim pd = GetPropertyDescriptions(PropertyIDEnum.ISOSpeed)
                For li = 0 To pd.numElements - 1
                    If pd.propDesc(li) > 0 Then _ValidISOSpeeds.Add(pd.propDesc(li))
                Next
            End If
            Return _ValidISOSpeeds
        End Get
    End Property
    ''' <summary>
    ''' Built the same way as ValidAEModes and reset by OnValidMeteringModesChange.
    ''' </summary>
    Public ReadOnly Property ValidMeteringModes As List(Of MeteringModeEnum)
        Get
            If _ValidMeteringModes Is Nothing Then
                _ValidMeteringModes = New List(Of MeteringModeEnum)
                Dim pd = GetPropertyDescriptions(PropertyIDEnum.MeteringMode)
                For li = 0 To pd.numElements - 1
                    _ValidMeteringModes.Add(pd.propDesc(li))
                Next
            End If
            Return _ValidMeteringModes
        End Get
    End Property
    ''' <summary>
    ''' Built the same way and reset by OnValidShutterSpeedsChange.
    ''' </summary>
    Public ReadOnly Property ValidShutterSpeeds As List(Of ShutterSpeedEnum)
        Get
            If _ValidShutterSpeeds Is Nothing Then
                _ValidShutterSpeeds = New List(Of ShutterSpeedEnum)
                Dim pd = GetPropertyDescriptions(PropertyIDEnum.ShutterSpeed)
                For li = 0 To pd.numElements - 1
                    _ValidShutterSpeeds.Add(pd.propDesc(li))
                Next
            End If
            Return _ValidShutterSpeeds
        End Get
    End Property
    ''' <summary>
    ''' Built the same way and reset by OnValidAperturesChange, which clears _ValidApertureValues.
    ''' </summary>
    Public ReadOnly Property ValidApertureValues As List(Of ApertureValuesEnum)
        Get
            If _ValidApertureValues Is Nothing Then
                _ValidApertureValues = New List(Of ApertureValuesEnum)
                Dim pd = GetPropertyDescriptions(PropertyIDEnum.Aperture)
                For li = 0 To pd.numElements - 1
                    _ValidApertureValues.Add(pd.propDesc(li))
                Next
            End If
            Return _ValidApertureValues
        End Get
    End Property
    ''' <summary>
    ''' Writes a TIFF next to the RAW file, using the given ICC profile and a white-balance point
    ''' built from xWB and yWB. Each SDK step runs only when the one before succeeded, and the
    ''' result is whether all of them did.
    ''' </summary>
    Public Shared Function Convert_RAW_2_TIF(ByVal raw_file As String, ByVal icc_profile As String, ByVal xWB As Integer, ByVal yWB As Integer) As Boolean
        ' All handles start as zero. Each step runs only while err is EDS_ERR_OK, and the Finally
        ' releases all four handles whether or not they were created.
        Dim localstream As New IntPtr
        Dim localimage As New IntPtr
        Dim localoptions As New EDSDKTypes.EdsSaveImageSetting
        Dim localiccstream As New IntPtr
        Dim localoutstream As New IntPtr
        Dim err As Integer
        ' The TIFF is written beside the RAW file with the extension replaced, so "D:\in\shot.CR2"
        ' becomes "D:\in\shot.tif". CreateAlways overwrites an existing file of that name.
        Dim tifName As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(raw_file), System.IO.Path.GetFileNameWithoutExtension(raw_file)) & ".tif"
        Try
            err = EDSDK.EdsCreateFileStream(raw_file, EDSDKTypes.EdsFileCreateDisposition.kEdsFileCreateDisposition_OpenExisting, EDSDKTypes.EdsAccess.kEdsAccess_Read, localstream)
            If err = EDSDKTypes.EdsError.EDS_ERR_OK Then err = EDSDK.EdsCreateImageRef(localstream, localimage)
            If err = EDSDKTypes.EdsError.EDS_ERR_OK Then err = EDSDK.EdsCreateFileStream(icc_profile, EDSDKTypes.EdsFileCreateDisposition.kEdsFileCreateDisposition_OpenExisting, EDSDKTypes.EdsAccess.kEdsAccess_Read, localiccstream)
            ' The ICC stream handle is placed in the save settings unconditionally. If an earlier
            ' step failed it is still zero, but EdsSaveImage is then never reached.
            localoptions.iccProfileStream = localiccstream

            Dim WhiteBalancePoint As EDSDKTypes.EdsPoint
            WhiteBalancePoint.x = xWB
            WhiteBalancePoint.y = yWB
            ' The white-balance point is written onto the image reference, not onto a camera, with
            ' a data size of 8 bytes for the EdsPoint holding the two coordinates.
            If err = EDSDKTypes.EdsError.EDS_ERR_OK Then err = EDSDK.EdsSetPropertyData(localimage, PropertyIDEnum.ClickWBPoint, 0, 8, WhiteBalancePoint)
            If err = EDSDKTypes.EdsError.EDS_ERR_OK Then err = EDSDK.EdsCreateFileStream(tifName, EDSDKTypes.EdsFileCreateDisposition.kEdsFileCreateDisposition_CreateAlways, EDSDKTypes.EdsAccess.kEdsAccess_Write, localoutstream)
            If err = EDSDKTypes.EdsError.EDS_ERR_OK Then err = EDSDK.EdsSaveImage(localimage, EDSDKTypes.EdsTargetImageType.kEdsTargetImageType_TIFF, localoptions, localoutstream)
            ' True only when every step returned EDS_ERR_OK. The first failing code stops the
            ' chain and yields False.
            Return err = EDSDKTypes.EdsError.EDS_ERR_OK
        Catch ex As Exception
            ' An exception shows a message box, and the function then leaves the Try without a
            ' Return, so it yields False, the default for a Boolean result.
            MsgBox(ex.Message)
        Finally
            ' These releases run after both the normal return and the Catch, in this order: ICC
            ' stream, input stream, output stream, then image.
            EDSDK.EdsRelease(localiccstream)
            EDSDK.EdsRelease(localstream)
            EDSDK.EdsRelease(localoutstream)
            EDSDK.EdsRelease(localimage)
        End Try
    End Function
End Class

' STAND-IN for the camera maker's driver SDK (the native EDSDK.dll and its wrapper types).
' This is NOT the real driver: it simulates cameras from folders (see README.md).
' Only the types and members that EDSAL uses are defined here.
Imports System.Runtime.InteropServices

''' <summary>
''' Structures, enums and delegates of the camera driver's stand-in. EDSAL uses them as
''' <c>EDSDKTypes.X</c> or through <c>Imports EDSDKTypes</c>.
''' </summary>
Public NotInheritable Class EDSDKTypes

    Private Sub New()
    End Sub

    ''' <summary>Called on the stand-in's event thread when a camera folder appears.</summary>
    Public Delegate Function EdsCameraAddedHandler(inContext As IntPtr) As Long

    ''' <summary>Property event: PropertyChanged (&amp;H101) or PropertyDescChanged (&amp;H102).</summary>
    Public Delegate Function EdsPropertyEventHandler(inEvent As Integer, inPropertyID As Integer, inParam As Integer, inContext As IntPtr) As Long

    ''' <summary>Object event (&amp;H2xx); inRef is a fresh directory-item handle.</summary>
    Public Delegate Function EdsObjectEventHandler(inEvent As Integer, inRef As IntPtr, inContext As IntPtr) As Long

    ''' <summary>State event (&amp;H3xx), e.g. Shutdown &amp;H301 when the camera folder is deleted.</summary>
    Public Delegate Function EdsStateEventHandler(inEvent As Integer, inParam As Integer, inContext As IntPtr) As Long

    ''' <summary>Error codes returned by the EDSDK functions (values of SDK.EDSDKErrorEnum).</summary>
    Public Enum EdsError As UInteger
        EDS_ERR_OK = 0
        EDS_ERR_INTERNAL_ERROR = 2
        EDS_ERR_NOT_SUPPORTED = 7
        EDS_ERR_FILE_IO_ERROR = 32
        EDS_ERR_FILE_NOT_FOUND = 34
        EDS_ERR_FILE_OPEN_ERROR = 35
        EDS_ERR_FILE_PERMISSION_ERROR = 41
        EDS_ERR_FILE_ALREADY_EXISTS = 43
        EDS_ERR_FILE_FORMAT_UNRECOGNIZED = 44
        EDS_ERR_DIR_NOT_FOUND = 64
        EDS_ERR_PROPERTY_UNAVAILABLE = 80
        EDS_ERR_INVALID_PARAMETER = 96
        EDS_ERR_INVALID_HANDLE = 97
        EDS_ERR_INVALID_POINTER = 98
        EDS_ERR_INVALID_INDEX = 99
        EDS_ERR_INVALID_LENGTH = 100
        EDS_ERR_DEVICE_NOT_FOUND = 128
        EDS_ERR_STREAM_SEEK_ERROR = 165
        EDS_ERR_STREAM_READ_ERROR = 167
        EDS_ERR_STREAM_PERMISSION_ERROR = 169
        EDS_ERR_STREAM_END_OF_STREAM = 172
        EDS_ERR_TAKE_PICTURE_NO_CARD_NG = 36102
        EDS_ERR_OBJECT_NOTREADY = &HA102
    End Enum

    ''' <summary>Type of a property value.</summary>
    Public Enum EdsDataType As UInteger
        kEdsDataType_Unknown = 0
        kEdsDataType_Bool = 1
        kEdsDataType_String = 2
        kEdsDataType_Int32 = 8
        kEdsDataType_UInt32 = 9
        kEdsDataType_Rational = 20
        kEdsDataType_Point = 21
        kEdsDataType_Time = 23
        kEdsDataType_Int32_Array = 33
        kEdsDataType_UInt32_Array = 36
        kEdsDataType_Rational_Array = 37
    End Enum

    Public Enum EdsFileCreateDisposition As UInteger
        kEdsFileCreateDisposition_CreateNew = 0
        kEdsFileCreateDisposition_CreateAlways = 1
        kEdsFileCreateDisposition_OpenExisting = 2
        kEdsFileCreateDisposition_OpenAlways = 3
        kEdsFileCreateDisposition_TruncateExisting = 4
    End Enum

    Public Enum EdsAccess As UInteger
        kEdsAccess_Read = 0
        kEdsAccess_Write = 1
        kEdsAccess_ReadWrite = 2
    End Enum

    Public Enum EdsSeekOrigin As UInteger
        kEdsSeek_Cur = 0
        kEdsSeek_Begin = 1
        kEdsSeek_End = 2
    End Enum

    Public Enum EdsTargetImageType As UInteger
        kEdsTargetImageType_Unknown = 0
        kEdsTargetImageType_Jpeg = 1
        kEdsTargetImageType_TIFF = 7
        kEdsTargetImageType_TIFF16 = 8
        kEdsTargetImageType_RGB = 9
        kEdsTargetImageType_RGB16 = 10
    End Enum

    ''' <summary>Part of an image; same order as EDSAL's Image.ImagePartEnum.</summary>
    Public Enum EdsImageSource As UInteger
        kEdsImageSrc_FullView = 0
        kEdsImageSrc_Thumbnail = 1
        kEdsImageSrc_Preview = 2
        kEdsImageSrc_RAWThumbnail = 3
        kEdsImageSrc_RAWFullView = 4
    End Enum

    Public Structure EdsPoint
        Public x As Integer
        Public y As Integer
    End Structure

    Public Structure EdsSize
        Public width As Integer
        Public height As Integer
    End Structure

    Public Structure EdsRect
        Public point As EdsPoint
        Public size As EdsSize
    End Structure

    Public Structure EdsRational
        Public numerator As Integer
        Public denominator As Integer
    End Structure

    ''' <summary>Property value of type Time (28 bytes).</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure EdsTime
        Public year As Integer
        Public month As Integer
        Public day As Integer
        Public hour As Integer
        Public minute As Integer
        Public second As Integer
        Public milliseconds As Integer
    End Structure

    Public Structure EdsDeviceInfo
        Public szPortName As String ' unique per camera
        Public szDeviceDescription As String ' the camera folder's name
        Public DeviceSubType As UInteger
    End Structure

    Public Structure EdsVolumeInfo
        Public storageType As UInteger ' 1 CF, 2 SD, 4 hard disk
        Public access As UInteger
        Public maxCapacity As ULong
        Public freeSpaceInBytes As ULong
        Public szVolumeLabel As String
    End Structure

    Public Structure EdsDirectoryItemInfo
        Public size As ULong
        Public isFolder As Integer ' 1 folder, 0 file
        Public groupID As UInteger
        Public opt As UInteger
        Public szFileName As String
    End Structure

    Public Structure EdsImageInfo
        Public width As Integer
        Public height As Integer
        Public numOfComponents As Integer
        Public effectiveRect As EdsRect
    End Structure

    Public Structure EdsSaveImageSetting
        Public JPEGQuality As Integer ' 1 to 10
        Public iccProfileStream As IntPtr ' ignored
    End Structure

    ''' <summary>Allowed values of a property, from the camera's <c>desc</c> line.</summary>
    Public Structure EdsPropertyDesc
        Public numElements As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128)>
        Public propDesc As Integer()
    End Structure

End Class

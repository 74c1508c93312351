''' <summary>
''' One storage volume of a camera. Its properties are a snapshot of EdsVolumeInfo taken at
''' construction.
''' </summary>
Public Class Volume : Inherits DirectoryItemContainer

    ''' <summary>
    ''' The values are copied here, so Capacity and FreeBytes do not change after Format or new
    ''' shots. VolumeRef is kept for Format.
    ''' </summary>
    Public Sub New(ByVal VolumeRef As IntPtr, ByVal VolumeInfo As EDSDKTypes.EdsVolumeInfo)
        MyBase.New()

        Me._StorageType = CType(VolumeInfo.storageType, Volume.StorageTypeEnum)
        Me._Access = CType(VolumeInfo.access, SDK.AccessEnum)
        Me._Capacity = VolumeInfo.maxCapacity
        Me._FreeBytes = VolumeInfo.freeSpaceInBytes
        Me._Label = VolumeInfo.szVolumeLabel
        Me._Pointer = VolumeRef
    End Sub

#Region " Public properties "

    Private _StorageType As StorageTypeEnum
    ''' <summary>Gets the storage type defined on this <see cref="Volume"/>.</summary>
    Public ReadOnly Property StorageType() As StorageTypeEnum
        Get
            Return Me._StorageType
        End Get
    End Property

    Private _Access As SDK.AccessEnum
    ''' <summary>Gets the access rights on this <see cref="Volume"/>.</summary>
    Public ReadOnly Property Access() As SDK.AccessEnum
        Get
            Return Me._Access
        End Get
    End Property

    Private _Capacity As Long
    ''' <summary>Gets the maximum capacity of the <see cref="Volume"/>.</summary>
    Public ReadOnly Property Capacity() As Long
        Get
            Return Me._Capacity
        End Get
    End Property

    Private _FreeBytes As Long
    ''' <summary>Gets the space which is free of disk storage unit (record media).</summary>
    Public ReadOnly Property FreeBytes() As Long
        Get
            Return Me._FreeBytes
        End Get
    End Property

    Private _Label As String
    ''' <summary>Gets or sets the label of this <see cref="Volume"/>.</summary>
    Public Property Label() As String
        Get
            Return Me._Label
        End Get
        Set(ByVal value As String)
            ' This changes only the local copy; nothing is written to the card.
            Me._Label = value
        End Set
    End Property

#End Region

#Region " Public methods "

    ''' <summary>Formats this <see cref="Volume"/>.</summary>
    Public Sub Format()
        ' Throws on any SDK error, using the message format of SDK.ThrowOnError.
        SDK.ThrowOnError(EDSDK.EdsFormatVolume(Me._Pointer))
    End Sub

#End Region

    Private _Camera As Camera

#Region " Public enumerations "

    ''' <summary>
    ''' A storageType value without a member here still casts, and shows as its number.
    ''' </summary>
    Public Enum StorageTypeEnum As Integer
        None = 0
        CompactFlash = 1
        SecureDigital = 2
        HardDiskDrive = 4
    End Enum

#End Region

End Class

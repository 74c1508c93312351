''' <summary>
''' Object event IDs, dispatched by Camera.OnObjectEvent and named by SDK.GetObjectEventString.
''' </summary>
Public Enum ObjectEventTypeEnum As Integer
    All = &H200
    VolumeInfoChanged = &H201
    VolumeUpdateItems = &H202
    FolderUpdateItems = &H203
    DirItemCreated = &H204
    DirItemRemoved = &H205
    DirItemInfoChanged = &H206
    DirItemContentChanged = &H207
    DirItemRequestTransfer = &H208
    DirItemRequestTransferDT = &H209
    DirItemCancelTransferDT = &H20A
    VolumeAdded = &H20C
    VolumeRemoved = &H20D
End Enum

' Lists the children of the SDK directory object in _Pointer on first demand, sorting them into
' Folder and File objects. Reading either Folders or Files runs Initialize. Because both share one
' flag, both lists are filled in that single pass, and _Pointer must be set by the derived type
' before then.
Imports EDSDKTypes
Public MustInherit Class DirectoryItemContainer
    Private _Initialized As Boolean = False
    Private _Folders As List(Of Folder)
    Private _Files As List(Of File)
    Protected _Pointer As IntPtr
    Public Sub New()
    End Sub
    Public Property Folders As List(Of Folder)
        Get
            If Not _Initialized Then
                Initialize()
            End If
            Return _Folders
        End Get
        Set(value As List(Of Folder))

        End Set
    End Property
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Property Files As List(Of File)
        Get
            If Not _Initialized Then
                Initialize()
            End If
            Return _Files
        End Get
        Set(value As List(Of File))

        End Set
    End Property
    Private Sub Initialize()
        Dim ItemCount As Integer = 0
        ' The flag is set before enumerating, so a failed count call or an empty directory is
        ' never retried on later reads.
        _Initialized = True
        Dim ItemInfo As EdsDirectoryItemInfo
        Dim ItemPointer As IntPtr
        If EDSDK.EdsGetChildCount(_Pointer, ItemCount) = 0 Then
            For i As Integer = 0 To ItemCount - 1
                ItemInfo = Nothing
                ' An item whose index or info lookup fails is skipped without any error.
                If EDSDK.EdsGetChildAtIndex(_Pointer, i, ItemPointer) = 0 AndAlso EDSDK.EdsGetDirectoryItemInfo(ItemPointer, ItemInfo) = 0 Then
                    If ItemInfo.isFolder Then
                        ' A list is created only when its first matching item appears. A directory
                        ' with no subfolders therefore returns Nothing from Folders rather than an
                        ' empty list, and the same holds for Files.
                        If _Folders Is Nothing Then
                            _Folders = New List(Of Folder)
                        End If
                        Dim f As New Folder(ItemPointer, ItemInfo)
                        _Folders.Add(f)
                    Else
                        If _Files Is Nothing Then
                            _Files = New List(Of File)
                        End If
                        Dim f As New File(ItemPointer, ItemInfo)
                        _Files.Add(f)
                    End If
                End If
            Next
        End If
    End Sub
End Class

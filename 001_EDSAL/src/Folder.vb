' Represents a folder directory item for the inherited container, keeping its pointer in the
' inherited _Pointer and copying its name once.
Imports EDSDKTypes
Public Class Folder
    Inherits DirectoryItemContainer

#Region "Fields"
    Private _Name As String
#End Region

    Public Sub New(ByVal Pointer As IntPtr, ByVal Info As EdsDirectoryItemInfo)
        _Pointer = Pointer
        _Name = Info.szFileName
    End Sub

#Region "Properties"
    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

#End Region
End Class

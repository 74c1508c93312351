' Declares two quality holder classes that hold only private fields, and a custom marshaler for
' interop calls. The runtime gets the marshaler through the shared GetInstance. On the way to
' native code, the marshaler passes a boxed IntPtr through unchanged.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

#Region "Structs"
Public Class ImageQuality
    Private _Primary As Quality
    Private _Secondary As Quality
End Class

Public Class Quality
    Private _Size As EDSAL.ImageSizeEnum
    Private _Format As EDSAL.ImageFormatEnum
    Private _Compression As EDSAL.CompressionQualityEnum
End Class

#End Region

Public Class GetImageMarshaler
    Implements ICustomMarshaler

    Private Shared _Instance As GetImageMarshaler

    ''' <summary>
    ''' The cookie is not used: one shared instance is created on the first call and returned on
    ''' every call.
    ''' </summary>
    Public Shared Function GetInstance(ByVal Cookie As String) As ICustomMarshaler
        If _Instance Is Nothing Then
            _Instance = New GetImageMarshaler
        End If

        Return _Instance
    End Function

    Public Sub CleanUpManagedData(ByVal ManagedObj As Object) _
        Implements System.Runtime.InteropServices.ICustomMarshaler.CleanUpManagedData
    End Sub

    Public Sub CleanUpNativeData(ByVal pNativeData As IntPtr) _
        Implements System.Runtime.InteropServices.ICustomMarshaler.CleanUpNativeData
    End Sub

    Public Function GetNativeDataSize() As Integer _
            Implements System.Runtime.InteropServices.ICustomMarshaler.GetNativeDataSize
    End Function

    Public Function MarshalManagedToNative(ByVal ManagedObj As Object) As IntPtr _
            Implements System.Runtime.InteropServices.ICustomMarshaler.MarshalManagedToNative
        ' Return Nothing in a function typed IntPtr yields IntPtr.Zero. Any other object must be a
        ' boxed IntPtr, or CType throws InvalidCastException.
        If (ManagedObj Is Nothing) Then Return Nothing
        Return CType(ManagedObj, IntPtr)
    End Function

    Public Function MarshalNativeToManaged(ByVal pNativeData As IntPtr) As Object _
       Implements System.Runtime.InteropServices.ICustomMarshaler.MarshalNativeToManaged
    End Function


End Class

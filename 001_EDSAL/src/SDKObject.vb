' Wraps one SDK object reference in _Pointer and gives derived types shared release and property
' access. Dispose releases the reference through EdsRelease at most once. Reads go to
' SDK.GetProperty. SetProperty first asks the SDK for the property's type and size, lays the value
' out in unmanaged memory to match, writes it, then frees that memory.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports EDSDKTypes

Public MustInherit Class SDKObject
    Implements IDisposable

    ''' <summary>
    ''' Becomes True after the first Dispose, so the reference is never released twice.
    ''' </summary>
    Private _DisposedValue As Boolean = False
    Protected _Pointer As IntPtr = IntPtr.Zero
    Public Sub New()
    End Sub
    Public Sub New(ByVal Pointer As IntPtr)
        _Pointer = Pointer
    End Sub
    ''' <summary>
    ''' The disposing flag is never consulted, so the release happens on either path. Any exception
    ''' from EdsRelease is discarded.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._DisposedValue Then
            Try
                If _Pointer <> IntPtr.Zero Then
                    EDSDK.EdsRelease(_Pointer)
                End If
            Catch ex As Exception

            End Try
        End If
        ' Set even when the release threw, so a failed release is not attempted again.
        Me._DisposedValue = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' No return type is declared, so callers get Object holding whatever SDK.GetProperty yields
    ''' for this pointer.
    ''' </summary>
    Friend Function GetProperty(ByVal PropertyID As PropertyIDEnum, Optional ByVal InParam As Integer = 0)
        Return SDK.GetProperty(_Pointer, PropertyID, InParam)
    End Function
    Public Function SetProperty(ByVal PropertyId As UInteger, ByVal Data As Object, ByVal Param As Integer) As UInteger
        Dim Size As Integer
        Dim Buffer As IntPtr
        Dim DataType As EdsDataType = EDSDKTypes.EdsDataType.kEdsDataType_Unknown
        Dim Value = Nothing
        Dim ResultType As Type = Nothing
        ' The size query also reports the data type that chooses the branch below. When it fails,
        ' its error code is returned and nothing is written.
        Value = EDSDK.EdsGetPropertySize(_Pointer, PropertyId, Param, DataType, Size)
        If Value = 0 Then
            Try
                Select Case DataType
                    Case EDSDKTypes.EdsDataType.kEdsDataType_String
                        Dim sData As String = Data
                        ' VB sizes the array by upper bound, so it holds Length + 2 bytes. The
                        ' ASCII bytes and a zero at index Length are sent as Length + 1 bytes, so
                        ' "abc" sends 4.
                        Dim bData(sData.Length + 1) As Byte
                        System.Text.Encoding.ASCII.GetBytes(sData).CopyTo(bData, 0)
                        bData(sData.Length) = 0
                        Value = EDSDK.EdsSetPropertyData(_Pointer, PropertyId, Param, sData.Length + 1, bData)
                        Return Value
                    Case EDSDKTypes.EdsDataType.kEdsDataType_Int32_Array
                        ' Size is recomputed from Data, replacing the size the SDK reported. For
                        ' example, three Integers give 3 × 4 = 12 bytes.
                        Size = Marshal.SizeOf(Data(0)) * Data.Length
                        Buffer = Marshal.AllocHGlobal(Size)
                        Marshal.Copy(Data, 0, Buffer, Data.Length)
                    Case EDSDKTypes.EdsDataType.kEdsDataType_Rational

                    Case Else
                        Select Case DataType
                            Case EdsDataType.kEdsDataType_Int32
                                ResultType = GetType(Integer)
                            Case EdsDataType.kEdsDataType_UInt32
                                ResultType = GetType(UInteger)
                            Case EdsDataType.kEdsDataType_Time
                                ResultType = GetType(EdsTime)
                            Case EdsDataType.kEdsDataType_Point
                                ResultType = GetType(Point)
                            Case EdsDataType.kEdsDataType_Unknown
                                'These have been identified by Canon as kEdsDataType_Unknown
                                'I've checked with the 6D and found that these are the types that should be marshalled
                                Select Case PropertyId
                                    Case PropertyIDEnum.Evf_Zoom
                                        ResultType = GetType(Integer)
                                    Case PropertyIDEnum.Evf_ZoomPosition, PropertyIDEnum.Evf_ImagePosition
                                        ResultType = GetType(Point)
                                End Select
                        End Select
                        If ResultType Is Nothing Then
                            Return "Unknown ResultType in SDK.GetProperty"
                        End If
                        ' Uses the size the SDK reported. CTypeDynamic converts Data to the chosen
                        ' type at run time, e.g. a Long 5 becomes an Integer 5, before it is
                        ' copied into the buffer.
                        Buffer = Marshal.AllocHGlobal(Size)
                        Marshal.StructureToPtr(CTypeDynamic(Data, ResultType), Buffer, False)
                End Select
                Value = EDSDK.EdsSetPropertyData(_Pointer, PropertyId, Param, Size, Buffer)
            Catch ex As Exception
                ' Data that cannot be written as the camera's type, or a type with no conversion
                ' here, reports an error instead of 0.
                Value = EdsError.EDS_ERR_INVALID_PARAMETER
            Finally
                ' Runs on every path. Where nothing was allocated, as in the string branch, Buffer
                ' still holds its default IntPtr.Zero.
                Marshal.FreeHGlobal(Buffer)
            End Try
        End If
        Return Value
    End Function
    Public Function SetProperty(ByVal PropertyId As UInteger, ByVal Data As Object) As UInteger
        Return SetProperty(PropertyId, Data, 0)
    End Function
    ''' <summary>
    ''' InParam defaults to Nothing, which is 0 for an Integer.
    ''' </summary>
    Public Function HasProperty(ByVal PropertyId As UInteger, Optional ByVal InParam As Integer = Nothing) As Boolean
        Return SDK.HasProperty(_Pointer, PropertyId, InParam)
    End Function
End Class

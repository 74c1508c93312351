''' <summary>
''' ApplicationException subclass whose four constructors all pass straight to the base, including
''' the one that rebuilds it from SerializationInfo. BaseMessage is one shared string read from the
''' project resources.
''' </summary>
Public Class SdkInitializationException
    Inherits ApplicationException
    Protected Shared BaseMessage As String = My.Resources.SdkInitializationExceptionBase
    Public Sub New()
    End Sub
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub
    Public Sub New(ByVal Info As Runtime.Serialization.SerializationInfo, ByVal Context As Runtime.Serialization.StreamingContext)
        MyBase.New(Info, Context)
    End Sub
End Class

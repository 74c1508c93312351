''' <summary>
''' Property event IDs, named by SDK.GetPropertyEventString.
''' </summary>
Public Enum PropertyEventTypeEnum As Integer
    All = &H100
    PropertyChanged = &H101
    PropertyDescChanged = &H102
End Enum

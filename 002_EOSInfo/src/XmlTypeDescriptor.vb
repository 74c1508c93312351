' A CustomTypeDescriptor for T that keeps the base provider's descriptor for every other query. It
' answers property and default-property queries from the XmlTypeDescriptionProvider that created
' it, so the properties come from that provider's XML.
Imports System.Reflection
Imports System.ComponentModel

Public Class XmlTypeDescriptor(Of T)
    Inherits CustomTypeDescriptor
    Private _Default As ICustomTypeDescriptor
    Private _Provider As XmlTypeDescriptionProvider(Of T)

    Public Sub New(ByVal provider As XmlTypeDescriptionProvider(Of T), ByVal descriptor As ICustomTypeDescriptor, ByVal objectType As Type)
        MyBase.New(descriptor)
        _Provider = provider
        _Default = descriptor
    End Sub
    Public Overrides Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection
        Return _Provider.GetProperties
    End Function
    Public Overrides Function GetProperties(ByVal attributes() As Attribute) As System.ComponentModel.PropertyDescriptorCollection
        ' The attribute filter is ignored, and the provider's full collection is returned.
        Return _Provider.GetProperties
    End Function
    Public Overrides Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor
        Return _Provider.GetDefaultProperty
    End Function
End Class

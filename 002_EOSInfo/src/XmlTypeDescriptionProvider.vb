Imports System.ComponentModel

''' <summary>
''' Supplies a type's properties from an XML layout instead of reflection. Descriptors are built
''' once and cached until Config, Level or ActiveViews clears the cache.
''' </summary>
Public Class XmlTypeDescriptionProvider(Of T)
    Inherits TypeDescriptionProvider

    Private _BaseProvider As TypeDescriptionProvider
    Private Type As Type = GetType(T)
    Private _Descriptors As PropertyDescriptorCollection
    Private _Config As System.Xml.XmlElement
    Private _Level As Integer
    Private _ActiveViews As String
    Private _DefaultProperty As XmlPropertyDescriptor(Of T)
    Private _DefaultPropertyChecked As Boolean = False

    Public Sub New(ByVal Config As System.Xml.XmlElement)
        MyBase.New()
        ' The base provider is kept so GetTypeDescriptor can wrap the default descriptor for
        ' everything not taken from the XML.
        _BaseProvider = TypeDescriptor.GetProvider(GetType(T))
        If Config Is Nothing Then
            Throw New ArgumentNullException("Config")
        End If
        _Config = Config
    End Sub
    Public Overloads Overrides Function GetTypeDescriptor(ByVal objectType As Type, ByVal instance As Object) As ICustomTypeDescriptor
        Return New XmlTypeDescriptor(Of T)( _
           Me, _
           _BaseProvider.GetTypeDescriptor(objectType, instance), _
           objectType)
    End Function
    Public Property Config() As System.Xml.XmlElement
        Get
            Return _Config
        End Get
        Set(ByVal value As System.Xml.XmlElement)
            _Config = value
            If _Config IsNot Nothing Then
                _Descriptors = Nothing
                _DefaultPropertyChecked = False
            End If
        End Set
    End Property
    Public Property Level() As Integer
        Get
            Return _Level
        End Get
        Set(ByVal value As Integer)
            If value <> _Level Then
                _Descriptors = Nothing
                _DefaultPropertyChecked = False
                _Level = value
            End If
        End Set
    End Property
    Public Property ActiveViews() As String
        Get
            Return _ActiveViews
        End Get
        Set(ByVal value As String)
            If value <> _ActiveViews Then
                _Descriptors = Nothing
                _DefaultPropertyChecked = False
                _ActiveViews = value
            End If
        End Set
    End Property
    Private Sub Initialize()
        If _Descriptors Is Nothing Then
            _Descriptors = New PropertyDescriptorCollection(Nothing)
        End If
        Dim xl As Xml.XmlNodeList, i As Integer, xe As Xml.XmlElement, txt As String

        ' Give each Category a unique Name by preceding it with a different number of invisible characters
        xl = _Config.SelectNodes("/TypeDescriptor//*[local-name()='xCategory']")
        ' The first category in document order gets Count prefixes and the last gets one. For
        ' example, three categories get 3, 2 and 1. Attributes are changed in place, so the prefixes
        ' of an earlier build are taken off first.
        i = xl.Count - 1
        For Each xe In xl
            txt = String.Empty
            For j As Integer = 0 To i
                txt &= ChrW(&H200B) ' U+200B zero-width space, so that equal category names stay apart and nothing visible is shown
            Next
            xe.SetAttribute("Name", txt & xe.GetAttribute("Name").TrimStart(ChrW(&H200B)))
            i -= 1
        Next

        ' Add PropertyDescriptors for all non-XCategory elements
        For Each xe In _Config.SelectNodes("/TypeDescriptor//*[local-name()!='xCategory']")
            Dim Descriptor As New XmlPropertyDescriptor(Of T)(xe)
            _Descriptors.Add(Descriptor)
        Next
    End Sub
    Public Function GetProperties() As PropertyDescriptorCollection
        Return Me.Descriptors
    End Function
    Private ReadOnly Property Descriptors() As PropertyDescriptorCollection
        Get
            If _Descriptors Is Nothing Then
                Initialize()
            End If
            Return _Descriptors
        End Get
    End Property
    ''' <summary>
    ''' Resolved once by a case-insensitive name match on the DefaultProperty attribute. The result
    ''' stays Nothing if no name matches, and it is looked up again once the descriptors are rebuilt.
    ''' </summary>
    Public Function GetDefaultProperty() As PropertyDescriptor
        If _DefaultPropertyChecked = False Then
            Dim DPName As String

            _DefaultPropertyChecked = True
            DPName = _Config.GetAttribute("DefaultProperty")
            For Each pd As PropertyDescriptor In Me.GetProperties
                If String.Compare(pd.Name, DPName, True) = 0 Then
                    _DefaultProperty = CType(pd, XmlPropertyDescriptor(Of T))
                    Exit For
                End If
            Next
        End If
        Return _DefaultProperty
    End Function
End Class

' A PropertyDescriptor for type T built from a single XML element whose local name is the property
' name. An Eval attribute, or a dotted name, makes the value computed through Utility.Eval.
' Otherwise the name is matched by reflection, ignoring case, against public and non-public
' instance properties. The display name, category (taken from a parent xCategory's Name),
' description and format string come from the element. Where there is no Description attribute, a
' DescriptionAttribute on the reflected property supplies the description. GetValue, PropertyType,
' IsReadOnly and SetValue each branch on whether the value comes from Eval or from reflection.
Imports System.Reflection
Imports System.ComponentModel

Public Class XmlPropertyDescriptor(Of T)
    Inherits PropertyDescriptor

    Protected _PropertyInfo As PropertyInfo
    Protected _Description As String
    Protected _Eval As String
    Protected _FormatString As String
    Protected _DisplayName As String
    Protected _Category As String
    Protected _IsBrowsable As Boolean

    Public Sub New(ByVal Config As System.Xml.XmlElement)
        ' No attribute array is passed to the base, so the property's metadata comes only from the
        ' overrides below.
        MyBase.New(Config.LocalName, Nothing)

        ' The Eval attribute wins over a dotted name, which wins over reflection, so _PropertyInfo
        ' is looked up only when neither applies.
        If Config.HasAttribute("Eval") Then
            _Eval = Config.GetAttribute("Eval")
        ElseIf Config.LocalName.Contains(".") Then
            _Eval = Config.LocalName
        Else
            _PropertyInfo = Me.ComponentType.GetProperty( _
                Config.LocalName, BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        End If

        If _Eval Is Nothing AndAlso _PropertyInfo Is Nothing Then
            ' This can only be reached from the reflection branch, when GetProperty found no
            ' match.
            Throw New ApplicationException(String.Format("Unknown property {0} (with no Eval string) " & _
                 "on Type {1} in XmlPropertyDescriptor XML {2}.", _
                 Config.LocalName, Me.ComponentType.FullName, Config.OwnerDocument.BaseURI))
        End If

        If _Eval IsNot Nothing OrElse _PropertyInfo IsNot Nothing Then
            ' Property exists on object so set up for reflection on object
            If Config.HasAttribute("DisplayName") Then
                _DisplayName = Config.GetAttribute("DisplayName")
            Else
                _DisplayName = Config.LocalName
            End If
        End If

        ' Set Category from the Name of a parent xCategory node (note nested nodes get funny Category/SubCategory indentations
        ' in PropertyBrowser)
        If Config.ParentNode.LocalName = "xCategory" Then
            ' Only a direct xCategory parent gives a category; otherwise Category stays Nothing.
            _Category = CType(Config.ParentNode, System.Xml.XmlElement).GetAttribute("Name")
        End If

        ' Get description
        If Config.HasAttribute("Description") Then
            _Description = Config.GetAttribute("Description")
        Else
            If _PropertyInfo IsNot Nothing Then
                ' The True argument also looks for the attribute on inherited members.
                Dim descattr() As DescriptionAttribute = _PropertyInfo.GetCustomAttributes(GetType(DescriptionAttribute), True)
                If descattr.Length > 0 Then
                    _Description = descattr(0).Description
                End If
            End If
        End If
        If Config.HasAttribute("FormatString") Then
            _FormatString = Config.GetAttribute("FormatString")
        End If
    End Sub
    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
    End Function
    Public Overrides ReadOnly Property ComponentType() As System.Type
        Get
            Return GetType(T)
        End Get
    End Property
    Public Overrides Function GetValue(ByVal component As Object) As Object
        Dim ret As Object = Nothing
        If _Eval IsNot Nothing Then
            ' The Eval path applies the format string inside Evaluate, so it is not applied a
            ' second time here.
            ret = Evaluate(component)
        ElseIf _PropertyInfo IsNot Nothing Then
            ret = _PropertyInfo.GetValue(component, Nothing)
            If _FormatString IsNot Nothing Then
                ' For example, a FormatString of "{0:N2}" turns a value of 3.14159 into "3.14".
                ret = String.Format(_FormatString, ret)
            End If
        Else
            Return "Unknown property: " & _DisplayName
        End If
        Return ret
    End Function
    Protected Function Evaluate(ByVal component As Object) As String
        ' Property consists of something like "ItemQueue.Span ItemQueue.Count"
        Dim i As Integer, parms() As String, ret As String = String.Empty
        If _Eval IsNot Nothing Then
            ' Split with no arguments breaks on whitespace, so "ItemQueue.Span ItemQueue.Count"
            ' gives two paths. Each path is replaced by its evaluated result.
            parms = _Eval.Split
            For i = 0 To parms.Length - 1
                parms(i) = Utility.Eval(component, parms(i))
            Next
            If String.IsNullOrEmpty(_FormatString) Then
                ' With no format string, the results are joined with bars, as in "a|b".
                ret = String.Join("|", parms)
            Else
                ' The cast passes the pieces as the format arguments, so they fill {0}, {1} and so
                ' on.
                ret = String.Format(_FormatString, CType(parms, Object()))
            End If
        End If
        Return ret
    End Function
    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            ' Only a reflected property with no setter is read-only; Eval-backed descriptors
            ' report as writable.
            If _PropertyInfo Is Nothing OrElse _PropertyInfo.CanWrite Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property PropertyType() As System.Type
        Get
            ' Any format string, or an Eval holding several space-separated paths, produces a
            ' string. Otherwise the type is the reflected property's type or Utility.EvalType's
            ' result for the single path.
            If Not String.IsNullOrEmpty(_FormatString) OrElse (Not String.IsNullOrEmpty(_Eval) AndAlso _
                _Eval.IndexOf(" ") > -1) Then
                Return GetType(String)
            End If
            If _PropertyInfo IsNot Nothing Then
                Return _PropertyInfo.PropertyType
            End If
            Return Utility.EvalType(ComponentType, _Eval)
        End Get
    End Property
    Public Overrides Sub ResetValue(ByVal component As Object)
    End Sub
    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        ' Values are written only through reflection; Eval-backed descriptors leave the component
        ' unchanged.
        If _PropertyInfo IsNot Nothing Then
            _PropertyInfo.SetValue(component, value, Nothing)
        End If
    End Sub
    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
    End Function

    Public Overrides ReadOnly Property Category() As String
        Get
            Return _Category
        End Get
    End Property
    Public Overrides ReadOnly Property Description() As String
        Get
            Return _Description
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
    End Property
    Public Overrides ReadOnly Property IsBrowsable() As Boolean
        Get
            Return _IsBrowsable
        End Get
    End Property

End Class

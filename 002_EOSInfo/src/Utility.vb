' Resolves a dotted property path by reflection, either reading its value from an object or
' finding its declared type from a Type, looking up each segment as a public instance property
' matched case-insensitively.
Imports System.Reflection

Public Class Utility

  Public Shared Function Eval(ByVal Thing As Object, ByVal Name As String) As Object
    Dim RetVal As Object = Nothing

    If Thing IsNot Nothing AndAlso Not String.IsNullOrEmpty(Name) Then
      If Name.Contains(".") Then
        ' Resolves the prefix first, so "A.B.C" reads A, then B, then C; a Nothing at any step
        ' makes the whole result Nothing.
        Thing = Eval(Thing, Name.Substring(0, Name.LastIndexOf(".")))
        Name = Name.Substring(Name.LastIndexOf(".") + 1)
      End If
      If Thing IsNot Nothing Then
        Dim PI As PropertyInfo = Thing.GetType.GetProperty(Name, _
            BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public)
        If PI IsNot Nothing AndAlso PI.CanRead Then
          RetVal = PI.GetValue(Thing, Nothing)
        End If
      End If
    End If

    Return RetVal
  End Function

  Public Shared Function EvalType(ByVal Thing As Type, ByVal Name As String) As Type
    Dim RetVal As Type = Nothing

    If Thing IsNot Nothing AndAlso Not String.IsNullOrEmpty(Name) Then
      If Name.Contains(".") Then
        Thing = EvalType(Thing, Name.Substring(0, Name.LastIndexOf(".")))
        Name = Name.Substring(Name.LastIndexOf(".") + 1)
      End If
      If Thing IsNot Nothing Then
        Dim PI As PropertyInfo = Thing.GetProperty( _
            Name, BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public)
        If PI IsNot Nothing AndAlso PI.CanRead Then
          ' Yields the declared property type, not the runtime type of a value, so later segments
          ' search that declared type's properties.
          RetVal = PI.PropertyType
        End If
      End If
    End If

    Return RetVal
  End Function

End Class

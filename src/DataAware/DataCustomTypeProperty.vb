' Reads a nested value for a property tagged with CustomTypePropertyAttribute. The base class
' first fetches the tagged property's value, then the named sub-property is looked up by
' reflection on that value's runtime type and read from it.
Imports System.Reflection

Namespace DataAware
Public Class DataCustomTypeProperty
    Inherits DataProperty

    Private mSubProperty As String

    Sub New(ByVal att As CustomTypePropertyAttribute, ByVal pinfo As PropertyInfo)
        MyBase.New(att, pinfo)
        mSubProperty = att.SubProperty
    End Sub

    ''' <summary>
    ''' A Nothing value gives Nothing, and a SubProperty found on no type throws.
    ''' </summary>
    Public Overrides Function GetValue(ByVal o As Object) As Object
        Dim value As Object
        value = MyBase.GetValue(o)
        If value Is Nothing Then Return Nothing
        Dim t As Type = value.GetType
        Dim pinfo As PropertyInfo
        ' Searches the runtime type and then each base type in turn, ignoring case and visibility;
        ' the loop stops before searching Object itself.
        Do
            pinfo = t.GetProperty(mSubProperty, BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            t = t.BaseType
        Loop Until (Not (pinfo Is Nothing)) Or t Is GetType(Object)

        Return pinfo.GetValue(value, Nothing)
    End Function

    Public ReadOnly Property SubProperty() As String
        Get
            Return mSubProperty
        End Get
    End Property

End Class
End Namespace

' Property attribute that adds a sub-property name to the column name handed to its base; both are
' fixed at construction.
Namespace DataAware
Public Class CustomTypePropertyAttribute
    Inherits PropertyAttribute

    Dim mSubProperty As String

    Public Sub New(ByVal col As String, ByVal subProperty As String)
        MyBase.New(col)
        mSubProperty = subProperty
    End Sub

    Public ReadOnly Property SubProperty() As String
        Get
            Return mSubProperty
        End Get
    End Property
End Class
End Namespace

' Attribute that may be put only on classes; it keeps the table name passed to its constructor and
' exposes it read-only.
Namespace DataAware
<AttributeUsage(AttributeTargets.Class)> _
Public Class ClassAttribute
    Inherits Attribute

    Dim mTableName As String

    Public Sub New(ByVal table As String)
        mTableName = table

    End Sub

    Public ReadOnly Property TableName() As String
        Get
            Return mTableName
        End Get
    End Property

End Class
End Namespace

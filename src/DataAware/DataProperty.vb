' Pairs one reflected property with the PropertyAttribute that tags it, caching the column and
' property names. Parse is the factory: it reads the first PropertyAttribute on a property and
' builds the subclass whose name matches the attribute's, so a CustomTypePropertyAttribute yields
' a DataCustomTypeProperty and a KeyPropertyAttribute a DataKeyProperty. GetValue reads the
' property from an instance, and subclasses override it.
Imports System.Reflection

Namespace DataAware
Public Class DataProperty

    Private mDataAttribute As PropertyAttribute
    Private mPropertyInfo As PropertyInfo

    Private mColumnName As String
    Private mPropertyName As String

    Public Sub New(ByVal att As PropertyAttribute, ByVal pInfo As PropertyInfo)
        mColumnName = att.ColumnName
        mPropertyName = pInfo.Name
        mDataAttribute = att
        mPropertyInfo = pInfo
    End Sub

    Public ReadOnly Property DataAttribute() As PropertyAttribute
        Get
            Return mDataAttribute
        End Get
    End Property

    Public ReadOnly Property PropertyInfo() As PropertyInfo
        Get
            Return mPropertyInfo
        End Get
    End Property

    Public ReadOnly Property ColumnName() As String
        Get
            Return mColumnName
        End Get
    End Property

    Public ReadOnly Property PropertyName() As String
        Get
            Return mPropertyName
        End Get
    End Property

    Public Shared Function Parse(ByVal prop As PropertyInfo) As DataProperty
        Dim att As PropertyAttribute
        Try
            ' A property with no PropertyAttribute gives an empty array, so indexing element 0
            ' throws and Parse returns Nothing.
            att = CType(prop.GetCustomAttributes(GetType(PropertyAttribute), True)(0), PropertyAttribute)
        Catch e As Exception
            Return Nothing
        End Try
        If att Is Nothing Then Return Nothing

        ' Example: KeyPropertyAttribute becomes KeyProperty, and the lookup below asks for
        ' dataaware.DataAware.DataKeyProperty, ignoring case.
        Dim typename As String = Replace(att.GetType().Name, "Attribute", "")
        Dim t As Type
        Try
            t = Type.GetType("dataaware.DataAware.Data" & typename, True, True)
        Catch e As Exception
            Throw New Exception("Data Property type could not be found", e)

        End Try
        ' The chosen type needs a constructor taking the attribute and the PropertyInfo, as each
        ' subclass here has.
        Dim datap As DataProperty = CType(Activator.CreateInstance(t, New Object() {att, prop}), DataProperty)

        Return datap
    End Function

    Public Overridable Function GetValue(ByVal o As Object) As Object
        ' Any failure reading the property returns Nothing, so it cannot be told apart from a
        ' property whose value is Nothing.
        Try
            Return mPropertyInfo.GetValue(o, Nothing)
        Catch e As Exception
            Return Nothing
        End Try
    End Function
End Class
End Namespace

' Custom attributes tag a property with the database column it maps to. KeyPropertyAttribute
' derives from PropertyAttribute to mark a key column, and its two flags say whether that column
' goes into INSERT column lists and UPDATE SET lists.
Namespace DataAware

<AttributeUsage(AttributeTargets.Property)> _
Public Class PropertyAttribute
    Inherits Attribute

    Dim mColumnName As String

    Sub New(ByVal col As String)
        MyBase.new()
        mColumnName = col
    End Sub

    ReadOnly Property ColumnName() As String
        Get
            Return mColumnName
        End Get
    End Property
End Class

<AttributeUsage(AttributeTargets.Property)> _
Public Class KeyPropertyAttribute
    Inherits PropertyAttribute

    ''' <summary>
    ''' Both flags start True, so a key given only a column name is inserted and updated like any
    ''' other column.
    ''' </summary>
    Dim mIsInsertValue As Boolean = True 'IsInsertable True by default
    Dim mIsUpdateValue As Boolean = True 'IsUpdateable True by default

    Sub New(ByVal col As String)
        MyBase.New(col)
    End Sub

    Sub New(ByVal col As String, ByVal insVal As Boolean, ByVal updVal As Boolean)
        ' Chains to the one-argument constructor first, then overwrites the default flags.
        Me.New(col)
        mIsInsertValue = insVal
        mIsUpdateValue = updVal
    End Sub

    Property IsInsertable() As Boolean
        Get
            Return mIsInsertValue
        End Get
        Set(ByVal value As Boolean)
            mIsInsertValue = value
        End Set
    End Property

    Property IsUpdateable() As Boolean

        Get
            Return mIsUpdateValue
        End Get

        Set(ByVal value As Boolean)
            mIsUpdateValue = value
        End Set
    End Property

End Class

End Namespace

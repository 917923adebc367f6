' Describes a primary-key property: beyond the column and property names kept by DataProperty, it
' copies from KeyPropertyAttribute whether the key may be written on insert and on update.
Imports System.Reflection

Namespace DataAware
Public Class DataKeyProperty
    Inherits DataProperty
    'primary key

    Private mIsInsertable As Boolean
    Private mIsUpdateable As Boolean

    Public Sub New(ByVal att As KeyPropertyAttribute, ByVal pinfo As PropertyInfo)
        MyBase.New(att, pinfo)
        mIsInsertable = att.IsInsertable
        mIsUpdateable = att.IsUpdateable
    End Sub

    Public ReadOnly Property IsInsertable() As Boolean
        Get
            Return mIsInsertable
        End Get
    End Property


    Public ReadOnly Property IsUpdateable() As Boolean
        Get
            Return mIsUpdateable
        End Get
    End Property


End Class
End Namespace

' Builds INSERT, UPDATE and DELETE statement text for objects whose class carries ClassAttribute.
' The constructor checks for that attribute, reads the table name, and sorts the type's reflected
' properties into key and value columns once. Each As...SQL call then reads the current property
' values from the object it is given and formats them through the shared clsSQLFormatter. Key
' columns join INSERT and SET lists only when their flags allow, but every key column goes into
' the WHERE conditions. Because the columns are cached from the constructor's object, later calls
' reuse that property set.
Imports System.Text
Imports System.Reflection


Namespace DataAware

    Public Class NotDataAwareClassException
        Inherits Exception
    End Class

    Public Class SqlGenerator
        Dim mTableName As String
        Dim mKeyCols As List(Of DataKeyProperty)
        Dim mValueCols As List(Of DataProperty)
        Private mSqlFormatter As New clsSQLFormatter("Access")
        Shared ReadOnly NL As String = Environment.NewLine

        ''' <summary>
        ''' Throws NotDataAwareClassException when the object's type has no ClassAttribute. Passing
        ''' Nothing fails earlier, at GetType.
        ''' </summary>
        Sub New(ByVal o As Object)
            If Not IsDataAwareClass(o) Then
                Throw New NotDataAwareClassException
            Else
                mKeyCols = New List(Of DataKeyProperty)
                mValueCols = New List(Of DataProperty)
                mTableName = GetTableName(o)
                BuildColumns(o)
            End If
        End Sub

        Private Sub BuildColumns(ByVal o As Object)
            Dim dp As DataProperty

            For Each prop As PropertyInfo In o.GetType.GetProperties
                dp = DataProperty.Parse(prop)
                If Not dp Is Nothing Then
                    ' This is an exact type test, so only objects whose runtime type is
                    ' DataKeyProperty go into mKeyCols; every other non-Nothing result becomes a
                    ' value column.
                    If dp.GetType Is GetType(DataKeyProperty) Then
                        mKeyCols.Add(dp)
                    Else
                        mValueCols.Add(dp)
                    End If
                End If
            Next
        End Sub

        Function AsInsertSQL(ByVal o As Object) As String
            Dim sb As New StringBuilder
            sb.Append("INSERT INTO " & mTableName & NL & " ")
            sb.Append("(")
            ' Copying mValueCols keeps the insertable keys from being added to the cached list.
            ' This single list drives both the column names and the VALUES list, so the two stay
            ' in the same order: value columns first, then insertable keys.
            Dim cols As New List(Of DataProperty)(mValueCols)
            For Each k As DataKeyProperty In mKeyCols
                If k.IsInsertable Then cols.Add(k)
            Next
            Dim first As Boolean = True
            For Each col As DataProperty In cols
                If Not first Then
                    sb.Append(", ")
                End If
                sb.Append(mSqlFormatter.BracketsItem(col.ColumnName))
                first = False
            Next
            sb.AppendLine(")")

            sb.Append("VALUES")
            first = True
            sb.Append("(")
            For Each col As DataProperty In cols
                If Not first Then
                    sb.Append(", ")
                End If
                With mSqlFormatter
                    ' Values are read from o at call time, so the statement reflects the object's
                    ' current state rather than its state at construction.
                    sb.Append(.objFormat(col.GetValue(o)))
                End With

                first = False
            Next
            sb.AppendLine(")")

            Return sb.ToString

        End Function

        Public Function AsUpdateSQL(ByVal o As Object) As String
            Dim sb As New StringBuilder
            ' Each setter ends with a comma and a newline. With value columns A and B, the text
            ' ends in the B setter, a comma, and a newline. Removing that last comma lets WHERE
            ' follow on the next line.
            sb.Append("UPDATE " & mTableName & NL & " SET")

            'Add value cols
            For Each col As DataProperty In mValueCols
                sb.Append(AsValueSetter(col.ColumnName, col.GetValue(o)))
            Next

            'Add updateable key cols
            For Each col As DataKeyProperty In mKeyCols
                If col.IsUpdateable Then
                    sb.Append(AsValueSetter(col.ColumnName, col.GetValue(o)))
                End If
            Next

            RemoveTrailingChar(sb, ",")
            sb.Append("WHERE")

            'Add where clauses
            For Each col As DataKeyProperty In mKeyCols
                sb.Append(AsWhereClause(col.ColumnName, col.GetValue(o)))
            Next

            ' Each condition ends in " AND " plus a newline, so this strips only the final AND and
            ' keeps the other joiners.
            RemoveTrailingChar(sb, "AND")
            Return sb.ToString
        End Function

        Public Function AsDeleteSQL(ByVal o As Object) As String
            Dim sb As New StringBuilder
            sb.AppendLine("DELETE FROM " & mTableName)
            sb.Append("WHERE")

            For Each col As DataProperty In mKeyCols
                sb.Append(AsWhereClause(col.ColumnName, col.GetValue(o)))
            Next

            RemoveTrailingChar(sb, "AND")
            Return sb.ToString

        End Function

        ''' <summary>
        ''' The trailing comma is the separator that RemoveTrailingChar later removes after the last
        ''' setter.
        ''' </summary>
        Private Function AsValueSetter(ByVal col As String, ByVal val As Object)
            With mSqlFormatter
                Return " " & .BracketsItem(col) & " = " & .objFormat(val) & "," & NL
            End With
        End Function

        Private Function AsWhereClause(ByVal col As String, ByVal val As Object)
            With mSqlFormatter
                Return " " & .BracketsItem(col) & " = " & .objFormat(val) & " AND " & NL
            End With

        End Function

        ''' <summary>
        ''' Scans backwards and removes only the last match; if nothing matches, the builder is left
        ''' unchanged. The search starts at Length-1-remove.Length, so a match needs at least one
        ''' character after it. The newline added by AsValueSetter and AsWhereClause supplies that
        ''' character.
        ''' </summary>
        Private Sub RemoveTrailingChar(ByRef sb As StringBuilder, ByVal remove As String)
            'Remove the last occurrence of the given text
            For i As Integer = sb.Length - 1 - remove.Length To 0 Step -1
                If sb.ToString.Substring(i, remove.Length) = remove Then
                    sb.Remove(i, remove.Length)
                    Exit Sub
                End If
            Next
        End Sub


        Private Shared Function GetTableName(ByVal obj As Object) As String
            ' Returns the TableName of the first ClassAttribute found, including ones inherited
            ' from base classes.
            For Each attrib As ClassAttribute In obj.GetType.GetCustomAttributes(GetType(ClassAttribute), True)
                Return attrib.TableName
            Next
            ' Throws a plain Exception when no ClassAttribute is found.
            Throw New Exception("Table name not specified in DataAwareClass attribute")
        End Function

        Private Shared Function IsDataAwareClass(ByVal obj As Object) As Boolean
            Dim type As Type
            type = obj.GetType
            ' Returns True as soon as any ClassAttribute is found, including one inherited from a
            ' base class.
            For Each dac As Object In type.GetCustomAttributes(GetType(ClassAttribute), True)
                Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' On True, colName receives the column name from the first PropertyAttribute found; a
        ''' KeyPropertyAttribute also matches because it derives from PropertyAttribute. On False,
        ''' colName is left unchanged.
        ''' </summary>
        Private Shared Function IsDataAwareColumn(ByVal prop As PropertyInfo, ByRef colName As String) As Boolean
            Dim p() As PropertyAttribute
            p = prop.GetCustomAttributes(GetType(PropertyAttribute), True)
            If p.Length > 0 Then
                colName = p(0).ColumnName
                Return True
            Else
                Return False
            End If
        End Function

    End Class

End Namespace

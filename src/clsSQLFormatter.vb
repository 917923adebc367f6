' Builds fragments of SQL text for the database kind named at construction: "mysql", "access", or
' anything else, compared case-insensitively. objFormat turns a value into a literal by
' dispatching on its runtime type to per-type formatters; insertData and SetColumnsObject join
' those literals into a value list or a SET list, and columns names the columns in the same order.
' Identifiers get backticks, or square brackets for access. The shared CheckNull helpers turn
' DBNull field values into defaults.
Imports System.Data
Imports System

Public Class clsSQLFormatter
    ''' <summary>
    ''' Every method lowercases this before choosing, so "MySQL" and "mysql" act alike.
    ''' </summary>
    Dim mSystem_Database As String


    Public Sub New(ByVal System_Database As String)
        mSystem_Database = System_Database
    End Sub

    ''' <summary>
    ''' Joins the items of o.objectItems, read late-bound as a Collection, into a comma-separated
    ''' literal list in collection order; an item whose text is two single quotes becomes NULL.
    ''' Example for access: items "a", 5 and "''" give 'a', 5, NULL.
    ''' </summary>
    Public Function insertData(ByVal o, Optional ByVal EXLUDE = Nothing) As String
        Dim lStr As String
        Dim coll As Collection = o.objectItems
        Dim it
        For Each it In coll
            ' lStr starts as Nothing, which VB compares equal to "", so the first item gets no
            ' leading comma.
            If lStr = "" Then
                If CStr(it) = "''" Then
                    lStr = "NULL"
                Else
                    lStr = objFormat(it)
                End If
            Else
                If CStr(it) = "''" Then
                    lStr = lStr & ", NULL"
                Else
                    lStr = lStr & (", " & objFormat(it))
                End If
            End If
        Next
        Return lStr
    End Function

    ''' <summary>
    ''' Pairs each column of dt, in column order, with the item at the same 1-based position in
    ''' o.objectItems; the collection needs at least as many items as dt has columns, or Item
    ''' throws. Example for mysql with columns Name, Qty and items "x", 3: `Name` = 'x', `Qty` =
    ''' '3'.
    ''' </summary>
    Public Function SetColumnsObject(ByVal dt As DataTable, ByVal o As Object) As String
        Dim lStr As String
        Dim dCol As DataColumn
        Dim coll As Collection = o.objectItems
        Dim icount As Integer = 1
        For Each dCol In dt.Columns
            If lStr = "" Then
                If CStr(coll.Item(icount)) = "''" Then
                    lStr = BracketsItem(dCol.ColumnName) & " = NULL"
                Else
                    lStr = BracketsItem(dCol.ColumnName) & " = " & objFormat(coll.Item(icount))
                End If
            Else
                If CStr(coll.Item(icount)) = "''" Then
                    lStr = lStr & ", " & BracketsItem(dCol.ColumnName) & " = NULL"
                Else
                    lStr = lStr & (", " & BracketsItem(dCol.ColumnName) & " = " & objFormat(coll.Item(icount)))
                End If


            End If
            icount = icount + 1
        Next

        Return lStr
    End Function

    ''' <summary>
    ''' Lists dt's column names, bracketed per database, in the same order SetColumnsObject walks
    ''' them; a table with no columns gives Nothing.
    ''' </summary>
    Public Function columns(ByVal dt As DataTable) As String
        Dim lStr As String
        Dim dCol As DataColumn

        For Each dCol In dt.Columns
            If lStr = "" Then
                lStr = BracketsItem(dCol.ColumnName)
            Else
                lStr = lStr & ", " & BracketsItem(dCol.ColumnName)
            End If
        Next

        Return lStr
    End Function
    ''' <summary>
    ''' Any database name other than access uses backticks, the same as mysql.
    ''' </summary>
    Public Function BracketsItem(ByVal item As String) As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "`" & item & "`"
            Case "access"
                Return "[" & item & "]"
            Case Else
                Return "`" & item & "`"
        End Select
    End Function
    ''' <summary>
    ''' OpenBrackets and CloseBrackets give the same delimiters as BracketsItem one side at a time,
    ''' for callers that build a quoted name in pieces.
    ''' </summary>
    Public Function OpenBrackets() As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "`"
            Case "access"
                Return "["
            Case Else
                Return "`"
        End Select
    End Function
    Public Function CloseBrackets() As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "`"
            Case "access"
                Return "]"
            Case Else
                Return "`"
        End Select
    End Function
    ''' <summary>
    ''' Hour, minute and second are appended without zero padding, so 9:05:03 is written 9:5:3; the
    ''' fallback case is left unquoted.
    ''' </summary>
    Public Function todayDate() As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "'" & Format(Now, "yyyy-MM-dd") & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second & "'"
            Case "access"
                Return "#" & Format(Now, "dd-MMM-yyyy") & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second & "#"
            Case Else
                Return Format(Now, "yyyy-MM-dd") & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second
        End Select
    End Function
    ''' <summary>
    ''' Builds a LIKE pattern matching any text that starts with today's date; in the access form
    ''' the / in the format is replaced by the current culture's date separator, and a space comes
    ''' before the % wildcard.
    ''' </summary>
    Public Function todateLIKEshort() As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "'" & Format(Now, "yyyy-MM-dd") & "%'"
            Case "access"
                Return "'" & Format(Now, "dd/MM/yyyy") & " %'"
            Case Else
                Return "'" & Format(Now, "yyyy-MM-dd") & "%'"
        End Select
    End Function
    Public Function todayDateShort() As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "'" & Format(Now, "yyyy-MM-dd") & "'"
            Case "access"
                Return "#" & Format(Now, "dd-MMM-yyyy") & "#"
            Case Else
                Return "'" & Format(Now, "yyyy-MM-dd") & "'"
        End Select
    End Function
    ''' <summary>
    ''' Together with dateMaxShort it gives the inclusive bounds of one calendar day, midnight to
    ''' 23:59:59; the time part of odate is ignored.
    ''' </summary>
    Public Function dateMinShort(ByVal odate As Date) As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "'" & Format(odate, "yyyy-MM-dd") & " 00:00:00'"
            Case "access"
                Return "#" & Format(odate, "dd-MMM-yyyy") & " 00:00:00#"
            Case Else
                Return Format(odate, "yyyy-MM-dd") & " 00:00:00"
        End Select
    End Function
    Public Function dateMaxShort(ByVal odate As Date) As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "'" & Format(odate, "yyyy-MM-dd") & " 23:59:59'"
            Case "access"
                Return "#" & Format(odate, "dd-MMM-yyyy") & " 23:59:59#"
            Case Else
                Return Format(odate, "yyyy-MM-dd") & " 23:59:59"
        End Select
    End Function
    ''' <summary>
    ''' Dispatches on the exact runtime type name, and Nothing gives NULL. Any unlisted type,
    ''' including Int64 and Boolean, returns Nothing.
    ''' </summary>
    Public Function objFormat(ByVal charz) As Object
        If charz Is Nothing Then
            Return "NULL"
        End If

        ' Matches the lowercased full type name; a Double goes to decimal_format and is converted
        ' to Decimal first, so a Double beyond Decimal's range throws OverflowException.
        Select Case LCase(charz.GetType.ToString)
            Case "system.string"
                Return string_format(charz)
            Case "system.double"
                Return decimal_format(charz)
            Case "system.decimal"
                Return decimal_format(charz)
            Case "system.int32"
                Return integer_format(charz)
            Case "system.datetime"
                Return date_format(charz)
            Case "system.long"

        End Select

    End Function

    ''' <summary>
    ''' Every database kind takes the same path through PadQ.
    ''' </summary>
    Private Function string_format(ByVal s As String) As String
        Select Case LCase(mSystem_Database)
            Case Else
                Return PadQ(s)
        End Select
    End Function
    ''' <summary>
    ''' Access gets the bare number converted to text; mysql and others get it quoted, so 42 becomes
    ''' '42'.
    ''' </summary>
    Private Function integer_format(ByVal n As Integer) As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "'" & n & "'"
            Case "access"
                Return n
            Case Else
                Return "'" & n & "'"
        End Select
    End Function
    ''' <summary>
    ''' Written with a point as the decimal separator, whatever the current culture.
    ''' </summary>
    Private Function decimal_format(ByVal n As Decimal) As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return n.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Case "access"
                Return n.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Case Else
                Return n.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Select
    End Function
    ''' <summary>
    ''' Same layouts as todayDate, with unpadded hour, minute and second, applied to oDate.
    ''' </summary>
    Private Function date_format(ByVal oDate As Date) As String
        Select Case LCase(mSystem_Database)
            Case "mysql"
                Return "'" & Format(oDate, "yyyy-MM-dd") & " " & oDate.Hour & ":" & oDate.Minute & ":" & oDate.Second & "'"
            Case "access"
                Return "#" & Format(oDate, "dd-MMM-yyyy") & " " & oDate.Hour & ":" & oDate.Minute & ":" & oDate.Second & "#"
            Case Else
                Return Format(oDate, "yyyy-MM-dd") & " " & oDate.Hour & ":" & oDate.Minute & ":" & oDate.Second
        End Select
    End Function

    ''' <summary>
    ''' Trims the text, doubles backslashes except for access, doubles each single quote, then wraps
    ''' the result in single quotes. Example for mysql: O'Brien\ with surrounding spaces becomes
    ''' 'O''Brien\\'.
    ''' </summary>
    Public Function PadQ(ByVal sStringPassed As String) As String

        Try

            Dim iQuotePosition As Integer
            Dim sStringCopy As String
            Dim sStringReturn As String

            sStringCopy = sStringPassed
            sStringCopy = Trim(sStringCopy)

            If LCase(mSystem_Database) <> "access" Then
                sStringCopy = Replace(sStringCopy, "\", "\\", 1, -1, CompareMethod.Binary)
            End If

            iQuotePosition = InStr(1, sStringCopy, "'", CompareMethod.Binary)

            While iQuotePosition > 0

                sStringCopy = Mid(sStringCopy, 1, iQuotePosition) _
                     & Chr(39) & Mid(sStringCopy, iQuotePosition + 1)
                ' Searching resumes two characters on, past the quote just inserted; starting any
                ' earlier would find it again and loop forever.
                iQuotePosition = InStr(iQuotePosition + 2, sStringCopy, "'", CompareMethod.Binary)

            End While

            sStringReturn = Chr(39) & sStringCopy & Chr(39)

            PadQ = sStringReturn

        Catch objException As Exception

            Throw New Exception("invalid productname!")


        End Try

    End Function

    ''' <summary>
    ''' The CheckNull helpers map DBNull to a default and otherwise rely on implicit late-bound
    ''' conversion, which throws when obj cannot be converted.
    ''' </summary>
    Public Shared Function sCheckNull(ByVal obj As Object) As String
        If IsDBNull(obj) Then
            Return ""
        End If
        Return obj
    End Function
    ''' <summary>
    ''' Non-numeric values also give 0; a numeric string converts, and a fraction is rounded half to
    ''' even, so 2.5 gives 2 and 3.5 gives 4.
    ''' </summary>
    Public Shared Function iCheckNull(ByVal obj As Object) As Integer
        If IsDBNull(obj) Then
            Return 0
        End If
        If Not IsNumeric(obj) Then
            Return 0
        End If
        Return obj
    End Function
    Public Shared Function decCheckNull(ByVal obj As Object) As Decimal
        If IsDBNull(obj) Then
            Return 0
        End If
        If Not IsNumeric(obj) Then
            Return 0
        End If

        Return obj
    End Function
    Public Shared Function bCheckNull(ByVal obj As Object) As Boolean
        If IsDBNull(obj) Then
            Return False
        End If
        Return obj
    End Function
    ''' <summary>
    ''' Unlike the others this is an instance method, and DBNull yields the current time rather than
    ''' a fixed default.
    ''' </summary>
    Public Function dateCheckNull(ByVal obj As Object) As Date
        If IsDBNull(obj) Then
            Return Now()
        End If
        Return obj
    End Function
End Class

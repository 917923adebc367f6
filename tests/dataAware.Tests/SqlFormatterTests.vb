Imports System.Globalization
Imports Xunit

''' <summary>
''' The formatter reads the objectItems collection of whatever object it is given, so this type
''' mirrors the one in the example project.
''' </summary>
Public Class Row
    Public Property objectItems As New Collection
End Class

Public Class SqlFormatterTests
    ''' <summary>
    ''' The three instances cover the literal styles the tests check: MySQL, access, and any other
    ''' name.
    ''' </summary>
    ReadOnly mysql As New clsSQLFormatter("MySQL")
    ReadOnly access As New clsSQLFormatter("access")
    ReadOnly other As New clsSQLFormatter("postgres")

    Public Sub New()
        ' xUnit builds a new instance for each fact, so this resets the culture that the last part
        ' of the first fact changes.
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub LiteralsFollowTheDatabaseName()
        Dim d As New Date(2023, 11, 5, 9, 5, 7)
        ' For access, surrounding spaces are trimmed and each single quote is doubled.
        Assert.Equal("'O''Brien'", CStr(access.objFormat(" O'Brien ")))
        Assert.Equal("42", CStr(access.objFormat(42)))
        ' MySQL and other names quote numbers, while access leaves them bare.
        Assert.Equal("'42'", CStr(mysql.objFormat(42)))
        Assert.Equal("'42'", CStr(other.objFormat(42)))
        ' Date parts are not zero-padded (9:5:7). Access uses #dd-MMM-yyyy#, MySQL uses quoted
        ' yyyy-MM-dd, and other names use the same form without quotes.
        Assert.Equal("#05-Nov-2023 9:5:7#", CStr(access.objFormat(d)))
        Assert.Equal("'2023-11-05 9:5:7'", CStr(mysql.objFormat(d)))
        Assert.Equal("2023-11-05 9:5:7", CStr(other.objFormat(d)))
        Assert.Equal("NULL", CStr(mysql.objFormat(Nothing)))
        ' PadQ for MySQL doubles backslashes as well as quotes. Access doubles only quotes, so two
        ' quotes become four.
        Assert.Equal("'a\\b''c'", mysql.PadQ("a\b'c"))
        Assert.Equal("'a\b''''c'", access.PadQ("a\b''c"))
        Assert.Equal("[order]", access.BracketsItem("order"))
        Assert.Equal("`order`", other.BracketsItem("order"))
        Assert.Equal("[]``", access.OpenBrackets() & access.CloseBrackets() & mysql.OpenBrackets() & mysql.CloseBrackets())
        ' Numbers keep the point under a culture whose decimal separator is a comma.
        Dim comma As CultureInfo = CType(CultureInfo.InvariantCulture.Clone(), CultureInfo)
        comma.NumberFormat.NumberDecimalSeparator = ","
        CultureInfo.CurrentCulture = comma
        Assert.Equal("2.5", CStr(mysql.objFormat(2.5)))
        Assert.Equal("19.95", CStr(access.objFormat(19.95D)))
    End Sub

    <Fact>
    Public Sub UnlistedTypesGiveNothingAndHugeDoublesOverflow()
        ' Boolean and Long are not handled types, so the result is Nothing rather than a literal.
        Assert.Null(mysql.objFormat(True))
        Assert.Null(mysql.objFormat(5L))
        ' 1E30 fits in a Double but is beyond Decimal's range, and the test expects an overflow.
        Assert.Throws(Of OverflowException)(Function() mysql.objFormat(1.0E+30))
    End Sub

    <Fact>
    Public Sub ListsComeFromTheCallersObjectAndTable()
        Dim o As New Row
        o.objectItems.Add("''")
        o.objectItems.Add("Ann")
        o.objectItems.Add("''")
        Dim dt As New DataTable
        dt.Columns.Add("id")
        dt.Columns.Add("name")
        dt.Columns.Add("note")
        ' Items equal to two single quotes become NULL, and values keep the collection's order.
        Assert.Equal("NULL, 'Ann', NULL", mysql.insertData(o))
        ' The nth column name is paired with the nth item as "name = value", and the pairs are
        ' joined by ", ".
        Assert.Equal("`id` = NULL, `name` = 'Ann', `note` = NULL", mysql.SetColumnsObject(dt, o))
        Assert.Equal("[id], [name], [note]", access.columns(dt))
    End Sub

    <Fact>
    Public Sub EmptyInputsGiveNothingAndAShortCollectionThrows()
        Dim o As New Row
        Dim dt As New DataTable
        ' An empty collection or an empty table yields Nothing, not an empty string.
        Assert.Null(mysql.insertData(o))
        Assert.Null(mysql.columns(dt))
        dt.Columns.Add("id")
        ' With one column and no items, pairing runs past the collection. CObj lets the String
        ' result fit the Func(Of Object) overload.
        Assert.Throws(Of IndexOutOfRangeException)(Function() CObj(mysql.SetColumnsObject(dt, o)))
    End Sub

    <Fact>
    Public Sub DateLiteralsOfTodayAndOfADay()
        Dim today As String = Format(Now, "yyyy-MM-dd")
        Assert.Equal("'" & today & "'", mysql.todayDateShort())
        Assert.Equal("#" & Format(Now, "dd-MMM-yyyy") & "#", access.todayDateShort())
        ' LIKE patterns match the whole day. Other names use yyyy-MM-dd%, and access uses
        ' dd/MM/yyyy, a space, then %.
        Assert.Equal("'" & today & "%'", other.todateLIKEshort())
        Assert.Equal("'" & Format(Now, "dd/MM/yyyy") & " %'", access.todateLIKEshort())
        Dim before As Date = Now.AddSeconds(-1)
        Dim stamp As String = mysql.todayDate()
        Assert.StartsWith("'" & today & " ", stamp)
        ' The quotes are stripped so the timestamp parses. It must fall between one second before
        ' the call and now.
        Assert.InRange(Date.Parse(stamp.Trim("'"c)), before, Now)
        Dim d As New Date(2023, 11, 5, 18, 30, 0)
        ' The 18:30 time is ignored: dateMinShort gives midnight and dateMaxShort gives 23:59:59,
        ' both zero-padded, unlike objFormat.
        Assert.Equal("#05-Nov-2023 00:00:00#", access.dateMinShort(d))
        Assert.Equal("'2023-11-05 23:59:59'", mysql.dateMaxShort(d))
        Assert.Equal("2023-11-05 00:00:00", other.dateMinShort(d))
        Assert.Equal("2023-11-05 23:59:59", other.dateMaxShort(d))
    End Sub

    <Fact>
    Public Sub NullSafeReads()
        Dim n As Object = DBNull.Value
        ' On DBNull these readers fall back to "", 0, 0D and False; dateCheckNull instead returns
        ' the current time.
        Assert.Equal("", clsSQLFormatter.sCheckNull(n))
        Assert.Equal(0, clsSQLFormatter.iCheckNull(n))
        Assert.Equal(0D, clsSQLFormatter.decCheckNull(n))
        Assert.False(clsSQLFormatter.bCheckNull(n))
        Dim before As Date = Now
        Assert.InRange(mysql.dateCheckNull(n), before, Now)
        Assert.Equal("12", clsSQLFormatter.sCheckNull(12))
        ' Text "2.5" reads as 2, and non-numeric text gives 0 instead of throwing.
        Assert.Equal(2, clsSQLFormatter.iCheckNull("2.5"))
        Assert.Equal(0, clsSQLFormatter.iCheckNull("abc"))
        Assert.Equal(0D, clsSQLFormatter.decCheckNull("abc"))
        Assert.Equal(1.25D, clsSQLFormatter.decCheckNull("1.25"))
        Assert.True(clsSQLFormatter.bCheckNull(True))
        Assert.Equal(New Date(2023, 11, 5), mysql.dateCheckNull(New Date(2023, 11, 5)))
        ' Unlike the numeric readers, text that is not a Boolean makes bCheckNull throw.
        Assert.Throws(Of InvalidCastException)(Function() clsSQLFormatter.bCheckNull("maybe"))
    End Sub
End Class

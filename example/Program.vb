Imports dataAware
Imports dataAware.DataAware

Public Class Customer
    Public Property Name As String = "Ann Lee"
End Class

''' <summary>
''' The Orders table name comes from this attribute. The tests expect SqlGenerator to refuse a class
''' that lacks it.
''' </summary>
<ClassAttribute("Orders")>
Public Class Order
    ''' <summary>
    ''' IsInsertable:=False keeps OrderNo out of the INSERT column list. The tests still expect it
    ''' in both the UPDATE SET list and the WHERE clause.
    ''' </summary>
    <KeyProperty("OrderNo", IsInsertable:=False)> Public Property No As Integer = 41
    <KeyProperty("Shop", True, False)> Public Property Shop As String = "Kate's"
    <PropertyAttribute("Placed")> Public Property Placed As Date = New Date(2023, 11, 5, 9, 5, 7)
    <PropertyAttribute("Total")> Public Property Total As Decimal = 19.95D
    ''' <summary>
    ''' The Customer column takes its value from the Buyer object's property named by the second
    ''' argument, not from Buyer itself.
    ''' </summary>
    <CustomTypeProperty("Customer", "name")> Public Property Buyer As New Customer
End Class

Public Class Row
    Public Property objectItems As New Collection
End Class

Module Program
    Sub Main()
        Dim o As New Order
        ' Each call below reads values from the object passed to it, not from the object given to
        ' the constructor.
        Dim gen As New SqlGenerator(o)
        Console.WriteLine(gen.AsInsertSQL(o))
        Console.WriteLine(gen.AsUpdateSQL(o))
        Console.WriteLine(gen.AsDeleteSQL(o))

        Dim row As New Row
        row.objectItems.Add(7)
        row.objectItems.Add("O'Brien")
        ' In the tests, an item equal to two single quotes is written as NULL rather than as a
        ' string.
        row.objectItems.Add("''")
        Dim dt As New DataTable
        dt.Columns.Add("id")
        dt.Columns.Add("name")
        dt.Columns.Add("note")
        Dim f As New clsSQLFormatter("mysql")
        ' columns and insertData are matched by position, so the row's nth item goes with the
        ' table's nth column.
        Console.WriteLine("INSERT INTO people (" & f.columns(dt) & ") VALUES (" & f.insertData(row) & ")")
        Console.WriteLine("UPDATE people SET " & f.SetColumnsObject(dt, row))
    End Sub
End Module

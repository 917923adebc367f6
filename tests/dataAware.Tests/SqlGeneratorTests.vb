Imports System.Globalization
Imports dataAware.DataAware
Imports Xunit

Public Class Town
    ''' <summary>
    ''' Name is Private and the mapping asks for "NAME", yet the tests expect 'Leeds', so the lookup
    ''' finds it regardless of case and access.
    ''' </summary>
    Private Property Name As String = "Leeds"
End Class

''' <summary>
''' Place is declared as Town but holds a Suburb, so the base class's private Name is still expected
''' to be read.
''' </summary>
Public Class Suburb
    Inherits Town
End Class

<ClassAttribute("Orders")>
Public Class Order
    <KeyProperty("OrderNo", IsInsertable:=False)> Public Property No As Integer = 41
    <KeyProperty("Shop", True, False)> Public Property Shop As String = "Kate's"
    <PropertyAttribute("Customer")> Public Property Customer As String = "Ann"
    <PropertyAttribute("Placed")> Public Property Placed As Date = New Date(2023, 11, 5, 9, 5, 7)
    <PropertyAttribute("Qty")> Public Property Qty As Integer = 3
    <CustomTypeProperty("City", "NAME")> Public Property Place As Town = New Suburb
    ''' <summary>
    ''' Without an attribute this property never appears in any generated SQL.
    ''' </summary>
    Public Property Note As String = "not mapped"
End Class

Public Class SqlGeneratorTests
    ''' <summary>
    ''' Expected strings use Environment.NewLine to match the line breaks in the generated SQL.
    ''' </summary>
    Shared ReadOnly NL As String = Environment.NewLine

    Public Sub New()
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub InsertListsValueColumnsThenInsertableKeys()
        Dim o As New Order
        ' Mapped value columns come first in declaration order, then the custom-type column, then
        ' insertable keys; OrderNo is left out.
        Assert.Equal("INSERT INTO Orders" & NL & " ([Customer], [Placed], [Qty], [City], [Shop])" & NL &
                     "VALUES('Ann', #05-Nov-2023 9:5:7#, 3, 'Leeds', 'Kate''s')" & NL,
                     New SqlGenerator(o).AsInsertSQL(o))
    End Sub

    <Fact>
    Public Sub UpdateSetsUpdateableColumnsAndMatchesEveryKey()
        Dim o As New Order
        ' OrderNo is in SET but Shop is not. Both keys are joined by AND in WHERE, and the
        ' trailing spaces are part of the expected text.
        Assert.Equal("UPDATE Orders" & NL & " SET [Customer] = 'Ann'," & NL &
                     " [Placed] = #05-Nov-2023 9:5:7#," & NL & " [Qty] = 3," & NL &
                     " [City] = 'Leeds'," & NL & " [OrderNo] = 41" & NL &
                     "WHERE [OrderNo] = 41 AND " & NL & " [Shop] = 'Kate''s'  " & NL,
                     New SqlGenerator(o).AsUpdateSQL(o))
    End Sub

    <Fact>
    Public Sub DeleteMatchesEveryKey()
        Dim o As New Order
        Assert.Equal("DELETE FROM Orders" & NL & "WHERE [OrderNo] = 41 AND " & NL & " [Shop] = 'Kate''s'  " & NL,
                     New SqlGenerator(o).AsDeleteSQL(o))
    End Sub

    <Fact>
    Public Sub ClassWithoutClassAttributeIsRefused()
        ' Town has no ClassAttribute, so the constructor throws.
        Assert.Throws(Of NotDataAwareClassException)(Function() New SqlGenerator(New Town))
    End Sub

    <Fact>
    Public Sub ValuesComeFromTheObjectPassedToEachCall()
        ' The generator is built from one Order, but every call reads the values of the Order it
        ' is passed.
        Dim gen As New SqlGenerator(New Order)
        Dim other As New Order With {.No = 7, .Place = Nothing}
        Assert.Contains("[OrderNo] = 7", gen.AsDeleteSQL(other))
        ' A custom-type column whose value is Nothing is written as NULL.
        Assert.EndsWith("VALUES('Ann', #05-Nov-2023 9:5:7#, 3, NULL, 'Kate''s')" & NL, gen.AsInsertSQL(other))
    End Sub
End Class

Imports MimeVex.Common

Public Class ODRMTests
    Public Class Person
        Public Property Name As String
        Public Property Age As Integer
    End Class

    <Fact>
    Public Sub ObjectToRowAndBack()
        ' Builds a one-row table with one column per property; the second argument becomes
        ' TableName.
        Dim table = ODRM.ObjectConvertDataTableWidthRow(New Person With {.Name = "Ann", .Age = 41}, "People")
        Assert.Equal("People", table.TableName)
        Assert.Equal("Ann", table.Rows(0)("Name"))
        ' The row's values are written into the instance passed in, and the result comes back as
        ' Object, hence the cast.
        Dim p = CType(ODRM.DataRowConvertObject(table.Rows(0), New Person()), Person)
        Assert.Equal(41, p.Age)
        Assert.Equal("Ann", p.Name)
    End Sub

    Public Class Reading
        Public Property Name As String
        Public Property Value As Integer?
    End Class

    Public Structure Pair
        Public Property Name As String
        Public Property Age As Integer
    End Structure

    <Fact>
    Public Sub NullablePropertyGetsAColumnOfItsValueType()
        Dim table = ODRM.ObjectConvertDataTableWidthRow(New Reading With {.Name = "t", .Value = 7})
        ' DataColumn cannot hold Nullable(Of T) types, so an Integer? property gets a plain
        ' Integer column.
        Assert.Equal(GetType(Integer), table.Columns("Value").DataType)
        Assert.Equal(7, table.Rows(0)("Value"))
    End Sub

    <Fact>
    Public Sub RowFillsAStructure()
        Dim table = ODRM.ObjectConvertDataTableWidthRow(New Person With {.Name = "Ann", .Age = 41})
        ' A row from a Person table fills a Pair by matching property names. Since Pair is a
        ' structure, the filled values are read from what the call returns.
        Dim p = CType(ODRM.DataRowConvertObject(table.Rows(0), New Pair()), Pair)
        Assert.Equal(41, p.Age)
        Assert.Equal("Ann", p.Name)
    End Sub
End Class

Imports System.Data
Imports MimeVex.Common

Public Class CompressDataTests
    ''' <summary>
    ''' The table has 200 rows of repetitive names ("Person 1" to "Person 200"), so the compressed
    ''' form has something to shrink.
    ''' </summary>
    Private Shared Function People() As DataTable
        Dim table As New DataTable("People")
        table.Columns.Add("Id", GetType(Integer))
        table.Columns.Add("Name", GetType(String))
        For i As Integer = 1 To 200
            table.Rows.Add(i, "Person " & i)
        Next
        Return table
    End Function

    <Fact>
    Public Sub DataSetTableAndRowComeBackFromCompressedBytes()
        Dim data As New DataSet("Data")
        data.Tables.Add(People())
        Dim packed As Byte() = CompressData.Compress(data)
        ' The compressed bytes must be smaller than the length getDataSetLength reports for the
        ' same DataSet.
        Assert.True(packed.Length < CompressData.getDataSetLength(data))
        Dim back As DataSet = CompressData.UnCompressDataSet(packed)
        Assert.Equal(200, back.Tables("People").Rows.Count)
        ' The column type must survive the round trip, not just the values.
        Assert.Equal(GetType(Integer), back.Tables("People").Columns("Id").DataType)

        Dim table As DataTable = People()
        ' Rows(6) is the seventh row, whose Id is 7.
        Assert.Equal("Person 7", CompressData.UnCompressDataTable(CompressData.Compress(table)).Rows(6)("Name"))
        ' The row index is zero-based, so 41 selects "Person 42".
        Assert.Equal("Person 42", CompressData.UnCompressDataRow(CompressData.Compress(table), 41)("Name"))
    End Sub

    <Fact>
    Public Sub UnnamedTableKeepsItsEmptyName()
        Dim table As New DataTable()
        table.Columns.Add("A", GetType(String))
        table.Rows.Add("x")
        Dim back As DataTable = CompressData.UnCompressDataTable(CompressData.Compress(table))
        Assert.Equal("", table.TableName)
        Assert.Equal("", back.TableName)
        Assert.Equal("x", back.Rows(0)("A"))
    End Sub

    <Fact>
    Public Sub ColumnHashtableAndObjectsComeBack()
        Dim column As New DataColumn("Price", GetType(Decimal))
        ' DefaultValue 1.5 and AllowDBNull False are non-default settings, so the asserts show
        ' these properties travel with the column.
        column.DefaultValue = 1.5D
        column.AllowDBNull = False
        Dim columnBack As DataColumn = CompressData.UnCompressDataColumn(CompressData.Compress(column))
        Assert.Equal("Price", columnBack.ColumnName)
        Assert.Equal(GetType(Decimal), columnBack.DataType)
        Assert.Equal(1.5D, columnBack.DefaultValue)
        Assert.False(columnBack.AllowDBNull)

        Dim map As New Hashtable From {{"k", 3}}
        Assert.Equal(3, CompressData.UnCompressHashtable(CompressData.Compress(map))("k"))
        Dim list As New List(Of String) From {"a", "b"}
        ' The generic pair must round-trip the list; Assert.Equal compares it element by element.
        Assert.Equal(list, CompressData.UnCompressObject(Of List(Of String))(CompressData.Compress(Of List(Of String))(list)))
    End Sub
End Class

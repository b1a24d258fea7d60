Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Runtime.Serialization

Namespace Common
''' <summary>
''' Static helpers that binary-serialize data objects and pass the bytes through CompressionHelper
''' at BestSpeed, with matching readers that run the same two steps in reverse. Each reader must get
''' bytes from the writer of the same shape: a DataSet, DataTable or DataColumn is written as its
''' surrogate type, not as itself.
''' </summary>
Public Class CompressData
    Public Shared Function Compress(ByVal data As DataSet) As Byte()
        Try
            ' Serializing the surrogate instead of the DataSet means the bytes deserialize to a
            ' DataSetSurrogate, so only UnCompress or UnCompressDataSet can read them back.
            Dim surrogate As New DataSetSurrogate(data)
            Dim formatter As New BinaryFormatter
            Dim stream As New MemoryStream
            formatter.Serialize(stream, surrogate)
            ' ToArray copies only the written length of the stream, so the unused buffer capacity
            ' is not compressed.
            Dim info As Byte() = stream.ToArray
            Dim comByte As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).CompressToBytes(info)

            Return comByte
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Bytes from this overload hold a DataTableSurrogate and are read by UnCompressDataTable or
    ''' UnCompressDataRow.
    ''' </summary>
    Public Shared Function Compress(ByVal data As DataTable) As Byte()
        Dim surrogate As New DataTableSurrogate(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream
        formatter.Serialize(stream, surrogate)
        Dim info As Byte() = stream.ToArray
        Dim comByte As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).CompressToBytes(info)

        Return comByte
    End Function
    ''' <summary>
    ''' Bytes from this overload hold a DataColumnSurrogate and are read back only by
    ''' UnCompressDataColumn.
    ''' </summary>
    Public Shared Function Compress(ByVal data As DataColumn) As Byte()
        Dim surrogate As New DataColumnSurrogate(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream
        formatter.Serialize(stream, surrogate)
        Dim info As Byte() = stream.ToArray
        Dim comByte As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).CompressToBytes(info)

        Return comByte
    End Function
    ''' <summary>
    ''' The table is serialized directly, so every key and value in it must be serializable or
    ''' Serialize throws.
    ''' </summary>
    Public Shared Function Compress(ByVal data As Hashtable) As Byte()
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream
        formatter.Serialize(stream, data)
        Dim info As Byte() = stream.ToArray
        Dim comByte As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).CompressToBytes(info)
        Return comByte
    End Function

    ''' <summary>
    ''' Overloads are chosen by the argument's static type, so a DataSet held in an Object variable
    ''' lands here and is serialized without a surrogate; UnCompressDataSet then fails its cast on
    ''' those bytes.
    ''' </summary>
    Public Shared Function Compress(ByVal data As Object) As Byte()
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream
        formatter.Serialize(stream, data)
        Dim info As Byte() = stream.ToArray
        Dim comByte As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).CompressToBytes(info)
        Return comByte
    End Function

    ''' <summary>
    ''' The value is serialized as it is, with no surrogate; UnCompressObject(Of T) with the same T
    ''' reads it back.
    ''' </summary>
    Public Shared Function Compress(Of T)(ByVal value As T) As Byte()
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream
        formatter.Serialize(stream, value)
        Dim info As Byte() = stream.ToArray
        Dim comByte As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).CompressToBytes(info)
        Return comByte
    End Function

    ''' <summary>
    ''' Same steps as UnCompressDataSet; the payload must be a DataSetSurrogate or the cast on the
    ''' deserialized object throws.
    ''' </summary>
    Public Shared Function UnCompress(ByVal data As Byte()) As DataSet
        Dim info As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).DecompressToBytes(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream(info)
        Dim surrogate As DataSetSurrogate = CType(formatter.Deserialize(stream), DataSetSurrogate)
        Dim rtnDs As DataSet = surrogate.ConvertToDataSet
        Return rtnDs
    End Function
    Public Shared Function UnCompressDataSet(ByVal data As Byte()) As DataSet
        Dim info As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).DecompressToBytes(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream(info)
        Dim surrogate As DataSetSurrogate = CType(formatter.Deserialize(stream), DataSetSurrogate)
        Dim rtnDs As DataSet = surrogate.ConvertToDataSet
        Return rtnDs
    End Function
    Public Shared Function UnCompressDataTable(ByVal data As Byte()) As DataTable
        Dim info As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).DecompressToBytes(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream(info)
        Dim surrogate As DataTableSurrogate = CType(formatter.Deserialize(stream), DataTableSurrogate)
        Dim rtnDT As DataTable = surrogate.ConvertToDataTable

        Return rtnDT
    End Function
    ''' <summary>
    ''' The whole table is rebuilt from the surrogate and then passed with bitIndex to
    ''' ConvertToDataRow, which picks the row from that table.
    ''' </summary>
    Public Shared Function UnCompressDataRow(ByVal data As Byte(), ByVal bitIndex As Integer) As DataRow
        Dim info As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).DecompressToBytes(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream(info)
        Dim surrogate As DataTableSurrogate = CType(formatter.Deserialize(stream), DataTableSurrogate)
        Dim rtnDT As DataTable = surrogate.ConvertToDataTable
        Dim rtnDR As DataRow = surrogate.ConvertToDataRow(rtnDT, bitIndex)
        Return rtnDR
    End Function
    Public Shared Function UnCompressDataColumn(ByVal data As Byte()) As DataColumn
        Dim info As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).DecompressToBytes(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream(info)
        Dim surrogate As DataColumnSurrogate = CType(formatter.Deserialize(stream), DataColumnSurrogate)
        Dim rtnDT As DataColumn = surrogate.ConvertToDataColumn

        Return rtnDT
    End Function
    ''' <summary>
    ''' Deserialize returns Object; the CType throws InvalidCastException if the payload was not a
    ''' Hashtable.
    ''' </summary>
    Public Shared Function UnCompressHashtable(ByVal data As Byte()) As Hashtable
        Dim info As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).DecompressToBytes(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream(info)
        Dim rtnHashTable = CType(formatter.Deserialize(stream), Hashtable)
        Return rtnHashTable
    End Function

    Public Shared Function UnCompressObject(ByVal data As Byte()) As Object
        Dim info As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).DecompressToBytes(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream(info)
        Dim rtnObj = CType(formatter.Deserialize(stream), Object)
        Return rtnObj
    End Function

    ''' <summary>
    ''' Nothing input returns Nothing, which for a value type T is its default, for example 0 for
    ''' Integer.
    ''' </summary>
    Public Shared Function UnCompressObject(Of T)(ByVal data As Byte()) As T
        If data Is Nothing Then
            Return Nothing
        End If
        Try


            Dim info As Byte() = New CompressionHelper(CompressionLevel.BestSpeed).DecompressToBytes(data)
            Dim formatter As New BinaryFormatter
            Dim stream As New MemoryStream(info)
            Dim rtnT = CType(formatter.Deserialize(stream), T)
            Return rtnT
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Measures the uncompressed serialized surrogate, not the compressed output of Compress, so it
    ''' gives the size before compression.
    ''' </summary>
    Public Shared Function getDataSetLength(ByVal data As DataSet) As Long
        Dim surrogate As New DataSetSurrogate(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream
        formatter.Serialize(stream, surrogate)
        stream.ToArray()

        Return stream.ToArray.Length
    End Function
    ''' <summary>
    ''' Like getDataSetLength, the count is taken from the uncompressed serialized
    ''' DataTableSurrogate.
    ''' </summary>
    Public Shared Function getDataTableLength(ByVal data As DataTable) As Long
        Dim surrogate As New DataTableSurrogate(data)
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream
        formatter.Serialize(stream, surrogate)
        stream.ToArray()

        Return stream.ToArray.Length
    End Function
    ''' <summary>
    ''' No decompression step: data must be raw BinaryFormatter output, not bytes from any Compress
    ''' overload.
    ''' </summary>
    Public Shared Function UnCompressNoZip(ByVal data As Byte()) As DataSet
        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream(data)
        Dim rtnT = formatter.Deserialize(stream)
        ' The Object from Deserialize is converted to DataSet on return; a payload that is not a
        ' DataSet, including a DataSetSurrogate, throws here.
        Return rtnT
    End Function
End Class
End Namespace

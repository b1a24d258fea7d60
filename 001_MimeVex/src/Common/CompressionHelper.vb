Imports System.IO
Imports System.Xml
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams

Namespace Common
    ''' <summary>
    ''' Deflates and inflates byte arrays through SharpZipLib at the level given.
    ''' </summary>
    Public Class CompressionHelper
        ''' <summary>
        ''' Holds a Deflater level constant that New chooses once and that every CompressToBytes
        ''' call on this instance uses.
        ''' </summary>
        Private _level As Integer

        ''' <summary>
        ''' Maps the three named levels to their SharpZipLib constants. Any other value, including
        ''' one outside the enumeration, gets DEFAULT_COMPRESSION.
        ''' </summary>
        Public Sub New(ByVal level As CompressionLevel)
            Select Case level
                Case CompressionLevel.BestCompression : _level = Deflater.BEST_COMPRESSION
                Case CompressionLevel.BestSpeed : _level = Deflater.BEST_SPEED
                Case CompressionLevel.NoCompression : _level = Deflater.NO_COMPRESSION
                Case Else : _level = Deflater.DEFAULT_COMPRESSION
            End Select
        End Sub

        Public Function CompressToBytes(ByVal data As Byte()) As Byte()
            Using output As New MemoryStream
                Using deflate As New DeflaterOutputStream(output, New Deflater(_level))
                    ' Keeps output open when the deflater stream is disposed. That disposal writes
                    ' the final compressed block, which is why ToArray runs only after the inner
                    ' Using ends.
                    deflate.IsStreamOwner = False
                    deflate.Write(data, 0, data.Length)
                End Using
                Return output.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' Inflates the whole input into memory. It expects the zlib-wrapped stream that
        ''' CompressToBytes produces, and corrupt input throws during CopyTo.
        ''' </summary>
        Public Function DecompressToBytes(ByVal data As Byte()) As Byte()
            Using output As New MemoryStream
                Using inflate As New InflaterInputStream(New MemoryStream(data))
                    inflate.CopyTo(output)
                End Using
                Return output.ToArray()
            End Using
        End Function
    End Class

    ''' <summary>
    ''' A DataSet in serialisable form: its schema and data as XML.
    ''' </summary>
    <Serializable()> _
    Public Class DataSetSurrogate
        ''' <summary>
        ''' Holds the schema and the rows together, so ConvertToDataSet can rebuild column types as
        ''' well as values.
        ''' </summary>
        Private _xml As String

        Public Sub New(ByVal data As DataSet)
            Using writer As New StringWriter
                ' Without a DiffGram only current values are written, so row states and original
                ' versions do not survive the round trip.
                data.WriteXml(writer, XmlWriteMode.WriteSchema)
                _xml = writer.ToString()
            End Using
        End Sub

        Public Function ConvertToDataSet() As DataSet
            Dim data As New DataSet
            data.ReadXml(New StringReader(_xml), XmlReadMode.ReadSchema)
            Return data
        End Function
    End Class

    ''' <summary>
    ''' A DataTable in serialisable form: its schema and data as XML.
    ''' </summary>
    <Serializable()> _
    Public Class DataTableSurrogate
        Private _xml As String
        ''' <summary>
        ''' The caller's original name, which may be empty. It is restored both on the caller's
        ''' table and on the rebuilt one.
        ''' </summary>
        Private _tableName As String

        Public Sub New(ByVal table As DataTable)
            _tableName = table.TableName
            ' WriteXml refuses a table with no name, so an unnamed table is briefly called Table.
            ' The Finally block puts the original name back even if writing throws.
            If String.IsNullOrEmpty(table.TableName) Then table.TableName = "Table"
            Try
                Using writer As New StringWriter
                    table.WriteXml(writer, XmlWriteMode.WriteSchema)
                    _xml = writer.ToString()
                End Using
            Finally
                table.TableName = _tableName
            End Try
        End Sub

        Public Function ConvertToDataTable() As DataTable
            Dim table As New DataTable
            ' The XML carries its own schema, so columns come back typed. The name read from the
            ' XML is then replaced by the stored one.
            table.ReadXml(New StringReader(_xml))
            table.TableName = _tableName
            Return table
        End Function

        ''' <summary>
        ''' Row index of the table rebuilt from this surrogate.
        ''' </summary>
        Public Function ConvertToDataRow(ByVal table As DataTable, ByVal index As Integer) As DataRow
            Return table.Rows(index)
        End Function
    End Class

    ''' <summary>
    ''' A DataColumn's definition in serialisable form.
    ''' </summary>
    <Serializable()> _
    Public Class DataColumnSurrogate
        Private _columnName As String
        Private _dataType As String
        Private _allowDBNull As Boolean
        Private _autoIncrement As Boolean
        Private _autoIncrementSeed As Long
        Private _autoIncrementStep As Long
        Private _caption As String
        Private _columnMapping As MappingType
        Private _defaultValue As Object
        Private _expression As String
        Private _maxLength As Integer
        Private _readOnly As Boolean
        Private _unique As Boolean

        Public Sub New(ByVal column As DataColumn)
            _columnName = column.ColumnName
            ' Stored as an assembly-qualified name so that Type.GetType in ConvertToDataColumn can
            ' resolve types from assemblies other than mscorlib.
            _dataType = column.DataType.AssemblyQualifiedName
            _allowDBNull = column.AllowDBNull
            _autoIncrement = column.AutoIncrement
            _autoIncrementSeed = column.AutoIncrementSeed
            _autoIncrementStep = column.AutoIncrementStep
            _caption = column.Caption
            _columnMapping = column.ColumnMapping
            _defaultValue = column.DefaultValue
            _expression = column.Expression
            _maxLength = column.MaxLength
            _readOnly = column.ReadOnly
            _unique = column.Unique
        End Sub

        ''' <summary>
        ''' Builds a detached column with the saved settings. The caller still has to add it to a
        ''' table.
        ''' </summary>
        Public Function ConvertToDataColumn() As DataColumn
            Dim column As New DataColumn(_columnName, Type.GetType(_dataType))
            column.AllowDBNull = _allowDBNull
            column.AutoIncrement = _autoIncrement
            column.AutoIncrementSeed = _autoIncrementSeed
            column.AutoIncrementStep = _autoIncrementStep
            column.Caption = _caption
            column.ColumnMapping = _columnMapping
            column.DefaultValue = _defaultValue
            column.Expression = _expression
            column.MaxLength = _maxLength
            column.ReadOnly = _readOnly
            column.Unique = _unique
            Return column
        End Function
    End Class
End Namespace

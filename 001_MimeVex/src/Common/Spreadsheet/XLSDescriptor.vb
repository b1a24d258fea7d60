Namespace Common.Spreadsheet
''' <summary>
''' Describes one record type by name, numeric code, body size, handler type and body format, all
''' passed to the constructor and kept in public fields.
''' </summary>
Friend Class XLSDescriptor
    ''' <summary>
    ''' Negative markers BodySize may hold instead of a real size, which must be zero or more.
    ''' </summary>
    Public Const ConditionalFormattings As Integer = -11
    Public Const DontCare As Integer = -2
    Public Const VarSize As Integer = -1
    Public Const WorksheetDrawings As Integer = -10

    Public BodyFormat() As Object
    Public BodySize As Integer
    Public Code As Integer
    Public HandlerClass As Type
    Public Name As String

    ''' <summary>
    ''' The bodyFormat array is kept by reference, not copied.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal code As Integer, ByVal bodySize As Integer, ByVal handlerClass As Type, ByVal bodyFormat() As Object)
        Me.Name = name
        Me.Code = code
        Me.BodySize = bodySize
        Me.HandlerClass = handlerClass
        Me.BodyFormat = bodyFormat
    End Sub

    ''' <summary>
    ''' Zero counts as fixed. Every negative marker constant, including DontCare, counts as not
    ''' fixed.
    ''' </summary>
    Public ReadOnly Property IsFixedSize() As Boolean
        Get
            Return Me.BodySize >= 0
        End Get
    End Property

End Class
End Namespace

Namespace Common.ExcelLite
    '/// <summary>
    '/// Class represents description of DWORD structure (XLS format). 
    '/// </summary>
    Friend Class XLSDescriptor

        ''' <summary>
        ''' Negative codes mark bodies without a fixed length, so IsFixedSize is False for DontCare,
        ''' VarSize and the section codes alike.
        ''' </summary>
        Public Const DontCare As Integer = (-2)
        '/// <summary>
        '/// Variable size of structure.
        '/// </summary>
        Public Const VarSize As Integer = (-1)
        '/// <summary>
        '/// Worksheet drawing descriptor code.
        '/// </summary>
        Public Const WorksheetDrawings As Integer = (-10)
        '/// <summary>
        '/// Conditional formatting section. 
        '/// </summary>
        Public Const ConditionalFormattings As Integer = (-11)
        Public BodyFormat As Object()
        Public BodySize As Integer
        Public Code As Integer
        Public HandlerClass As Type
        Public Name As String

        ''' <summary>
        ''' Fields are stored as given, with no checks.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal code As Integer, ByVal bodySize As Integer, ByVal handlerClass As Type, ByVal bodyFormat As Object())
            Me.Name = name
            Me.Code = code
            Me.BodySize = bodySize
            Me.HandlerClass = handlerClass
            Me.BodyFormat = bodyFormat
        End Sub

        ''' <summary>
        ''' A BodySize of zero still counts as fixed, meaning an empty body. Any negative value
        ''' counts as variable.
        ''' </summary>
        Public ReadOnly Property IsFixedSize() As Boolean
            Get
                Return (Me.BodySize >= 0)
            End Get
        End Property
    End Class
End Namespace

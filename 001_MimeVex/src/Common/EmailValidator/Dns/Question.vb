Namespace Common.EmailValidator.Dns
    ''' <summary> Represents a question that a <code>ResolverListener</code>
    ''' can ask of a DNS server. </summary>
    ''' <seealso cref="ResolverListener"> </seealso>
    Friend Class Question
        Protected cls As Integer
        Protected name As String
        Protected type As Integer

        ''' <summary> Creates a Question which asks for all records of a specific name
        ''' and type
        ''' </summary>
        ''' <param name="name"> The name being queried </param>
        ''' <param name="type"> The type of the query </param>
        ''' <param name="cls"> The class of the query.
        ''' </param>
        Public Sub New(name As String, type As Integer, cls As Integer)
            Me.name = name
            Me.type = type
            Me.cls = cls
        End Sub


        ''' <summary>
        ''' Leaves name as Nothing and type and class at zero.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <returns> The class being sought. </returns>
        Public Function GetDnsClass() As Integer
            Return cls
        End Function

        ''' <returns> The name being sought. </returns>
        Public Overridable Function GetName() As String
            Return name
        End Function

        ''' <returns> The type being sought. </returns>
        Public Shadows Function [GetType]() As Integer
            Return type
        End Function

        ''' <summary>
        ''' Only the name and class are printed; the type is omitted.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = "Name=" & name & ",Class="
            s &= Message.ClassToString(cls)
            Return s
        End Function
    End Class


End Namespace

Namespace Web.UI.DayPilot
    ''' <summary>
    ''' A scheduler row; Children holds its sub-rows.
    ''' </summary>
    Public Class Resource
        ''' <summary>
        ''' Name, ToolTip and Value have no defaults and stay Nothing until set.
        ''' </summary>
        Private _name As String
        Private _toolTip As String
        Private _value As String
        ''' <summary>
        ''' Created in the constructor and never replaceable, so Children is never Nothing and can
        ''' be filled straight away.
        ''' </summary>
        Private _children As ResourceCollection

        Public Sub New()
            _children = New ResourceCollection()
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property ToolTip() As String
            Get
                Return _toolTip
            End Get
            Set(ByVal value As String)
                _toolTip = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value
            End Set
        End Property

        Public ReadOnly Property Children() As ResourceCollection
            Get
                Return _children
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Resources, read and written as one string by ResourceCollectionConverter.
    ''' </summary>
    Public Class ResourceCollection
        Inherits CollectionBase

        Friend designMode As Boolean

        Public Function Add(ByVal value As Resource) As Integer
            ' Returns the new index, so the first resource added gets 0. Going through List runs
            ' CollectionBase's validation, which rejects Nothing.
            Return List.Add(value)
        End Function

        Default Public Property Item(ByVal index As Integer) As Resource
            Get
                ' An index out of range throws from the underlying list.
                Return DirectCast(List.Item(index), Resource)
            End Get
            Set(ByVal value As Resource)
                ' The assignment also goes through List, so OnValidate rejects Nothing here too.
                List.Item(index) = value
            End Set
        End Property
    End Class
End Namespace

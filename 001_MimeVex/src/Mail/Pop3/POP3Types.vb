Imports MimeVex.Mail.Common

Namespace Mail.Pop3
    ''' <summary>
    ''' Progress callback that receives a total and a done count.
    ''' </summary>
    Public Delegate Sub POP3DownloadStatus(ByVal total As Integer, ByVal done As Integer)

    ''' <summary>
    ''' Callback that receives one string per call.
    ''' </summary>
    Public Delegate Sub POP3ProtocolLog(ByVal s As String)

    ''' <summary>
    ''' The numeric values 0 to 3 are fixed explicitly, so a stored or compared mode keeps its
    ''' meaning if the members are reordered.
    ''' </summary>
    Public Enum AuthMode
        ''' <summary>USER/PASS.</summary>
        Degrade = 0
        APOP = 1
        AuthLogin = 2
        CramMD5 = 3
    End Enum

    ''' <summary>
    ''' Plain holder that pairs a unique-ID string with an ordinal position. Neither setter
    ''' validates its value.
    ''' </summary>
    Public Class MessageID
        Private uniqueID_ As String
        Private ordinalPosition_ As Integer

        Public Property UniqueID() As String
            Get
                Return uniqueID_
            End Get
            Set(ByVal value As String)
                uniqueID_ = value
            End Set
        End Property

        Public Property OrdinalPosition() As Integer
            Get
                Return ordinalPosition_
            End Get
            Set(ByVal value As Integer)
                ordinalPosition_ = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Plain holder that pairs a size with an ordinal position. Neither setter validates its value.
    ''' </summary>
    Public Class MessageSize
        Private size_ As Integer
        Private ordinalPosition_ As Integer

        Public Property Size() As Integer
            Get
                Return size_
            End Get
            Set(ByVal value As Integer)
                size_ = value
            End Set
        End Property

        Public Property OrdinalPosition() As Integer
            Get
                Return ordinalPosition_
            End Get
            Set(ByVal value As Integer)
                ordinalPosition_ = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Typed wrapper over the base Collection. Item casts the stored object back to MessageSize.
    ''' </summary>
    Public Class MessageSizeCollection
        Inherits Collection

        Public Sub Add(ByVal m As MessageSize)
            pArray.Add(m)
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As MessageSize
            Get
                Return CType(pArray(i), MessageSize)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds parsed EmailMessage objects in the order Add receives them.
    ''' </summary>
    Public Class POP3Messages
        Inherits Collection

        Public Sub Add(ByVal m As MimeVex.Mail.Message.Parse.EmailMessage)
            pArray.Add(m)
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As MimeVex.Mail.Message.Parse.EmailMessage
            Get
                Return CType(pArray(i), MimeVex.Mail.Message.Parse.EmailMessage)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Friend exception that the POP3 transport methods throw. Each one carries the socket or DNS
    ''' failure as its inner exception.
    ''' </summary>
    Friend Class POP3InnerException
        Inherits Exception
        Public Sub New(ByVal str As String)
            MyBase.New(str)
        End Sub
        Public Sub New(ByVal str As String, ByVal inner As Exception)
            MyBase.New(str, inner)
        End Sub
    End Class

    ''' <summary>
    ''' Public exception with message-only and message-plus-inner constructors.
    ''' </summary>
    Public Class POP3ProtocolException
        Inherits Exception
        Public Sub New(ByVal str As String)
            MyBase.New(str)
        End Sub
        Public Sub New(ByVal str As String, ByVal inner As Exception)
            MyBase.New(str, inner)
        End Sub
    End Class

    ''' <summary>
    ''' Public exception with the same two constructor shapes as POP3ProtocolException.
    ''' </summary>
    Public Class POP3AuthenticationException
        Inherits Exception
        Public Sub New(ByVal str As String)
            MyBase.New(str)
        End Sub
        Public Sub New(ByVal str As String, ByVal inner As Exception)
            MyBase.New(str, inner)
        End Sub
    End Class
End Namespace

' Declares the trace delegate and its argument class, which holds one entry made up of its kind
' and its text. Both values are set only by the Friend constructor and exposed read-only, so only
' code in this assembly can create an entry.
Namespace Web.UI.Ftp
    Public Delegate Sub CommandTracedEventHandler(ByVal sender As Object, ByVal e As CommandTracedEventArgs)

    ''' <summary>
    ''' Carries one trace entry of the command connection: what happened and its text.
    ''' </summary>
    Public Class CommandTracedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Stores the text exactly as passed, with no trimming or null check.
        ''' </summary>
        Friend Sub New(ByVal entryType As CommandTraceEntryType, ByVal text As String)
            Me.m_entryType = entryType
            Me.m_text = text
        End Sub

        Public ReadOnly Property EntryType() As CommandTraceEntryType
            Get
                Return Me.m_entryType
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return Me.m_text
            End Get
        End Property

        Private m_entryType As CommandTraceEntryType
        Private m_text As String
    End Class
End Namespace

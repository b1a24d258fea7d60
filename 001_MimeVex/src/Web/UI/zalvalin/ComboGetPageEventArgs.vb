' Event data for a request to fetch one page of records. The constructor fixes the starting index,
' page size, search substring and last string, and these stay read-only afterwards. The event
' handler returns the page by setting NextPage, which is the only writable member and starts as
' Nothing.
Option Strict On

Imports System
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.WebControls

Namespace Web.UI.zalvalin
Public Class ComboGetPageEventArgs
    Inherits EventArgs
    Private m_lastString As String
    Private m_nextPage As Object
    Private m_pageSize As Integer
    Private m_searchSubstring As String
    Private m_startingRecordIndex As Integer

    ''' <summary>
    ''' The arguments are stored as given, with no range or null checks.
    ''' </summary>
    Public Sub New(ByVal startingRecordIndex As Integer, ByVal pageSize As Integer, ByVal searchSubstring As String, ByVal lastString As String)
        Me.m_startingRecordIndex = startingRecordIndex
        Me.m_pageSize = pageSize
        Me.m_searchSubstring = searchSubstring
        Me.m_lastString = lastString
    End Sub

    Public ReadOnly Property LastString() As String
        Get
            Return m_lastString
        End Get
    End Property

    Public Property [NextPage]() As Object
        Get
            Return m_nextPage
        End Get
        Set(ByVal Value As Object)
            ' Nothing passes, so a handler can leave the page empty. An array or a String passes
            ' because it implements IEnumerable, but a boxed Integer implements neither interface
            ' and throws here before the field is changed.
            If (((Not Value Is Nothing) AndAlso (Not TypeOf Value Is IListSource)) AndAlso Not TypeOf Value Is IEnumerable) Then
                Throw New ArgumentException("An invalid data source is being used for NextPage. A valid data source must implement either IListSource or IEnumerable. ")
            End If
            m_nextPage = Value
        End Set
    End Property

    Public ReadOnly Property PageSize() As Integer
        Get
            Return m_pageSize
        End Get
    End Property

    Public ReadOnly Property SearchSubstring() As String
        Get
            Return m_searchSubstring
        End Get
    End Property

    Public ReadOnly Property StartingRecordIndex() As Integer
        Get
            Return m_startingRecordIndex
        End Get
    End Property

End Class
End Namespace

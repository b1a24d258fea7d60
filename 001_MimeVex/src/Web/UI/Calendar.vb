Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Globalization
Imports System.Web.UI

Namespace Web.UI

    ''' <summary>
    ''' How a Calendar shows itself: the month grid, or a date picker (one text box).
    ''' </summary>
    Public Enum CalendarControlType
        Calendar
        Picker
    End Enum

    ''' <summary>
    ''' A calendar that shows either the month grid of the ASP.NET calendar or, as a Picker, one
    ''' text box holding SelectedDate (yyyy-MM-dd) that comes back on postback.
    ''' </summary>
    <ToolboxData("<{0}:Calendar runat=server></{0}:Calendar>")> _
    Public Class Calendar
        Inherits System.Web.UI.WebControls.Calendar
        Implements IPostBackDataHandler

        ''' <summary>
        ''' The value is kept in ViewState so the mode survives postbacks. A missing entry reads as
        ''' Calendar, which matches DefaultValue.
        ''' </summary>
        <Category("Behavior"), DefaultValue(GetType(CalendarControlType), "Calendar")> _
        Public Property ControlType() As CalendarControlType
            Get
                Dim o As Object = ViewState("ControlType")
                If o Is Nothing Then Return CalendarControlType.Calendar
                Return CType(o, CalendarControlType)
            End Get
            Set(ByVal value As CalendarControlType)
                ViewState("ControlType") = value
            End Set
        End Property

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' Only Picker replaces the grid; every other value renders the base calendar.
            If ControlType <> CalendarControlType.Picker Then
                MyBase.Render(writer)
                Return
            End If
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
            ' The name is UniqueID, the key under which the browser posts the text and which
            ' LoadPostData reads as postDataKey.
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            ' MinValue means no date, so the box renders empty. The invariant culture keeps the
            ' text independent of the server culture.
            If SelectedDate <> DateTime.MinValue Then
                writer.AddAttribute(HtmlTextWriterAttribute.Value, SelectedDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            End If
            ' LoadPostData also ignores input while Enabled is False.
            If Not Enabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(postDataKey)
            Dim d As DateTime
            ' Post data is ignored in grid mode, when disabled, or when the field is absent.
            If ControlType <> CalendarControlType.Picker OrElse Not Enabled OrElse posted Is Nothing Then Return False
            ' Blank or whitespace text clears the selection by mapping to MinValue, the same
            ' no-date value that Render leaves empty.
            If posted.Trim() = "" Then
                d = DateTime.MinValue
            ElseIf Not DateTime.TryParse(posted, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                ' Text that cannot be parsed leaves SelectedDate unchanged and reports no change.
                Return False
            End If
            ' True is returned only on a real change.
            If d = SelectedDate Then Return False
            SelectedDate = d
            Return True
        End Function

        ''' <summary>
        ''' Left empty, so a changed picker date raises no event.
        ''' </summary>
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class
End Namespace

' Renders a pager for a GridView that it finds on the page by name: first and previous links, then
' a sliding window of numbered page links, then next and last links, each posting back to this
' control. On postback, RaisePostBackEvent turns the posted argument into a Command event whose
' CommandArgument is the target page index. A handler must apply that index to the grid itself;
' this control only pulls an out-of-range index back for PREV and NEXT. Settings live in ViewState
' so they survive postbacks, and every render and postback path reaches the grid through dgData,
' which resolves and caches it.
Imports System.Web
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web.UI.WebControls

Namespace Web.UI
<DefaultProperty("GridViewName"), DefaultEvent("Command"), ToolboxBitmap(GetType(GridViewNavigator), "Ico.GridViewNavigator.bmp")> _
Public Class GridViewNavigator
    Inherits System.Web.UI.WebControls.WebControl
    Implements IPostBackEventHandler

#Region "Declarations"
    ''' <summary>
    ''' Grid cache filled on the first read of dgData; it is not kept in ViewState, so each request
    ''' resolves the grid again.
    ''' </summary>
    Private _dgData As GridView

    ''' <summary>
    ''' Selects which button createButton draws; page has no case there, so passing it renders
    ''' nothing.
    ''' </summary>
    Protected Enum ButtonType
        first
        prev
        [next]
        last
        page
    End Enum

#End Region

#Region "Properties"
    <Description("Number of pages to show in the Page UI."), Category("Appearance"), DefaultValue(7)> _
    Public Property PageButtonCount() As Integer
        Get
            ' Falls back to 7 when nothing has been stored, matching the DefaultValue attribute.
            If Not Me.ViewState("PageButtonCount") Is Nothing Then Return CInt(Me.ViewState("PageButtonCount"))

            Return 7
        End Get
        Set(ByVal Value As Integer)
            ' Only 3 to 21 inclusive is accepted; anything else throws before ViewState is
            ' touched, so the previous value stays.
            If Value < 3 Or Value > 21 Then
                Throw New ArgumentException("Wrong value. Plese enter number between 3 and 21.", "PageButtonCount")
            End If
            Me.ViewState("PageButtonCount") = Value
        End Set
    End Property

    <Category("Buttons"), DefaultValue(""), Description("The CssClass for all button links / images.")> _
    Public Property ButtonsCssClass() As String
        Get
            If Not Me.ViewState("ButtonsCssClass") Is Nothing Then Return CStr(Me.ViewState("ButtonsCssClass"))

            Return String.Empty
        End Get
        Set(ByVal Value As String)
            ' Text and URL setters trim before storing, so a value of only spaces becomes the
            ' empty string and counts as unset in createButton.
            Me.ViewState("ButtonsCssClass") = Value.Trim
        End Set
    End Property

    <Category("Buttons"), DefaultValue(""), Description("First button's image URL."), Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property FirstButtonImageUrl() As String
        Get
            If Not Me.ViewState("FirstButtonImageUrl") Is Nothing Then Return CStr(Me.ViewState("FirstButtonImageUrl"))

            Return String.Empty
        End Get
        Set(ByVal Value As String)
            Me.ViewState("FirstButtonImageUrl") = Value.Trim
        End Set
    End Property

    <Category("Buttons"), DefaultValue("first"), Description("First button's label.")> _
    Public Property FirstButtonText() As String
        Get
            ' The default label applies only while nothing is stored; storing an empty string
            ' hides the text, and with no image URL as well, createButton skips the button
            ' entirely.
            If Not Me.ViewState("FirstButtonText") Is Nothing Then Return CStr(Me.ViewState("FirstButtonText"))

            Return "first"
        End Get
        Set(ByVal Value As String)
            Me.ViewState("FirstButtonText") = Value.Trim
        End Set
    End Property

    <Category("Buttons"), DefaultValue(""), Description("Previous button's image URL."), Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property PrevButtonImageUrl() As String
        Get
            If Not Me.ViewState("PrevButtonImageUrl") Is Nothing Then Return CStr(Me.ViewState("PrevButtonImageUrl"))

            Return String.Empty
        End Get
        Set(ByVal Value As String)
            Me.ViewState("PrevButtonImageUrl") = Value.Trim
        End Set
    End Property

    <Category("Buttons"), DefaultValue("previous"), Description("Previous button's label.")> _
    Public Property PrevButtonText() As String
        Get
            If Not Me.ViewState("PrevButtonText") Is Nothing Then Return CStr(Me.ViewState("PrevButtonText"))

            Return "previous"
        End Get
        Set(ByVal Value As String)
            Me.ViewState("PrevButtonText") = Value.Trim
        End Set
    End Property

    <Category("Buttons"), DefaultValue(""), Description("Next button's image URL."), Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property NextButtonImageUrl() As String
        Get
            If Not Me.ViewState("NextButtonImageUrl") Is Nothing Then Return CStr(Me.ViewState("NextButtonImageUrl"))

            Return String.Empty
        End Get
        Set(ByVal Value As String)
            Me.ViewState("NextButtonImageUrl") = Value.Trim
        End Set
    End Property

    <Category("Buttons"), DefaultValue("next"), Description("Next button's label.")> _
    Public Property NextButtonText() As String
        Get
            If Not Me.ViewState("NextButtonText") Is Nothing Then Return CStr(Me.ViewState("NextButtonText"))

            Return "next"
        End Get
        Set(ByVal Value As String)
            Me.ViewState("NextButtonText") = Value.Trim
        End Set
    End Property

    <Category("Buttons"), DefaultValue(""), Description("Last button's image URL."), Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property LastButtonImageUrl() As String
        Get
            If Not Me.ViewState("LastButtonImageUrl") Is Nothing Then Return CStr(Me.ViewState("LastButtonImageUrl"))

            Return String.Empty
        End Get
        Set(ByVal Value As String)
            Me.ViewState("LastButtonImageUrl") = Value.Trim
        End Set
    End Property

    <Category("Buttons"), DefaultValue("last"), Description("Last button's label.")> _
    Public Property LastButtonText() As String
        Get
            If Not Me.ViewState("LastButtonText") Is Nothing Then Return CStr(Me.ViewState("LastButtonText"))

            Return "last"
        End Get
        Set(ByVal Value As String)
            Me.ViewState("LastButtonText") = Value.Trim
        End Set
    End Property

    <Category("Buttons"), DefaultValue(True), Description("If TRUE, page buttons will be rendered.")> _
    Public Property ShowPageButtons() As Boolean
        Get
            If Not Me.ViewState("ShowPageButtons") Is Nothing Then Return CBool(Me.ViewState("ShowPageButtons"))

            Return True
        End Get
        Set(ByVal Value As Boolean)
            Me.ViewState("ShowPageButtons") = Value
        End Set
    End Property

    ''' <summary>
    ''' Must name a GridView that Page.FindControl can reach; dgData reads this on every access.
    ''' </summary>
    <Category("Data"), DefaultValue(""), Description("GridView name to which connect the control."), Editor(GetType(SelectGridView), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property GridViewName() As String
        Get
            If Not Me.ViewState("GridViewName") Is Nothing Then Return CStr(Me.ViewState("GridViewName"))

            Return String.Empty
        End Get
        Set(ByVal Value As String)
            Me.ViewState("GridViewName") = Value.Trim
        End Set
    End Property

    Public Property dgData() As GridView
        Get
            ' The name is checked before the cache, so even a grid assigned through the setter
            ' needs a nonempty GridViewName or this throws.
            If GridViewName.Length = 0 Then _
                Throw New HttpException(String.Format("{0}.GridViewName : property can't be null.", Me.ID))

            If _dgData Is Nothing Then
                ' Resolved once per control instance and then cached; a control found under that
                ' name that is not a GridView fails the conversion here.
                _dgData = Me.Page.FindControl(GridViewName)

                If _dgData Is Nothing Then _
                    Throw New HttpException(String.Format("{0}.GridViewName : Couldn't find assigned object '{1}'.", _
                        Me.ID, GridViewName))
            End If

            Return _dgData
        End Get
        Set(ByVal value As GridView)
            ' Lets code supply the grid directly, which skips the FindControl lookup.
            _dgData = value
        End Set
    End Property

    <Category("Action"), Description("OnCommand event")> _
    Public Custom Event Command As System.Web.UI.WebControls.CommandEventHandler
        AddHandler(ByVal value As CommandEventHandler)
            ' Handlers are kept in the control's Events list under the EventCommand key rather
            ' than in a delegate field.
            Me.Events.AddHandler(EventCommand, value)
        End AddHandler
        RemoveHandler(ByVal value As CommandEventHandler)
            Me.Events.RemoveHandler(EventCommand, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As CommandEventArgs)
            ' RaiseEvent reads the same entry that OnCommand reads directly; OnCommand passes Me
            ' as sender.
            Dim handler As CommandEventHandler = CType(Me.Events(EventCommand), CommandEventHandler)

            If Not handler Is Nothing Then handler(sender, e)
        End RaiseEvent
    End Event

#End Region

#Region "Protected overrides"
    ''' <summary>
    ''' Identity key for the Command entry in Events; it is one shared object, so every instance
    ''' uses the same key.
    ''' </summary>
    Private Shared ReadOnly EventCommand As Object = New Object

    ''' <summary>
    ''' Override point for subclasses; the argument carries the target page index, and nothing here
    ''' changes the grid.
    ''' </summary>
    Protected Overridable Sub OnCommand(ByVal e As CommandEventArgs)
        Dim d As CommandEventHandler = Me.Events(EventCommand)

        If Not d Is Nothing Then d(Me, e)
    End Sub

    Private Sub IPostBackEventHandler_RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        ' Arguments are the strings that createButton and createPageButtons put into the postback
        ' links; an unmatched string raises no event.
        Select Case eventArgument
            Case "FIRST"
                OnCommand(New CommandEventArgs("FIRST", 0))

            Case "PREV"
                ' An index past the last page is pulled back first: PageIndex 5 with PageCount 4
                ' becomes 3, and PREV then targets 2. An empty grid (PageCount 0) is left alone.
                If dgData.PageIndex > dgData.PageCount - 1 AndAlso dgData.PageCount <> 0 Then dgData.PageIndex = dgData.PageCount - 1

                ' Stops at 0 instead of going negative.
                OnCommand(New CommandEventArgs("PREV", IIf(dgData.PageIndex = 0, 0, dgData.PageIndex - 1)))

            Case "NEXT"
                If dgData.PageIndex > dgData.PageCount - 1 AndAlso dgData.PageCount <> 0 Then dgData.PageIndex = dgData.PageCount - 1

                ' Stays on the last page: PageIndex 3 of PageCount 4 yields 3, while PageIndex 1
                ' yields 2.
                OnCommand(New CommandEventArgs("NEXT", IIf(dgData.PageIndex = dgData.PageCount - 1, _
                    dgData.PageCount - 1, dgData.PageIndex + 1)))

            Case "LAST"
                ' With PageCount 0 this sends -1.
                OnCommand(New CommandEventArgs("LAST", dgData.PageCount - 1))

            Case Else
                If eventArgument.StartsWith("PAGE_") Then
                    ' Strips the five-character prefix, so PAGE_12 targets index 12; a non-numeric
                    ' remainder makes Convert.ToInt32 throw.
                    Dim PageIndex As Integer = Convert.ToInt32(eventArgument.Remove(0, 5))

                    OnCommand(New CommandEventArgs("PAGE", PageIndex))
                End If
        End Select
    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        If Not Page Is Nothing Then
            ' Throws unless the control sits inside a server form, which the postback hyperlinks
            ' need in order to submit.
            Page.VerifyRenderingInServerForm(Me)
        End If

        MyBase.Render(writer)
    End Sub

    Protected Overrides Sub RenderContents(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' The order is fixed: first, previous, the optional page window with a space on each side,
        ' next, last.
        createButton(writer, ButtonType.first)
        createButton(writer, ButtonType.prev)
        If ShowPageButtons Then
            writer.Write("&nbsp;")
            createPageButtons(writer)
            writer.Write("&nbsp;")
        End If
        createButton(writer, ButtonType.next)
        createButton(writer, ButtonType.last)
    End Sub

#End Region

#Region "Methods"
    Protected Overridable Sub createButton(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal buttonType As ButtonType)
        Dim Label As String = ""
        Dim ImageUrl As String = ""
        Dim CommandArgument As String = ""
        Dim IsEnabled As Boolean

        Select Case buttonType
            Case ButtonType.first
                Label = FirstButtonText
                ImageUrl = FirstButtonImageUrl
                CommandArgument = "FIRST"
                ' First and previous are disabled on page 0.
                IsEnabled = Not (dgData.PageIndex = 0)

            Case ButtonType.prev
                Label = PrevButtonText
                ImageUrl = PrevButtonImageUrl
                CommandArgument = "PREV"
                IsEnabled = Not (dgData.PageIndex = 0)

            Case ButtonType.next
                Label = NextButtonText
                ImageUrl = NextButtonImageUrl
                CommandArgument = "NEXT"
                ' Next and last are disabled on the final index; with PageCount 0 that index is
                ' -1, so they stay enabled.
                IsEnabled = Not (dgData.PageIndex = dgData.PageCount - 1)

            Case ButtonType.last
                Label = LastButtonText
                ImageUrl = LastButtonImageUrl
                CommandArgument = "LAST"
                IsEnabled = Not (dgData.PageIndex = dgData.PageCount - 1)

            Case Else
                Return
        End Select

        ' A button with neither label nor image is omitted entirely, trailing space included.
        If Label.Length = 0 AndAlso ImageUrl.Length = 0 Then Return

        If IsEnabled Then
            ' Enabled buttons get a postback href whose argument reaches RaisePostBackEvent;
            ' disabled ones get no href, only a disabled attribute.
            writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.GetPostBackClientHyperlink(Me, CommandArgument))
        Else
            writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
        End If

        ' Attributes added before RenderBeginTag attach to that tag, so the class lands on the
        ' anchor here and again on the image below.
        If ButtonsCssClass.Length > 0 Then writer.AddAttribute(HtmlTextWriterAttribute.Class, ButtonsCssClass, True)
        writer.RenderBeginTag(HtmlTextWriterTag.A)

        If ImageUrl.Length <> 0 Then
            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImageUrl, True)
            ' When an image is used, the label becomes its alt text instead of visible text.
            writer.AddAttribute(HtmlTextWriterAttribute.Alt, Label)
            writer.AddAttribute(HtmlTextWriterAttribute.Border, "0")
            writer.AddAttribute(HtmlTextWriterAttribute.Align, "baseline")
            If ButtonsCssClass.Length > 0 Then writer.AddAttribute(HtmlTextWriterAttribute.Class, ButtonsCssClass, True)
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        Else
            writer.Write(Label)
        End If

        writer.RenderEndTag()
        writer.Write("&nbsp;")
    End Sub

    Protected Overridable Sub createPageButtons(ByVal writer As System.Web.UI.HtmlTextWriter)
        If dgData Is Nothing Then Return

        ' With no pages, a single dash is written in place of the numbers.
        If dgData.PageCount = 0 Then
            writer.Write("-")
            Return
        End If

        Dim buttonCount As Integer = PageButtonCount
        ' The window is centred on the current page: with 7 buttons halfCount is 3, so PageIndex 9
        ' starts at 6.
        Dim halfCount As Integer = buttonCount \ 2
        Dim firstPage As Integer = dgData.PageIndex - halfCount

        ' Then it is slid back to end on the last page and floored at 0: PageIndex 9 of 10 pages
        ' moves the start from 6 to 3, showing 4 to 10; PageIndex 1 of 3 pages goes to -4, then 0.
        If firstPage + buttonCount > dgData.PageCount Then firstPage = dgData.PageCount - buttonCount
        If firstPage < 0 Then firstPage = 0

        For pageno As Integer = firstPage To firstPage + buttonCount - 1
            ' Stops early when there are fewer pages than buttons, for example after index 2 of 3
            ' pages.
            If pageno >= dgData.PageCount Then Return

            ' The current page is an unlinked label; other pages post back PAGE_ plus the
            ' zero-based index while showing the one-based number.
            If pageno = dgData.PageIndex Then
                writer.AddAttribute(HtmlTextWriterAttribute.Title, (pageno + 1).ToString)
                If ButtonsCssClass.Length > 0 Then writer.AddAttribute(HtmlTextWriterAttribute.Class, ButtonsCssClass, True)
                writer.RenderBeginTag(HtmlTextWriterTag.Label)
                writer.Write((pageno + 1).ToString)
                writer.RenderEndTag()
            Else
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.GetPostBackClientHyperlink(Me, "PAGE_" & pageno.ToString))
                writer.AddAttribute(HtmlTextWriterAttribute.Title, (pageno + 1).ToString)
                If ButtonsCssClass.Length > 0 Then writer.AddAttribute(HtmlTextWriterAttribute.Class, ButtonsCssClass, True)
                writer.RenderBeginTag(HtmlTextWriterTag.A)
                writer.Write((pageno + 1).ToString)
                writer.RenderEndTag()
            End If
            writer.Write("&nbsp;")
        Next
    End Sub

#End Region

End Class
End Namespace

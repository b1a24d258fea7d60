' Renders a pager bar for a DataGrid that it looks up by ID on the page, and turns clicks on that
' bar into Command events. The bar holds first and previous links, an optional window of
' page-number links, then next and last links. Every setting lives in ViewState, and each getter
' returns a default while the setting is unset. RenderContents calls createButton and
' createPageButtons, and both read the grid's CurrentPageIndex and PageCount through dgData. In
' normal mode each link posts back an argument such as FIRST, PREV, NEXT, LAST or PAGE_n.
' RaisePostBackEvent maps that argument to a Command event whose argument is the target page
' index; apart from a clamp, handlers must set the grid page themselves. In Ajax mode the links
' carry onclick scripts instead of postback hrefs.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Web
Imports System.Web.UI.Design
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace Web.UI
''' <summary>
''' Extender for DataGrid
''' </summary>
<DefaultProperty("DataGridName"), ToolboxBitmap(GetType(DataGridNavigator), "Ico.DataGridNavigator.bmp"), DefaultEvent("Command")> _
Public Class DataGridNavigator
    Inherits WebControl
    Implements IPostBackEventHandler


    ''' <summary>
    ''' Chooses which navigation link createButton draws; its Select Case handles first, prev, next
    ''' and last.
    ''' </summary>
    Protected Enum ButtonType
        first
        prev
        [next]
        last
        page
    End Enum

    ''' <summary>
    ''' The number of pages to display in the Page UI.
    ''' </summary>
    <Description("Number of pages to show in the Page UI."), DefaultValue(7), Category("Appearance")> _
    Public Property PageButtonCount() As Integer
        Get
            ' A null ViewState entry means the property was never set, so the default of 7 is
            ' returned rather than stored.
            Dim o As Object = ViewState("PageButtonCount")
            If Not o Is Nothing Then
                Return CInt(o)
            Else
                Return 7
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Only 3 through 21 are accepted; setting 2 or 22 throws and leaves the stored value
            ' unchanged.
            If (Value < 3) OrElse (Value > 21) Then
                Throw New ArgumentException("Wrong value. Plese enter number between 3 and 21.", "PageButtonCount")
            End If
            ViewState("PageButtonCount") = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty value means no class attribute is written; otherwise the class goes on every link,
    ''' image and current-page label.
    ''' </summary>
    <Category("Buttons"), DefaultValue(""), Description("The CssClass for all button links / images.")> _
    Public Property ButtonsCssClass() As String
        Get
            Dim o As Object = ViewState("ButtonsCssClass")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("ButtonsCssClass") = Value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' A non-empty URL makes the first link render an img instead of text, with the text used as
    ''' its alt.
    ''' </summary>
    <Description("First button's image URL."), Category("Buttons"), DefaultValue(""), Editor(GetType(ImageUrlEditor), GetType(UITypeEditor))> _
    Public Property FirstButtonImageUrl() As String
        Get
            Dim o As Object = ViewState("FirstButtonImageUrl")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("FirstButtonImageUrl") = Value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' If both this text and FirstButtonImageUrl are empty, createButton omits the first link
    ''' entirely.
    ''' </summary>
    <Description("First button's label."), Category("Buttons"), DefaultValue("first")> _
    Public Property FirstButtonText() As String
        Get
            Dim o As Object = ViewState("FirstButtonText")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return "first"
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("FirstButtonText") = Value.Trim()
        End Set
    End Property

    <Description("Previous button's image URL."), Category("Buttons"), DefaultValue(""), Editor(GetType(ImageUrlEditor), GetType(UITypeEditor))> _
    Public Property PrevButtonImageUrl() As String
        Get
            Dim o As Object = ViewState("PrevButtonImageUrl")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("PrevButtonImageUrl") = Value.Trim()
        End Set
    End Property

    <Description("Previous button's label."), Category("Buttons"), DefaultValue("previous")> _
    Public Property PrevButtonText() As String
        Get
            Dim o As Object = ViewState("PrevButtonText")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return "previous"
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("PrevButtonText") = Value.Trim()
        End Set
    End Property

    <Description("Next button's image URL."), Category("Buttons"), DefaultValue(""), Editor(GetType(ImageUrlEditor), GetType(UITypeEditor))> _
    Public Property NextButtonImageUrl() As String
        Get
            Dim o As Object = ViewState("NextButtonImageUrl")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("NextButtonImageUrl") = Value.Trim()
        End Set
    End Property

    <Description("Next button's label."), Category("Buttons"), DefaultValue("next")> _
    Public Property NextButtonText() As String
        Get
            Dim o As Object = ViewState("NextButtonText")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return "next"
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("NextButtonText") = Value.Trim()
        End Set
    End Property

    <Description("Last button's image URL."), Category("Buttons"), DefaultValue(""), Editor(GetType(ImageUrlEditor), GetType(UITypeEditor))> _
    Public Property LastButtonImageUrl() As String
        Get
            Dim o As Object = ViewState("LastButtonImageUrl")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("LastButtonImageUrl") = Value.Trim()
        End Set
    End Property

    <Description("Last button's label."), Category("Buttons"), DefaultValue("last")> _
    Public Property LastButtonText() As String
        Get
            Dim o As Object = ViewState("LastButtonText")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return "last"
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("LastButtonText") = Value.Trim()
        End Set
    End Property
    ''' <summary>
    ''' In Ajax mode this one script becomes the onclick of all four navigation links; only their
    ''' rel attribute (first, prev, next, last) tells them apart.
    ''' </summary>
    <Description("button's javascript for do ajax."), Category("Buttons"), DefaultValue("")> _
    Public Property ButtonJavascript() As String
        Get
            Dim o As Object = ViewState("ButtonJavascript")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("ButtonJavascript") = Value.Trim()
        End Set
    End Property


    ''' <summary>
    ''' This same script is put on every non-current page link in Ajax mode; the target page appears
    ''' only in the link's title and text.
    ''' </summary>
    <Description("Pagers's javascript for do ajax."), Category("Buttons"), DefaultValue("")> _
    Public Property PagersButtonJavascript() As String
        Get
            Dim o As Object = ViewState("PagersButtonJavascript")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("PagersButtonJavascript") = Value.Trim()
        End Set
    End Property

    <Description("If TRUE, page buttons will be rendered."), Category("Buttons"), DefaultValue(True)> _
        Public Property ShowPageButtons() As Boolean
        Get
            Dim o As Object = ViewState("ShowPageButtons")
            ' An unset value reads as True, so page buttons show unless False is stored
            ' explicitly.
            Return ((o Is Nothing) OrElse CBool(o))
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ShowPageButtons") = Value
        End Set
    End Property

    <Description("If True,Use javascript or ajax pager."), Category("Buttons"), DefaultValue(False)> _
        Public Property IsAjax() As Boolean
        Get
            Dim o As Object = ViewState("IsAjax")
            ' An unset value reads as False, so postback links are the default.
            Return ((Not o Is Nothing) AndAlso CBool(o))
        End Get
        Set(ByVal Value As Boolean)
            ViewState("IsAjax") = Value
        End Set
    End Property


    ''' <summary>
    ''' Holds the grid resolved for this request; it is not kept in ViewState and is looked up again
    ''' after a postback.
    ''' </summary>
    Dim _dgData As DataGrid
    Public Property dgData() As DataGrid
        Get
            ' This check runs before the cache is used, so DataGridName must be set even when a
            ' grid was assigned through the setter.
            If DataGridName.Length = 0 Then
                Throw New HttpException(String.Format("{0}.DataGridName : property can't be null.", Me.ID))
            End If
            If _dgData Is Nothing Then
                ' FindControl searches the page's naming container; if the control it finds is not
                ' a DataGrid, CType throws InvalidCastException.
                _dgData = CType(Page.FindControl(DataGridName), DataGrid)
                If _dgData Is Nothing Then
                    Throw New HttpException(String.Format("{0}.DataGridName : Couldn't find assigned object '{1}'.", Me.ID, DataGridName))
                End If
            End If
            Return _dgData
        End Get
        Set(ByVal Value As DataGrid)
            _dgData = Value
        End Set
    End Property
    <Editor(GetType(SelectDataGrid), GetType(UITypeEditor)), Description("DataGrid name to which connect the control."), Category("Data"), DefaultValue("")> _
        Public Property DataGridName() As String
        Get
            Dim o As Object = ViewState("DataGridName")
            If Not o Is Nothing Then
                Return CStr(o)
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("DataGridName") = Value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' Serves as the private key under which Command handlers are stored in the control's Events
    ''' list.
    ''' </summary>
    Private Shared ReadOnly EventCommand As New Object
    <Description("OnCommand event"), Category("Action")> _
        Public Custom Event Command As CommandEventHandler
        AddHandler(ByVal value As CommandEventHandler)
            Events.AddHandler(EventCommand, value)
        End AddHandler
        RemoveHandler(ByVal value As CommandEventHandler)
            Events.RemoveHandler(EventCommand, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As CommandEventArgs)
            Dim d As CommandEventHandler = CType(Events(EventCommand), CommandEventHandler)
            If Not d Is Nothing Then
                d.Invoke(sender, e)
            End If
        End RaiseEvent
    End Event
    ''' <summary>
    ''' Raises Command with this control as sender; derived classes can override it to act before or
    ''' instead of the handlers.
    ''' </summary>
    Protected Overridable Sub OnCommand(ByVal e As CommandEventArgs)
        Dim d As CommandEventHandler = CType(Events(EventCommand), CommandEventHandler)
        If Not d Is Nothing Then
            d.Invoke(Me, e)
        End If
    End Sub

#Region "Render"
    ''' <summary>
    ''' Receives the argument built by GetPostBackClientHyperlink in createButton or
    ''' createPageButtons; an argument that matches no case raises no event.
    ''' </summary>
    Sub RaisePostBackEvent(ByVal eventArgument As String) Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
        Select Case eventArgument
            Case "FIRST"
                OnCommand(New CommandEventArgs("FIRST", 0))
                Exit Sub
            Case "PREV"
                ' Clamps a stale index first. For example, with index 5 and PageCount 3 (the data
                ' shrank), the index is set to 2 before the target is computed; a grid with no
                ' pages is left alone.
                If (dgData.CurrentPageIndex > (dgData.PageCount - 1)) AndAlso (dgData.PageCount <> 0) Then
                    dgData.CurrentPageIndex = dgData.PageCount - 1
                End If
                ' Steps back one page without going below zero: index 2 gives 1, and index 0 stays
                ' 0.
                OnCommand(New CommandEventArgs("PREV", If(dgData.CurrentPageIndex = 0, 0, dgData.CurrentPageIndex - 1)))
                Exit Sub
            Case "NEXT"
                If (dgData.CurrentPageIndex > (dgData.PageCount - 1)) AndAlso (dgData.PageCount <> 0) Then
                    dgData.CurrentPageIndex = dgData.PageCount - 1
                End If
                ' Steps forward one page but stops at the last page: with PageCount 5, index 1
                ' gives 2 and index 4 stays 4.
                OnCommand(New CommandEventArgs("NEXT", If(dgData.CurrentPageIndex = dgData.PageCount - 1, dgData.PageCount - 1, dgData.CurrentPageIndex + 1)))
                Exit Sub
            Case "LAST"
                ' The target is the last zero-based index, so PageCount 10 gives 9.
                OnCommand(New CommandEventArgs("LAST", dgData.PageCount - 1))
                Exit Sub
        End Select

        If eventArgument.StartsWith("PAGE_") Then
            ' Drops the five-character prefix, so "PAGE_12" gives 12; a non-numeric remainder
            ' makes Convert.ToInt32 throw FormatException.
            Dim pageIndex As Integer = Convert.ToInt32(eventArgument.Remove(0, 5))
            OnCommand(New CommandEventArgs("PAGE", pageIndex))
            Exit Sub
        End If

    End Sub
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        If Me.Page IsNot Nothing Then
            ' Throws unless the control sits inside a server-side form, which the postback links
            ' need in order to submit.
            Me.Page.VerifyRenderingInServerForm(Me)
        End If
        MyBase.Render(writer)
    End Sub
    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        ' The fixed order is first, previous, the page numbers padded by non-breaking spaces,
        ' next, then last.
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
    ''' <summary>
    ''' Builds one navigation link. On page 0 first and previous are disabled; on the last page next
    ''' and last are disabled.
    ''' </summary>
    Protected Overridable Sub createButton(ByVal writer As HtmlTextWriter, ByVal buttonKind As ButtonType)

        Dim buttonText As String = String.Empty
        Dim buttonImage As String = String.Empty
        Dim commandArg As String = String.Empty
        Dim buttonEnabled As Boolean

        Select Case buttonKind
            Case ButtonType.first
                buttonText = FirstButtonText
                buttonImage = FirstButtonImageUrl
                commandArg = "FIRST"
                buttonEnabled = (dgData.CurrentPageIndex <> 0)
            Case ButtonType.prev
                buttonText = PrevButtonText
                buttonImage = PrevButtonImageUrl
                commandArg = "PREV"
                buttonEnabled = (dgData.CurrentPageIndex <> 0)
            Case ButtonType.next
                buttonText = NextButtonText
                buttonImage = NextButtonImageUrl
                commandArg = "NEXT"
                ' With PageCount 1 and index 0 the comparison is 0 <> 0, so next and last are
                ' disabled.
                buttonEnabled = (dgData.CurrentPageIndex <> (dgData.PageCount - 1))
            Case ButtonType.last
                buttonText = LastButtonText
                buttonImage = LastButtonImageUrl
                commandArg = "LAST"
                buttonEnabled = (dgData.CurrentPageIndex <> (dgData.PageCount - 1))
        End Select

        'If both image url and text are not defined then exit
        If (buttonText.Length = 0) AndAlso _
        (buttonImage.Length = 0) Then
            Exit Sub
        End If

        ' An enabled link gets either rel plus onclick (Ajax) or a postback href; a disabled link
        ' gets no href, so it cannot be followed.
        If buttonEnabled Then
            If IsAjax Then
                Select Case buttonKind
                    Case ButtonType.first
                        writer.AddAttribute("rel", "first")
                        writer.AddAttribute("onclick", ButtonJavascript)
                    Case ButtonType.prev
                        writer.AddAttribute("rel", "prev")
                        writer.AddAttribute("onclick", ButtonJavascript)
                    Case ButtonType.next
                        writer.AddAttribute("rel", "next")
                        writer.AddAttribute("onclick", ButtonJavascript)
                    Case ButtonType.last
                        writer.AddAttribute("rel", "last")
                        writer.AddAttribute("onclick", ButtonJavascript)
                End Select
            Else
                ' The href is a javascript: postback URL that targets this control, so the click
                ' returns to RaisePostBackEvent with commandArg.
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.GetPostBackClientHyperlink(Me, commandArg))
            End If
        Else
            writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
        End If

        If ButtonsCssClass.Length > 0 Then
            ' Attributes added so far attach to the next RenderBeginTag, so they must all be
            ' queued before the anchor is opened.
            writer.AddAttribute(HtmlTextWriterAttribute.Class, ButtonsCssClass, True)
        End If

        writer.RenderBeginTag(HtmlTextWriterTag.A)

        ' The image is nested inside the anchor; it gets its own class attribute because the
        ' anchor's attributes were consumed when the anchor was opened.
        If buttonImage.Length <> 0 Then
            writer.AddAttribute(HtmlTextWriterAttribute.Src, buttonImage, True)
            writer.AddAttribute(HtmlTextWriterAttribute.Alt, buttonText)
            writer.AddAttribute(HtmlTextWriterAttribute.Border, "0")
            writer.AddAttribute(HtmlTextWriterAttribute.Align, "baseline")
            If ButtonsCssClass.Length > 0 Then
                writer.AddAttribute(HtmlTextWriterAttribute.Class, ButtonsCssClass, True)
            End If
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        Else
            writer.Write(buttonText)
        End If

        writer.RenderEndTag()

        ' The trailing non-breaking space separates this link from the next item in the bar.
        writer.Write("&nbsp;")

    End Sub
    ''' <summary>
    ''' Draws a window of PageButtonCount numbers roughly centred on the current page, shifting the
    ''' window back near the end so that it stays full.
    ''' </summary>
    Protected Overridable Sub createPageButtons(ByVal writer As HtmlTextWriter)
        If dgData Is Nothing Then
            Exit Sub
        End If

        ' If there are no pages then render "-" sign only.
        If dgData.PageCount = 0 Then
            writer.Write("-")
            Exit Sub
        End If

        Dim pageCount As Integer = PageButtonCount
        ' Integer division, so a window of 7 puts 3 pages before the current one.
        Dim offset As Integer = pageCount \ 2


        ' Example with PageButtonCount 7 and PageCount 20: index 10 starts at 7 and shows 8 to 14.
        ' Index 18 starts at 15, but 15+7 > 20 moves the start to 13, showing 14 to 20.
        Dim startPage As Integer = dgData.CurrentPageIndex - offset
        If (startPage + pageCount) > dgData.PageCount Then
            startPage = dgData.PageCount - pageCount
        End If
        ' This clamp handles grids with fewer pages than the window. With PageCount 4 and index 1,
        ' the start goes from -2 to -3 to 0.
        If startPage < 0 Then
            startPage = 0
        End If


        Dim i As Integer
        For i = startPage To (startPage + pageCount) - 1
            ' Stops the loop once it passes the last page, so the example with PageCount 4 draws
            ' only 1 to 4.
            If i >= dgData.PageCount Then Exit Sub
            ' Indexes are zero-based but shown one-based; the current page is rendered as a label,
            ' not a link.
            If (i = dgData.CurrentPageIndex) Then
                writer.AddAttribute(HtmlTextWriterAttribute.Title, (i + 1).ToString())
                If ButtonsCssClass.Length > 0 Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Class, ButtonsCssClass, True)
                End If
                writer.RenderBeginTag(HtmlTextWriterTag.Label)
                writer.Write((i + 1).ToString())
                writer.RenderEndTag()
            Else
                If IsAjax Then
                    writer.AddAttribute("onclick", PagersButtonJavascript)
                Else
                    ' Sends the zero-based index, which RaisePostBackEvent parses back after the
                    ' PAGE_ prefix.
                    writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.GetPostBackClientHyperlink(Me, "PAGE_" & i.ToString))
                End If
                writer.AddAttribute(HtmlTextWriterAttribute.Title, (i + 1).ToString())
                If ButtonsCssClass.Length > 0 Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Class, ButtonsCssClass, True)
                End If

                writer.RenderBeginTag(HtmlTextWriterTag.A)
                writer.Write((i + 1).ToString())
                writer.RenderEndTag()
            End If

            writer.Write("&nbsp;")

        Next
    End Sub
#End Region

End Class
End Namespace

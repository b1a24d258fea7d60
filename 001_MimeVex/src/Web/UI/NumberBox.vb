Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Globalization
Imports System.Web.UI

Namespace Web.UI

    ''' <summary>
    ''' A text box holding a Decimal Amount (invariant culture) that comes back on postback unless
    ''' the box is ReadOnly.
    ''' </summary>
    <ToolboxData("<{0}:NumberBox runat=server></{0}:NumberBox>"), DefaultProperty("Amount")> _
    Public Class NumberBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Sub New()
            ' Renders as an input element, which AddAttributesToRender turns into a text box.
            MyBase.New(HtmlTextWriterTag.Input)
        End Sub

        <Category("Data"), DefaultValue(GetType(Decimal), "0")> _
        Public Property Amount() As Decimal
            Get
                Dim o As Object = ViewState("Amount")
                If o Is Nothing Then Return 0D
                Return CDec(o)
            End Get
            Set(ByVal value As Decimal)
                ViewState("Amount") = value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(False)> _
        Public Property [ReadOnly]() As Boolean
            Get
                Dim o As Object = ViewState("ReadOnly")
                Return o IsNot Nothing AndAlso CBool(o)
            End Get
            Set(ByVal value As Boolean)
                ViewState("ReadOnly") = value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            ' The name is UniqueID so that the posted field comes back under the key ASP.NET
            ' passes to LoadPostData.
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            ' Written in the invariant culture so that it parses back the same way: 1234.5 renders
            ' as "1234.5" whatever the server's culture is.
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Amount.ToString(CultureInfo.InvariantCulture))
            If [ReadOnly] Then writer.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
            MyBase.AddAttributesToRender(writer)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(postDataKey)
            Dim d As Decimal
            ' A ReadOnly box ignores whatever the browser posts, and a missing field changes
            ' nothing.
            If [ReadOnly] OrElse posted Is Nothing Then Return False
            ' NumberStyles.Number allows a sign, surrounding spaces, thousands separators and a
            ' decimal point, so "1,234.50" reads as 1234.50. Text that cannot be parsed, or an
            ' amount equal to the current one, reports no change.
            If Not Decimal.TryParse(posted, NumberStyles.Number, CultureInfo.InvariantCulture, d) OrElse d = Amount Then Return False
            Amount = d
            ' Returning True tells the page that the value changed, and the page then calls
            ' RaisePostDataChangedEvent.
            Return True
        End Function

        ''' <summary>
        ''' No event is raised here, so a posted change shows up only in Amount.
        ''' </summary>
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class
End Namespace

' A TickerLine is filled from page markup. The parser hands its inner literal text to
' AddParsedSubObject, and TickerLineControlBuilder shapes what text arrives there.
Namespace Web.UI

    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    <System.Web.UI.ControlBuilderAttribute(GetType(TickerLineControlBuilder))> _
    Public Class TickerLine
        Implements System.Web.UI.IParserAccessor

        <System.ComponentModel.DefaultValue("")> _
        Private _text As String

        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = value
            End Set
        End Property

        ''' <summary>
        ''' Only literal content is kept, so any other child object is ignored, and a later literal
        ''' replaces an earlier one.
        ''' </summary>
        Private Sub AddParsedSubObject(ByVal obj As Object) Implements System.Web.UI.IParserAccessor.AddParsedSubObject
            If TypeOf obj Is System.Web.UI.LiteralControl Then
                Text = CType(obj, System.Web.UI.LiteralControl).Text
            End If
        End Sub

    End Class

    Public Class TickerLineControlBuilder
        Inherits System.Web.UI.ControlBuilder
        ''' <summary>
        ''' Whitespace-only literals are dropped, and literal text is HTML-decoded before it reaches
        ''' AddParsedSubObject, so &amp;amp; arrives as &amp;.
        ''' </summary>
        Public Overrides Function AllowWhitespaceLiterals() As Boolean
            Return False
        End Function

        Public Overrides Function HtmlDecodeLiterals() As Boolean
            Return True
        End Function
    End Class
End Namespace

' Single-method contract that turns a string into a Unicode string.
Namespace Web.UI.zalvalin.I18N
    Public Interface ILocaleConverter
        Function CreateUnicodeString(ByVal value As String) As String
    End Interface
End Namespace

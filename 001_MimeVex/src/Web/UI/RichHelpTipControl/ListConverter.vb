Namespace Web.UI.RichHelpTipControl
    ''' <summary>
    ''' Converts a String() property to and from comma-separated text, e.g. "resizable,scrollbars".
    ''' </summary>
    Friend Class ListConverter
        Inherits System.Web.UI.WebControls.StringArrayConverter
    End Class
End Namespace

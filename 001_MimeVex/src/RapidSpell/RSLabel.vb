Namespace RapidSpell

    ''' <summary>
    ''' A label of the spell checker dialog, rendered by RapidSpellWeb outside the control tree.
    ''' </summary>
    <System.Web.UI.ControlBuilder(GetType(RSGenericBuilder))> _
    Public Class RSLabel
        Inherits System.Web.UI.WebControls.Label
    End Class
End Namespace

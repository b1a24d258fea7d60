Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI.VB

    ''' <summary>
    ''' A combo box whose typed or chosen value lives in its inner TextBox.
    ''' </summary>
    <ToolboxData("<{0}:MultiColumnComboBox runat=server></{0}:MultiColumnComboBox>")> _
    Public Class MultiColumnComboBox
        Inherits MimeVex.Web.UI.WebControl
        Implements INamingContainer

        Private _textBox As System.Web.UI.WebControls.TextBox

        <Browsable(False)> _
        Public ReadOnly Property TextBox() As System.Web.UI.WebControls.TextBox
            Get
                ' The children are built on first access, so the TextBox exists even when it is
                ' read before the page creates child controls.
                EnsureChildControls()
                Return _textBox
            End Get
        End Property

        Protected Overrides Sub CreateChildControls()
            ' Clearing and creating the TextBox anew means a rebuild replaces it instead of adding
            ' a second one.
            Controls.Clear()
            _textBox = New System.Web.UI.WebControls.TextBox()
            Controls.Add(_textBox)
        End Sub
    End Class
End Namespace

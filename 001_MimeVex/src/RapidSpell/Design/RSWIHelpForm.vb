' A Windows Forms help window. Its constructor calls InitializeComponent to build the controls,
' and its Load handler does no work.
#Region "Using"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Web.UI.Design.WebControls
Imports System.Windows.Forms.Design

#End Region
Namespace RapidSpell.Design
Friend Class RSWIHelpForm
    Public Sub New()
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()
    End Sub


    Private Sub RSWIHelpForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
End Namespace

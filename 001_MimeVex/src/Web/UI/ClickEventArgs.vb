Namespace Web.UI
    ''' <summary>
    ''' Raised by MessageBox.Click with the button that was pressed.
    ''' </summary>
    Public Class ClickEventArgs
        Inherits EventArgs

        Private ReadOnly _Button As MessageBoxButtons

        Public Sub New(ByVal Button As MessageBoxButtons)
            _Button = Button
        End Sub

        Public ReadOnly Property Button() As MessageBoxButtons
            Get
                Return _Button
            End Get
        End Property
    End Class
End Namespace

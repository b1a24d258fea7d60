Namespace Barcode

    Partial Class EaseWinControl
        Inherits System.Windows.Forms.UserControl

        Private components As System.ComponentModel.Container = Nothing

        ''' <summary>
        ''' Clean up any resources being used.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        ''' </summary>
        Private Sub InitializeComponent()
            Me.Name = "EaseWinControl"
            Me.Size = New System.Drawing.Size(240, 150)
            AddHandler Me.Resize, AddressOf Me.EaseLinear_Resize
        End Sub

    End Class
End Namespace

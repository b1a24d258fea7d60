' Tells event handlers a single yes-or-no response. Only code inside this assembly can create one,
' through the Friend constructor, and the value cannot change afterward.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace Web.UI.RichHelpTipControl


    Public Class ResponseEventArgs
        Inherits EventArgs
        Private _response As Boolean


        Friend Sub New(ByVal response As Boolean)
            Me._response = response
        End Sub


        Public ReadOnly Property Response() As Boolean
            Get
                Return _response
            End Get
        End Property
    End Class
End Namespace

' A label for a GoGeneralNodePort that cannot be selected but can be edited, with a font size two
' below GoText.DefaultFontSize. Editing the text also renames the attached port, so the label and
' the port's Name stay in step.
Namespace GoWeb
    <Serializable()> _
    Public Class GoGeneralNodePortLabel
        Inherits GoText

#Region "Member Variables"
        Private myPort As GoGeneralNodePort
#End Region
#Region "Constructors/Destructors"
        Public Sub New()
            Selectable = False
            Editable = True
            FontSize = GoText.DefaultFontSize - 2
        End Sub
#End Region

#Region "Properties"
        Public Property Port() As GoGeneralNodePort
            Get
                Return myPort
            End Get
            Set(ByVal value As GoGeneralNodePort)
                myPort = value
            End Set
        End Property
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                ' When the value is unchanged, both the base setter and the rename are skipped.
                ' With no port attached, only the label text changes.
                If Not String.Equals(Text, value) Then
                    MyBase.Text = value
                    If (Port IsNot Nothing) Then
                        Port.Name = Text
                    End If
                End If
            End Set
        End Property
#End Region
    End Class
End Namespace

' Holds the caption, image paths and CSS class of one message box button, keyed by a
' MessageBoxButtons value fixed at construction. Each public setting has a Friend JS counterpart
' that renders it as a single-quoted JavaScript string literal, or null when unset.
' GetDesignTimeHTML turns the same settings into an image or button tag for the designer. Text
' starts from a per-button default caption, and Init falls back to that caption when given
' Nothing.
Imports System.ComponentModel
Imports System.Resources
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI
    <Serializable()> _
    Public Class MessageBoxThemeButton
        ''' <summary>
        ''' Set only by the constructor in the code here; it picks the default caption that
        ''' DefaultText returns.
        ''' </summary>
        Friend ID As MessageBoxButtons

        Private _Text As String
        Private _ImgPath As String
        Private _ImgOverPath As String
        Private _ImgDownPath As String
        Private _ClassName As String

        ''' <summary>
        ''' Maps the button kind to its built-in caption; any value outside the five listed cases
        ''' gives an empty string.
        ''' </summary>
        Private ReadOnly Property DefaultText() As String
            Get
                Select Case ID
                    Case MessageBoxButtons.Button1
                        Return "Yes"
                    Case MessageBoxButtons.Button2
                        Return "No"
                    Case MessageBoxButtons.Button3
                        Return "Ok"
                    Case MessageBoxButtons.Button4
                        Return "Cancel"
                    Case MessageBoxButtons.ButtonClose
                        Return "X"
                End Select
                Return ""
            End Get
        End Property

        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal Value As String)
                _Text = Value
            End Set
        End Property
        Friend ReadOnly Property JSText() As String
            Get
                ' Only Nothing yields null; an empty caption becomes '' and the text is wrapped
                ' unchanged, so Yes becomes 'Yes'.
                If Not (_Text Is Nothing) Then
                    Return ("'" + _Text + "'")
                End If
                Return "null"
            End Get
        End Property


        Public Property ImgPath() As String
            Get
                Return _ImgPath
            End Get
            Set(ByVal Value As String)
                _ImgPath = Value
            End Set
        End Property

        ''' <summary>
        ''' Follows the same literal rule as JSText for the normal-state image path; the over, down
        ''' and class variants below work the same way.
        ''' </summary>
        Friend ReadOnly Property JSImgPath() As String
            Get
                If Not (_ImgPath Is Nothing) Then
                    Return ("'" + _ImgPath + "'")
                End If
                Return "null"
            End Get
        End Property


        Public Property ImgOverPath() As String
            Get
                Return _ImgOverPath
            End Get
            Set(ByVal Value As String)
                _ImgOverPath = Value
            End Set
        End Property

        Friend ReadOnly Property JSImgOverPath() As String
            Get
                If Not (_ImgOverPath Is Nothing) Then
                    Return ("'" + _ImgOverPath + "'")
                End If
                Return "null"
            End Get
        End Property


        Public Property ImgDownPath() As String
            Get
                Return _ImgDownPath
            End Get
            Set(ByVal Value As String)
                _ImgDownPath = Value
            End Set
        End Property

        Friend ReadOnly Property JSImgDownPath() As String
            Get
                If Not (_ImgDownPath Is Nothing) Then
                    Return ("'" + _ImgDownPath + "'")
                End If
                Return "null"
            End Get
        End Property


        Public Property ClassName() As String
            Get
                Return _ClassName
            End Get
            Set(ByVal Value As String)
                _ClassName = Value
            End Set
        End Property

        Friend ReadOnly Property JSClassName() As String
            Get
                If Not (_ClassName Is Nothing) Then
                    Return ("'" + _ClassName + "'")
                End If
                Return "null"
            End Get
        End Property


        Friend Sub New(ByVal Button As MessageBoxButtons)
            ' A zero value is rejected before anything is stored, so no instance exists for the
            ' undefined button kind.
            If Button = 0 Then
                Throw New Exception("Cannot create undefined button!")
            End If

            ID = Button
            ' Seeds the caption so Text has a value before any Init call.
            _Text = DefaultText
        End Sub

        Public Sub Init(ByVal Text As String, ByVal ImgPath As String, ByVal ImgOverPath As String, ByVal ImgDownPath As String, ByVal ClassName As String)
            ' Only the caption falls back to its default; the image paths and class are copied as
            ' given, so passing Nothing clears them and turns their JS forms into null.
            _Text = If(Not (Text Is Nothing), Text, DefaultText)
            _ImgPath = ImgPath
            _ImgOverPath = ImgOverPath
            _ImgDownPath = ImgDownPath
            _ClassName = ClassName
        End Sub

        Friend Function GetDesignTimeHTML() As String
            Dim s As String = ""
            ' A set image path takes precedence: the tag becomes an IMG whose src goes through
            ' MessageBoxDesigner.ResolveRelativePath, and the caption is not shown. Otherwise a
            ' plain button input shows Text. A Nothing ClassName concatenates as an empty class
            ' attribute.
            If Not (_ImgPath Is Nothing) Then
                s = (("<IMG class=""" + ClassName + """ src=""") _
                            + (MessageBoxDesigner.ResolveRelativePath(ImgPath) + """ >"))
            Else
                s = (("<INPUT type=""button"" class=""" + ClassName + """ value=""") _
                            + (Text + """>"))
            End If
            Return s
        End Function
    End Class


End Namespace

' MenuItem keeps a caption, a click string and a bit set of flags, and ToString turns them into a
' script-style "new Array(...)" expression holding the caption without ampersands, the flag number
' and the quoted click string. A handler passed to the constructor is reduced to a "Type.Method"
' name and marked with the server-event flag, while GoMenuItem's script constructor stores the
' given script as the click text with no such flag. Equals and GetHashCode use the sub-items,
' text, flags and click. GoMenuItem otherwise forwards each constructor to MenuItem.
Namespace GoWeb

<Serializable()> _
Public Class MenuItem
    Inherits GoMenu

    Private myClick As String = ""
    ''' <summary>
    ''' Starts as 1 Or 2 = 3: visible and enabled, not checked, no server event.
    ''' </summary>
    Private myFlags As Integer = flagVisible Or flagEnabled

    Public Sub New()
    End Sub

    Public Sub New(ByVal caption As String)
        Me.Text = caption
    End Sub

    Public Sub New(ByVal caption As String, ByVal onClick As EventHandler)
        Me.Text = caption
        Dim target As Object = onClick.Target
        Dim method As System.Reflection.MethodInfo = onClick.Method
        ' The handler is kept only as the target's type name (the declaring type for a shared
        ' method) and the method name joined by a dot.
        ' The delegate itself isn't stored. flagServerEvent marks this form.
        Dim ownerType As Type = If(target Is Nothing, method.DeclaringType, target.GetType)
        Me.Click = ownerType.Name & "." & method.Name
        myFlags = myFlags Or flagServerEvent
    End Sub

    Friend Sub New(ByVal caption As String, ByVal items As MenuItem())
        Me.Text = caption
        Me.MenuItems.AddRange(items)
    End Sub

    ''' <summary>
    ''' Because the flags take part, an item built from a handler differs from one built with the
    ''' same click text as a script, since only the first has bit 8 set.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As MenuItem = TryCast(obj, MenuItem)
        If other Is Nothing Then Return False
        If Not MenuItems.Equals(other.MenuItems) Then Return False
        If myText <> other.myText Then Return False
        If myFlags <> other.myFlags Then Return False
        If myClick <> other.myClick Then Return False
        Return True
    End Function

    ''' <summary>
    ''' XORs the same four values that Equals compares, so items that are equal there also get the
    ''' same hash when their sub-item collections hash the same.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim result As Integer = 0
        result = result Xor MenuItems.GetHashCode
        result = result Xor myText.GetHashCode
        result = result Xor myFlags
        result = result Xor myClick.GetHashCode
        Return result
    End Function

    ''' <summary>
    ''' For example, "&amp;Open" becomes "Open"; a caption without "&amp;" is returned unchanged.
    ''' </summary>
    Private Function RemoveAmpersand(ByVal s As String) As String
        If s.IndexOf("&"c) < 0 Then Return s
        Return s.Replace("&", "")
    End Function

    ''' <summary>
    ''' For Text "&amp;Open", default flags and an empty Click, the result is new Array( then the
    ''' quoted Open, then ,3, then the quoted empty string and ).
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As String = "new Array("
        Return s _
            & GoPartInfo.SQuote(RemoveAmpersand(Me.Text)) _
            & "," & myFlags.ToString _
            & "," & GoPartInfo.SQuote(Me.Click) _
            & ")"
    End Function

    Friend Property [Checked]() As Boolean
        Get
            Return (myFlags And flagChecked) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                myFlags = myFlags Or flagChecked
            Else
                myFlags = myFlags And Not flagChecked
            End If
        End Set
    End Property
    Public Property Click() As String
        Get
            Return myClick
        End Get
        Set(ByVal value As String)
            ' Ignoring Nothing keeps myClick non-null, which GetHashCode, Equals and ToString rely
            ' on.
            If value IsNot Nothing Then myClick = value
        End Set
    End Property

    Public Property [Enabled]() As Boolean
        Get
            Return (myFlags And flagEnabled) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                myFlags = myFlags Or flagEnabled
            Else
                myFlags = myFlags And Not flagEnabled
            End If
        End Set
    End Property

    Public ReadOnly Property Parent() As GoMenu
        Get
            Return myParent
        End Get
    End Property

    Public Property Text() As String
        Get
            Return myText
        End Get
        Set(ByVal value As String)
            ' As with Click, Nothing is ignored so myText stays usable by GetHashCode.
            If value IsNot Nothing Then myText = value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return (myFlags And flagVisible) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                myFlags = myFlags Or flagVisible
            Else
                myFlags = myFlags And Not flagVisible
            End If
        End Set
    End Property

    ''' <summary>
    ''' Distinct bits, so the number ToString writes is their sum; for example, visible, enabled and
    ''' checked give 7.
    ''' </summary>
    Private Const flagChecked As Integer = 4
    Private Const flagEnabled As Integer = 2
    Private Const flagServerEvent As Integer = 8
    Private Const flagVisible As Integer = 1
    Private myText As String = ""

End Class

<Serializable()> _
Public Class GoMenuItem
    Inherits MenuItem
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal caption As String)
        MyBase.New(caption)
    End Sub
    Public Sub New(ByVal caption As String, ByVal onClick As EventHandler)
        MyBase.New(caption, onClick)
    End Sub
    Friend Sub New(ByVal caption As String, ByVal items As MenuItem())
        MyBase.New(caption, items)
    End Sub
    ''' <summary>
    ''' Unlike the handler constructor, this leaves the flags at 3 and stores the script text itself
    ''' as Click.
    ''' </summary>
    Public Sub New(ByVal caption As String, ByVal script As String)
        Me.Text = caption
        Me.Click = script
    End Sub

End Class
End Namespace

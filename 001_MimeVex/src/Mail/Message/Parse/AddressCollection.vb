Imports System.Text

Namespace Mail.Message.Parse
    ''' <summary>
    ''' Addresses of one header (From, To, Cc...).
    ''' </summary>
    Public Class AddressCollection
        Inherits MimeVex.Mail.Common.Collection

        Friend Sub Add(ByVal a As Address)
            pArray.Add(a)
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As Address
            Get
                Return CType(pArray(i), Address)
            End Get
        End Property

        ''' <summary>
        ''' Splits "Name" &lt;a@b&gt;, c@d, =?..?= &lt;e@f&gt; at commas outside quotes, brackets
        ''' and comments.
        ''' </summary>
        Public Shared Function Parse(ByVal value As String) As AddressCollection
            Dim list As New AddressCollection
            ' A Nothing header gives an empty collection instead of an exception, so callers can
            ' pass a missing header straight in.
            If value Is Nothing Then Return list
            Dim parts As New List(Of String)
            Dim sb As New StringBuilder
            ' Parser state: quoted is on between double quotes, and angle and paren count the open
            ' < and ( that are not yet closed. They only drop while above zero, so a stray > or )
            ' cannot make them negative.
            Dim quoted As Boolean = False
            Dim angle As Integer = 0
            Dim paren As Integer = 0
            For i As Integer = 0 To value.Length - 1
                Dim c As Char = value.Chars(i)
                If quoted Then
                    ' Inside quotes, a backslash and the character after it are both kept and the
                    ' loop skips past them, so an escaped quote does not end the quoted part.
                    ' parseOne later removes the backslashes from quoted names.
                    If c = "\"c AndAlso i + 1 < value.Length Then
                        sb.Append(c)
                        i += 1
                        c = value.Chars(i)
                    ElseIf c = """"c Then
                        quoted = False
                    End If
                ElseIf c = """"c Then
                    quoted = True
                ElseIf c = "<"c Then
                    angle += 1
                ElseIf c = ">"c AndAlso angle > 0 Then
                    angle -= 1
                ElseIf c = "("c Then
                    paren += 1
                ElseIf c = ")"c AndAlso paren > 0 Then
                    paren -= 1
                ElseIf (c = ","c OrElse c = ";"c) AndAlso angle = 0 AndAlso paren = 0 Then
                    parts.Add(sb.ToString())
                    sb.Length = 0
                    Continue For
                End If
                sb.Append(c)
            Next
            ' The last segment is always added, even when it is empty, such as after a trailing
            ' comma. parseOne drops empty parts.
            parts.Add(sb.ToString())
            For Each p As String In parts
                ' CR and LF are removed, so an address folded over header lines is joined back
                ' before it is parsed.
                Dim a As Address = parseOne(p.Replace(vbCr, "").Replace(vbLf, "").Trim())
                If a IsNot Nothing Then list.Add(a)
            Next
            Return list
        End Function

        Private Shared Function parseOne(ByVal s As String) As Address
            If s.Length = 0 Then Return Nothing
            Dim name As String = ""
            Dim email As String
            ' The last < and > pair marks the address. For example, Ann <a@b> gives name "Ann" and
            ' email "a@b".
            Dim lt As Integer = s.LastIndexOf("<"c)
            Dim gt As Integer = s.LastIndexOf(">"c)
            If lt <> -1 AndAlso gt > lt Then
                email = s.Substring(lt + 1, gt - lt - 1).Trim()
                name = s.Substring(0, lt).Trim()
            Else
                email = s
                ' a@b (Name)
                Dim op As Integer = s.IndexOf("("c)
                Dim cp As Integer = s.LastIndexOf(")"c)
                If op <> -1 AndAlso cp > op Then
                    name = s.Substring(op + 1, cp - op - 1).Trim()
                    email = s.Substring(0, op).Trim()
                End If
            End If
            ' A display name wrapped in quotes loses the quotes, and \" and \\ become " and \.
            If name.Length >= 2 AndAlso name.StartsWith("""") AndAlso name.EndsWith("""") Then
                name = name.Substring(1, name.Length - 2).Replace("\""", """").Replace("\\", "\")
            End If
            ' Only the display name goes through encoded-word decoding. The email is kept as
            ' written.
            Return New Address(email, EncodingUtils.unMime(name))
        End Function
    End Class
End Namespace

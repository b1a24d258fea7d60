Imports System.Text

Namespace Mail.Imap
    Public Delegate Sub IMAP4DownloadStatus(ByVal size As Integer, ByVal total As Integer)

    Public Delegate Sub IMAP4ServerMessage(ByVal type As EventType, ByVal number As Integer, ByVal data As Object, ByVal data2 As Object)

    Public Enum EventType
        Alert
        Flags
        Expunge
        PermanentFlags
        OK
        Bye
        Capability
        Recent
        Exists
    End Enum

    Public Enum IMAP4AuthMode
        ''' <summary>LOGIN command.</summary>
        Plain
        AuthLogin
        CramMD5
    End Enum

    ''' <summary>How a message set numbers the messages.</summary>
    Public Enum MessageID
        OrdinalPosition
        UID
    End Enum

    ''' <summary>
    ''' One bit per system flag, so values combine; FlagData relies on each member name matching the
    ''' flag text after its backslash.
    ''' </summary>
    <Flags()> Public Enum FlagValues
        None = 0
        Seen = 1
        Answered = 2
        Flagged = 4
        Deleted = 8
        Draft = 16
        Recent = 32
    End Enum

    Public Enum FlagAction
        Replace
        Add
        Remove
    End Enum

    <Flags()> Public Enum FlagOption
        None = 0
        Silent = 1
    End Enum

    Public Enum MailboxType
        All
        Subscribed
    End Enum

    Friend Class FlagData
        ''' <summary>
        ''' Sets the order of ToString output; None is absent because it has no bits, and a new
        ''' FlagValues member is neither written nor parsed until listed here.
        ''' </summary>
        Private Shared ReadOnly values_ As FlagValues() = {FlagValues.Seen, FlagValues.Answered, FlagValues.Flagged, FlagValues.Deleted, FlagValues.Draft, FlagValues.Recent}

        ''' <summary>"(\Seen \Deleted)"; "()" for None.</summary>
        Public Overloads Shared Function ToString(ByVal flags As FlagValues) As String
            Dim list As New List(Of String)
            For Each v As FlagValues In values_
                ' The member name gives the flag text: flags = 6 yields "(\Answered \Flagged)".
                If (flags And v) <> 0 Then list.Add("\" & v.ToString())
            Next
            Return "(" & String.Join(" ", list.ToArray()) & ")"
        End Function

        ''' <summary>"\Seen \Recent" to flag values, ignoring case and unknown flags.</summary>
        Public Shared Function FromString(ByVal str As String) As FlagValues
            Dim result As FlagValues = FlagValues.None
            If str Is Nothing Then Return result
            ' Spaces and parentheses both split, so "(\Seen \Draft)" and "\seen \Draft" both give
            ' 17; words matching no member, such as "\Seen2", add nothing.
            For Each word As String In str.Split(New Char() {" "c, "("c, ")"c}, StringSplitOptions.RemoveEmptyEntries)
                For Each v As FlagValues In values_
                    If String.Equals(word, "\" & v.ToString(), StringComparison.OrdinalIgnoreCase) Then result = result Or v
                Next
            Next
            Return result
        End Function
    End Class

    Public Class Mailbox
        Private flags_ As String
        Private delimeter_ As String
        Private name_ As String

        Public Property Flags() As String
            Get
                Return flags_
            End Get
            Set(ByVal value As String)
                flags_ = value
            End Set
        End Property

        Public Property Delimeter() As String
            Get
                Return delimeter_
            End Get
            Set(ByVal value As String)
                delimeter_ = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return name_
            End Get
            Set(ByVal value As String)
                name_ = value
            End Set
        End Property
    End Class

    ''' <summary>Address of an IMAP envelope.</summary>
    Public Class Address
        Private name_ As String
        Private routeAddr_ As String
        Private address_ As String

        Public Property Name() As String
            Get
                Return name_
            End Get
            Friend Set(ByVal value As String)
                name_ = value
            End Set
        End Property

        Public Property RouteAddr() As String
            Get
                Return routeAddr_
            End Get
            Friend Set(ByVal value As String)
                routeAddr_ = value
            End Set
        End Property

        ''' <summary>mailbox@host.</summary>
        Public Property Address() As String
            Get
                Return address_
            End Get
            Friend Set(ByVal value As String)
                address_ = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Typed wrapper over the base collection's pArray: Add takes only an Address and Item casts
    ''' back to one.
    ''' </summary>
    Public Class AddressCollection
        Inherits MimeVex.Mail.Common.Collection

        Public Sub Add(ByVal a As Address)
            pArray.Add(a)
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As Address
            Get
                Return CType(pArray(i), Address)
            End Get
        End Property
    End Class

    Public Class ValuePair
        ''' <summary>
        ''' Both start as empty strings, so Name and Value return Nothing only if code in this
        ''' assembly assigns it.
        ''' </summary>
        Friend name_ As String = ""
        Friend value_ As String = ""

        Public ReadOnly Property Name() As String
            Get
                Return name_
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                Return value_
            End Get
        End Property
    End Class

    Public Class ValuePairCollection
        Inherits MimeVex.Mail.Common.Collection

        Public Sub Add(ByVal p As ValuePair)
            pArray.Add(p)
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As ValuePair
            Get
                Return CType(pArray(i), ValuePair)
            End Get
        End Property
    End Class

    Public Class BodyStructurePartCollection
        Inherits MimeVex.Mail.Common.Collection

        Public Sub Add(ByVal p As BodyStructurePart)
            pArray.Add(p)
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As BodyStructurePart
            Get
                Return CType(pArray(i), BodyStructurePart)
            End Get
        End Property
    End Class

    Public Class IMAP4NoException
        Inherits Exception
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Public Sub New(ByVal s As String, ByVal e As Exception)
            MyBase.New(s, e)
        End Sub
    End Class

    Public Class IMAP4ProtocolException
        Inherits Exception
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Public Sub New(ByVal s As String, ByVal e As Exception)
            MyBase.New(s, e)
        End Sub
    End Class

    Public Class IMAP4CancelException
        Inherits Exception
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Public Sub New(ByVal s As String, ByVal e As Exception)
            MyBase.New(s, e)
        End Sub
    End Class

    ''' <summary>
    ''' Modified UTF-7 of mailbox names (RFC 3501, 5.1.3).
    ''' </summary>
    Friend Class MailboxEncoder
        Public Shared Function Encode(ByVal name As String) As String
            If name Is Nothing Then Return Nothing
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < name.Length
                Dim c As Char = name.Chars(i)
                ' "&" opens an encoded run, so a literal one is written as "&-".
                If c = "&"c Then
                    sb.Append("&-")
                    i += 1
                ElseIf AscW(c) >= &H20 AndAlso AscW(c) <= &H7E Then
                    sb.Append(c)
                    i += 1
                Else
                    Dim j As Integer = i
                    ' Takes the whole run of other characters so that it shares one base64
                    ' section.
                    Do While j < name.Length AndAlso (AscW(name.Chars(j)) < &H20 OrElse AscW(name.Chars(j)) > &H7E)
                        j += 1
                    Loop
                    ' UTF-16 big-endian bytes, base64 without "=" padding and with "," for "/":
                    ' "é" (U+00E9) gives bytes 00 E9, base64 "AOk=", written "&AOk-".
                    Dim b64 As String = Convert.ToBase64String(Encoding.BigEndianUnicode.GetBytes(name.Substring(i, j - i)))
                    sb.Append("&" & b64.TrimEnd("="c).Replace("/"c, ","c) & "-")
                    i = j
                End If
            Loop
            Return sb.ToString()
        End Function
    End Class

    Friend Class MailboxDecoder
        Public Shared Function Decode(ByVal name As String) As String
            If name Is Nothing Then Return Nothing
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < name.Length
                Dim c As Char = name.Chars(i)
                ' The first "-" after i, looked up for every character, even those that are not
                ' "&".
                Dim [end] As Integer = name.IndexOf("-"c, i + 1)
                ' An "&" with no "-" after it is copied as it is.
                If c = "&"c AndAlso [end] <> -1 Then
                    If [end] = i + 1 Then
                        sb.Append("&"c)
                    Else
                        Dim b64 As String = name.Substring(i + 1, [end] - i - 1).Replace(","c, "/"c)
                        ' Pads back to a multiple of 4: "AOk" (length 3) gets one "=", and "AOk="
                        ' decodes to U+00E9.
                        b64 = b64.PadRight(b64.Length + (4 - b64.Length Mod 4) Mod 4, "="c)
                        Try
                            sb.Append(Encoding.BigEndianUnicode.GetString(Convert.FromBase64String(b64)))
                        Catch
                            ' Invalid base64 is kept verbatim, from the "&" through the "-".
                            sb.Append(name.Substring(i, [end] - i + 1))
                        End Try
                    End If
                    ' Resumes after the "-", which is consumed in every case.
                    i = [end] + 1
                Else
                    sb.Append(c)
                    i += 1
                End If
            Loop
            Return sb.ToString()
        End Function
    End Class
End Namespace

' Shared helpers encode and decode text for URLs and XML. URL decoding reads escaped bytes as
' ISO-8859-2, and encoding emits %XX or %uXXXX escapes in the style of the browser escape()
' function. A list form joins encoded items with '&'. The XML helpers escape or restore the five
' markup characters, and encoding also drops characters that XML does not allow.
#Region "Using"
Imports System.Web
Imports System.Globalization
#End Region

Namespace Web.UI.DayPilot.Utils
Public Class Encoder

#Region "Decoding"

#Region "URL"

    ''' <summary>
    ''' Decodes a string that is encoded in 'ISO-8859-2' which mirrors the behavior of the escape() function on the client-side
    ''' </summary>
    ''' <param name="value">Value to be decoded</param>
    ''' <returns>Decoded string</returns>
    Public Shared Function UrlDecode(ByVal value As String) As String
        If (value Is Nothing) Then
            Return Nothing
        End If
        ' HttpUtility.UrlDecode also turns '+' into a space and accepts %uXXXX sequences, which
        ' pairs with the %u output of UrlEncode below.
        Dim myEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(28592) 'ISO-8859-2
        Return HttpUtility.UrlDecode(value, myEncoding)
    End Function

    Public Shared Function UrlDecodeDateTime(ByVal value As String) As DateTime
        ' CType parses the decoded text and throws InvalidCastException when it cannot be read as
        ' a date.
        Return CType(UrlDecode(value), DateTime)
    End Function


#End Region

    ''' <summary>
    ''' Named entities are replaced first, then hexadecimal references, and &amp;amp; last.
    ''' </summary>
    Public Shared Function XmlDecode(ByVal value As String) As String
        Dim result As String
        result = value.Replace("&lt;", "<")
        result = result.Replace("&gt;", ">")
        result = result.Replace("&apos;", "'")
        result = result.Replace("&quot;", """")

        'this is slow, but works
        If (result.IndexOf("&#x") <> -1) Then
            For i = 0 To result.Length - 1
                ' The bound uses the current, possibly shortened length, so a match needs six
                ' characters left from i; the loop's own limit was fixed from the length before
                ' any replacement.
                If (i <= result.Length - 6) Then
                    If (result.Substring(i, 3) = "&#x") Then
                        ' Exactly two hex digits are read, and all six characters are replaced.
                        ' For example, "&#x41;" becomes "A".
                        Dim code As String = result.Substring(i + 3, 2)
                        ' HexNumber accepts either letter case, so "4a" and "4A" both give 74.
                        Dim c As Char = Chr(CInt(Int32.Parse(code, NumberStyles.HexNumber)))
                        result = result.Substring(0, i) & c & result.Substring(i + 6)
                    End If
                End If
            Next
        End If
        ' Replacing &amp; last keeps "&amp;lt;" as the literal text "&lt;" instead of turning it
        ' into "<".
        result = result.Replace("&amp;", "&")
        Return result
    End Function
#End Region

#Region "Encoding"

#Region "URL"

    ''' <summary>
    ''' Encodes a string for transportation as URL (replaces spaces with %20 instead of +)
    ''' </summary>
    ''' <param name="value">value to be encoded</param>
    ''' <returns>encoded string</returns>
    Public Shared Function UrlEncode(ByVal value As String) As String
        ' Only letters and digits as judged by Char.IsLetterOrDigit, plus '_', '.' and '-', pass
        ' through; a space becomes %20 and every other character is escaped.
        Dim result As New System.Text.StringBuilder
        Dim stringValue() As Char = value.ToCharArray
        For i As Integer = 0 To stringValue.Length - 1
            Select Case stringValue(i)
                Case " "c
                    result.Append("%20")
                    Exit Select
                Case "_"c, "."c, "-"c
                    result.Append(stringValue(i))
                    Exit Select
                Case Else
                    ' This test runs before the 255 check, so non-ASCII letters such as 'é' or 'ž'
                    ' are appended unescaped.
                    If (Char.IsLetterOrDigit(stringValue(i))) Then
                        result.Append(stringValue(i))
                        Exit Select
                    End If
                    Dim temp As Integer = AscW(stringValue(i))
                    ' Non-letters above 255 use the %uXXXX form; for example, '€' (8364) becomes
                    ' %u20AC.
                    If (temp > 255) Then
                        result.Append("%u")
                        result.Append(temp.ToString("X4"))
                        Exit Select
                    End If


                    ' Other characters get two hex digits; for example, '&' becomes %26 and '/'
                    ' becomes %2F.
                    result.Append("%")
                    result.Append(temp.ToString("X2"))
                    Exit Select
            End Select
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Encodes each item and joins them with "&amp;"; a Nothing item is written as "".
    ''' </summary>
    Public Shared Function UrlEncode(ByVal values As ArrayList) As String
        ' For an empty list, parts(-1) is a zero-length array and the result is the empty string.
        Dim parts(values.Count - 1) As String
        For i As Integer = 0 To values.Count - 1
            If values(i) Is Nothing Then
                parts(i) = ""
            Else
                parts(i) = UrlEncode(CStr(values(i)))
            End If
        Next
        Return String.Join("&", parts)
    End Function

    Public Shared Function ToBytes(ByVal value As String) As Byte()
        ' ToBytes and ToString both use code page 28592, so a byte round trip keeps every
        ' character that this charset can hold.
        Return System.Text.ASCIIEncoding.GetEncoding(28592).GetBytes(value)
    End Function

    Public Shared Function ToString(ByVal bytes() As Byte) As String
        Return System.Text.ASCIIEncoding.GetEncoding(28592).GetString(bytes)
    End Function

#End Region

#Region "XML Encoding"

    ''' <summary>
    ''' Nothing returns Nothing; otherwise each character is checked by its Unicode category,
    ''' invalid ones are dropped and the five markup characters become entities.
    ''' </summary>
    Public Shared Function XmlEncode(ByVal value As String) As String
        If (value Is Nothing) Then
            Return Nothing
        End If

        Dim result As New System.Text.StringBuilder

        For i As Integer = 0 To value.Length - 1
            Dim c As Char = value.Chars(i)

            Select Case Char.GetUnicodeCategory(c)
                Case System.Globalization.UnicodeCategory.Control
                    Select Case AscW(c)
                        ' Tab, carriage return and line feed are the only control characters kept;
                        ' a NUL or bell character, for example, is dropped.
                        Case 9, 13, 10
                            result.Append(c)
                        Case Else
                            'nothing.. character not inserted (invalid content)
                    End Select
                ' Line and paragraph separators also fall into empty cases, so U+2028 and U+2029
                ' are dropped. Because each half of a surrogate pair is dropped too, a character
                ' outside the Basic Multilingual Plane is removed entirely.
                Case System.Globalization.UnicodeCategory.LineSeparator
                Case System.Globalization.UnicodeCategory.ParagraphSeparator
                Case System.Globalization.UnicodeCategory.Surrogate
                    'nothing.. characters not inserted (invalid content
                Case Else
                    ' These five entities are exactly the ones XmlDecode maps back.
                    Select Case AscW(c)
                        Case 60 '<
                            result.Append("&lt;")
                        Case 62 '>
                            result.Append("&gt;")
                        Case 39 ''
                            result.Append("&apos;")
                        Case 34 '"
                            result.Append("&quot;")
                        Case 38 '&
                            result.Append("&amp;")
                        Case Else
                            result.Append(c)
                    End Select
            End Select
        Next

        Return result.ToString()
    End Function

#End Region

#End Region

End Class
End Namespace

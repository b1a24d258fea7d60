Imports System.IO
Imports System.Text

Namespace Common.Dns

    ''' <summary>
    ''' Summary of DnsString
    ''' </summary>
    ''' <remarks>
    ''' <code>
    ''' The &lt;character-string&gt; is a single length octet followed by that number
    ''' of characters.  &lt;character-string&gt; is treated as binary information,
    ''' and can be up to 256 characters in length (including the length octet).
    ''' </code>
    ''' </remarks>
    Public Class DnsString

        ''' <summary>
        ''' Create an empty <see cref="DnsString"/>
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Create a <see cref="DnsString"/> by parsing it out of an existing byte array
        ''' </summary>
        ''' <param name="bytes">byte array containing the string</param>
        ''' <param name="index">current index into the byte array</param>
        ''' <param name="count">total number of bytes remaining</param>
        Public Sub New(ByVal bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
            ' The reader is used only for the length octet, and ReadByte throws
            ' EndOfStreamException when count is zero.
            Using reader As New BinaryReader(New MemoryStream(bytes, index, count))
                Dim length As Integer = reader.ReadByte()
                index += 1
                count -= 1
                ' A length octet that claims more bytes than remain is rejected instead of being
                ' read past.
                If length > count Then
                    Throw New EndOfStreamException()
                End If
                ' Each byte becomes one character. For example, {3,'a','b','c'} at index 0 with
                ' count 4 gives "abc" and leaves index 4 and count 0.
                m_text = Encoding.ASCII.GetString(bytes, index, length)
                index += length
                count -= length
            End Using
        End Sub

        ''' <summary>
        ''' Creates a byte array version of the <see cref="DnsString"/> that is suitable for 
        ''' sending to a DNS server
        ''' </summary>
        ''' <returns>The byte array representation of the <see cref="DnsString"/></returns>
        Public Function ToByteArray() As Byte()
            ' The size is one length octet plus one byte per character, so "abc" gives the 4 bytes
            ' {3,'a','b','c'}.
            Dim length As Integer = 1
            If m_text IsNot Nothing Then
                length += m_text.Length
            End If

            Dim data(length - 1) As Byte

            Using writer As New BinaryWriter(New MemoryStream(data))
                If m_text IsNot Nothing Then
                    ' Text longer than 255 characters makes CByte throw OverflowException. ASCII
                    ' encodes one byte per character, so the octet matches the bytes written.
                    writer.Write(CByte(m_text.Length))
                    writer.Write(Encoding.ASCII.GetBytes(m_text))
                Else
                    ' Nothing is written as a single zero octet, which parses back as an empty
                    ' string rather than Nothing.
                    writer.Write(CByte(0))
                End If
            End Using

            Return data
        End Function

        ''' <summary>
        ''' Creates a string version of the <see cref="DnsString"/> 
        ''' </summary>
        ''' <returns>A string version of the <see cref="DnsString"/>  object</returns>
        Public Overrides Function ToString() As String
            Return m_text
        End Function

        ''' <summary>
        ''' Get or set the string of text
        ''' </summary>
        Public Property Text() As String
            Get
                Return m_text
            End Get
            Set(ByVal value As String)
                m_text = value
            End Set
        End Property
        Private m_text As String

    End Class

End Namespace

' Decodes quoted-printable text from one stream and writes the resulting bytes to another, reading
' at most a given number of input characters.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports MimeVex.Mail.Message


Namespace Mail.Imap
	Friend Class StreamUtils

        Public Shared Function qpCopy(ByVal [to] As Stream, ByVal from As Stream, ByVal length As Long) As Long

            Try

                Dim reader As StreamReader = New StreamReader(from)
                Try
                    Dim hex As Char() = New Char(1) {}

                    ' The loop counts input characters consumed, so an escape advances i by three
                    ' in total: the equals sign plus its two hex digits.
                    For i As Integer = 0 To length - 1
                        Dim ch As Integer = reader.Read

                        If ch = Asc("=") Then

                            Dim len As Integer = reader.Read(hex, 0, 2)

                            If len < 2 Then
                                Exit For
                            End If

                            i += 2

                            ' An equals sign followed by CR is a soft line break and writes
                            ' nothing; otherwise the pair is read as hex, so =41 writes 4*16+1 =
                            ' 65.
                            If Not hex(0) = ChrW(13) Then

                                Try
                                    [to].WriteByte(CByte((Uri.FromHex(hex(0)) * 16 + Uri.FromHex(hex(1)))))
                                Catch ex As Exception When Not TypeOf ex Is IOException
                                End Try
                            End If ' end soft line break bypass

                        Else

                            [to].WriteByte(CByte(ch))

                        End If 'end not a quoted char
                    Next

                Catch ex As Exception When Not TypeOf ex Is IOException
                    ' ignore bad encodings.

                End Try

            Catch ex As Exception

                ' I/O errors get past the inner handlers and are rethrown here wrapped, as are
                ' failures creating the reader.
                Throw New OutputStreamException("Error writing to stream.", ex)
            End Try

            ' Returns 0 however much was copied.
            Return 0

        End Function 'qpCopy

    End Class

End Namespace

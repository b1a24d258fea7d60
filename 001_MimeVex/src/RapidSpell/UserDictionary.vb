Imports System.IO
Imports System.Text

Namespace RapidSpell
    ''' <summary>
    ''' The user's own words: a UTF-8 file with one word a line, created on the first Add.
    ''' </summary>
    Public Class UserDictionary

        Private _fileName As String
        Private _words As New List(Of String)
        Private _set As New HashSet(Of String)(StringComparer.Ordinal)

        Public Sub New(ByVal fileName As String)
            _fileName = fileName
            If File.Exists(fileName) Then
                For Each line As String In File.ReadAllLines(fileName, Encoding.UTF8)
                    Dim w As String = line.Trim()
                    If w <> "" AndAlso _set.Add(w) Then _words.Add(w)
                Next
            End If
        End Sub

        ''' <summary>
        ''' True when the file exists and can be written, or can be created.
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                Try
                    If File.Exists(_fileName) Then
                        Using fs As New FileStream(_fileName, FileMode.Append, FileAccess.Write)
                        End Using
                    Else
                        Using fs As New FileStream(_fileName, FileMode.CreateNew, FileAccess.Write)
                        End Using
                        File.Delete(_fileName)
                    End If
                    Return True
                Catch
                    Return False
                End Try
            End Get
        End Property

        Public ReadOnly Property FileName() As String
            Get
                Return _fileName
            End Get
        End Property

        Public ReadOnly Property Words() As List(Of String)
            Get
                Return _words
            End Get
        End Property

        ''' <summary>
        ''' A listed word, also in capitalised or upper case when it is listed in lower case.
        ''' </summary>
        Public Function Contains(ByVal word As String) As Boolean
            If _set.Contains(word) Then Return True
            Dim lower As String = word.ToLower()
            If lower <> word AndAlso _set.Contains(lower) Then
                Return word = word.ToUpper() OrElse word.Substring(1) = lower.Substring(1)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Appends the word to the file (creating it); a word already listed is not repeated.
        ''' </summary>
        Public Sub Add(ByVal word As String)
            If word Is Nothing Then Return
            word = word.Trim()
            If word = "" OrElse _set.Contains(word) Then Return
            File.AppendAllText(_fileName, word & vbLf, New UTF8Encoding(False))
            _set.Add(word)
            _words.Add(word)
        End Sub
    End Class
End Namespace

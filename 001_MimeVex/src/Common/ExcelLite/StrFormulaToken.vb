' String-constant formula operand with token code &H17. Read takes a character count, a flag byte
' and the text from the token bytes. DelayInitialize takes the text directly and sets the flag
' true. ConvertToBytes always writes flag 1 with two bytes per character, and Size reports the
' length from the flag.
Imports System.Text

Namespace Common.ExcelLite
    Friend Class StrFormulaToken
        Inherits FormulaToken
        ' Fields
        Public Const StartMark As Char = """"c
        Private _isCompressed As Boolean
        Private _value As String

        ' Methods
        Public Sub New()
            MyBase.New(CType(&H17, FormulaTokenCode), 9, FormulaTokenType.Operand)
        End Sub

        Public Overrides Function ConvertToBytes() As Byte()
            ' The length is one code byte, one count byte, one flag byte and two bytes per UTF-16
            ' character, so "ab" gives 3 + 4 = 7 bytes. _value must already be set by Read or
            ' DelayInitialize.
            Dim destinationArray As Byte() = New Byte(Me._value.Length * 2 + 2 + 1 - 1) {}
            destinationArray(0) = Me.Code
            ' CByte throws OverflowException for strings longer than 255 characters.
            destinationArray(1) = CByte(Me._value.Length)
            destinationArray(2) = 1
            Encoding.Unicode.GetBytes(Me._value).CopyTo(destinationArray, 3)
            Return destinationArray
        End Function

        Public Overrides Sub DelayInitialize(ByVal data As Object())
            Me._value = DirectCast(data(0), String)
            Me._isCompressed = True
        End Sub

        Public Overrides Sub Read(ByVal rpnBytes As Byte(), ByVal startIndex As Integer)
            ' The count byte comes first and the flag byte second, so the text starts at
            ' startIndex + 2.
            Me._isCompressed = (rpnBytes(startIndex + 1) = 1)
            Dim nChars As Byte = rpnBytes(startIndex)
            Me._value = Utilities.ReadString(Me._isCompressed, rpnBytes, (startIndex + 2), nChars)
        End Sub

        Public Overrides Function ToString() As String
            Return _value
        End Function

        ' Properties
        Public ReadOnly Property IsCompressed As Boolean
            Get
                Return Me._isCompressed
            End Get
        End Property

        Public Overrides ReadOnly Property Size As Integer
            Get
                Dim num As Integer = Me._value.Length
                ' With _isCompressed true, each character counts as two bytes, so after
                ' DelayInitialize this matches the ConvertToBytes length. "ab" gives 7, or 5 when
                ' it was read with a flag other than 1.
                If Not Me._isCompressed Then
                    Return (num + 2 + 1)
                End If
                Return (num * 2 + 2 + 1)
            End Get
        End Property

        Public ReadOnly Property Value As String
            Get
                Return Me._value
            End Get
        End Property
    End Class
End Namespace

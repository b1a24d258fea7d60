' Formula token for control codes whose operand is either three raw option bytes, for code &H19,
' or a row and a column stored as two UInt16 values. Read fills one form or the other, and
' ConvertToBytes writes the same form back from offset 1 of the base array. Size reports 4 or 5
' bytes to match.
Namespace Common.ExcelLite
    Friend Class ControlFormulaToken
        Inherits FormulaToken
        ' Fields
        Private _column As UShort
        ''' <summary>
        ''' This is set only by Read for code &amp;H19. When it is non-null it takes precedence over
        ''' _row and _column in ConvertToBytes.
        ''' </summary>
        Private options As Byte()
        Private _row As UShort

        ' Methods
        Public Sub New(ByVal code As FormulaTokenCode)
            MyBase.New(code, 5, FormulaTokenType.Control)
        End Sub


        Public Overrides Function ConvertToBytes() As Byte()
            Dim rpnBytes As Byte() = MyBase.ConvertToBytes
            If (Not Me.options Is Nothing) Then
                Me.options.CopyTo(rpnBytes, 1)
            Else
                BitConverter.GetBytes(Me._row).CopyTo(rpnBytes, 1)
                BitConverter.GetBytes(Me.Column).CopyTo(rpnBytes, 3)
            End If
            Return rpnBytes
        End Function

        Public Overrides Sub Read(ByVal rpnBytes As Byte(), ByVal startIndex As Integer)
            ' The operand bytes begin at startIndex. Code &H19 has three option bytes, and every
            ' other code has row then column.
            If (Me.Code = &H19) Then
                Me.options = New Byte() {rpnBytes(startIndex), rpnBytes((startIndex + 1)), rpnBytes((startIndex + 2))}
            Else
                Me._row = BitConverter.ToUInt16(rpnBytes, startIndex)
                Me._column = BitConverter.ToUInt16(rpnBytes, (startIndex + 2))
            End If
        End Sub

        ' Properties
        Public ReadOnly Property Column As UShort
            Get
                Return Me._column
            End Get
        End Property

        Public ReadOnly Property Row As UShort
            Get
                Return Me._row
            End Get
        End Property

        Public Overrides ReadOnly Property Size As Integer
            Get
                ' One code byte plus three option bytes gives 4. One code byte plus two UInt16
                ' values gives 5, the size passed to the base constructor.
                If (Me.Code = &H19) Then
                    Return 4
                End If
                Return 5
            End Get
        End Property
    End Class

End Namespace

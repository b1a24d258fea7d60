' An operand formula token with fixed code 22 and size 1 that renders as empty text.
Namespace Common.ExcelLite
    Friend Class MissArgFormulaToken
        Inherits FormulaToken

        Public Sub New()
            MyBase.New(CType(22, FormulaTokenCode), 1, FormulaTokenType.Operand)
        End Sub


        Public Overrides Function ToString() As String
            Return String.Empty
        End Function

    End Class
End Namespace

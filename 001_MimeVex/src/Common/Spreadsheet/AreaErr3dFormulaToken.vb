' A 3D area formula token whose reference is invalid, shown as "#REF" but otherwise behaving like
' its base token.
Namespace Common.Spreadsheet
    Friend Class AreaErr3dFormulaToken
        Inherits Area3dFormulaToken
        Public Sub New(ByVal code As FormulaTokenCode)
            MyBase.New(code)
        End Sub

        Public Overrides Function ToString() As String
            Return "#REF"
        End Function
    End Class
End Namespace

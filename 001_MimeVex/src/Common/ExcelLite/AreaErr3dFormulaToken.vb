' A 3D area formula token that keeps the base token's code but always renders as the text #REF.
Namespace Common.ExcelLite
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

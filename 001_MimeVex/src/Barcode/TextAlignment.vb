Namespace Barcode
	''' <summary>
	''' This Enum will specified from which side will the text be placed when the text is too long to display inside the Barcode
	''' </summary>
	''' <remarks>
	''' The length of the text is determined by X-Dimension
	''' And the text and the bar code will keep their original size
	''' </remarks>
	Public Enum TextAlignment
		''' <summary>
		''' Align_Left is 0, so it is the value held by an unset field of this type.
		''' </summary>
		Align_Left
		Align_Center
		Align_Right
	End Enum

End Namespace

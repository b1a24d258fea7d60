Namespace Barcode

	''' <summary>
	''' The value times 90 gives the clockwise angle; for example, Clockwise_270_Degree is 3.
	''' </summary>
	Public Enum Rotation

		''' <summary>
		''' Rotate zero degree clockwise
		''' </summary>
		Clockwise_Zero_Degree
		'Rotate 90 degree clockwise
		Clockwise_90_Degree
		'Rotate 180 degree clocwise
		Clockwise_180_Degree
		'Rotate 270 degree clockwise
		Clockwise_270_Degree

	End Enum
End Namespace

''' <summary>
''' Indicates the resizing style applied to the combobox
''' </summary>
Public Enum ComboBoxResizingStyle
	''' <summary>
	''' Live is 0, so it is the value held by an unset field of this type.
	''' </summary>
	Live
	Outline
End Enum

''' <summary>
''' Indicates the resizing mode applied to the combobox
''' </summary>
Public Enum ComboBoxResizingMode
	''' <summary>
	''' Off is 0, so an unset field of this type means no resizing.
	''' </summary>
	Off
	Corner
	Bottom
End Enum

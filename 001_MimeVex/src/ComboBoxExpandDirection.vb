''' <summary>
''' Indicates the direction in which to expand
''' </summary>
Public Enum ComboBoxExpandDirection
	''' <summary>
	''' Down is 0, so it is the value an unset field of this type holds.
	''' </summary>
	Down
	Up
End Enum

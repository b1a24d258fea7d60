Namespace Barcode.DataMatrix
''' <summary>
''' mdAscii is 0, so it is the value held by an unset field of this type.
''' </summary>
Public Enum enumMode
	''' <summary>
	''' Regard the text as an ASCII text.
	''' </summary>
	mdAscii
	''' <summary>
	''' Regard the text as a capital-letters-only text.
	''' </summary>
	mdC40
	''' <summary>
	''' Regard the text as a lower case text
	''' </summary>
	mdText
	''' <summary>
	''' Text is encoded with Base256 codeset
	''' </summary>
	mdBase256
End Enum
End Namespace

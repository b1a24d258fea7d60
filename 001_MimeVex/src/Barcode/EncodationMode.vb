Namespace Barcode

	''' <summary>
	''' E_AUTO is 0, and the rest follow declaration order up to E_BASE256 at 6.
	''' </summary>
	Public Enum EncodationMode
		'Note: this is not the same as EncodeMode property of BarCode
		E_AUTO
		E_ASCII
		E_C40
		E_TEXT
		E_X12
		E_EDIFACT
		E_BASE256
	End Enum

End Namespace

' Lists barcode symbologies. PDF417 is pinned at 20, so DataMatrix is 21 and values 16 to 19 stay
' unassigned.
Namespace Barcode

	Public Enum Symbology
		Code39
		Code39ASCII
		Code93
		UPCA
		EAN13
		EAN8
		UPCE
		BookLand
		Code128
		UCC128
		Code25
		I25
		Code11
		Codabar
		MSI
		Postnet
		PDF417 = 20
		DataMatrix
	End Enum

End Namespace

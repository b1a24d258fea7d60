' Lists three PDF417 border styles: no border, dashed, or solid.
Namespace Barcode.PDF417
	
	Public Enum enumBorderStyle
		bsNoBorder
		bsDashBorder
		bsSolidBorder
	End Enum
End Namespace

Namespace Barcode.QRCode
	''' <summary>
	''' Values follow declaration order, from lvL 0 to lvH 3, rising with recovery.
	''' </summary>
	Public Enum enumLevel
		
		''' Error Correction Level "L" can recover approximately 7% of data loss.
		lvL
		
		''' Error Correction Level "M" can recover approximately 15% of data loss.
		lvM
		
		''' Error Correction Level "Q" can recover up to 25% of data loss.
		lvQ
		
		''' Error Correction Level "H" can recover up to 30% of data loss.
		lvH
	End Enum
End Namespace

Namespace Web.UI.Barcodes
	''' <summary>
	''' UPC-E symbol followed by a five-digit add-on. The main part uses the UPCE tables and check
	''' character, and the add-on uses the EANUPC tables.
	''' </summary>
	Friend Class [UPCE_5]
		Inherits BarcodeSpec

		Public Sub New()
			' Barcode name
			bdType = BarcodeType.UPCE_5
			bdTypeName = "UPC-E + 5"

			' bdStyle
			bdStyle = 3742UI

			' Number of distinctly thick bars
			bdLongBars = 3

			' Char bit number, which may change from character to character
			bdCharBitNum = 7

			' As 7 bit character UPC EAN in two charsets
			bdCharNum = 10
			bdTextLen = 8

			bdCentralCharInd = 0

			'-----------------------------------------------------------
			' Bar extension values
			bdBarExtNum = 1
			bdBarExt = New Byte(3) {}
			bdBarExt(0) = CByte(1)

			' Barcode space extension
			bdSpaceExtNum = 1
			bdSpaceExt = New Byte(3) {}
			bdSpaceExt(0) = CByte(1)

			' No extension to intercharacters space
			bdInterCharExt = 0

			' Margins of graphic contents
			bdLeftMargin = 9

			' Above/bellow contents
			bdTopMargin = 1
			bdRightMargin = 1 + 4
			bdBottomMargin = 1
			bdCentralMargin = 7

			' Character sets, each array is for one code characters set variant
			Dim charsets As CharDef()()
			ReDim charsets(2)
			charsets(0) = UPCE._chardef_upcea
			charsets(1) = UPCE._chardef_upceb
			bdCharset = charsets

			' Selection of character sets
			bdCharsetSel = UPCE._upce_sel

			'-------------------------  Add-on 5
			bdStyle2 = 206UI

			' The add-on holds five characters and uses the _chardef_add2a and _chardef_add2b
			' tables, with _add5_sel choosing between them.
			bdTextLen2 = 5

			Dim charsets2 As CharDef()()
			ReDim charsets2(2)
			charsets2(0) = EANUPC._chardef_add2a
			charsets2(1) = EANUPC._chardef_add2b
			bdCharset2 = charsets2
			bdCharsetSel2 = EANUPC._add5_sel
		End Sub

		Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef
			Return UPCE.s_CalcCharDef(aaABC, aCharsetSel, text, ind)
		End Function
		''' <summary>
		''' Add-on characters are resolved by the five-digit add-on routine, not the UPC-E one.
		''' </summary>
		Public Overrides Function CalcCharDef2(ByVal aaABC As CharDef()(), ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef
			Return EANUPC.s_CalcAdd5CharDef(aaABC, aCharsetSel, text, ind)
		End Function
		Public Overrides Function CalcCheckChar(ByVal acText() As Char, ByVal cc As Integer) As Char
			Return UPCE.s_CalcCheckChar(acText, cc)
		End Function
	End Class
End Namespace

' Lists MaxiCode modes 2 through 5, where mdMode2 has value 0.
Namespace Barcode.MaxiCode
	Public Enum enumMode
		mdMode2
		mdMode3
		mdMode4
		mdMode5
	End Enum
End Namespace

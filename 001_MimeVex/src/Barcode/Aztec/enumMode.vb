Namespace Barcode.Aztec
	''' <summary>
	''' mdAuto is 0, so it is the value an unset field of this type holds.
	''' </summary>
	Public Enum enumMode
		''' <summary>
		''' Automatically select the encoding.
		''' </summary>
		mdAuto
        ''' <summary>
        ''' All data is encoded as binary. It is not possible to produce smaller Aztec Code with any other form of encoding.
        ''' </summary>
		mdBinary	
	End Enum
End Namespace

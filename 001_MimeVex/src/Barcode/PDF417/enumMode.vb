Namespace Barcode.PDF417
	''' <summary>
	''' mdBinary is 0 and so is the value of an unset field, even though mdAuto is declared last as
	''' 2.
	''' </summary>
	Public Enum enumMode
		''' <summary>
		''' In Binary mode, it assumes that little compression will take place due to random data, and selects the most compact method of representing the data. Each symbol character encodes six data bytes.
		''' </summary>
		mdBinary
        ''' <summary>
        ''' In Text mode, the compaction process is slow because it looks at every character to determine best compaction method. See Text formatting of data.
        ''' </summary>
		mdText
        ''' <summary>
        ''' In Auto mode, PDF Encoding software will attempt to encode by starting out in text mode, and then falling back to binary mode if less compaction is achieved.
        ''' </summary>
		mdAuto
	End Enum
End Namespace

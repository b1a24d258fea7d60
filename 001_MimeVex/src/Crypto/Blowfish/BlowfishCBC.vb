' Adds cipher-block chaining to the Blowfish block operations, holding the 64-bit chaining value
' as two 32-bit halves. Each Encrypt or Decrypt call transforms one block in place and advances
' that state, so blocks must be passed in sequence.
Namespace Crypto.Blowfish
''' <summary>
''' this class implements Cipher-Block_Chaining Mode for blowfish alg.
''' </summary>
Friend NotInheritable Class BlowfishCBC
	Inherits Blowfish

	Public Sub New(ByVal key As Byte(), ByVal iv As Byte())
		MyBase.New(key)
		Me.Iv = iv
	End Sub

	Private _unsignedIvHigh As UInt32, _unsignedIvLow As UInt32

	Public Overloads Overrides Sub Decrypt(ByRef unsignedHighRef As UInt32, ByRef unsignedLowRef As UInt32)
		' Copies the incoming ciphertext first, since the base call overwrites it and it becomes
		' the next block's chaining value.
		Dim ivHigh As UInt32 = unsignedHighRef, ivLow As UInt32 = unsignedLowRef
		MyBase.Decrypt(unsignedHighRef, unsignedLowRef)
		unsignedHighRef = unsignedHighRef Xor Me._unsignedIvHigh
		unsignedLowRef = unsignedLowRef Xor Me._unsignedIvLow

		Me._unsignedIvHigh = ivHigh
		Me._unsignedIvLow = ivLow
	End Sub

	Public Overloads Overrides Sub Dispose()
		MyBase.Dispose()
		' Zeroes the chaining value after the base cleanup.
		Me._unsignedIvLow = 0UI
		Me._unsignedIvHigh = Me._unsignedIvLow
	End Sub

	Public Overloads Overrides Sub Encrypt(ByRef unsignedHighRef As UInt32, ByRef unsignedLowRef As UInt32)
		unsignedHighRef = unsignedHighRef Xor Me._unsignedIvHigh
		unsignedLowRef = unsignedLowRef Xor Me._unsignedIvLow
		MyBase.BaseEncrypt(unsignedHighRef, unsignedLowRef)

		' The ciphertext just produced is XORed into the next plaintext block.
		Me._unsignedIvHigh = unsignedHighRef
		Me._unsignedIvLow = unsignedLowRef
	End Sub

	Public Property Iv() As Byte()
		Get
			Dim bytes As Byte() = New Byte(7) {}
			bytes(0) = CByte((Me._unsignedIvHigh >> 24) And &HFFUI)
			bytes(1) = CByte((Me._unsignedIvHigh >> 16) And &HFFUI)
			bytes(2) = CByte((Me._unsignedIvHigh >> 8) And &HFFUI)
			bytes(3) = CByte(Me._unsignedIvHigh And &HFFUI)
			bytes(4) = CByte((Me._unsignedIvLow >> 24) And &HFFUI)
			bytes(5) = CByte((Me._unsignedIvLow >> 16) And &HFFUI)
			bytes(6) = CByte((Me._unsignedIvLow >> 8) And &HFFUI)
			bytes(7) = CByte(Me._unsignedIvLow And &HFFUI)
			Return bytes
		End Get
		Set(ByVal value As Byte())
			' Packs bytes big-endian, so bytes 01 to 08 give high &H01020304 and low &H05060708;
			' arrays shorter than eight bytes throw.
			Me._unsignedIvHigh = CUInt(value(0)) << 24 Or CUInt(value(1)) << 16 Or CUInt(value(2)) << 8 Or CUInt(value(3))
			Me._unsignedIvLow = CUInt(value(4)) << 24 Or CUInt(value(5)) << 16 Or CUInt(value(6)) << 8 Or CUInt(value(7))
		End Set
	End Property
End Class
End Namespace

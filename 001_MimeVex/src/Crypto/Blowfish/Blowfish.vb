Imports System.Security.Cryptography
Imports Org.BouncyCastle.Crypto.Engines
Imports Org.BouncyCastle.Crypto.Parameters

Namespace Crypto.Blowfish
    ''' <summary>
    ''' Blowfish in ECB mode on one 64-bit block held as two big-endian words. The cipher itself is
    ''' BouncyCastle's BlowfishEngine.
    ''' </summary>
    Friend Class Blowfish

        ''' <summary>
        ''' BlowfishEngine fixes its direction in Init, so one engine is kept for each direction,
        ''' both from the same key.
        ''' </summary>
        Private _encryptor As BlowfishEngine
        Private _decryptor As BlowfishEngine

        Public Sub New(ByVal key As Byte())
            _encryptor = New BlowfishEngine()
            _encryptor.Init(True, New KeyParameter(key))
            _decryptor = New BlowfishEngine()
            _decryptor.Init(False, New KeyParameter(key))
        End Sub

        ''' <summary>
        ''' hi fills block bytes 0 to 3 and lo bytes 4 to 7, most significant byte first; hi
        ''' &amp;H01020304 gives bytes 01 02 03 04. The result is unpacked the same way.
        ''' </summary>
        Private Shared Sub Process(ByVal engine As BlowfishEngine, ByRef hi As UInt32, ByRef lo As UInt32)
            Dim block(7) As Byte
            For i As Integer = 0 To 3
                block(i) = CByte((hi >> (24 - 8 * i)) And &HFFUI)
                block(4 + i) = CByte((lo >> (24 - 8 * i)) And &HFFUI)
            Next
            ' The engine reads and writes the same array, so one 8-byte buffer serves as both
            ' input and output.
            engine.ProcessBlock(block, 0, block, 0)
            hi = CUInt(block(0)) << 24 Or CUInt(block(1)) << 16 Or CUInt(block(2)) << 8 Or CUInt(block(3))
            lo = CUInt(block(4)) << 24 Or CUInt(block(5)) << 16 Or CUInt(block(6)) << 8 Or CUInt(block(7))
        End Sub

        ''' <summary>
        ''' Not overridable, so a derived cipher that overrides Encrypt can still reach the plain
        ''' single-block step.
        ''' </summary>
        Public Sub BaseEncrypt(ByRef hi As UInt32, ByRef lo As UInt32)
            Process(_encryptor, hi, lo)
        End Sub

        Public Overridable Sub Encrypt(ByRef hi As UInt32, ByRef lo As UInt32)
            BaseEncrypt(hi, lo)
        End Sub

        Public Overridable Sub Decrypt(ByRef hi As UInt32, ByRef lo As UInt32)
            Process(_decryptor, hi, lo)
        End Sub

        ''' <summary>
        ''' Only the engine references are dropped; calling Encrypt or Decrypt afterwards fails.
        ''' </summary>
        Public Overridable Sub Dispose()
            _encryptor = Nothing
            _decryptor = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Blowfish as a SymmetricAlgorithm: 40 to 448 bit keys, 64-bit blocks, CBC or ECB.
    ''' </summary>
    Friend Class BlowfishAlgorithm
        Inherits SymmetricAlgorithm

        Public Sub New()
            ' Keys from 40 to 448 bits in 8-bit steps, that is 5 to 56 bytes.
            LegalKeySizesValue = New KeySizes() {New KeySizes(40, 448, 8)}
            LegalBlockSizesValue = New KeySizes() {New KeySizes(64, 64, 0)}
            BlockSizeValue = 64
            FeedbackSizeValue = 64
            ' The default size is 128 bits, so GenerateKey makes a 16-byte key unless KeySize is
            ' changed first.
            KeySizeValue = 128
            ModeValue = CipherMode.CBC
            PaddingValue = PaddingMode.PKCS7
        End Sub

        Public Overrides Sub GenerateKey()
            ' KeySizeValue \ 8 - 1 is the upper bound; 128 bits gives indexes 0 to 15, sixteen
            ' bytes.
            Dim key(KeySizeValue \ 8 - 1) As Byte
            Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
                rng.GetBytes(key)
            End Using
            KeyValue = key
        End Sub

        Public Overrides Sub GenerateIV()
            ' The IV is one 8-byte block.
            Dim iv(7) As Byte
            Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
                rng.GetBytes(iv)
            End Using
            IVValue = iv
        End Sub

        Public Overrides Function CreateEncryptor(ByVal rgbKey As Byte(), ByVal rgbIV As Byte()) As ICryptoTransform
            ' Padding is read when the transform is created; changing it later leaves existing
            ' transforms as they are.
            Return New BlowfishTransform(CreateCipher(rgbKey, rgbIV), True, Padding)
        End Function

        Public Overrides Function CreateDecryptor(ByVal rgbKey As Byte(), ByVal rgbIV As Byte()) As ICryptoTransform
            Return New BlowfishTransform(CreateCipher(rgbKey, rgbIV), False, Padding)
        End Function

        Private Function CreateCipher(ByVal key As Byte(), ByVal iv As Byte()) As Blowfish
            ' CBC gets the chaining subclass, ECB the bare cipher, and every other mode throws.
            If Mode = CipherMode.CBC Then Return New BlowfishCBC(key, iv)
            If Mode = CipherMode.ECB Then Return New Blowfish(key)
            Throw New CryptographicException("Blowfish supports CBC and ECB only.")
        End Function
    End Class

    ''' <summary>
    ''' Runs a Blowfish cipher over 8-byte blocks. The decryptor holds the last block back until
    ''' TransformFinalBlock, where the padding is removed.
    ''' </summary>
    Friend Class BlowfishTransform
        Implements ICryptoTransform

        Private Const BlockLength As Integer = 8
        Private _cipher As Blowfish
        Private _encrypting As Boolean
        Private _padding As PaddingMode
        ''' <summary>
        ''' Used only when decrypting with padding: the last block seen so far, kept until it is
        ''' known whether it holds the padding.
        ''' </summary>
        Private _heldBack As Byte()

        Public Sub New(ByVal cipher As Blowfish, ByVal encrypting As Boolean, ByVal padding As PaddingMode)
            _cipher = cipher
            _encrypting = encrypting
            _padding = padding
        End Sub

        Private Sub ProcessBlocks(ByVal input As Byte(), ByVal inputOffset As Integer, ByVal count As Integer, ByVal output As Byte(), ByVal outputOffset As Integer)
            ' Each 8 bytes become hi and lo with the same big-endian packing as Blowfish.Process;
            ' count is taken as a multiple of 8.
            For i As Integer = 0 To count - 1 Step BlockLength
                Dim p As Integer = inputOffset + i
                Dim hi As UInt32 = CUInt(input(p)) << 24 Or CUInt(input(p + 1)) << 16 Or CUInt(input(p + 2)) << 8 Or CUInt(input(p + 3))
                Dim lo As UInt32 = CUInt(input(p + 4)) << 24 Or CUInt(input(p + 5)) << 16 Or CUInt(input(p + 6)) << 8 Or CUInt(input(p + 7))
                If _encrypting Then _cipher.Encrypt(hi, lo) Else _cipher.Decrypt(hi, lo)
                Dim q As Integer = outputOffset + i
                For k As Integer = 0 To 3
                    output(q + k) = CByte((hi >> (24 - 8 * k)) And &HFFUI)
                    output(q + 4 + k) = CByte((lo >> (24 - 8 * k)) And &HFFUI)
                Next
            Next
        End Sub

        Public Function TransformBlock(ByVal inputBuffer As Byte(), ByVal inputOffset As Integer, ByVal inputCount As Integer, ByVal outputBuffer As Byte(), ByVal outputOffset As Integer) As Integer Implements ICryptoTransform.TransformBlock
            ' When encrypting, or when there is no padding to strip, blocks go straight through
            ' and every input byte is returned.
            If _encrypting OrElse _padding = PaddingMode.None Then
                ProcessBlocks(inputBuffer, inputOffset, inputCount, outputBuffer, outputOffset)
                Return inputCount
            End If
            ' data is the held block plus the new input. On a first call with 16 bytes, ready is 8
            ' and 8 are held; on a second with 16, data is 24, ready is 16 and 8 are held again.
            Dim data(If(_heldBack Is Nothing, 0, BlockLength) + inputCount - 1) As Byte
            Dim held As Integer = 0
            If _heldBack IsNot Nothing Then
                Buffer.BlockCopy(_heldBack, 0, data, 0, BlockLength)
                held = BlockLength
            End If
            Buffer.BlockCopy(inputBuffer, inputOffset, data, held, inputCount)
            Dim ready As Integer = data.Length - BlockLength
            _heldBack = New Byte(BlockLength - 1) {}
            Buffer.BlockCopy(data, ready, _heldBack, 0, BlockLength)
            ' The return value counts only the bytes written, which can be fewer than inputCount.
            ProcessBlocks(data, 0, ready, outputBuffer, outputOffset)
            Return ready
        End Function

        Public Function TransformFinalBlock(ByVal inputBuffer As Byte(), ByVal inputOffset As Integer, ByVal inputCount As Integer) As Byte() Implements ICryptoTransform.TransformFinalBlock
            If _encrypting Then
                ' 13 bytes give 8 - 5 = 3 pad bytes; a whole number of blocks, such as 16 bytes,
                ' gives a full extra block of 8.
                Dim padLength As Integer = BlockLength - inputCount Mod BlockLength
                ' With None, or with Zeros when the input already fills whole blocks, no padding
                ' is added.
                If _padding = PaddingMode.None OrElse (_padding = PaddingMode.Zeros AndAlso inputCount Mod BlockLength = 0) Then padLength = 0
                Dim data(inputCount + padLength - 1) As Byte
                Buffer.BlockCopy(inputBuffer, inputOffset, data, 0, inputCount)
                For i As Integer = inputCount To data.Length - 1
                    ' PKCS7 sets every pad byte to the pad length, ANSIX923 only the last one, and
                    ' the rest stay zero from the array allocation.
                    If _padding = PaddingMode.PKCS7 Then data(i) = CByte(padLength)
                    If _padding = PaddingMode.ANSIX923 AndAlso i = data.Length - 1 Then data(i) = CByte(padLength)
                Next
                If data.Length Mod BlockLength <> 0 Then Throw New CryptographicException("The data is not a whole number of blocks.")
                ' Encrypted in place; the padded array is the result.
                ProcessBlocks(data, 0, data.Length, data, 0)
                Return data
            End If

            ' The block held back by TransformBlock comes before the remaining input, so the
            ' padding is in the last block of all.
            Dim all(If(_heldBack Is Nothing, 0, BlockLength) + inputCount - 1) As Byte
            Dim held As Integer = 0
            If _heldBack IsNot Nothing Then
                Buffer.BlockCopy(_heldBack, 0, all, 0, BlockLength)
                held = BlockLength
            End If
            ' The held block is cleared once it has been taken into the final data.
            _heldBack = Nothing
            Buffer.BlockCopy(inputBuffer, inputOffset, all, held, inputCount)
            If all.Length Mod BlockLength <> 0 Then Throw New CryptographicException("The data is not a whole number of blocks.")
            ProcessBlocks(all, 0, all.Length, all, 0)
            Dim length As Integer = all.Length
            ' Only these modes store the pad length in the last byte; None and Zeros keep every
            ' decrypted byte.
            If length > 0 AndAlso (_padding = PaddingMode.PKCS7 OrElse _padding = PaddingMode.ANSIX923 OrElse _padding = PaddingMode.ISO10126) Then
                ' A last byte of 3 removes 3 bytes; under PKCS7 each of those bytes must also be
                ' 3, otherwise the data is rejected.
                Dim pad As Integer = all(length - 1)
                If pad < 1 OrElse pad > BlockLength Then Throw New CryptographicException("Padding is invalid and cannot be removed.")
                If _padding = PaddingMode.PKCS7 Then
                    For i As Integer = length - pad To length - 1
                        If all(i) <> pad Then Throw New CryptographicException("Padding is invalid and cannot be removed.")
                    Next
                End If
                length -= pad
            End If
            ' An input with nothing left after the padding gives an empty array.
            Dim result(length - 1) As Byte
            Buffer.BlockCopy(all, 0, result, 0, length)
            Return result
        End Function

        Public ReadOnly Property CanReuseTransform() As Boolean Implements ICryptoTransform.CanReuseTransform
            Get
                ' Callers must create a new transform for each message.
                Return False
            End Get
        End Property

        Public ReadOnly Property CanTransformMultipleBlocks() As Boolean Implements ICryptoTransform.CanTransformMultipleBlocks
            Get
                ' TransformBlock accepts any whole number of 8-byte blocks in one call.
                Return True
            End Get
        End Property

        Public ReadOnly Property InputBlockSize() As Integer Implements ICryptoTransform.InputBlockSize
            Get
                Return BlockLength
            End Get
        End Property

        Public ReadOnly Property OutputBlockSize() As Integer Implements ICryptoTransform.OutputBlockSize
            Get
                Return BlockLength
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Disposing the transform also disposes its cipher, so that cipher must not be shared
            ' with another transform.
            _cipher.Dispose()
        End Sub
    End Class
End Namespace

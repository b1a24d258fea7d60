Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Namespace Common
''' <summary>
''' Inputs and outputs are properties, not parameters. Set InputString or the file paths, plus
''' EncryptKey or DecryptKey, call a method, then read OutString or the output file. Each DES method
''' catches exceptions raised inside its Try and stores the exception text in NoteMessage.
''' </summary>
Public Class DESSecurity
    ''' <summary>
    ''' 输入源字符串
    ''' </summary>
    ''' <remarks>DES加密前的字符串与解密处理后的字符串</remarks>
    Private _inputString As String

    Public Property InputString() As String
        Get
            Return _inputString
        End Get
        Set(ByVal value As String)
            _inputString = value
        End Set
    End Property
    ''' <summary>
    ''' 输出结果
    ''' </summary>
    ''' <remarks>DES加密后的字符串与解密前的字符串</remarks>
    Private _outString As String

    ''' <summary>
    ''' Written only on success, with Base64 cipher text, decrypted text or the MD5 Sub's result. A
    ''' failed call leaves the previous value in place.
    ''' </summary>
    Public Property OutString() As String
        Get
            Return _outString
        End Get
        Set(ByVal value As String)
            _outString = value
        End Set
    End Property
    ''' <summary>
    '''  加密文件源路径
    ''' </summary>
    Private _inputFilePath As String

    Public Property InputFilePath() As String
        Get
            Return _inputFilePath
        End Get
        Set(ByVal value As String)
            _inputFilePath = value
        End Set
    End Property
    ''' <summary>
    ''' 加密文件目标路径
    ''' </summary>
    Private _outFilePath As String

    Public Property OutFilePath() As String
        Get
            Return _outFilePath
        End Get
        Set(ByVal value As String)
            _outFilePath = value
        End Set
    End Property
    ''' <summary>
    ''' Only the first 8 characters are used. A shorter key makes Substring throw. Characters that
    ''' take more than one byte in UTF-8 give a key longer than the 8 bytes DES accepts. Both cases
    ''' end up in NoteMessage.
    ''' </summary>
    Private _encryptKey As String

    Public Property EncryptKey() As String
        Get
            Return _encryptKey
        End Get
        Set(ByVal value As String)
            _encryptKey = value
        End Set
    End Property
    Private _decryptKey As String

    Public Property DecryptKey() As String
        Get
            Return _decryptKey
        End Get
        Set(ByVal value As String)
            _decryptKey = value
        End Set
    End Property
    ''' <summary>
    ''' Set from the exception message by the DES methods. A successful call does not clear it, so
    ''' it may hold a message left by an earlier call.
    ''' </summary>
    Private _noteMessage As String
    ''' <summary>
    ''' 返回错误消息
    ''' </summary>
    Public Property NoteMessage() As String
        Get
            Return _noteMessage
        End Get
        Set(ByVal value As String)
            _noteMessage = value
        End Set
    End Property
    ''' <summary>
    ''' 字符串加密
    ''' </summary>
    ''' <remarks>加密结果存储于OutString属性上</remarks>
    Sub DesEncrypt()
        Dim Key() As Byte = Nothing
        ' The IV is the 8 ASCII bytes of a fixed literal, which matches DES's 8-byte block. All
        ' four DES methods use the same IV, so decrypting anywhere else needs this same IV.
        Dim IV() As Byte = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
        Try
            Key = System.Text.Encoding.UTF8.GetBytes(_encryptKey.Substring(0, 8))
            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray() As Byte
            inputByteArray = Encoding.UTF8.GetBytes(_inputString)
            Dim ms As New MemoryStream()
            ' The provider's default CBC mode with PKCS7 padding makes the cipher text whole
            ' 8-byte blocks. For example, 5 input bytes become 8 bytes (12 Base64 characters), and
            ' exactly 8 bytes become 16 bytes (24 characters), because a full padding block is
            ' added.
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(Key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' Writes the padded last block; reading ms before this would miss it.
            cs.FlushFinalBlock()
            _outString = Convert.ToBase64String(ms.ToArray())
        Catch ex As Exception

            _noteMessage = ex.Message
        End Try
    End Sub

    Sub DesDecrypt()
        Dim Key() As Byte = Nothing
        Dim IV() As Byte = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
        ' This allocation runs before the Try, so a Nothing InputString throws to the caller
        ' instead of reaching NoteMessage. The array is replaced by the Base64 decode anyway.
        Dim inputByteArray() As Byte = New Byte(_inputString.Length - 1) {}

        Try
            Key = System.Text.Encoding.UTF8.GetBytes(_decryptKey.Substring(0, 8))
            Dim des As New DESCryptoServiceProvider()
            inputByteArray = Convert.FromBase64String(_inputString)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(Key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' Invalid Base64 has already thrown above. A wrong key or truncated cipher text
            ' usually fails here, when the padding is checked.
            cs.FlushFinalBlock()
            Dim encoding As System.Text.Encoding = New System.Text.UTF8Encoding
            _outString = encoding.GetString(ms.ToArray())
        Catch ex As Exception
            _noteMessage = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' 文件加密
    ''' </summary>
    ''' <remarks>输入文件地址，生成加密文件</remarks>
    Public Sub FileDesEncrypt()
        Dim Key() As Byte = Nothing
        Dim IV() As Byte = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
        Dim fin As FileStream = Nothing
        Dim fout As FileStream = Nothing
        Try
            Key = System.Text.Encoding.UTF8.GetBytes(_encryptKey.Substring(0, 8))
            fin = New FileStream(Me._inputFilePath, FileMode.Open, FileAccess.Read)
            ' OpenOrCreate keeps an existing file's bytes, so SetLength(0) empties the file first.
            ' Without it, a shorter output would leave old bytes at the end.
            fout = New FileStream(Me._outFilePath, FileMode.OpenOrCreate, FileAccess.Write)
            fout.SetLength(0)
            'Create variables to help with read and write.
            Dim bin() As Byte = New Byte(99) {}
            'This is intermediate storage for the encryption.
            Dim rdlen As Long = 0
            'This is the total number of bytes written.
            Dim totlen As Long = fin.Length
            'This is the total length of the input file.
            Dim len As Integer
            'This is the number of bytes to be written at a time.
            Dim des As DES = New DESCryptoServiceProvider()
            Dim encStream As New CryptoStream(fout, des.CreateEncryptor(Key, IV), CryptoStreamMode.Write)
            ' Copies 100-byte chunks until the bytes read reach the length taken at open. A
            ' 250-byte file is read as 100, 100 and 50, and the padded output is 256 bytes.
            While (rdlen < totlen)
                len = fin.Read(bin, 0, 100)
                encStream.Write(bin, 0, len)
                rdlen = rdlen + len
            End While
            ' Closing the CryptoStream writes the padded last block and also closes fout. The
            ' later Close calls, including those in Finally, do nothing more.
            encStream.Close()
            fout.Close()
            fin.Close()
        Catch ex As Exception
            ' After a failure, the output file keeps whatever was written before it.
            _noteMessage = ex.Message.ToString
        Finally
            If fout IsNot Nothing Then fout.Close()
            If fin IsNot Nothing Then fin.Close()
        End Try
    End Sub
    ''' <summary>
    ''' 文件解密
    ''' </summary>
    ''' <remarks>输入文件地址，生成解密文件</remarks>
    Public Sub FileDesDecrypt()
        Dim Key() As Byte = Nothing
        Dim IV() As Byte = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
        Dim fin As FileStream = Nothing
        Dim fout As FileStream = Nothing
        Try
            Key = System.Text.Encoding.UTF8.GetBytes(_decryptKey.Substring(0, 8))
            fin = New FileStream(Me._inputFilePath, FileMode.Open, FileAccess.Read)
            fout = New FileStream(_outFilePath, FileMode.OpenOrCreate, FileAccess.Write)
            fout.SetLength(0)
            'Create variables to help with read and write.
            Dim bin() As Byte = New Byte(99) {}
            'This is intermediate storage for the encryption.
            Dim rdlen As Long = 0
            'This is the total number of bytes written.
            Dim totlen As Long = fin.Length
            'This is the total length of the input file.
            Dim len As Integer
            'This is the number of bytes to be written at a time.
            Dim des As DES = New DESCryptoServiceProvider()
            ' Same chunked loop as FileDesEncrypt, but decrypting. A wrong key usually throws at
            ' encStream.Close, after earlier blocks are already in the output file.
            Dim encStream As New CryptoStream(fout, des.CreateDecryptor(Key, IV), CryptoStreamMode.Write)
            While (rdlen < totlen)
                len = fin.Read(bin, 0, 100)
                encStream.Write(bin, 0, len)
                rdlen = rdlen + len
            End While
            encStream.Close()
            fout.Close()
            fin.Close()
        Catch ex As Exception
            _noteMessage = ex.Message.ToString
        Finally
            If fout IsNot Nothing Then fout.Close()
            If fin IsNot Nothing Then fin.Close()
        End Try
    End Sub

    Sub MD5Encrypt()
        Dim md5 As MD5 = New MD5CryptoServiceProvider
        Dim t As Byte() = md5.ComputeHash(Encoding.Default.GetBytes(_inputString))
        ' The 16 raw hash bytes are decoded as text in the system default code page, not as hex,
        ' so this result differs from the Function's output.
        _outString = Encoding.Default.GetString(t)
    End Sub


    ''' <summary>
    ''' Returns 32 upper-case hex characters, two per hash byte.
    ''' </summary>
    Public Function MD5Encrypt(ByVal plainText As String) As String
        Dim MD5 As New MD5CryptoServiceProvider()
        Dim data As Byte() = Encoding.Default.GetBytes(plainText)
        Dim md5data As Byte() = MD5.ComputeHash(data)
        Dim sb As New StringBuilder

        For index As Integer = 0 To md5data.Length - 1
            ' ToString("X") gives one digit up to 15, so those values get a leading zero: 10
            ' becomes "0A", 15 "0F", 16 "10" and 255 "FF".
            sb.Append(If(md5data(index) > 15, md5data(index).ToString("X"), "0" & md5data(index).ToString("X")))
        Next
        Return sb.ToString
    End Function
    Public Shared Function CurrToUpperCase(ByVal expression As Decimal) As String
        Dim rstr As String = String.Empty
        Dim ustr1() As String = {"零", "壹", "贰", "叁", "肆", "伍", "陆", "柒", "捌", "玖"}
        Dim ustr2() As String = {"分", "角", "元", "拾", "佰", "仟", "万", "拾", "佰", "仟"}
        ' Works in whole fen. Math.Round on a Decimal rounds halves to even, so 0.125 gives 12.5,
        ' which rounds to 12. Every character is then parsed as a digit, so the text must hold
        ' digits only. Ten digits (99999999.99) is the most that ustr2 has units for.
        Dim tmpstr As String = Math.Round(expression * 100).ToString()
        Dim strLen As Integer = tmpstr.Length
        Dim tmpInt As Integer
        If strLen > 10 Then
            rstr = "Money is too large"
        Else
            rstr = ""
            ' Pairs the i-th digit from the right with ustr2(i) and prepends it. For 12.34, "1234"
            ' is built as 肆分, 叁角, 贰元, 壹拾, giving "壹拾贰元叁角肆分". Zero digits keep their unit, so 10
            ' gives "壹拾零元零角零分".
            For i As Integer = 0 To strLen - 1
                tmpInt = Integer.Parse(tmpstr.Substring(strLen - i - 1, 1))
                rstr = ustr1(tmpInt) & ustr2(i) & rstr
            Next
        End If
        Return rstr
    End Function 'CurrToUpperCase

	''' <summary>
	''' Same rounding and ten-digit limit as CurrToUpperCase, but without units, so 12.34 gives
	''' "壹贰叁肆".
	''' </summary>
	Public Shared Function CurrToUpperCase2( _
		ByVal expression As Decimal) As String
		Dim rstr As String = String.Empty
		Dim ustr1() As String = {"零", "壹", "贰", "叁", "肆", _
			"伍", "陆", "柒", "捌", "玖"}
		Dim tmpstr As String = Math.Round(expression * 100).ToString()
		Dim strLen As Integer = tmpstr.Length
		Dim tmpInt As Integer
		If strLen > 10 Then
			rstr = "Money is too large"
		Else
			rstr = ""
			For i As Integer = 0 To strLen - 1
				tmpInt = Integer.Parse(tmpstr.Substring(strLen - i - 1, 1))
				rstr = ustr1(tmpInt) & rstr
			Next
		End If
		Return rstr
	End Function 'CurrToUpperCase2 
End Class
End Namespace

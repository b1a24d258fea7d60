Imports System.Convert
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Crypto
    ''' <summary>
    ''' Provides an abstraction of
    ''' common encoding tasks.
    ''' </summary>
    Friend NotInheritable Class SymmetricAlgorithmEngine

        'Private variables
        Dim _asyncMethod As AsyncMethods
        Dim _eventKey As Object
        Dim _iv As String = Nothing
        Dim _key As String = Nothing
        Dim _owner As ezCrypto = Nothing

        'Friend variables used to support asynchronous operations
        Friend AsyncDestinationFile As String = Nothing
        Friend AsyncOverwrite As Boolean = False
        Friend AsyncSource As String = Nothing
        Friend AsyncSourceFile As String = Nothing
        Friend AsyncStreamDestintation As Stream = Nothing
        Friend AsyncStreamSource As Stream = Nothing

        'Friend variables
        Dim EncodeMethod As SymmetricAlgorithm
        Friend CharacterSet As CharSet = CharSet.ASCII
        Friend PersistentStream As Boolean = False
        Friend EncryptWithPasswordCheck As Boolean = False

        ''' <summary>
        ''' Create an instance of the SymmertricAlgorithmEngine class
        ''' using the service provider specified by the owner.
        ''' </summary>
        ''' <param name="owner">
        ''' The object requesting the instantion of the class.
        ''' </param>
        Public Sub New(ByVal owner As ezCrypto)

            'Identify the owner of this class
            _owner = owner

            'Set default values
            Me.Key = _owner.Key
            Me.Iv = _owner.Iv
            Me.CharacterSet = _owner.CharacterSet
            Me.PersistentStream = _owner.PersistentStream
            Me.EncryptWithPasswordCheck = _owner.EncryptWithPasswordCheck

            'Set the encoding provider on the owner
            Select Case _owner.Algorithm
                Case AlgorithmTypes.RC2
                    EncodeMethod = New RC2CryptoServiceProvider
                Case AlgorithmTypes.Rijndael
                    EncodeMethod = New RijndaelManaged
                Case AlgorithmTypes.TripleDES
                    EncodeMethod = New TripleDESCryptoServiceProvider
                Case AlgorithmTypes.BlowFish
                    EncodeMethod = New Blowfish.BlowfishAlgorithm()
                    EncodeMethod.Mode = CipherMode.CBC
                    EncodeMethod.KeySize = 40
                    EncodeMethod.GenerateKey()
                    EncodeMethod.GenerateIV()
            End Select

        End Sub

        ''' <summary>
        ''' Create an instance of the SymmetricAlgorithmEngine
        ''' using the SymmetricAlgorithm specified.
        ''' </summary>
        ''' <param name="ServiceProvider">
        ''' The service provider to use during calls
        ''' to encrypt and decrypt data.
        ''' </param>
        Public Sub New(ByVal ServiceProvider As SymmetricAlgorithm)
            EncodeMethod = ServiceProvider

            'No owner was given: a component with default settings takes the events
            _owner = New ezCrypto()
        End Sub

#Region "Decryption"

        ''' <summary>
        ''' Decrypts the passed string of text and returns
        ''' a string containing the plain-text message.
        ''' </summary>
        ''' <param name="source">
        ''' The encrypted string.
        ''' </param>
        ''' <param name="key">
        ''' The cryptographically-strong key to used.
        ''' </param>
        ''' <returns>
        ''' A string containing the decrypted text.
        ''' </returns>
        ''' <remarks>
        ''' It is necessary to pass the key and iv (initialization vector)
        ''' as separate values to avoid the risk of accidentally using
        ''' the key as the iv when making subsequent calls.
        ''' </remarks>
        Public Function Decrypting(ByVal source As String, ByVal key As String, ByVal iv As String) As String

            Dim buffer(2) As Byte
            Dim cryptoStreamObject As CryptoStream = Nothing
            Dim validationCRC As Integer = 0
            Dim validationEncryptedCRC As Integer = 0
            Dim validationText As String = Nothing
            Dim outStream As MemoryStream
            Dim inStream As MemoryStream
            Dim sourceLength As Long
            Dim totalBytesRead As Integer
            Dim bytesRead As Integer
            Dim PercentComplete As Integer, lastPercentComplete As Integer
            Dim processedBlock(-1) As Byte
            Dim UnicodeEncoding As New System.Text.UnicodeEncoding
            Dim ASCIIEncoding As New System.Text.ASCIIEncoding
            Dim objPasswordValidation As EventPasswordValidation

            If source Is Nothing OrElse key Is Nothing Then
                Return Nothing
            End If

            If source.Length = 0 OrElse key.Length = 0 Then
                Return Nothing
            End If

            'Make sure we have a service provider before we do anything
            If EncodeMethod Is Nothing Then
                Return "Encode Method is not available."
            End If

            Try

                'Attach a memory reader to the source contents.
                inStream = New MemoryStream(FromBase64String(source))

                'Setup an output stream to receive the clear text
                outStream = New MemoryStream

                'Set the matching key and iv so encodeMethod can decrypt our
                'message.                
                EncodeMethod.Key = Me.GetValidKey(key)
                EncodeMethod.IV = Me.GetValidIV(iv, EncodeMethod.IV.Length)

                'the output is going to be a crypto stream
                cryptoStreamObject = New CryptoStream(inStream, _
                    EncodeMethod.CreateDecryptor(), _
                    CryptoStreamMode.Read)

                'the input source is at least as long as the output
                'content
                sourceLength = inStream.Length

                'track the total number of bytes read
                totalBytesRead = 0
                PercentComplete = 0
                lastPercentComplete = 0

                'walk the crypto stream
                Do While totalBytesRead < sourceLength

                    'Read 
                    bytesRead = cryptoStreamObject.Read(buffer, 0, _
                        buffer.Length)

                    'if nothing is read we're at the end of the file
                    If bytesRead = 0 Then

                        'exit the loop
                        Exit Do

                    End If

                    'write the new bytes to the output stream
                    outStream.Write(buffer, 0, bytesRead)

                    'increment the number of bytes read
                    totalBytesRead += bytesRead

                    'Determine if percent complete was requested.
                    'This prevents us from needlessly calling the event
                    'multiple times for the same percentage point.
                    If _owner.IsPercentCompleteConsumed Then

                        'Increment the percent complete
                        PercentComplete = Convert.ToInt32((CDec(totalBytesRead) / CDec(sourceLength)) * 100)
                        If PercentComplete <> lastPercentComplete Then
                            lastPercentComplete = PercentComplete
                            Dim objPercentComplete As New EventPercentComplete(EventKey, PercentComplete)
                            _owner.OnPercentComplete(EventKey, objPercentComplete)

                        End If
                    End If

                Loop

                'We should now have decrypted data in the output stream
                'Lets close the crypto stream
                cryptoStreamObject.Close()

                '-------------
                'Converting the MemoryStream to an array of bytes
                processedBlock = outStream.ToArray

                'Determine if we are going to valid passwords and encoding schemes
                If EncryptWithPasswordCheck Then

                    'Convert bytes to unicode
                    Dim b(3) As Byte
                    b(0) = processedBlock(0)
                    b(1) = processedBlock(1)
                    b(2) = processedBlock(2)
                    b(3) = processedBlock(3)
                    validationEncryptedCRC = CRC.BytesToInt(b)

                    'Determine which character set we are dealing with
                    If CharacterSet = CharSet.UniCode Then

                        'Note, in my testing of Unicode a large string of data was added after the encrypted data.
                        'I determined that this large string of data is all of the dictionary keywords of unicode.
                        'I believe that Microsoft adds this data automatically to stream and is not part of my data.
                        'Due to the 10K+ length of this key data there is little chance of collision.
                        'The first 4 digits of this string (which happen to be الۆ) were used to isolate this data.

                        'Convert the byte array to a unicode string
                        validationText = UnicodeEncoding.GetString(processedBlock, 4, processedBlock.Length - 4).Replace("؆", "")
                        validationCRC = CRC.CalculateCrc32(processedBlock, 4, processedBlock.Length - 4)
                    ElseIf CharacterSet = CharSet.ASCII Then

                        'Perform the same deletion tactiocs to the non-unicode string
                        'Convert the byte array to an ASCII string
                        validationText = ASCIIEncoding.GetString(processedBlock, 4, processedBlock.Length - 4).Replace(Chr(1), "")
                        validationCRC = CRC.CalculateCrc32(processedBlock, 4, processedBlock.Length - 4)
                    End If
                    If validationCRC = validationEncryptedCRC Then
                        'Generate a Password Validation Event
                        objPasswordValidation = New EventPasswordValidation(True, "Password is valid")
                        _owner.OnPasswordValidation(EventKey, objPasswordValidation)
                        Return validationText
                    Else
                        'Generate a Password Validation Event
                        objPasswordValidation = New EventPasswordValidation(False, "Password is not valid")
                        _owner.OnPasswordValidation(EventKey, objPasswordValidation)
                    End If
                End If

                'Determine which character set we are dealing with
                If CharacterSet = CharSet.UniCode Then

                    'Note, in my testing of Unicode a large string of data was added after the encrypted data.
                    'I determined that this large string of data is all of the dictionary keywords of unicode.
                    'I believe that Microsoft adds this data automatically to stream and is not part of my data.
                    'Due to the 10K+ length of this key data there is little chance of collision.
                    'The first 4 digits of this string (which happen to be الۆ) were used to isolate this data.

                    'Convert the byte array to a unicode string
                    Return UnicodeEncoding.GetString(processedBlock).Replace("؆", "")

                ElseIf CharacterSet = CharSet.ASCII Then

                    'Perform the same deletion tactiocs to the non-unicode string
                    'Convert the byte array to an ASCII string
                    Return ASCIIEncoding.GetString(processedBlock).Replace(Chr(1), "")
                End If


            Catch ex As Exception

                'Send the error message with the event key
                Dim objError As New EventError(EventKey, ex.Message)
                _owner.OnErrorMessage(EventKey, objError)
                Return String.Empty

            Finally

                'Close the crypto stream
                Try
                    If cryptoStreamObject IsNot Nothing Then
                        cryptoStreamObject.Close()
                    End If
                Catch

                End Try

            End Try

            'Lets raise an event if ProcessCompleted was requested
            'Send the event if a handler exists and AsyncMethod is set
            'if this method was called by an asynchronous process.
            If AsyncMethod <> AsyncMethods.None Then

                'Lets raise an event if ProcessCompleted was requested
                If _owner.IsProcessCompletedConsumed Then
                    Dim objComplete As New EventComplete(EventKey)
                    _owner.OnProcessCompleted(EventKey, objComplete)

                End If

            End If

        End Function

        ''' <summary>
        ''' Decrypts the data read from the given stream and
        ''' writes the results to the output stream.
        ''' </summary>
        ''' <param name="source">
        ''' The stream to read the encrypted message from.
        ''' </param>
        ''' <param name="destination">
        ''' The stream to write the decrypted message to.
        ''' </param>
        ''' <param name="key">
        ''' The cryptographically-strong key to use.
        ''' </param>
        ''' <param name="iv">
        ''' The initialization vector to use.
        ''' </param>
        ''' <returns>
        ''' True, if no error occurred; False, otherwise.
        ''' </returns>
        Public Function Decrypting(ByVal source As Stream, ByVal destination As Stream, _
                                   ByVal key As String, ByVal iv As String) As Boolean

            'Make sure we have data to work with
            If source.CanSeek Then
                If source Is Nothing OrElse destination Is Nothing OrElse _
                    key Is Nothing OrElse source.Length = 0 OrElse key.Length = 0 Then
                    Return False
                End If
            Else
                If source Is Nothing OrElse destination Is Nothing OrElse _
                    key Is Nothing OrElse key.Length = 0 Then
                    Return False
                End If
            End If

            'Make sure we have an encoding provider before we do anything
            If EncodeMethod Is Nothing Then
                Return False
            End If

            'The first 4 bytes of the stream is the CRC of the original stream
            'used to validate password with
            Dim sourceLength As Long = 0
            Dim buffer(2) As Byte
            Dim cryptoStreamObject As CryptoStream = Nothing
            Dim validationCRC As Integer = 0
            Dim validationEncryptedCRC As Integer = 0

            'Attempt to process the data
            Try

                'Set the encode provider keys
                EncodeMethod.Key = Me.GetValidKey(key)
                EncodeMethod.IV = Me.GetValidIV(iv, EncodeMethod.IV.Length)

                'establish the Crypto Stream
                cryptoStreamObject = New CryptoStream(source, _
                    EncodeMethod.CreateDecryptor(), _
                    CryptoStreamMode.Read)

                'the input source is at least as long as the output
                'content
                If source.CanSeek Then
                    sourceLength = source.Length
                End If
                
                'track the total number of bytes read
                Dim totalBytesRead As Integer = 0
                Dim PercentComplete As Integer = 0
                Dim lastPercentComplete As Integer = 0
                Dim bytesRead As Integer = 0

                'Setup a password validation
                If EncryptWithPasswordCheck Then
                    Dim encryptedValidation(3) As Byte
                    bytesRead = cryptoStreamObject.Read(encryptedValidation, 0, 4)
                    validationEncryptedCRC = CRC.BytesToInt(encryptedValidation)
                End If

                'walk the crypto stream
                bytesRead = 1
                Do While bytesRead > 0

                    'Read 
                    bytesRead = cryptoStreamObject.Read(buffer, 0, buffer.Length)

                    'if nothing is read we're at the end of the stream
                    If bytesRead = 0 Then

                        'exit the loop
                        Exit Do

                    End If

                    'Determine if validate CRCs
                    If EncryptWithPasswordCheck Then

                        'Calculate the CRC of the decrypted data
                        validationCRC = CRC.CalculateCrc32(buffer, 0, bytesRead, validationCRC)

                    End If

                    'write to the output stream
                    destination.Write(buffer, 0, bytesRead)

                    'increment the number of bytes read
                    totalBytesRead += bytesRead

                    'Determine if percent complete was requested.
                    'This prevents us from needlessly calling the event
                    'multiple times for the same percentage point.
                    If _owner.IsPercentCompleteConsumed AndAlso source.CanSeek Then

                        'Increment the percent complete
                        PercentComplete = Convert.ToInt32((CDec(totalBytesRead) / CDec(sourceLength)) * 100)
                        If PercentComplete <> lastPercentComplete Then
                            lastPercentComplete = PercentComplete
                            Dim objPercentComplete As New EventPercentComplete(EventKey, PercentComplete)
                            _owner.OnPercentComplete(EventKey, objPercentComplete)

                        End If
                    End If

                Loop

            Catch ex As Exception

                'Send the error message with the event key
                Dim objError As New EventError(EventKey, ex.Message)
                _owner.OnErrorMessage(EventKey, objError)
                Return False

            Finally

                'Close the crypto stream if its not meant to be
                'kept open
                If cryptoStreamObject IsNot Nothing AndAlso Not PersistentStream Then

                    cryptoStreamObject.Close()

                End If

            End Try

            'Generate the validation event
            If EncryptWithPasswordCheck Then
                Dim objPasswordValidation As EventPasswordValidation
                If validationCRC = validationEncryptedCRC Then
                    'Generate a Password Validation Event
                    objPasswordValidation = New EventPasswordValidation(True, "Password is valid")
                Else
                    'Generate a Password Validation Event
                    objPasswordValidation = New EventPasswordValidation(False, "Password is not valid")
                End If
                _owner.OnPasswordValidation(EventKey, objPasswordValidation)
            End If

            'Lets raise an event if ProcessCompleted was requested
            If AsyncMethod <> AsyncMethods.None Then

                'Lets raise an event if ProcessCompleted was requested
                If _owner.IsProcessCompletedConsumed Then
                    Dim objComplete As New EventComplete(EventKey)
                    _owner.OnProcessCompleted(EventKey, objComplete)

                End If

            End If

            'if we made it this far we are good to go
            Return True

        End Function

        Public Function Decrypting(ByVal sourceFile As String, _
                                    ByVal destinationFile As String, _
                                    ByVal key As String, _
                                    ByVal iv As String, _
                                    ByVal overwrite As Boolean) As Boolean

            'Make sure we have data to work with
            If sourceFile Is Nothing OrElse _
                destinationFile Is Nothing OrElse _
                key Is Nothing OrElse _
                iv Is Nothing OrElse _
            sourceFile.Length = 0 OrElse _
            destinationFile.Length = 0 OrElse _
            key.Length = 0 OrElse _
            iv.Length = 0 Then
                Return False
            End If

            'Make sure we have an encoding provider before we do anything
            If EncodeMethod Is Nothing Then
                Return False
            End If

            Dim buffer(3) As Byte
            Dim cryptoStreamObject As CryptoStream = Nothing
            Dim sourceFileStreamObject As FileStream = Nothing
            Dim destinationFileStreamObject As FileStream = Nothing
            Dim validationEncryptedCRC As Integer = 0
            Dim validationCRC As Integer = 0
            Dim bytesRead As Integer
            Try

                'Check out our file system to ensure we can so
                'what we need to do
                If System.IO.File.Exists(sourceFile) = False Then
                    Return False
                End If

                'Check to ensure that overwrite can occur for
                'the file we are writing to
                If System.IO.File.Exists(destinationFile) Then

                    'if we cant overwrite an existing file
                    'return False
                    If overwrite = False Then
                        Return False
                    End If

                    'delete the file that already exists
                    System.IO.File.Delete(destinationFile)

                End If

                'Setup a stream to hold the decrypted data
                sourceFileStreamObject = New FileStream(sourceFile, FileMode.Open, FileAccess.Read)
                destinationFileStreamObject = New FileStream(destinationFile, FileMode.Create)

                'Set key and iv so algorithm knows how to decode our message
                EncodeMethod.Key = Me.GetValidKey(key)
                EncodeMethod.IV = Me.GetValidIV(iv, EncodeMethod.IV.Length)

                'create the crypto stream that converts encoded text
                'to unencoded text
                cryptoStreamObject = New CryptoStream(sourceFileStreamObject, _
                    EncodeMethod.CreateDecryptor, _
                    CryptoStreamMode.Read)

                'track the total number of bytes read
                Dim totalBytesRead As Integer = 0
                Dim PercentComplete As Integer = 0
                Dim lastPercentComplete As Integer = 0

                'Setup a password validation
                If EncryptWithPasswordCheck Then

                    Dim encryptedValidation(3) As Byte
                    bytesRead = cryptoStreamObject.Read(encryptedValidation, 0, 4)
                    validationEncryptedCRC = CRC.BytesToInt(encryptedValidation)

                End If

                'Decrypt the data directly into the output_
                'file stream
                Do While totalBytesRead < sourceFileStreamObject.Length

                    'Read the bytes from the stream and encrypt
                    bytesRead = cryptoStreamObject.Read(buffer, 0, buffer.Length)

                    'if nothing is read we're at the end of the file
                    If bytesRead = 0 Then

                        'exit the loop
                        Exit Do

                    End If

                    'Determine if we are decrypting the last block of data.
                    'Only works with BlowFish 
                    If totalBytesRead >= sourceFileStreamObject.Length - 8 AndAlso _
                        _owner.Algorithm = AlgorithmTypes.BlowFish Then

                        'The crypto stream has already removed the padding
                        Dim validDataBytes As Integer = bytesRead

                        'Write the buffer to file
                        If validDataBytes > 0 Then
                            destinationFileStreamObject.Write(buffer, 0, validDataBytes)
                        End If
                        If EncryptWithPasswordCheck Then

                            'Calculate the CRC of the decrypted data
                            validationCRC = CRC.CalculateCrc32(buffer, 0, validDataBytes, validationCRC)

                        End If


                        totalBytesRead += bytesRead

                    Else

                        'Write normal blocks of data
                        'write the buffer to file
                        destinationFileStreamObject.Write(buffer, 0, bytesRead)
                        If EncryptWithPasswordCheck Then

                            'Calculate the CRC of the decrypted data
                            validationCRC = CRC.CalculateCrc32(buffer, 0, bytesRead, validationCRC)

                        End If

                        totalBytesRead += bytesRead

                    End If

                    'Determine if percentageComplete event should be raised
                    If _owner.IsPercentCompleteConsumed Then

                        'Increment the percent complete
                        PercentComplete = Convert.ToInt32((CDec(totalBytesRead) / CDec(sourceFileStreamObject.Length)) * 100)
                        If PercentComplete <> lastPercentComplete Then
                            lastPercentComplete = PercentComplete
                            Dim objPercentComplete As New EventPercentComplete(EventKey, PercentComplete)
                            _owner.OnPercentComplete(sourceFile, objPercentComplete)

                        End If
                    End If
                Loop

            Catch ex As Exception

                'Send the error message with the event key
                Dim objError As New EventError(EventKey, ex.Message)
                _owner.OnErrorMessage(sourceFile, objError)
                Return False

            Finally

                'Close the crypto stream
                Try
                    If cryptoStreamObject IsNot Nothing Then
                        cryptoStreamObject.Close()
                    End If
                Catch

                End Try

                'close our file handles
                If destinationFileStreamObject IsNot Nothing Then
                    destinationFileStreamObject.Close()
                End If

                If sourceFileStreamObject IsNot Nothing Then
                    sourceFileStreamObject.Close()
                End If

            End Try

            'Generate the validation event
            If EncryptWithPasswordCheck Then
                Dim objPasswordValidation As EventPasswordValidation
                If validationCRC = validationEncryptedCRC Then
                    'Generate a Password Validation Event
                    objPasswordValidation = New EventPasswordValidation(True, "Password is valid")
                Else
                    'Generate a Password Validation Event
                    objPasswordValidation = New EventPasswordValidation(False, "Password is not valid")
                End If

                _owner.OnPasswordValidation(EventKey, objPasswordValidation)
            End If

            'Lets raise an event if ProcessCompleted was requested
            If Me.AsyncMethod <> AsyncMethods.None Then

                'Lets raise an event if ProcessCompleted was requested
                If _owner.IsProcessCompletedConsumed Then
                    Dim objComplete As New EventComplete(EventKey)
                    _owner.OnProcessCompleted(sourceFile, objComplete)

                End If

            End If

            'If we get this far we should be good to go
            Return True

        End Function

#End Region

#Region "Encryption"

        ''' <summary>
        ''' Encrypts the passed string of text and returns
        ''' a string containing the cipher-text message.
        ''' </summary>
        ''' <param name="source">
        ''' The string of text requiring encryption
        ''' </param>
        ''' <param name="key">
        ''' The cryptographically-strong key to use.
        ''' </param>
        ''' <returns>
        ''' A string containing the encrypted message
        ''' </returns>
        Public Function Encrypting(ByVal source As String, _
                                   ByVal key As String, _
                                   ByVal iv As String) As String

            'Make sure we have data to work with
            If source Is Nothing OrElse key Is Nothing Then
                Return Nothing
            End If

            If source.Length = 0 OrElse key.Length = 0 Then
                Return Nothing
            End If

            'Make sure we have a service provider before we do anything
            If EncodeMethod Is Nothing Then
                Return Nothing
            End If

            'Calculate how long the buffer needs to be
            Dim buffer(2) As Byte
            Dim cryptoStreamObject As CryptoStream = Nothing
            Dim validationCRC As Integer = 0

            Try

                'Process the content and place in the clear
                'stream
                Dim clearStream As Byte()

                'Place the data destined to be encrypted in a byte array
                'Break apart based on the character set
                If Me.CharacterSet = CharSet.UniCode Then
                    clearStream = Encoding.Unicode.GetBytes(source)
                Else
                    clearStream = Encoding.ASCII.GetBytes(source)
                End If

                'Place clear data in a stream.
                Dim clearInput As New MemoryStream

                'Validate Encryption with password
                If EncryptWithPasswordCheck Then
                    validationCRC = CRC.CalculateCrc32(clearStream, 0, clearStream.Length)
                    clearInput.Write(CRC.IntToBytes(validationCRC), 0, 4)
                End If

                'Write unencrypted data to stream
                clearInput.Write(clearStream, 0, clearStream.Length)

                'Reset stream back to starting position
                clearInput.Position = 0

                'setup an output stream to receive all
                'of the cipher text
                Dim encryptedStream As New MemoryStream

                'Set key and iv so algorithm knows how to encode our message
                EncodeMethod.Key = Me.GetValidKey(key)
                EncodeMethod.IV = Me.GetValidIV(iv, EncodeMethod.IV.Length)

                'Setup crype stream object
                cryptoStreamObject = New CryptoStream(encryptedStream, _
                    EncodeMethod.CreateEncryptor(), _
                    CryptoStreamMode.Write)

                'the input source is at least as long as the output
                'content
                Dim sourceLength As Long = clearInput.Length

                'track the total number of bytes read
                Dim totalBytesRead As Integer = 0
                Dim PercentComplete As Integer = 0
                Dim lastPercentComplete As Integer = 0
                Dim bytesRead As Integer = 0

                'walk the crypto stream
                Do While totalBytesRead < sourceLength

                    'Read 
                    bytesRead = clearInput.Read(buffer, 0, buffer.Length)

                    'write these new bytes to the output stream
                    cryptoStreamObject.Write(buffer, 0, bytesRead)

                    'increment the number of bytes read
                    totalBytesRead += bytesRead

                    'Determine if percent complete was requested.
                    'This prevents us from needlessly calling the event
                    'multiple times for the same percentage point.
                    If _owner.IsPercentCompleteConsumed Then

                        'Increment the percent complete
                        PercentComplete = Convert.ToInt32((CDec(totalBytesRead) / CDec(sourceLength)) * 100)
                        If PercentComplete <> lastPercentComplete Then
                            lastPercentComplete = PercentComplete
                            Dim objPercentComplete As New EventPercentComplete(EventKey, PercentComplete)
                            _owner.OnPercentComplete(EventKey, objPercentComplete)

                        End If
                    End If

                Loop

                'process the fibal block of encrypted data
                cryptoStreamObject.Close()

                Dim cipherbytes As Byte()
                cipherbytes = encryptedStream.ToArray

                'Lets raise an event if ProcessCompleted was requested
                If AsyncMethod <> AsyncMethods.None Then

                    'Lets raise an event if ProcessCompleted was requested
                    If _owner.IsProcessCompletedConsumed Then
                        Dim objComplete As New EventComplete(EventKey)
                        _owner.OnProcessCompleted(EventKey, objComplete)

                    End If
                End If

                'Return the encrypted data as a string
                Return ToBase64String(cipherbytes)

            Catch ex As Exception

                'Send the error message with the event key
                Dim objError As New EventError(EventKey, ex.Message)
                _owner.OnErrorMessage(EventKey, objError)
                Return String.Empty

            End Try


        End Function

        ''' <summary>
        ''' Encrypts the data read from the given stream and
        ''' writes the results to the output stream.
        ''' </summary>
        ''' <param name="source">
        ''' The stream to read from to encrypt.
        ''' </param>
        ''' <param name="destination">
        ''' The stream to write the encrypted data to.
        ''' </param>
        ''' <param name="key">
        ''' The cryptographically-strong key to use.
        ''' </param>
        ''' <param name="iv">
        ''' The initialization vector to use.
        ''' </param>
        ''' <returns>
        ''' True, if no error occurred; False, otherwise.
        ''' </returns>
        Public Function Encrypting(ByVal source As Stream, _
                                   ByVal destination As Stream, _
                                   ByVal key As String, _
                                   ByVal iv As String) As Boolean

            'Make sure we have data to work with
            If source.CanSeek Then
                If source Is Nothing OrElse destination Is Nothing OrElse _
                    key Is Nothing OrElse source.Length = 0 OrElse key.Length = 0 Then
                    Return False
                End If
            Else
                If source Is Nothing OrElse destination Is Nothing OrElse _
                    key Is Nothing OrElse key.Length = 0 Then
                    Return False
                End If
            End If

            'Make sure we have an encoding provider before we do anything
            If EncodeMethod Is Nothing Then
                Return False
            End If

            'get the size of the input stream
            Dim sourceLength As Long = 0

            'create an input buffer
            Dim buffer(2) As Byte
            Dim cryptoStreamObject As CryptoStream = Nothing
            Dim validationCRC As Integer = 0

            'Begin reading the file requested
            Try

                'Set the encode provider keys
                EncodeMethod.Key = Me.GetValidKey(key)
                EncodeMethod.IV = Me.GetValidIV(iv, EncodeMethod.IV.Length)

                'Implement Password Check
                If EncryptWithPasswordCheck Then

                    'The CRC goes first, so a one-way stream is read into memory and encrypted from there
                    If Not source.CanSeek Then
                        Dim copy As New MemoryStream
                        source.CopyTo(copy)
                        source = copy
                    End If
                    validationCRC = CRC.CalculateCrc32(source, 0, source.Length)

                End If

                'Reset the source stream position if stream is re-usable
                If source.CanSeek Then
                    source.Position = 0
                End If

                'establish the Crypto Stream
                cryptoStreamObject = New CryptoStream(destination, _
                    EncodeMethod.CreateEncryptor, _
                    CryptoStreamMode.Write)

                'the input source is at least as long as the output
                'content
                If source.CanSeek Then
                    sourceLength = source.Length
                End If

                'track the total number of bytes read
                Dim totalBytesRead As Integer = 0
                Dim PercentComplete As Integer = 0
                Dim lastPercentComplete As Integer = 0

                'Write Password Validation
                If EncryptWithPasswordCheck Then
                    cryptoStreamObject.Write(CRC.IntToBytes(validationCRC), 0, 4)
                End If

                'walk the input stream and have the encoder 
                'write the encrypted data - block by block
                Dim bytesRead As Integer = 1
                Do While bytesRead > 0

                    'Read 
                    bytesRead = source.Read(buffer, 0, buffer.Length)

                    'write the buffer to the output stream
                    cryptoStreamObject.Write(buffer, 0, bytesRead)

                    'increment the number of bytes read
                    totalBytesRead += bytesRead

                    'Determine if percent complete was requested.
                    'This prevents us from needlessly calling the event
                    'multiple times for the same percentage point.
                    If _owner.IsPercentCompleteConsumed AndAlso source.CanSeek Then

                        'Increment the percent complete
                        PercentComplete = Convert.ToInt32((CDec(totalBytesRead) / CDec(sourceLength)) * 100)
                        If PercentComplete <> lastPercentComplete Then
                            lastPercentComplete = PercentComplete

                            Dim objPercentComplete As New EventPercentComplete(EventKey, PercentComplete)
                            _owner.OnPercentComplete(EventKey, objPercentComplete)

                        End If
                    End If

                Loop

                'A kept-open stream still gets its final block
                If PersistentStream Then cryptoStreamObject.FlushFinalBlock()

            Catch ex As Exception

                'Send the error message with the event key
                Dim objError As New EventError(EventKey, ex.Message)
                _owner.OnErrorMessage(EventKey, objError)
                Return False

            Finally

                'Close the crypto stream
                If cryptoStreamObject IsNot Nothing AndAlso Not PersistentStream Then
                    cryptoStreamObject.Close()
                End If

            End Try

            'Lets raise an event if ProcessCompleted was requested
            If AsyncMethod <> AsyncMethods.None Then

                'Lets raise an event if ProcessCompleted was requested
                If _owner.IsProcessCompletedConsumed Then
                    Dim objComplete As New EventComplete(EventKey)
                    _owner.OnProcessCompleted(EventKey, objComplete)

                End If
            End If

            'Return success
            Return True

        End Function

        ''' <summary>
        ''' Encrypts the contents of the given file and saves
        ''' the output to the output file.
        ''' </summary>
        ''' <param name="sourceFile">
        ''' The file containing content to encrypt.
        ''' </param>
        ''' <param name="destinationFile">
        ''' The file to write the encrypted contents to.
        ''' </param>
        ''' <param name="key">
        ''' The cryptographically-strong key to use.
        ''' </param>
        ''' <param name="iv">
        ''' The intitialization vector to use.
        ''' </param>
        ''' <param name="overwrite">
        ''' True, to overwrite the destination file
        ''' if it exists already; False, to simply return False.
        ''' </param>
        ''' <returns>
        ''' True, if no error occurred during processing; 
        ''' False, otherwise.  False may also be returned if 
        ''' the destination file exists and Overwrite is
        ''' set to False.
        ''' </returns>
        Public Function Encrypting(ByVal sourceFile As String, _
                                    ByVal destinationFile As String, _
                                    ByVal key As String, _
                                    ByVal iv As String, _
                                    ByVal overwrite As Boolean) As Boolean

            'Make sure we have data to work with
            If sourceFile.Length = 0 OrElse _
                destinationFile.Length = 0 OrElse _
                key.Length = 0 OrElse _
                iv.Length = 0 Then
                Return False
            End If

            'Make sure we have an encoding provider before we do anything
            If EncodeMethod Is Nothing Then
                Return False
            End If

            'Create a buffer to represent blocks of bytes sent
            Dim buffer(2) As Byte
            Dim cryptoStreamObject As CryptoStream = Nothing
            Dim sourceFileStreamObject As FileStream = Nothing
            Dim destinationFileStreamObject As FileStream = Nothing
            Dim validationCRC As Integer = 0
            Dim bytesRead As Integer
            Try

                'Check out our file system to ensure we can do
                'what we need to do
                If File.Exists(sourceFile) = False Then
                    Return False
                End If

                'Check to ensure that overwrite can occur for
                'the file we are writing to
                If File.Exists(destinationFile) Then

                    'if we cant overwrite an existing file
                    'return False
                    If overwrite = False Then
                        Return False
                    End If

                    'delete the file that already exists
                    File.Delete(destinationFile)

                End If
                'Implement Password Check
                If EncryptWithPasswordCheck Then
                    Dim fs As New IO.FileStream(sourceFile, IO.FileMode.Open, IO.FileAccess.Read)
                    validationCRC = CRC.CalculateCrc32(fs, 0, fs.Length)
                    fs.Close()
                End If
                'Setup the source and destination file streams
                sourceFileStreamObject = New FileStream(sourceFile, FileMode.Open, FileAccess.Read)
                destinationFileStreamObject = New FileStream(destinationFile, FileMode.Create)

                'Set key and iv so algorithm knows how to encode our message
                EncodeMethod.Key = Me.GetValidKey(key)
                EncodeMethod.IV = Me.GetValidIV(iv, EncodeMethod.IV.Length)

                'create the crypto stream that converts 
                'unencoded text to encoded text
                cryptoStreamObject = New CryptoStream(destinationFileStreamObject, _
                    EncodeMethod.CreateEncryptor(), _
                    CryptoStreamMode.Write)

                'track the total number of bytes read
                Dim totalBytesRead As Integer = 0
                Dim PercentComplete As Integer = 0
                Dim lastPercentComplete As Integer = 0

                'Write Password Validation
                If EncryptWithPasswordCheck Then
                    cryptoStreamObject.Write(CRC.IntToBytes(validationCRC), 0, 4)
                End If

                'Sent the unencrypted data through the crypto stream, which
                'encrypts it.
                Do While totalBytesRead < sourceFileStreamObject.Length

                    'read the bytes from the stream and assign them to the buffer
                    'as long as we are not at the end of the file
                    bytesRead = sourceFileStreamObject.Read(buffer, 0, buffer.Length)

                    'write teh buffer to the encrtyption stream
                    cryptoStreamObject.Write(buffer, 0, bytesRead)

                    totalBytesRead += bytesRead

                    'Determine if percentageComplete event should be raised
                    If _owner.IsPercentCompleteConsumed Then

                        'Increment the percent complete
                        PercentComplete = Convert.ToInt32((CDec(totalBytesRead) / CDec(sourceFileStreamObject.Length)) * 100)
                        If PercentComplete <> lastPercentComplete Then
                            lastPercentComplete = PercentComplete

                            Dim objPercentComplete As New EventPercentComplete(EventKey, PercentComplete)
                            _owner.OnPercentComplete(sourceFile, objPercentComplete)

                        End If
                    End If

                Loop

            Catch ex As Exception

                'Send the error message with the event key
                Dim objError As New EventError(EventKey, ex.Message)
                _owner.OnErrorMessage(EventKey, objError)
                Return False

            Finally

                'close the encryption stream.  This permanently constrains
                'anything other than encrypted data to the output stream
                If cryptoStreamObject IsNot Nothing Then
                    cryptoStreamObject.Close()
                End If

                'close our file handles
                If destinationFileStreamObject IsNot Nothing Then
                    destinationFileStreamObject.Close()
                End If

                If sourceFileStreamObject IsNot Nothing Then
                    sourceFileStreamObject.Close()
                End If

            End Try

            'Lets raise an event if ProcessCompleted was requested
            If AsyncMethod <> AsyncMethods.None Then

                'Lets raise an event if ProcessCompleted was requested
                If _owner.IsProcessCompletedConsumed Then
                    Dim objComplete As New EventComplete(EventKey)
                    _owner.OnProcessCompleted(sourceFile, objComplete)

                End If
            End If

            'If we get this far we should be good to go
            Return True

        End Function

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Returns a valid initialization vector having the requested
        ''' length.  If the provided string fits the length, it is used.  Otherwise,
        ''' it is either truncated or padded as needed.  The returned vector
        ''' is always equal to validLength.
        ''' </summary>
        ''' <param name="initVector">
        ''' The initialization vector to use as a basis.
        ''' </param>
        ''' <param name="validLength">
        ''' The valid length for iv in bytes.
        ''' </param>
        ''' <returns>
        ''' An array of bytes containing the validated initialization vector.
        ''' </returns>
        Private Function GetValidIV(ByVal initVector As String, _
                                    ByVal validLength As Integer) As Byte()

            If initVector.Length > validLength Then

                'Truncate our iv
                Return (System.Text.Encoding.ASCII.GetBytes(initVector.Substring(0, validLength)))

            Else

                'Pad our iv
                Return (System.Text.Encoding.ASCII.GetBytes(initVector.PadRight(validLength, Convert.ToChar(" "))))

            End If

        End Function

        ''' <summary>
        ''' Return a valid key given a string.
        ''' </summary>
        ''' <param name="key">
        ''' The key to evaluate.
        ''' </param>
        ''' <returns>
        ''' An array of bytes containing the validated key.
        ''' </returns>
        Private Function GetValidKey(ByVal key As String) As Byte()

            Dim keyValue As String

            'get the allowed key sizes for this algorithm and then
            'truncate whatever we got passed in to one of the 
            'legal sizes
            If EncodeMethod.LegalKeySizes.Length > 0 Then

                'walk the allowed key sizes until you find one that
                'fits
                Dim keySize As Integer = EncodeMethod.LegalKeySizes(0).MinSize
                Do While key.Length * 8 > keySize
                    If EncodeMethod.LegalKeySizes(0).SkipSize > 0 AndAlso _
                        keySize < EncodeMethod.LegalKeySizes(0).MaxSize Then
                        keySize += EncodeMethod.LegalKeySizes(0).SkipSize
                    Else
                        Exit Do
                    End If
                Loop

                'if our passed password is greater than the mandated key size
                'truncate it
                If key.Length * 8 > keySize Then

                    keyValue = key.Substring(0, keySize \ 8)

                Else

                    keyValue = key.PadRight(keySize \ 8, Convert.ToChar(" "))

                End If

                'return the truncated string
                Return System.Text.Encoding.ASCII.GetBytes(keyValue)

            Else

                'this encoder has a weak key rule
                Return System.Text.Encoding.ASCII.GetBytes(key)

            End If

        End Function

#End Region

#Region "Friend Functions"

        ''' <summary>
        ''' Examines the asyncMethod property and delegates to that call
        ''' if any asynchronous function was requested.
        ''' </summary>
        Friend Sub ExecuteAsync()

            'Examine the asyncMethod property to see which function
            'we are going to run.
            Select Case AsyncMethod

                Case AsyncMethods.MemoryDecrypt
                    Me.Decrypting(Me.AsyncSource, Me.Key, Me.Iv)

                Case AsyncMethods.StreamDecrypt
                    Me.Decrypting(Me.AsyncStreamSource, _
                        Me.AsyncStreamDestintation, Me.Key, Me.Iv)

                Case AsyncMethods.FileDecrypt
                    Me.Decrypting(Me.AsyncSourceFile, _
                        Me.AsyncDestinationFile, Me.Key, Me.Iv, Me.AsyncOverwrite)

                Case AsyncMethods.MemoryEncrypt
                    Me.Encrypting(Me.AsyncSource, Me.Key, Me.Iv)

                Case AsyncMethods.StreamEncrypt
                    Me.Encrypting(Me.AsyncStreamSource, _
                        Me.AsyncStreamDestintation, Me.Key, Me.Iv)

                Case AsyncMethods.FileEncrypt
                    Me.Encrypting(Me.AsyncSourceFile, _
                        Me.AsyncDestinationFile, Me.Key, Me.Iv, Me.AsyncOverwrite)

            End Select

        End Sub


#End Region

#Region "Properties"

        Friend Property AsyncMethod() As AsyncMethods
            Get
                Return Me._asyncMethod
            End Get
            Set(ByVal value As AsyncMethods)
                Me._asyncMethod = value
            End Set
        End Property

        Friend Property EventKey() As Object
            Get
                Return Me._eventKey
            End Get
            Set(ByVal value As Object)
                Me._eventKey = value
            End Set
        End Property

        ''' <summary>
        ''' Specifies the intitialization vector to use
        ''' during encryption.
        ''' </summary>
        Property Iv() As String
            Get
                Return Me._iv
            End Get
            Set(ByVal Value As String)
                Me._iv = Value
            End Set
        End Property

        ''' <summary>
        ''' Specifies the encryption key to use during encryption.
        ''' </summary>
        Property Key() As String
            Get
                Return Me._key
            End Get
            Set(ByVal Value As String)
                Me._key = Value
            End Set
        End Property


#End Region

    End Class

End Namespace

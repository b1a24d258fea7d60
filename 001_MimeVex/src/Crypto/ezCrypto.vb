Imports System.ComponentModel
Imports System.Drawing
Imports System.Threading

Namespace Crypto

    ''' <summary>
    ''' Easily encrypt / decrypt text and files.
    ''' Many of the methods provided in this class provide ability for multi-threaded non-blocking asynchronous (async) events.  There is no UI updates during these events.
    ''' During async events a PercentComplete event provides a information on how the current process is doing.
    ''' The ProcessCompleted event will be called when the method finishes execution regardless if it failure or success.  To determine if the method
    ''' process succeeded the ProcessCompletedEventArgs.PassedCheck property will indicate if the process succeeded.  There are two arguments passed to the
    ''' ProcessComplete event.
    ''' ProcessCompletedEventArgs.PassedCheck: Will contain True if process succeeded and False is the process failed.  This value will always be checked as well as encryption
    ''' using PasswordCheckException.
    ''' ProcessCompletedEventArgs.ErrorException: Will contain a System.Exception with error information.  This value could be Nothing or NULL even if ProcessCompletedEventArgs.PassCheck = False.
    ''' This usually indicates a user initiated cancellation of the process or the process is waiting a response from a PasswordValidation event.
    ''' </summary> 
    <System.Runtime.InteropServices.ComVisible(False), System.Drawing.ToolboxBitmap(GetType(Web.UI.WebControl), "Ico.ezCrypto.bmp"), ToolboxItem(True), DesignTimeVisible(True)> Public Class ezCrypto
        Inherits System.ComponentModel.Component

        ''' <summary>
        ''' Use for encrypting and decrypting files / text / bytes.  No hash methods provided.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            'Use property defaults
        End Sub

        ''' <summary>
        ''' Use for encrypting and decrypting files / text / bytes.  No hash methods provided.
        ''' </summary>
        ''' <param name="encryptionType">Set the encryption type for this instance of ezCrpto.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal encryptionType As AlgorithmTypes)
            ' Only the algorithm is set. Key, IV and the other settings keep their defaults until
            ' assigned.
            Me.Algorithm = encryptionType
        End Sub

        ''' <summary>
        ''' RaiseEvent works only inside the declaring class, so these Friend wrappers let other
        ''' types in the assembly, such as the engine, raise this component's events. Handlers run
        ''' synchronously on the calling thread. During async runs that is the worker thread, not
        ''' the UI thread.
        ''' </summary>
        Friend Sub OnErrorMessage(ByVal sender As Object, ByVal e As EventError)
            RaiseEvent ErrorMessage(sender, e)
        End Sub

        ''' <summary>
        ''' Indicate any error(s) that may have occured.
        ''' </summary> 
        <ComponentModel.Description("Occurs when an error is raised."), ComponentModel.Category("Action")> Public Event ErrorMessage As EventErrorEventHandler

        ''' <summary>
        ''' The args object is how a handler's answer gets back. RaiseEvent returns only after every
        ''' handler has run, so PasswordValid holds the last value a handler set.
        ''' </summary>
        Friend Sub OnPasswordValidation(ByVal sender As Object, ByVal e As EventPasswordValidation)
            RaiseEvent PasswordValidation(sender, e)
        End Sub

        ''' <summary>
        ''' Validate against a password.
        ''' </summary> 
        ''' <remarks>
        ''' Should the password not match the one used to encrypt the source during
        ''' password integrity checking, set EventPasswordValidationArgs.PasswordValid to False.  Set PasswordValid to True if there is no problem with the password.
        ''' </remarks>
        <ComponentModel.Description("Determine if the password provided is valid."), ComponentModel.Category("Action")> Public Event PasswordValidation As EventPasswordValidationEventHandler

        Friend Sub OnPercentComplete(ByVal sender As Object, ByVal e As EventPercentComplete)
            RaiseEvent PercentComplete(sender, e)
        End Sub

        ''' <summary>
        ''' Provides a percentage of what still needs to be completed.
        ''' </summary> 
        <ComponentModel.Description("Provides a percentage of what still needs to be completed."), ComponentModel.Category("Action")> Public Event PercentComplete As EventPercentCompleteEventHandler

        Friend Sub OnProcessCompleted(ByVal sender As Object, ByVal e As EventComplete)
            RaiseEvent ProcessCompleted(sender, e)
        End Sub

        ''' <summary>
        ''' Occurs when encryption or decryption has completed.
        ''' </summary>
        <ComponentModel.Description("Occurs when encryption or decryption has completed."), ComponentModel.Category("Action")> Public Event ProcessCompleted As EventCompleteEventHandler

        ''' <summary>
        ''' ProcessCompletedEvent is the hidden delegate field VB generates for the ProcessCompleted
        ''' event. It is Nothing while no handler is attached, so callers can skip work nobody would
        ''' see.
        ''' </summary>
        Friend Function IsProcessCompletedConsumed() As Boolean
            If ProcessCompletedEvent Is Nothing Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Same check for PercentComplete.
        ''' </summary>
        Friend Function IsPercentCompleteConsumed() As Boolean
            If PercentCompleteEvent Is Nothing Then Return False
            Return True
        End Function
#Region "Encryption / Decryption - Storing Properties"

        ''' <summary>
        ''' The initial value must stay equal to the DefaultValue attribute, or the designer
        ''' misjudges whether the property was changed.
        ''' </summary>
        Dim _algorithm As AlgorithmTypes = AlgorithmTypes.Rijndael
        ''' <summary> 
        ''' Encryption type used.
        ''' </summary>
        ''' <remarks>Default is Rijndael.</remarks>
        <ComponentModel.DefaultValue(AlgorithmTypes.Rijndael), ComponentModel.Browsable(True), Description("Encryption algorithm"), Category("Data")> Public Property Algorithm() As AlgorithmTypes
            Get
                Return _algorithm
            End Get
            Set(ByVal value As AlgorithmTypes)
                _algorithm = value
            End Set
        End Property

        ''' <summary>
        ''' There is no DefaultValue attribute here, so the designer always writes this property
        ''' out.
        ''' </summary>
        Dim _charset As CharSet = CharSet.ASCII
        ''' <summary> 
        ''' Default character set for string encryption / decryption.
        ''' </summary>
        ''' <remarks>Default is ASCII.</remarks>
        <ComponentModel.Browsable(True), Description("Character Set to use for string encryption/decryption"), Category("Data")> Public Property CharacterSet() As CharSet
            Get
                Return _charset
            End Get
            Set(ByVal value As CharSet)
                _charset = value
            End Set
        End Property

        Dim _key As String = Nothing
        ''' <summary>
        ''' Main paraemter used in the encryption algorythm.
        ''' </summary>
        ''' <remarks>Default is Nothing.</remarks>
        <ComponentModel.DefaultValue("!nokeyissued!"), ComponentModel.Browsable(True), Description("User defined KEY for encryption"), Category("Data")> Public Property Key() As String
            Get
                ' An unset key reads back as the "!nokeyissued!" marker rather than Nothing, so
                ' overloads that pass Key along always give the engine a non-null string. The
                ' marker equals the DefaultValue attribute, so the designer does not persist it.
                If Not _key Is Nothing Then Return _key
                Return "!nokeyissued!" ' handled by lower level code
            End Get
            Set(ByVal value As String)
                ' Nothing or an empty string is stored as Nothing, which brings back the marker on
                ' read. Anything else is stored trimmed.
                _key = VerifyCert(value)
            End Set
        End Property

        Dim _iv As String = Nothing
        ''' <summary>
        ''' Key parameter used in the encryption algorythm.
        ''' </summary>
        ''' <remarks>Default is Nothing.</remarks>
        <ComponentModel.DefaultValue("!ivspecialiv!"), ComponentModel.Browsable(True), Description("Initialization vector for encryption"), Category("Data")> Public Property Iv() As String
            Get
                ' The IV is chosen in this order: an Iv that was set explicitly, then the current
                ' Key value, then the "!ivspecialiv!" marker. Because of the middle step, changing
                ' Key also changes the IV in use whenever no Iv was set.
                If Not _iv Is Nothing Then Return _iv
                If Not _key Is Nothing Then Return Key
                Return "!ivspecialiv!" 'handled by lower level code
            End Get
            Set(ByVal value As String)
                ' Same rule as Key: Nothing or empty clears the IV, so it falls back to Key or the
                ' marker.
                _iv = VerifyCert(value)
            End Set
        End Property

        Dim _persistentStream As Boolean = False
        ''' <summary>
        ''' For applications using stream to stream (single or multi-threaded), (to de)crypto use the same stream again instead of creating another one.
        ''' </summary>
        ''' <remarks>Default is False (close the stream after (de)crypto).</remarks>
        <ComponentModel.Browsable(True), ComponentModel.DefaultValue(False), ComponentModel.Description("Leave stream to stream encryption/decryption stream open"), ComponentModel.Category("Data")> Public Property PersistentStream() As Boolean
            Get
                Return _persistentStream
            End Get
            Set(ByVal value As Boolean)
                _persistentStream = value
            End Set
        End Property

        Dim _encryptWithPasswordCheck As Boolean = False
        ''' <summary>
        ''' If true, additional bytes will be encrypted to the file during encryption that will be used in password validation.
        ''' </summary>
        ''' <remarks>Default is False (no password check).</remarks>
        <ComponentModel.Browsable(True), ComponentModel.DefaultValue(False), ComponentModel.Description("Embed a password check to validate good/bad passwords."), ComponentModel.Category("Data")> Public Property EncryptWithPasswordCheck() As Boolean
            Get
                Return _encryptWithPasswordCheck
            End Get
            Set(ByVal value As Boolean)
                _encryptWithPasswordCheck = value
            End Set
        End Property
#End Region
#Region "(De)Encrypt Methods (Sync)"
        ''' <summary>
        ''' Encrypt event message.
        ''' </summary>
        ''' <param name="source">Source string to encrypt.</param>
        ''' <returns>Encrypted string (value) if no errors occured. otherwise returns Nothing.</returns>
        ''' <remarks></remarks>
        Public Function Encrypt(ByVal source As String) As String
            ' Key and Iv are read through their properties at call time, so unset values reach the
            ' engine as their markers or fallbacks.
            Return Encrypt(source, Key, Iv)
        End Function
        ''' <summary>
        ''' Encrypt event message.
        ''' </summary>
        ''' <param name="source">Source stream to encrypt.</param>
        ''' <param name="destination">Destination stream to encrypter source.</param>
        ''' <returns>True if ecryption passed with not problem and false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function Encrypt(ByVal source As IO.Stream, ByVal destination As IO.Stream) As Boolean
            Return Encrypt(source, destination, Key, Iv)
        End Function
        ''' <summary>
        ''' Encrypt event message.
        ''' </summary>
        ''' <param name="source">String to encrypt.</param>
        ''' <param name="key">Key to used for encryption.</param>
        ''' <returns>Encrypted string if no error occured, otherwise it the result returned will be Nothing.</returns> 
        ''' <remarks></remarks>
        Public Function Encrypt(ByVal source As String, ByVal key As String) As String
            ' VB names ignore case, so inside this overload "key" is the parameter and hides the
            ' Key property. Iv is still the property, though. With no Iv set, it falls back to the
            ' stored Key, not to the key passed here. Encrypt and decrypt therefore need the same
            ' stored Key, or the same Iv, for the IVs to match.
            Return Encrypt(source, key, Iv)
        End Function

        ''' <summary>
        ''' Encrypt event message.
        ''' </summary>
        ''' <param name="source">Source stream to encrypt.</param>
        ''' <param name="destination">Destination stream to encrypter source.</param>
        ''' <param name="key">Key to used for encryption.</param>
        ''' <returns>True if ecryption passed with not problem and false otherwise.</returns>
        ''' <remarks></remarks>
        Function Encrypt(ByVal source As IO.Stream, ByVal destination As IO.Stream, ByVal key As String) As Boolean
            ' As in the string overload, key is the parameter and Iv is the property, with the
            ' same fallback to the stored Key.
            Return Encrypt(source, destination, key, Iv)
        End Function
        ''' <summary>
        ''' Encrypt event message.  Existing output file will be over written.
        ''' </summary>
        ''' <param name="sourceFile">Path and file of file to encrypt.</param>
        ''' <param name="destinationFile">Output file path and name.</param>
        ''' <returns>Value of true is the encryption existed without problems.</returns>
        ''' <remarks>Path and file cannot be equal to another path and file.</remarks>
        Public Function Encrypt(ByVal sourceFile As String, ByVal destinationFile As String, ByVal overwrite As Boolean) As Boolean
            Return Encrypt(sourceFile, destinationFile, Key, Iv, overwrite)
        End Function
        ''' <summary>
        ''' Encrypt event message.
        ''' </summary>
        ''' <param name="source">String to encrypt.</param>
        ''' <param name="key">Key to used for encryption.</param>
        ''' <param name="iv">Key parameter to use for encryption.</param>
        ''' <returns>Encrypted string if no error occured, otherwise it the result returned will be Nothing.</returns>
        Public Function Encrypt(ByVal source As String, ByVal key As String, ByVal iv As String) As String
            ' Each call builds a new engine and gives it this component so it can raise the
            ' component's events. The engine is not reused between calls.
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            Return myEngine.Encrypting(source, key, iv)
        End Function
        ''' <summary>
        ''' Encrypt event message.
        ''' </summary>
        ''' <param name="source">Source stream to encrypt.</param>
        ''' <param name="destination">Destination stream to encrypter source.</param>
        ''' <param name="key">Key to used for encryption.</param>
        ''' <param name="iv">Key parameter to use for encryption.</param>
        ''' <returns>True if ecryption passed with not problem and false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function Encrypt(ByVal source As IO.Stream, ByVal destination As IO.Stream, ByVal key As String, ByVal iv As String) As Boolean
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            ' Copied from the component at call time. The string and file overloads do not pass
            ' these two settings.
            myEngine.PersistentStream = PersistentStream
            myEngine.EncryptWithPasswordCheck = EncryptWithPasswordCheck
            Return myEngine.Encrypting(source, destination, key, iv)
        End Function
        ''' <summary>
        ''' Encrypt event message. Existing output file will be over written.
        ''' </summary>
        ''' <param name="sourceFile">Path and file of file to encrypt.</param>
        ''' <param name="destinationFile">Output file path and name.</param>
        ''' <param name="key">Key to used for encryption.</param>
        ''' <returns>Value of true is the encryption existed without problems.</returns>
        Public Function Encrypt(ByVal sourceFile As String, ByVal destinationFile As String, ByVal key As String, ByVal overwrite As Boolean) As Boolean
            ' As above, key is the parameter and Iv is the property.
            Return Encrypt(sourceFile, destinationFile, key, Iv, overwrite)
        End Function
        ''' <summary>
        ''' Encrypt event message.  Existing output file will be over written.
        ''' </summary>
        ''' <param name="sourceFile">Path and file of file to encrypt.</param>
        ''' <param name="destinationFile">Output file path and name.</param>
        ''' <param name="key">Key to used for encryption.</param>
        ''' <param name="iv">Key parameter to use for encryption.</param>
        ''' <returns>Value of true is the encryption existed without problems.</returns>
        ''' <remarks></remarks>
        Public Function Encrypt(ByVal sourceFile As String, ByVal destinationFile As String, ByVal key As String, ByVal iv As String, ByVal overwrite As Boolean) As Boolean
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            ' PersistentStream and EncryptWithPasswordCheck are not passed for file runs.
            Return myEngine.Encrypting(sourceFile, destinationFile, key, iv, overwrite)
        End Function

        ''' <summary>
        ''' Decrypt event message. 
        ''' </summary>
        ''' <param name="source">Encrypted string to decrypt.</param>
        ''' <returns>Decrypted string (value) if no errors occured. otherwise returns Nothing.</returns>
        ''' <remarks></remarks>
        Public Function Decrypt(ByVal source As String) As String
            ' This reads Key and Iv the same way Encrypt does, so the same settings on both sides
            ' give the same key and IV.
            Return Decrypt(source, Key, Iv)
        End Function
        ''' <summary>
        ''' Decrypt event message.
        ''' </summary>
        ''' <param name="source">Source stream to decrypt.</param>
        ''' <param name="destination">Destination stream to decrypt source.</param>
        ''' <returns>True if decryption passed with not problem and false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function Decrypt(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream) As Boolean
            Return Decrypt(source, destination, Key, Iv)
        End Function
        ''' <summary>
        ''' Decrypt event message. 
        ''' </summary>
        ''' <param name="source">Encrypted string to decrypt.</param>
        ''' <param name="key">Key to used for decryption.</param>
        ''' <returns>Decrypted string if no error occurred, otherwise it the result returned will be Nothing</returns>
        ''' <remarks></remarks>
        Public Function Decrypt(ByVal source As String, ByVal key As String) As String
            Return Decrypt(source, key, Iv)
        End Function

        ''' <summary>
        ''' Decrypt event message.
        ''' </summary>
        ''' <param name="source">Source stream to decrypt.</param>
        ''' <param name="destination">Destination stream to decrypt source.</param>
        ''' <param name="key">Key to used for decryption.</param>
        ''' <returns>True if decryption passed with not problem and false otherwise.</returns>
        ''' <remarks></remarks>
        Function Decrypt(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream, ByVal key As String) As Boolean
            Return Decrypt(source, destination, key, Iv)
        End Function
        ''' <summary>
        ''' Decrypt event message. Existing output file will be over written.
        ''' </summary>
        ''' <param name="sourceFile">Path and file of file to decrypt.</param>
        ''' <param name="destinationFile">Output file path and name.</param>
        ''' <returns>Value of true is the decryption existed without problems.</returns>
        ''' <remarks>Path and file cannot be equal to another path and file.</remarks>
        Public Function Decrypt(ByVal sourceFile As String, ByVal destinationFile As String, ByVal overwrite As Boolean) As Boolean
            Return Decrypt(sourceFile, destinationFile, Key, Iv, overwrite)
        End Function

        ''' <summary>
        ''' Decrypt event message.
        ''' </summary>
        ''' <param name="source">Encrypted string to decrypt.</param>
        ''' <param name="key">Key to used for decryption.</param>
        ''' <param name="iv">Key parameter to use for decryption.</param>
        ''' <returns>Decrypted string if no error occurred, otherwise it the result returned will be Nothing.</returns>
        ''' <remarks></remarks>
        Public Function Decrypt(ByVal source As String, ByVal key As String, ByVal iv As String) As String
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            Return myEngine.Decrypting(source, key, iv)
        End Function

        ''' <summary>
        ''' Decrypt event message.
        ''' </summary>
        ''' <param name="source">Source stream to decrypt.</param>
        ''' <param name="destination">Destination stream to decrypt source.</param>
        ''' <param name="key">Key to used for decryption.</param>
        ''' <param name="iv">Key parameter to use for decryption.</param>
        ''' <returns>True if decryption passed with not problem and false otherwise.</returns>
        ''' <remarks></remarks>
        Function Decrypt(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream, ByVal key As String, ByVal iv As String) As Boolean
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            myEngine.PersistentStream = PersistentStream
            myEngine.EncryptWithPasswordCheck = EncryptWithPasswordCheck
            Return myEngine.Decrypting(source, destination, key, iv)
        End Function
        ''' <summary>
        ''' Decrypt event message.  Existing output file will be over written.
        ''' </summary>
        ''' <param name="sourceFile">Path and file of file to decrypt.</param>
        ''' <param name="destinationFile">Output file path and name.</param>
        ''' <param name="key">Key to used for decryption.</param>
        ''' <returns>Value of true is the decryption existed without problems.</returns>
        ''' <remarks></remarks>
        Public Function Decrypt(ByVal sourceFile As String, ByVal destinationFile As String, ByVal key As String, ByVal overwrite As Boolean) As Boolean
            Return Decrypt(sourceFile, destinationFile, key, Iv, overwrite)
        End Function
        ''' <summary>
        ''' Decrypt event message.  Existing output file will be over written.
        ''' </summary>
        ''' <param name="sourceFile">Path and file of file to decrypt.</param>
        ''' <param name="destinationFile">Output file path and name.</param>
        ''' <param name="key">Key to used for decryption.</param>
        ''' <param name="iv">Key parameter to use for decryption.</param>
        ''' <returns>Value of true is the decryption existed without problems.</returns>
        ''' <remarks></remarks>
        Public Function Decrypt(ByVal sourceFile As String, ByVal destinationFile As String, ByVal key As String, ByVal iv As String, ByVal overwrite As Boolean) As Boolean
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            Return myEngine.Decrypting(sourceFile, destinationFile, key, iv, overwrite)
        End Function
#End Region
#Region "(De)Encrypt Methods (Async)"

        ''' <summary>
        ''' Only the most recently started async thread is tracked. Starting a second run replaces
        ''' this reference, so AbortAsync can no longer reach the first one. Nothing clears the
        ''' field when a thread finishes on its own.
        ''' </summary>
        Dim activeThread As Threading.Thread = Nothing
        ''' <summary>
        ''' Immediatly aborts an active async thread.
        ''' </summary>
        Public Sub AbortAsync()
            ' IsAlive skips threads that have already ended. Abort raises a ThreadAbortException
            ' inside the worker, at whatever point it has reached.
            If Not activeThread Is Nothing AndAlso activeThread.IsAlive Then
                activeThread.Abort()
                ' Clearing the field makes a repeated call do nothing.
                activeThread = Nothing
            End If
        End Sub


#Region "Async File Encryption Methods"

        ''' <summary>
        ''' Encrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method. 
        ''' If the file exists, it will be overwritten with proper encryption regardless of the encryption "type" used.
        ''' </summary>
        ''' <param name="source">Source of file to encrypt.</param>
        ''' <param name="destination">Destination path and filename of file to savefile as.  To avoid encryption errors, make sure the destination file is different than the destination when encrypting.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        ''' <remarks>Will overwrite and existing file regardless of encryption type (ANSI, UTF-8, Unicode or BigEndianUnicode</remarks>
        Public Sub EncryptAsync(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream, ByVal eventKey As Object)
            ' Key and Iv are read here on the calling thread. Changing them after this call does
            ' not affect the run.
            EncryptAsync(source, destination, Key, Iv, eventKey)
        End Sub
        ''' <summary>
        ''' Encrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        ''' If the file exists, it will be overwritten with proper encryption regardless of the encryption "type" used.
        ''' </summary>
        ''' <param name="source">Source of file to encrypt.</param>
        ''' <param name="destination">Destination path and filename of file to savefile as.  To avoid encryption errors, make sure the destination file is different than the destination when encrypting.</param>
        ''' <param name="key">The encryption value to use for encryption.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        ''' <remarks>Will overwrite and existing file regardless of encryption type (ANSI, UTF-8, Unicode or BigEndianUnicode</remarks>
        Public Sub EncryptAsync(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream, ByVal key As String, ByVal eventKey As Object)
            EncryptAsync(source, destination, key, Iv, eventKey)
        End Sub
        ''' <summary>
        ''' Encrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        ''' If the file exists, it will be overwrutten regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="sourceFile">Full path of source filename to encrypt.</param>
        ''' <param name="destinationFile">Full path of destination filename to encrypt to.  To avoid encryption errors, make sure the destination file is different than the destination file.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        ''' <param name="overwrite">Overwrite the destination file.  If this value is set to False and the file exists, then the process will not complete.</param>
        ''' <remarks>Will overwrite and existing file regardless of encryption type (ANSI, UTF-8, Unicode or BigEndianUnicode</remarks>
        Public Sub EncryptAsync(ByVal sourceFile As String, ByVal destinationFile As String, ByVal overwrite As Boolean, ByVal eventKey As Object)
            EncryptAsync(sourceFile, destinationFile, Key, Iv, overwrite, eventKey)
        End Sub
        ''' <summary>
        ''' Encrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        ''' If the file exists, it will be overwrutten regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="source">Source of file to encrypt.</param>
        ''' <param name="destination">Destination path and filename of file to savefile as.  To avoid encryption errors, make sure the destination file is different than the destination when encrypting.</param>
        ''' <param name="key">The encryption value to use for encryption.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        ''' <param name="iv">Key parameter to use for encryption.</param>
        ''' <remarks>Will overwrite and existing file regardless of encryption type (ANSI, UTF-8, Unicode or BigEndianUnicode</remarks>
        Public Sub EncryptAsync(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream, ByVal key As String, ByVal iv As String, ByVal eventKey As Object)
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            myEngine.AsyncStreamSource = source
            myEngine.AsyncStreamDestintation = destination
            myEngine.Key = key
            myEngine.Iv = iv
            ' EventKey comes back in PercentComplete and ProcessCompleted, which is how a listener
            ' tells overlapping runs on the same component apart.
            myEngine.EventKey = eventKey
            myEngine.AsyncMethod = AsyncMethods.StreamEncrypt
            ' These settings are copied now. Changing PersistentStream or EncryptWithPasswordCheck
            ' after the call does not affect a run already started.
            myEngine.PersistentStream = PersistentStream
            myEngine.EncryptWithPasswordCheck = EncryptWithPasswordCheck
            ' ExecuteAsync takes no arguments, so every input is set on the engine before the
            ' thread starts. Each call builds its own engine, so overlapping runs do not overwrite
            ' each other's settings.
            Dim thread As New Thread(AddressOf myEngine.ExecuteAsync)
            ' A background thread does not keep the process alive. If the application exits first,
            ' this run stops unfinished.
            thread.IsBackground = True
            thread.Start()
            ' The field is assigned only after Start, so an AbortAsync call from another thread in
            ' between still sees the previous thread.
            activeThread = thread
        End Sub

        ''' <summary>
        ''' Encrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        ''' If the file exists, it will be overwrit regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="sourceFile">Full path of the source file to encrypt.</param>
        ''' <param name="destinationFile">Full path of the destination file to encrypt (encrypted output). To avoid encryption errors, make sure the destination file is different than the destination file.</param>
        ''' <param name="key">The encryption value to use for encryption.</param>
        ''' <param name="overwrite">Overwrite the destination file.  If this value is set to False and the file exists, then the process will not complete.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        ''' <remarks>Will overwrite and existing file regardless of encryption type (ANSI, UTF-8, Unicode or BigEndianUnicode).</remarks>
        Public Sub EncryptAsync(ByVal sourceFile As String, ByVal destinationFile As String, ByVal key As String, ByVal overwrite As Boolean, ByVal eventKey As Object)
            EncryptAsync(sourceFile, destinationFile, key, Iv, overwrite, eventKey)
        End Sub

        ''' <summary>
        ''' Encrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        ''' If the file exists, it will be overwrutten regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="sourceFile">Full path of the source file to encrypt.</param>
        ''' <param name="destinationFile">Full path of the destination file to encrypt (encrypted output). To avoid encryption errors, make sure the destination file is different than the destination file.</param>
        ''' <param name="key">The encryption value to use for encryption.</param>
        ''' <param name="overwrite">Overwrite the destination file.  If this value is set to False and the file exists, then the process will not complete.</param>
        ''' <param name="iv">Key parameter to use for encryption.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        ''' <remarks>Will overwrite and existing file regardless of encryption type (ANSI, UTF-8, Unicode or BigEndianUnicode).</remarks>
        Public Sub EncryptAsync(ByVal sourceFile As String, ByVal destinationFile As String, ByVal key As String, ByVal iv As String, ByVal overwrite As Boolean, ByVal eventKey As Object)
            ' For file runs, PersistentStream and EncryptWithPasswordCheck are not copied onto the
            ' engine; only the stream runs copy them.
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            myEngine.AsyncSourceFile = sourceFile
            myEngine.AsyncDestinationFile = destinationFile
            myEngine.AsyncOverwrite = overwrite
            myEngine.Key = key
            myEngine.Iv = iv
            myEngine.EventKey = eventKey
            myEngine.AsyncMethod = AsyncMethods.FileEncrypt
            ' This thread is not marked IsBackground, unlike the other async methods. It stays a
            ' foreground thread, and the process keeps running until the file is done.
            Dim thread As New Thread(AddressOf myEngine.ExecuteAsync)
            ' The source path becomes the thread name, which identifies the run in a debugger.
            thread.Name = sourceFile
            thread.Start()
            activeThread = thread
        End Sub
#End Region
#Region "Async File Decryption Methods"

        ''' <summary>
        ''' Decrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        ''' If the file exists, it will be overwrutten regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="source">Source of file to decrypt.</param>
        ''' <param name="destination">Destination path and filename of file to save as.  To avoid decryption errors, make sure the destination file is different than the source of decryption.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        Public Sub DecryptAsync(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream, ByVal eventKey As Object)
            DecryptAsync(source, destination, Key, Iv, eventKey)
        End Sub


        ''' <summary>
        ''' Decrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        ''' If the file exists, it will be overwrutten regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="source">Source of file to decrypt.</param>
        ''' <param name="destination">Destination path and filename of file to save as.  To avoid decryption errors, make sure the destination file is different than the source of decryption.</param>
        ''' <param name="key">The decryption value to use for decryption.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        Public Sub DecryptAsync(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream, ByVal key As String, ByVal eventKey As Object)
            DecryptAsync(source, destination, key, Iv, eventKey)
        End Sub

        ''' <summary>
        '''  Decrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        '''  If the file exists, it will be overwrutten regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="sourceFile">Full path of source filename to decrypt.</param>
        ''' <param name="destinationFile">Full path of destination filename to decrypt to.  To avoid decryption errors, make sure the destination file is different than the source of decryption.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        ''' <param name="overwrite">Overwrite the destination file.  If this value is set to False and the file exists, then the process will not complete.</param>
        ''' <remarks></remarks>
        Public Sub DecryptAsync(ByVal sourceFile As String, ByVal destinationFile As String, ByVal overwrite As Boolean, ByVal eventKey As Object)
            DecryptAsync(sourceFile, destinationFile, Key, Iv, overwrite, eventKey)
        End Sub
        ''' <summary>
        '''  Decrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        '''  If the file exists, it will be overwrutten regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="sourceFile">Full path of source filename to decrypt.</param>
        ''' <param name="destinationFile">Full path of destination filename to decrypt to.  To avoid decryption errors, make sure the destination file is different than the source of decryption.</param>
        ''' <param name="key">The decryption value to use for decryption.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        ''' <param name="overwrite">Overwrite the destination file.  If this value is set to False and the file exists, then the process will not complete.</param>
        Public Sub DecryptAsync(ByVal sourceFile As String, ByVal destinationFile As String, ByVal key As String, ByVal overwrite As Boolean, ByVal eventKey As Object)
            DecryptAsync(sourceFile, destinationFile, key, Iv, overwrite, eventKey)
        End Sub

        ''' <summary>
        '''  Decrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        '''  If the file exists, it will be overwrutten regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="sourceFile">Full path of source filename to decrypt.</param>
        ''' <param name="destinationFile">Full path of destination filename to decrypt to.  To avoid decryption errors, make sure the destination file is different than the source of decryption.</param>
        ''' <param name="key">The decryption value to use for decryption.</param>
        ''' <param name="iv">Key paraameter to use for decryption.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        ''' <param name="overwrite">Overwrite the destination file.  If this value is set to False and the file exists, then the process will not complete.</param>
        Public Sub DecryptAsync(ByVal sourceFile As String, ByVal destinationFile As String, ByVal key As String, ByVal iv As String, ByVal overwrite As Boolean, ByVal eventKey As Object)
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            myEngine.AsyncSourceFile = sourceFile
            myEngine.AsyncDestinationFile = destinationFile
            myEngine.AsyncOverwrite = overwrite
            myEngine.Key = key
            myEngine.Iv = iv
            myEngine.EventKey = eventKey
            myEngine.AsyncMethod = AsyncMethods.FileDecrypt
            Dim thread As New Thread(AddressOf myEngine.ExecuteAsync)
            ' This file run is a background thread, unlike file encryption, so it ends with the
            ' process.
            thread.IsBackground = True
            thread.Start()
            activeThread = thread
        End Sub


#End Region
#Region "Async stream Decrypt"

        ''' <summary>
        '''  Decrypts a file in a separate async thread.  Listen to PercenteComplete and ProcessComplete events to control what is  shown to the user.  No UI updates during this method.
        '''  If the file exists, it will be overwrutten regardless of the destination encryption "type".
        ''' </summary>
        ''' <param name="source">Source of file to decrypt.</param>
        ''' <param name="destination">Destination path and filename of file to save as.  To avoid decryption errors, make sure the destination file is different than the source of decryption.</param>
        ''' <param name="key">The decryption value to use for decryption.</param>
        ''' <param name="iv">Key parameter to use for decryption.</param>
        ''' <param name="eventKey">This value will be returned in the PercentComplete and ProcessComplete events to "filter" data returned to a specific atomic event call.</param>
        Public Sub DecryptAsync(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream, ByVal key As String, ByVal iv As String, ByVal eventKey As Object)
            Dim myEngine As New SymmetricAlgorithmEngine(Me)
            myEngine.AsyncStreamSource = source
            myEngine.AsyncStreamDestintation = destination
            myEngine.Key = key
            myEngine.Iv = iv
            myEngine.EventKey = eventKey
            myEngine.AsyncMethod = AsyncMethods.StreamDecrypt
            myEngine.PersistentStream = PersistentStream
            myEngine.EncryptWithPasswordCheck = EncryptWithPasswordCheck
            Dim thread As New Thread(AddressOf myEngine.ExecuteAsync)
            thread.IsBackground = True
            thread.Start()
            activeThread = thread
        End Sub
#End Region
#End Region
#Region "Validate Key / IV"

        ''' <summary>
        ''' Turns Nothing or "" into Nothing so the Key and Iv getters fall back to their defaults.
        ''' Other values are trimmed, so " abc " becomes "abc". The length test runs before Trim, so
        ''' a value of only spaces is stored as an empty string rather than Nothing, and the getters
        ''' then return that empty string instead of a fallback.
        ''' </summary>
        Private Function VerifyCert(ByVal cert As String) As String
            If cert Is Nothing OrElse cert.Length = 0 Then Return Nothing
            Return cert.Trim
        End Function

#End Region
    End Class
End Namespace

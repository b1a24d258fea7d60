Imports System.ComponentModel
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web.UI

Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Namespace Web.UI.MuddledHyperlink
    ' Garble hyperlink addresses to make it more difficult
    ' for web-scraping bots to suck all the email addresses off your site.
    <ToolboxData("<{0}:MuddledHyperlink runat=server></{0}:MuddledHyperlink>"), ToolboxBitmap(GetType(EmailHyperlink), "Ico.EmailHyperlink.bmp"), DefaultProperty("Text")> _
    Public Class MuddledHyperlink : Inherits HyperLink
        Private Const KeyString As String = "<encryption-key>"
        Private Const IVString As String = "<encryption-iv>"

        ' The address is kept encrypted in viewstate to hide the email address.
        ' This makes it more difficult for people to simply do a "view source"
        ' to read the e-mail address
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            ' The base load runs first so that ViewState holds the encrypted string written by
            ' SaveViewState. Decrypting it in place gives plain NavigateUrl back before any later
            ' use. Decrypt throws on text that is not base64 or is shorter than 8 bytes, so
            ' viewstate like that makes this load fail.
            MyBase.LoadViewState(savedState)
            If ViewState("NavigateUrl") IsNot Nothing Then
                ViewState("NavigateUrl") = Decrypt(CStr(ViewState("NavigateUrl")))
            End If
        End Sub

        ''' <summary>
        ''' Reverses Encrypt. The input is base64 of an 8-byte IV followed by TripleDES ciphertext,
        ''' so the IV is read from that prefix rather than generated.
        ''' </summary>
        Private Function Decrypt(ByVal Input As String) As String

            Dim triple As New TripleDESCryptoServiceProvider()
            ' This must match Encrypt's derivation exactly (same KeyString, same 8-byte salt, 1000
            ' iterations, 16 bytes). Otherwise saved viewstate cannot be read back.
            triple.Key = (New Rfc2898DeriveBytes(KeyString, New Byte(7) {}, 1000)).GetBytes(16)

            Dim byteArr() As Byte = Convert.FromBase64String(Input)
            Dim iv As Byte() = New Byte(7) {}
            ' Fewer than 8 decoded bytes cannot even hold the IV, so such input is rejected before
            ' any decryption.
            If byteArr.Length < iv.Length Then
                Throw New CryptographicException()
            End If
            Array.Copy(byteArr, iv, iv.Length)
            triple.IV = iv

            ' Input.Length only sets the starting capacity; the MemoryStream grows as plaintext is
            ' written.
            Dim ms As New MemoryStream(Input.Length)
            Dim cs As New CryptoStream(ms, triple.CreateDecryptor(), CryptoStreamMode.Write)
            ' Only the bytes after the IV prefix are ciphertext. For a 32-byte payload, the last
            ' 24 bytes are decrypted.
            cs.Write(byteArr, iv.Length, byteArr.Length - iv.Length)
            ' FlushFinalBlock processes the last block and removes the padding. Without it, the
            ' tail of the plaintext would stay inside the transform.
            cs.FlushFinalBlock()

            ' An upper bound of ms.Length - 1 gives an array of exactly ms.Length bytes.
            Dim BufferIn(ms.Length - 1) As Byte
            ms.Position = 0
            ms.Read(BufferIn, 0, ms.Length)
            ' The CryptoStream is closed only after the read, because closing it also closes ms.
            cs.Close()

            Return System.Text.Encoding.UTF8.GetString(BufferIn)
        End Function

        ''' <summary>
        ''' Produces base64 of the IV followed by the ciphertext. The IV is random on each call, so
        ''' the same address encrypts differently on every save. Example: a 20-byte UTF-8 address
        ''' pads to 24 bytes under the default PKCS7 padding; with the 8-byte IV that is 32 bytes,
        ''' or 44 base64 characters.
        ''' </summary>
        Private Function Encrypt(ByVal input As String) As String

            Dim triple As New TripleDESCryptoServiceProvider()
            triple.GenerateIV()
            triple.Key = (New Rfc2898DeriveBytes(KeyString, New Byte(7) {}, 1000)).GetBytes(16)

            Dim ms As New MemoryStream(input.Length * 2)
            ' The IV goes into ms before the CryptoStream is attached, so it stays unencrypted as
            ' the prefix Decrypt reads.
            ms.Write(triple.IV, 0, triple.IV.Length)
            Dim cs As New CryptoStream(ms, triple.CreateEncryptor(), CryptoStreamMode.Write)

            Dim byteArr() As Byte = System.Text.Encoding.UTF8.GetBytes(input)
            cs.Write(byteArr, 0, byteArr.Length)
            cs.FlushFinalBlock()

            Dim BufferIn(ms.Length - 1) As Byte
            ms.Position = 0
            ms.Read(BufferIn, 0, ms.Length)
            cs.Close()

            Return Convert.ToBase64String(BufferIn)
        End Function

        'Responsible for muddling the text
        Private Delegate Function MuddleDelegate(ByVal Input As String) As String

        'alternately appends characters to the back and puts them at the front
        Private Function Muddle0(ByVal Input As String) As String
            ' Every Muddle method turns Nothing into an empty string, so the chain in Render never
            ' passes Nothing on.
            If Input Is Nothing Then
                Return String.Empty
            End If

            Dim strBuild As String = String.Empty
            ' Even indexes are appended and odd ones prepended. For "abcd": "a", then "ba", then
            ' "bac", then "dbac".
            For iLoop As Integer = 0 To Input.Length - 1
                If iLoop Mod 2 = 0 Then
                    strBuild = strBuild & Input(iLoop)
                Else
                    strBuild = Input(iLoop) & strBuild
                End If
            Next

            Return strBuild
        End Function

        'That one is easy to see through. reverses the string
        Private Function Muddle1(ByVal Input As String) As String
            If Input Is Nothing Then
                Return String.Empty
            End If

            Dim strBuild As String = String.Empty
            For iLoop As Integer = 0 To Input.Length - 1
                strBuild = Input(iLoop) & strBuild
            Next

            Return strBuild
        End Function

        'randomly scatters characters all over
        Private Function Muddle2(ByVal Input As String) As String
            If Input Is Nothing Then
                Return String.Empty
            End If

            Dim strBuild As String = String.Empty
            Dim rndGen As New Random()
            For iLoop As Integer = 0 To Input.Length - 1
                ' Before each index divisible by 3, one randomly chosen character of the input is
                ' inserted. The output is n + ceil(n/3) long: "abcd" becomes random, a, b, c,
                ' random, d. The inserted characters come only from the input itself.
                If iLoop Mod 3 = 0 Then
                    strBuild = strBuild & Input(rndGen.Next(0, Input.Length))
                End If
                strBuild = strBuild & Input(iLoop)
            Next
            Return strBuild
        End Function

        'puts the characters at even positions first, reversed, and then the odds
        Private Function Muddle3(ByVal Input As String) As String
            If Input Is Nothing Then
                Return String.Empty
            End If

            Dim strBuild As String = String.Empty
            For iLoop As Integer = 0 To Input.Length - 1
                ' Odd indexes are appended and even ones prepended. For "abcd": "a", then "ab",
                ' then "cab", then "cabd".
                If iLoop Mod 2 <> 0 Then
                    strBuild = strBuild & Input(iLoop)
                Else
                    strBuild = Input(iLoop) & strBuild
                End If
            Next
            Return strBuild
        End Function

        'reverses the order of the three-character chunks of the string
        Private Function Muddle4(ByVal Input As String) As String
            If Input Is Nothing Then
                Return String.Empty
            End If

            Dim strBuild As String = String.Empty
            For iLoop As Integer = 0 To Input.Length - 1 Step 3
                Dim strSub As String
                ' The final chunk can be shorter than three characters, so Substring(iLoop) takes
                ' whatever is left. "abcdefgh" becomes "ghdefabc".
                If iLoop + 3 > Input.Length Then
                    strSub = Input.Substring(iLoop)
                Else
                    strSub = Input.Substring(iLoop, 3)
                End If
                strBuild = strSub & strBuild

            Next

            Return strBuild
        End Function

        'randomly scatters characters, alternating between every second and every third position
        Private Function Muddle5(ByVal Input As String) As String
            If Input Is Nothing Then
                Return String.Empty
            End If

            Dim strBuild As String = String.Empty
            Dim rndGen As New Random()
            Dim scatter As Boolean = True
            For iLoop As Integer = 0 To Input.Length - 1
                ' scatter flips after every insertion, so the test alternates between "even index"
                ' and "multiple of three". Starting from True, random characters go before indexes
                ' 0, 3, 4, 6, 8, 9.
                If ((Not scatter AndAlso iLoop Mod 3 = 0) OrElse (scatter AndAlso iLoop Mod 2 = 0)) Then
                    strBuild = strBuild & Input(rndGen.Next(0, Input.Length))
                    scatter = Not scatter
                End If

                strBuild = strBuild & Input(iLoop)
            Next
            Return strBuild
        End Function

        'Swaps the bits 4 and 8 of each character
        Private Function Muddle6(ByVal Input As String) As String
            If Input Is Nothing Then
                Return String.Empty
            End If

            Dim strBuild As String = String.Empty
            For iLoop As Integer = 0 To Input.Length - 1
                Dim uInput As UInt16 = Convert.ToUInt16(Input(iLoop))
                Dim bool1 As Boolean = CBool((uInput And 4) > 0)
                Dim bool2 As Boolean = CBool((uInput And 8) > 0)
                ' 65523 keeps every bit of the 16-bit code except the bits worth 4 and 8; each of
                ' those is then set from the other's old value. Example: 'e' (101) has the 4 bit
                ' set and the 8 bit clear, giving 97 Or 8 = 105, which is 'i'. Applying it twice
                ' restores the input.
                Dim output As UInt16 = Convert.ToUInt16(uInput And 65523)
                If bool1 Then output = output Or 8
                If bool2 Then output = output Or 4
                strBuild += Convert.ToChar(output)
            Next
            Return strBuild
        End Function

        'puts a random vowel in front of every vowel in the string
        Private Function Muddle7(ByVal Input As String) As String
            If Input Is Nothing Then
                Return String.Empty
            End If

            Dim vowels As Char() = New Char() {"a"c, "e"c, "i"c, "o"c, "u"c, "y"c}
            Dim rndGen As New Random()
            Dim strBuild As String = String.Empty
            For iLoop As Integer = 0 To Input.Length - 1
                ' BinarySearch needs a sorted array, and the vowels are listed in ascending order.
                ' Matching is on the lowercased character, so 'E' also gets a random lowercase
                ' vowel in front of it. Next(0, 6) can pick any of the six entries.
                If Array.BinarySearch(vowels, [Char].ToLower(Input(iLoop))) >= 0 Then
                    strBuild += vowels(rndGen.Next(0, 6))
                End If
                strBuild += Input(iLoop)
            Next

            Return strBuild
        End Function

        'puts random characters of the string after each character
        Private Function Muddle8(ByVal Input As String) As String
            If Input Is Nothing Then
                Return String.Empty
            End If

            Dim rndGen As New Random()
            Dim strBuild As String = String.Empty
            For iLoop As Integer = 0 To Input.Length - 1
                strBuild += Input(iLoop)

                'the number of random characters is based on this letter
                For iRand As Integer = 0 To Convert.ToInt32((Convert.ToUInt16(Input(iLoop)) Mod 6)) - 1
                    ' Each character is followed by (its code Mod 6) extra characters, from 0 to
                    ' 5. 'a' (97) adds one and 'f' (102) adds none. This loop runs only for a
                    ' non-empty input, so the random index is always valid.
                    Dim idx As Integer = rndGen.Next(0, Input.Length)
                    strBuild += Input(idx)
                Next
            Next

            Return strBuild
        End Function

        'Change the order of pairs
        Private Function Muddle9(ByVal Input As String) As String
            If Input Is Nothing Then
                Return String.Empty
            End If
            Dim strBuild As String = String.Empty
            For iLoop As Integer = 0 To Input.Length - 1
                ' Swaps each adjacent pair. On odd lengths the last character stays in place:
                ' "abcde" becomes "badce".
                If iLoop Mod 2 = 0 Then
                    If iLoop + 1 < Input.Length Then
                        strBuild += Input(iLoop + 1)
                    Else
                        strBuild += Input(iLoop)
                    End If
                Else
                    strBuild += Input(iLoop - 1)
                End If
            Next
            Return strBuild
        End Function

        ''' <summary>
        ''' Picks the Muddle method named by this iteration's ScrambleMethod entry. Any value
        ''' outside 0 to 9 yields Nothing.
        ''' </summary>
        Private Function MuddleFunction(ByVal iteration As Integer) As MuddleDelegate
            Select Case ScrambleMethod(iteration)
                Case 0
                    Return New MuddleDelegate(AddressOf Muddle0)
                Case 1
                    Return New MuddleDelegate(AddressOf Muddle1)
                Case 2
                    Return New MuddleDelegate(AddressOf Muddle2)
                Case 3
                    Return New MuddleDelegate(AddressOf Muddle3)
                Case 4
                    Return New MuddleDelegate(AddressOf Muddle4)
                Case 5
                    Return New MuddleDelegate(AddressOf Muddle5)
                Case 6
                    Return New MuddleDelegate(AddressOf Muddle6)
                Case 7
                    Return New MuddleDelegate(AddressOf Muddle7)
                Case 8
                    Return New MuddleDelegate(AddressOf Muddle8)
                Case 9
                    Return New MuddleDelegate(AddressOf Muddle9)
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Cached per instance, so OnPreRender registers scripts under the same names that Render
        ''' later calls.
        ''' </summary>
        Private _functionName As String()

        ' Create the function names that get generated when
        ' unscrambling the address. A random string is used to make it more
        ' difficult for bots to figure out what the code is doing.
        '
        ' The onClick attribute becomes
        ' window.location.href=f1(f2(...('muddled address')...));
        ' so the generated functions are applied to the muddled address in turn.
        Private ReadOnly Property FunctionName() As String()
            Get
                ' Sized from _obscuringIterations on first read and never resized afterwards. The
                ' same holds for ScrambleMethod, so ObscuringIterations must be set before either
                ' is first read.
                If _functionName Is Nothing Then
                    _functionName = New String((_obscuringIterations) - 1) {}
                    For iLoop As Integer = 0 To _obscuringIterations - 1
                        ' The "f" prefix keeps the name a valid JavaScript identifier even when
                        ' the 32 hex digits of the "N" format start with a digit.
                        _functionName(iLoop) = "f" & Guid.NewGuid().ToString("N")
                    Next
                End If
                Return _functionName
            End Get
        End Property

        Private _obscuringIterations As Byte = 1

        ' Determines how many times the URL is muddled

        <Description("Specifies how many times the URL will be muddled.  " + "Enter 0 to have the server determine a random number between 1-8 each time")> _
        Public Property ObscuringIterations() As Byte
            Get
                Return _obscuringIterations
            End Get
            Set(ByVal Value As Byte)
                ' Zero is stored only in the designer. Anywhere else it becomes a random count
                ' from 1 to 8, because the upper bound of Next is exclusive.
                If Value <> 0 OrElse (Me.Site IsNot Nothing AndAlso Me.Site.DesignMode) Then
                    _obscuringIterations = Value
                Else
                    ' When a property is set to zero, it sets a random number of iterations from 1 to 8
                    Dim rndGen As New Random()
                    _obscuringIterations = Convert.ToByte(rndGen.Next(1, 9))
                End If
            End Set
        End Property

        Private _scrabmleMethod As Integer()

        Friend Property ScrambleMethod() As Integer()
            Get
                ' Each iteration draws one method number from 0 to 9, once per instance. The
                ' Friend setter can replace the whole array.
                If _scrabmleMethod Is Nothing Then
                    _scrabmleMethod = New Integer((_obscuringIterations) - 1) {}
                    Dim rndGen As Random = New Random()
                    For iLoop As Integer = 0 To _obscuringIterations - 1
                        _scrabmleMethod(iLoop) = rndGen.Next(0, 10)
                    Next
                End If
                Return _scrabmleMethod
            End Get
            Set(ByVal Value As Integer())
                _scrabmleMethod = Value
            End Set
        End Property

        ''' <summary>
        ''' Scripts are registered here, before Render, so the functions the onClick calls are
        ''' already on the page. When e is Nothing, nothing is registered and the base OnPreRender
        ''' is skipped.
        ''' </summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            If e Is Nothing Then
                Return
            End If

            For iLoop As Integer = 0 To _obscuringIterations - 1
                'Determines which function to call and passes it in
                Dim functionName As String = New System.Resources.ResourceManager("MimeVex.Web.UI.MuddledHyperlink.Resources", System.Reflection.Assembly.GetAssembly(Me.GetType)).GetString("obnavto" & ScrambleMethod(iLoop).ToString)
                functionName = functionName.Replace("obnavTo", Me.FunctionName(iLoop))
                Page.RegisterClientScriptBlock(Me.FunctionName(iLoop), functionName)
            Next
            MyBase.OnPreRender(e)
        End Sub

        Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
            If output Is Nothing Then
                Return
            End If
            ' In the designer the plain link is rendered unchanged.
            If Site Is Nothing OrElse Not Site.DesignMode Then
                ' Any existing onClick code is kept and ended with a semicolon, so the appended
                ' navigation runs as a separate statement.
                Dim code As String = Me.Attributes("onClick")
                If code Is Nothing Then
                    code = String.Empty
                ElseIf Not code.EndsWith(";") Then
                    code &= ";"
                End If

                code &= "window.location.href="
                ' Names are nested from the last index down, so FunctionName(0) ends up innermost
                ' and runs first in the browser.
                For iLoop As Integer = _obscuringIterations - 1 To 0 Step -1
                    code &= FunctionName(iLoop) & "("
                Next

                Dim address As String = NavigateUrl
                ' Muddles are applied from the last index down, so index 0 is applied last and is
                ' the first one its client function sees. With two iterations, the address is
                ' M0(M1(url)) and the href is f1(f0('...')).
                For iLoop As Integer = _obscuringIterations - 1 To 0 Step -1
                    address = MuddleFunction(iLoop).Invoke(address)
                Next

                ' Backslashes are escaped before quotes; the other order would double the
                ' backslash added for a quote. a'b becomes 'a\'b'.
                code &= "'" & address.Replace("\", "\\").Replace("'", "\'") & "'"
                For iLoop As Integer = 0 To _obscuringIterations - 1
                    code &= ")"
                Next
                code &= ";"

                Me.Attributes.Add("onClick", code)
                ' Only "#" reaches the href. SaveViewState has already run earlier in the page
                ' lifecycle, so the state saved for this request still holds the real address.
                NavigateUrl = "#"
            End If
            MyBase.Render(output)
        End Sub

        ''' <summary>
        ''' The value is encrypted in place only while the base class serializes it, then decrypted
        ''' back, so the live NavigateUrl stays plain for Render in the same request.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            If ViewState("NavigateUrl") IsNot Nothing Then
                ViewState("NavigateUrl") = Encrypt(CStr(ViewState("NavigateUrl")))
            End If
            Dim ret As Object = MyBase.SaveViewState()
            If ViewState("NavigateUrl") IsNot Nothing Then
                ViewState("NavigateUrl") = Decrypt(CStr(ViewState("NavigateUrl")))
            End If
            Return ret
        End Function
    End Class
End Namespace

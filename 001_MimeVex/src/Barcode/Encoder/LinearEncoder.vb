Imports System.Text
Imports MimeVex.Web.UI.Barcodes

Namespace Barcode.Encoder

    ''' <summary>
    ''' Encodes the linear symbologies as a module string: "0" a space module, "1" a bar module,
    ''' "2" a short POSTNET bar module. The symbols come from the linear barcode engine; Code 11
    ''' is laid out here, as that engine has no Code 11.
    ''' </summary>
    Public Class LinearEncoder

        ''' <summary>Wide to narrow element ratio.</summary>
        Public narrowratio As Integer = 3

        ''' <summary>
        ''' Returns the module string of text in the symbology (a Symbology value), or "" when the
        ''' text cannot be encoded. checkstr gets the visible check characters, encodeinfo the
        ''' symbol's name and encodevalue the encoded text with its check characters.
        ''' </summary>
        Public Function Encoding(ByVal symbology As Integer, ByVal text As String, ByVal addCheck As Boolean, ByRef checkstr As String, ByRef encodeinfo As String, ByRef encodevalue As String) As String
            checkstr = ""
            encodeinfo = ""
            encodevalue = ""
            If text Is Nothing OrElse text.Length = 0 Then Return ""
            If symbology = CInt(Barcode.Symbology.Code11) Then
                Return EncodeCode11(text, addCheck, checkstr, encodeinfo, encodevalue)
            End If

            Dim type As BarcodeType
            Select Case CType(symbology, Barcode.Symbology)
                Case Barcode.Symbology.Code39
                    type = If(addCheck, BarcodeType.CODE39CHECK, BarcodeType.CODE39)
                Case Barcode.Symbology.Code39ASCII
                    type = If(addCheck, BarcodeType.CODE39CHECK, BarcodeType.CODE39)
                    text = ToCode39Ascii(text)
                    If text Is Nothing Then Return ""
                Case Barcode.Symbology.Code93 : type = BarcodeType.CODE93
                Case Barcode.Symbology.UPCA : type = BarcodeType.UPCA
                Case Barcode.Symbology.EAN13 : type = BarcodeType.EAN13
                Case Barcode.Symbology.EAN8 : type = BarcodeType.EAN8
                Case Barcode.Symbology.UPCE : type = BarcodeType.UPCE
                Case Barcode.Symbology.BookLand
                    type = BarcodeType.EAN13
                    text = ToBookland(text)
                Case Barcode.Symbology.Code128 : type = BarcodeType.CODE128B
                Case Barcode.Symbology.UCC128 : type = BarcodeType.EAN128B
                Case Barcode.Symbology.Code25
                    type = BarcodeType.C2OF5
                    If addCheck Then text &= Mod10Check(text)
                Case Barcode.Symbology.I25
                    type = BarcodeType.INTERLEAVED2OF5
                    If addCheck Then text &= Mod10Check(text)
                    If text.Length Mod 2 <> 0 Then text = "0" & text
                Case Barcode.Symbology.Codabar : type = BarcodeType.CODABAR
                Case Barcode.Symbology.MSI : type = BarcodeType.MSIPLESSEYCHECK10
                Case Barcode.Symbology.Postnet : type = BarcodeType.POSTNET
                Case Else
                    Return ""
            End Select

            Dim bc As New MimeVex.Web.UI.Barcodes.Barcode(type)
            If Not bc.SetData(text.ToCharArray()) Then Return ""
            If bc.BarTypeWidths.Count = 2 Then
                bc.BarTypeWidths(1) = narrowratio
                bc.SpaceTypeWidths(1) = narrowratio
            End If
            ' The image sets its own margins.
            bc.ClearAreas(BarcodeClearArea.Left) = 0
            bc.ClearAreas(BarcodeClearArea.Right) = 0
            Dim modules As Char() = New String("0"c, bc.ModuleCount).ToCharArray()
            Dim be As BarEnumerator = bc.EnumerateBars(1)
            While be.MoveNext()
                Dim bar As Bar = CType(be.Current, Bar)
                Dim c As Char = "1"c
                If type = BarcodeType.POSTNET AndAlso (bar.Style And BarcodeBarStyles.LongBar) = 0 Then c = "2"c
                For i As Integer = bar.X To bar.X + bar.Width - 1
                    modules(i) = c
                Next
            End While
            Dim sb As New StringBuilder()
            Dim ck As String = bc.CheckChars
            If ck IsNot Nothing Then
                ' Hidden check chars (bit 7 set) are not shown.
                For Each c As Char In ck
                    If (AscW(c) And &H80) = 0 Then sb.Append(c)
                Next
            End If
            checkstr = sb.ToString()
            encodeinfo = bc.BarcodeType.ToString()
            encodevalue = bc.ActualData & checkstr
            Return New String(modules)
        End Function

        ''' <summary>
        ''' Weights 3 and 1 from the rightmost digit, mod 10.
        ''' </summary>
        Private Shared Function Mod10Check(ByVal text As String) As String
            Dim sum As Integer = 0
            Dim w As Integer = 3
            For i As Integer = text.Length - 1 To 0 Step -1
                If Not Char.IsDigit(text(i)) Then Return ""
                sum += (AscW(text(i)) - &H30) * w
                w = 4 - w
            Next
            Return ChrW(&H30 + (10 - sum Mod 10) Mod 10).ToString()
        End Function

        ''' <summary>
        ''' An ISBN (its first 9 digits) becomes the 978 EAN-13 body.
        ''' </summary>
        Private Shared Function ToBookland(ByVal text As String) As String
            Dim digits As New StringBuilder()
            For Each c As Char In text
                If Char.IsDigit(c) Then digits.Append(c)
            Next
            Dim s As String = digits.ToString()
            If s.Length >= 12 AndAlso (s.StartsWith("978") OrElse s.StartsWith("979")) Then Return s.Substring(0, 12)
            If s.Length < 9 Then Return s
            Return "978" & s.Substring(0, 9)
        End Function

        ' Full ASCII Code 39: the pair (or char) for codes 0 to 127.
        Private Shared ReadOnly _ascii39 As String() = BuildAscii39()

        Private Shared Function BuildAscii39() As String()
            Dim t As String() = New String(127) {}
            t(0) = "%U"
            For c As Integer = 1 To 26 : t(c) = "$" & ChrW(64 + c) : Next
            For c As Integer = 27 To 31 : t(c) = "%" & ChrW(65 + c - 27) : Next
            t(32) = " "
            For c As Integer = 33 To 44 : t(c) = "/" & ChrW(65 + c - 33) : Next
            t(45) = "-" : t(46) = "." : t(47) = "/O"
            For c As Integer = 48 To 57 : t(c) = ChrW(c).ToString() : Next
            t(58) = "/Z"
            For c As Integer = 59 To 63 : t(c) = "%" & ChrW(70 + c - 59) : Next
            t(64) = "%V"
            For c As Integer = 65 To 90 : t(c) = ChrW(c).ToString() : Next
            For c As Integer = 91 To 95 : t(c) = "%" & ChrW(75 + c - 91) : Next
            t(96) = "%W"
            For c As Integer = 97 To 122 : t(c) = "+" & ChrW(c - 32) : Next
            For c As Integer = 123 To 127 : t(c) = "%" & ChrW(80 + c - 123) : Next
            Return t
        End Function

        Private Shared Function ToCode39Ascii(ByVal text As String) As String
            Dim sb As New StringBuilder()
            For Each c As Char In text
                If AscW(c) > 127 Then Return Nothing
                sb.Append(_ascii39(AscW(c)))
            Next
            Return sb.ToString()
        End Function

        ' Code 11 elements (bar, space, bar, space, bar; 1 = wide) of 0 to 9, "-" and start/stop.
        Private Const _code11Chars As String = "0123456789-"
        Private Shared ReadOnly _code11 As String() = {"00001", "10001", "01001", "11000", "00101", "10100", "01100", "00011", "10010", "10000", "00100", "00110"}

        ''' <summary>
        ''' Code 11 with its C check digit, and a K check digit for 10 or more data chars.
        ''' </summary>
        Private Function EncodeCode11(ByVal text As String, ByVal addCheck As Boolean, ByRef checkstr As String, ByRef encodeinfo As String, ByRef encodevalue As String) As String
            For Each c As Char In text
                If _code11Chars.IndexOf(c) < 0 Then Return ""
            Next
            If addCheck Then
                checkstr = Code11Check(text, 10)
                If text.Length >= 10 Then checkstr &= Code11Check(text & checkstr, 9)
            End If
            Dim sb As New StringBuilder()
            Dim all As String = text & checkstr
            AppendCode11(sb, _code11(11))
            For Each c As Char In all
                AppendCode11(sb, _code11(_code11Chars.IndexOf(c)))
            Next
            AppendCode11(sb, _code11(11))
            sb.Length -= 1
            encodeinfo = "Code 11"
            encodevalue = all
            Return sb.ToString()
        End Function

        Private Sub AppendCode11(ByVal sb As StringBuilder, ByVal elements As String)
            For k As Integer = 0 To 4
                Dim w As Integer = If(elements(k) = "1"c, narrowratio, 1)
                sb.Append(If(k Mod 2 = 0, "1"c, "0"c), w)
            Next
            ' Narrow gap between chars.
            sb.Append("0"c)
        End Sub

        ''' <summary>
        ''' Weights 1 to maxWeight, repeating, from the rightmost char; mod 11 ("-" is 10).
        ''' </summary>
        Private Shared Function Code11Check(ByVal text As String, ByVal maxWeight As Integer) As String
            Dim sum As Integer = 0
            Dim w As Integer = 1
            For i As Integer = text.Length - 1 To 0 Step -1
                sum += _code11Chars.IndexOf(text(i)) * w
                w = If(w = maxWeight, 1, w + 1)
            Next
            Return _code11Chars(sum Mod 11).ToString()
        End Function
    End Class

End Namespace

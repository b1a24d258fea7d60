' Describes one barcode character: bit 128 of the char code selects 3-bit stripe slots instead of
' 2-bit ones, the other code bits hold the stripe count, and bcStripes packs the stripes with slot
' ind at bit ind*2 or ind*3. In each stripe, bit 0 marks a bar and the higher bits a width index.
Namespace Web.UI.Barcodes
    Friend Class CharDef
        Private bcCharCode As Char
        Private bcStripes As UInt32

        '
        ' Constructors
        '
        Public Sub New()
            Me.bcCharCode = ChrW(0)
            Me.bcStripes = 0
        End Sub
        Public Sub New(ByVal charCode As Char, ByVal stripes As UInt32)
            Me.bcCharCode = charCode
            Me.bcStripes = stripes
        End Sub
        Public Sub New(ByVal charCode As Int32, ByVal stripes As UInt32)
            Me.bcCharCode = ChrW(charCode)
            Me.bcStripes = stripes
        End Sub
        '
        '    Methods
        '
        Public Function _BCGETCHARCODE() As Char
            ' 65407 is &HFF7F, which clears only the mode bit 128.
            Return Convert.ToChar(AscW(Me.bcCharCode) And 65407)
        End Function
    Public Sub _BCSETNUMSTRIPE(ByVal n As Integer)
        ' Keeps the mode bit and replaces the rest with n, so n must stay below 128 to leave the
        ' mode unchanged.
        bcCharCode = Convert.ToChar((AscW(bcCharCode) And 128) Or n)
    End Sub
    Public Shared Function _BCTURNSTRIPETOSPACE(ByVal uStripe As UInt32) As UInt32
        Return uStripe And &HFFFFFFFEUI
    End Function
    Public Sub _BCSETSTRIPE(ByVal ind As Integer, ByVal uStripe As UInt32)
        ' Clears the slot before ORing, so uStripe must fit the slot width or it spills into the
        ' next slot; a UInt32 holds 16 two-bit or 10 three-bit slots.
        bcStripes = If((AscW(bcCharCode) And 128) <> 0, (bcStripes And Not (7UI << (ind * 3))) Or (uStripe << (ind * 3)), (bcStripes And Not (3UI << (ind * 2))) Or (uStripe << (ind * 2)))
    End Sub
    Public Function BCGETNUMSTRIPE() As Integer
        Return AscW(Me.bcCharCode) And 65407
    End Function
    ''' <summary>
    ''' With the mode bit set and stripes 40 (binary 101000), slot 1 is 5: a bar with width index 2.
    ''' </summary>
    Public Function BCGETSTRIPE(ByVal ind As Integer) As UInt32
        If (AscW(Me.bcCharCode) And 128) = 0 Then
            Return (Me.bcStripes >> (ind * 2)) And 3UI
        End If
        Return (Me.bcStripes >> (ind * 3)) And 7UI
    End Function
    Public Function BCGETSTRIPEBITNUM() As Integer
        If (AscW(Me.bcCharCode) And 128) = 0 Then
            Return 2
        End If
        Return 3
    End Function
    Public Shared Function BCSTRIPEISBAR(ByVal uStripe As UInt32) As Boolean
        Return (uStripe And 1UI) <> 0UI
    End Function
    Public Shared Function BCSTRIPEWTHIND(ByVal uStripe As UInt32) As Integer
        Return CInt(uStripe >> 1)
    End Function
    Public Sub CopyFrom(ByVal other As CharDef)
        bcCharCode = other.GetCharCode()
        bcStripes = other.GetStripes()
    End Sub
    Public Function GetCharCode() As Char
        Return Me.bcCharCode
    End Function
    Public Function GetStripes() As UInt32
        Return Me.bcStripes
    End Function
    Public Sub SetCharCode(ByVal charCode As Char)
        Me.bcCharCode = charCode
    End Sub
    Public Sub SetStripes(ByVal stripes As UInt32)
        Me.bcStripes = stripes
    End Sub
End Class
End Namespace

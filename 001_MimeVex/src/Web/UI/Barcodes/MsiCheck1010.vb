Namespace Web.UI.Barcodes
    ''' <summary>
    ''' MSI/Plessey variant that sets its type, display name and style flags, and overrides both
    ''' check-character routines.
    ''' </summary>
    Friend Class MsiCheck1010
        Inherits MSI
        Public Sub New()
            bdType = BarcodeType.MSIPLESSEYCHECK1010
            ' The Shared name field is initialized before any instance is built, so bdTypeName
            ' receives the display string.
            bdTypeName = name
            ' 16922 = 26 + BCS_CHECKCHAR (512) + BCS_2CHECKCHARS (16384), so "1234" becomes
            ' "123448".
            bdStyle = 16922UI
        End Sub
        Public Shared ReadOnly name As String = ("MSI/Plessey (Check 10-10)")

        ''' <summary>
        ''' Passes acText and cc unchanged to MsiCheckCharModulo1010Second.
        ''' </summary>
        Public Overrides Function Calc2ndCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Return MsiCheckCharModulo1010Second(acText, cc)
        End Function

        ''' <summary>
        ''' Uses modulo 10 for the first check character.
        ''' </summary>
        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Return MsiCheckCharModulo10(acText, cc)
        End Function

    End Class
End Namespace

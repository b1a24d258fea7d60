Namespace Web.UI.Barcodes
    Friend Class MsiCheck1110
        Inherits MSI
        Public Sub New()
            bdType = BarcodeType.MSIPLESSEYCHECK1110
            bdTypeName = name
            ' This bdStyle differs from the 538 used by the single-check MSI variants.
            bdStyle = 16922UI
        End Sub
        Public Shared Shadows ReadOnly name As String = ("MSI/Plessey (Check 11-10)")

        ''' <summary>
        ''' The first check char is computed mod 11, as in MsiCheck11.
        ''' </summary>
        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Return MsiCheckCharModulo11(acText, cc)
        End Function

        ''' <summary>
        ''' The second check char comes from the MSI helper named for the 11-10 scheme.
        ''' </summary>
        Public Overrides Function Calc2ndCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Return MsiCheckCharModulo1110Second(acText, cc)
        End Function

    End Class
End Namespace

Namespace Web.UI.Barcodes
    ''' <summary>
    ''' Code 39 with a mod 43 check character.
    ''' </summary>
    Friend Class Code39Check
        Inherits Code39

        Private Const _chars As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%"

        Public Sub New()
            MyBase.New()
            ' Replaces the type and name set by the base Code39 constructor; the other fields keep
            ' the base values.
            bdType = BarcodeType.CODE39CHECK
            bdTypeName = "Code 39 Check"
            bdStyle = &H18UI Or BCS_CHECKCHAR
        End Sub

        ''' <summary>
        ''' Unweighted sum of table positions mod 43: "AB" gives 10 + 11 = 21, so the check char is
        ''' _chars(21), "L".
        ''' </summary>
        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Dim sum As Integer = 0
            For i As Integer = 0 To cc - 1
                sum += _chars.IndexOf(Char.ToUpper(acText(i)))
            Next
            Return _chars(sum Mod 43)
        End Function
    End Class
End Namespace

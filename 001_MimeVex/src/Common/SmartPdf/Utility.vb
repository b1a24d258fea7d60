Imports System.Drawing
Imports System.Globalization

Namespace Common.SmartPdf
''' <summary>
''' Content stream operator lines for the graphics state.
''' </summary>
Friend Class Utility

    ' The standard font resource is named /F1.
    Friend Shared Function FontToFontLine(ByVal Font As Font) As String
        Return "/F1 " & Font.SizeInPoints.ToString("0.##", CultureInfo.InvariantCulture) & " Tf"
    End Function

    ' Stroke colour: each component from 0-255 to 0-1; Color.Red gives "1 0 0 RG".
    Friend Shared Function ColorRGLine(ByVal Color As Color) As String
        Return Component(Color.R) & " " & Component(Color.G) & " " & Component(Color.B) & " RG"
    End Function

    Private Shared Function Component(ByVal value As Byte) As String
        Return (value / 255.0).ToString("0.###", CultureInfo.InvariantCulture)
    End Function
End Class
End Namespace

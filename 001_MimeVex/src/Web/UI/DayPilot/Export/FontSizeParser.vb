' Turns a size string into a System.Drawing Font of the given family. A bare integer uses the
' constructor's default unit, a 'px' or 'pt' suffix selects Pixel or Point, and any other form
' throws ArgumentException.
Imports System.Drawing
Imports System
Namespace Web.UI.DayPilot.Export
Friend Class FontSizeParser

    Friend Shared Function Parse(ByVal family As String, ByVal sizeString As String) As Font

        Dim intString As Integer = 0

        ' A bare number such as '12' becomes a 12 point font, because this Font constructor
        ' measures in points.
        If Integer.TryParse(sizeString, intString) = True Then
            Return New Font(family, intString)
        End If

        Dim intstringClean As String
        Dim unit As GraphicsUnit

        ' Replace strips every occurrence of the suffix, so '12px' leaves '12'. When both suffixes
        ' appear, 'px' is checked first.
        If sizeString.IndexOf("px") <> -1 Then
            intstringClean = sizeString.Replace("px", "")
            unit = GraphicsUnit.Pixel
        ElseIf sizeString.IndexOf("pt") <> -1 Then
            intstringClean = sizeString.Replace("pt", "")
            unit = GraphicsUnit.Point
        Else
            Throw New ArgumentException(String.Format("Can't parse font size from '{0}'. Only 'pt' and 'px' values are accepted.", sizeString))
        End If

        ' Only whole numbers parse, so '10.5pt' is rejected here even though its suffix was
        ' recognised.
        If Integer.TryParse(intstringClean, intString) = False Then
            Throw New ArgumentException(String.Format("Can't parse font size from '{0}'. Only 'pt' and 'px' values are accepted. Example: '12pt'.", sizeString))
        End If

        Return New Font(family, intString, unit)

    End Function

End Class
End Namespace

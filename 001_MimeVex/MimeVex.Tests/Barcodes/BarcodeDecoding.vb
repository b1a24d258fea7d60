Imports System.Drawing

''' <summary>
''' Test helper: reads a symbol back from an image with ZXing.Net.
''' </summary>
Public Module BarcodeDecoding
    Public Function Decode(ByVal bmp As Bitmap, ByVal ParamArray formats As ZXing.BarcodeFormat()) As ZXing.Result
        Dim r As New ZXing.BarcodeReader()
        r.Options.TryHarder = True
        ' Only the formats passed in are tried.
        r.Options.PossibleFormats = New List(Of ZXing.BarcodeFormat)(formats)
        ' ZXing's Decode returns Nothing when no symbol is found, and callers such as the
        ' invalid-data test rely on that.
        Return r.Decode(bmp)
    End Function

    Public Function DecodeStream(ByVal ms As MemoryStream, ByVal ParamArray formats As ZXing.BarcodeFormat()) As ZXing.Result
        ' Callers pass a stream they have just written, which sits at its end. Rewinding lets the
        ' Bitmap read it from the start.
        ms.Position = 0
        Using bmp As New Bitmap(ms)
            Return Decode(bmp, formats)
        End Using
    End Function
End Module

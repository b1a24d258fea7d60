' Computes blended colours by drawing, with antialiasing, a 6-pixel ellipse filled with fill and
' outlined with border onto a white 10x10 bitmap. It then samples three fixed pixels near the
' ellipse's right edge. The sampled pixels become Color1, Color2 and Color3 of the returned
' ColorSet, and the bitmap and drawing objects are disposed afterwards.
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Web.UI.DayPilot.Utils.Colors
Friend Class Antialiasing
    Friend Shared Function GetColorSet(ByVal border As Color, ByVal fill As Color) As ColorSet
		Dim gemSize As Integer = 6
		Dim bmpWidth As Integer = 10
		Dim bmpHeight As Integer = 10
		Dim gemLeft As Integer = 0
		Dim gemTop As Integer = 0

		Using b As New Bitmap(bmpWidth, bmpHeight), g As Graphics = Graphics.FromImage(b)
			g.SmoothingMode = SmoothingMode.AntiAlias
			Using whiteBrush As New SolidBrush(Color.White), fillBrush As New SolidBrush(fill), borderPen As New Pen(border)
				g.FillRectangle(whiteBrush, 0, 0, b.Width, b.Height)
				g.FillEllipse(fillBrush, gemLeft, gemTop, gemSize, gemSize)
				g.DrawEllipse(borderPen, gemLeft, gemTop, gemSize, gemSize)
			End Using

			Dim cs As New ColorSet
			cs.Color1 = b.GetPixel(gemLeft + 5, gemTop + 4)
			cs.Color2 = b.GetPixel(gemLeft + 6, gemTop + 2)
			cs.Color3 = b.GetPixel(gemLeft + 6, gemTop + 5)

			Return cs
		End Using
	End Function
End Class
End Namespace 'DayPilot.Utils

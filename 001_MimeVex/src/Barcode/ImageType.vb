' Names four raster image formats: Bmp, Gif, Jpeg and Png.
Namespace Barcode

	Public Enum ImageType
		Bmp
		Gif
		Jpeg
		Png
	End Enum
End Namespace

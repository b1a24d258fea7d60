' Classifies PDF objects as unknown, stream, page, or other.
Imports System

Namespace Common.SmartPdf.SplitMerge
	Friend Enum PdfObjectType
		UnKnown
		Stream
		Page
		Other
	End Enum
End Namespace

' Declares a progress callback that takes the current part number and the total count.
Imports System


Namespace Common.SmartPdf.SplitMerge
   

	Public Delegate Sub ProgressDelegate(ByVal part As Integer, ByVal total As Integer)


End Namespace

' An exception type whose two constructors pass straight through to ApplicationException, with or
' without a message.
Option Explicit On 
Option Strict On

Namespace RapidSpell


#Region " NoCurrentBadWordException "
Public Class NoCurrentBadWordException
    Inherits ApplicationException
	
	  Public Sub New()
		  MyBase.New()
	  End Sub
	  Public Sub New(ByVal mesg As String)
		  MyBase.New(mesg)
	  End Sub
	
End Class

#End Region

End Namespace

#Region "Using directives"
Imports System
#End Region

Namespace Web.UI

    ''' <summary>
    ''' Exception thrown by Slider control
    ''' </summary>
    Public Class RichSliderException
        Inherits ApplicationException

        ''' <summary>
        ''' Construct a new instance using the specified error message,
        ''' </summary>
        ''' <param name="message">String containing the text of the error message.</param>
        ''' <remarks>String may be empty.</remarks>
        Public Sub New(ByVal message As String)
            ' The message is handed straight to ApplicationException, so Message returns exactly
            ' the text given here.
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' Construct a new instance using specified error message and
        ''' inner exception object.
        ''' </summary>
        ''' <param name="message">String containing the text of the error
        ''' message.</param>
        ''' <param name="innerException">Exception object to store in the
        ''' InnerException property.</param>
        Public Sub New(ByVal message As String, _
          ByVal innerException As Exception)
            ' Keeping the inner exception lets callers reach the underlying failure through
            ' InnerException.
            MyBase.New(message, innerException)
        End Sub

    End Class
End Namespace

Imports System
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.Web.UI.WebControls

Namespace Web.UI.ListTransfer

   ''' <summary>
   ''' The designer shows a fixed placeholder message instead of rendering the control at design
   ''' time.
   ''' </summary>
   Public Class ListTransferDesigner
      Inherits ControlDesigner

      ' Summary:
      '     Returns the HTML that should be used as the control's design-time representation.
      '
      ' Returns:
      '     The HTML that is used as the control's design-time representation.
      Public Overloads Overrides Function GetDesignTimeHtml() As String
         Return MyBase.CreatePlaceHolderDesignTimeHtml("Switch to HTML view to edit the control's content.")
      End Function

      ' Summary:
      '     Gets a value indicating whether a designer allows the control it manages to
      '     be resized at design time.
      '
      ' Returns:
      '     true if the control can be resized; otherwise, false.
      Public Overrides ReadOnly Property AllowResize() As Boolean
         Get
            ' False keeps the placeholder at a fixed size on the design surface.
            Return False
         End Get
      End Property
   End Class
End Namespace

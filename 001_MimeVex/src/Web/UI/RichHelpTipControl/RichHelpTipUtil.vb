' Lets a HelpImage be converted to and from a "url,alternate" string and to an InstanceDescriptor,
' so a designer can persist it as text or as a call to its two-string constructor. Also holds the
' event arguments that carry an error message for the RichHelpTip control.
Imports System.Drawing
Imports System.Reflection
Imports System.ComponentModel
Imports System.Web.UI
Imports MimeVex.Web.UI.RichHelpTipControl

Namespace Web.UI.RichHelpTipControl
#Region "TypeConverters"
Friend Class HelpImageConverter
    Inherits TypeConverter

#Region "Public Methods"

    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        Else
            Return MyBase.CanConvertFrom(context, sourceType)
        End If
    End Function

    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        If destinationType Is GetType(String) Or destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
            Return True
        Else
            Return MyBase.CanConvertFrom(context, destinationType)
        End If
    End Function

    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            ' Only the first two comma-separated fields are used, so an alternate text that itself
            ' contains a comma is cut short.
            Dim st As String() = value.ToString().Split(New Char() {","c})
            ' An empty string converts to Nothing, not to an empty HelpImage.
            If st.Length = 1 AndAlso st(0).Length = 0 Then
                Return Nothing
            Else
                ' "a.gif" gives HelpImage("a.gif", "") and "a.gif,Help" gives HelpImage("a.gif",
                ' "Help").
                Return New HelpImage(st(0), If(st.Length > 1, st(1), String.Empty))
            End If
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If TypeOf value Is HelpImage AndAlso destinationType Is GetType(String) Then
            ' Produces the same "url,alternate" form that ConvertFrom parses, so values round-trip
            ' unless either part contains a comma.
            Return CType(value, HelpImage).ImageUrl & "," & CType(value, HelpImage).Alternate
        ElseIf destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
            If Not value Is Nothing Then
                Dim mi As MemberInfo = Nothing

                ' DirectCast throws InvalidCastException if a non-null value is not a HelpImage.
                Dim c As HelpImage = DirectCast(value, HelpImage)

                Dim t As Type = GetType(String)
                ' Looks up the constructor taking (String, String) so the descriptor can recreate
                ' the object from its URL and alternate text.
                mi = GetType(HelpImage).GetConstructor(New Type() {t, t})

                Dim ImageUrl As String = c.ImageUrl()
                Dim Alternate As String = c.Alternate()

                If Not mi Is Nothing Then
                    Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(mi, New Object() {ImageUrl, Alternate})
                End If
            End If
            ' Reached when the value is Nothing or no matching constructor exists.
            Return Nothing
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function

#End Region

End Class
#End Region

#Region "Event Argument Classes"

''' <summary>
''' Summary description for RichHelpTipExceptionEventArgs
''' </summary>
Public Class RichHelpTipExceptionEventArgs
    Inherits EventArgs

#Region "Public Properties"

    Public ReadOnly Property Message() As String
        Get
            Return _message
        End Get
    End Property

#End Region

#Region "Internal Constructors"

    ''' <summary>
    ''' The constructor is Friend, so only this assembly can create these arguments, and the message
    ''' is fixed from then on.
    ''' </summary>
    Friend Sub New(ByVal message As String)
        _message = message
    End Sub

#End Region

#Region "Private Properties"

    Private _message As String

#End Region

End Class

#End Region

End Namespace

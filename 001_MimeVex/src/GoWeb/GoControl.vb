Imports System

Namespace GoWeb

    ''' <summary>
    ''' A control object.
    ''' </summary>
    <Serializable()> _
    Public Class GoControl
        Inherits GoObject

        ''' <summary>
        ''' The Changed code for the control type.
        ''' </summary>
        Public Const ChangedControlType As Int32 = 1901

        ''' <summary>
        ''' Friend: only code in this assembly can create or subclass it.
        ''' </summary>
        Friend Sub New()
        End Sub
    End Class
End Namespace

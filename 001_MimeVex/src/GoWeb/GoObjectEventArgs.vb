' Carries the input event's data, copied through the base constructor, together with the diagram
' object it concerns, which the GoObject property reads or replaces.
Namespace GoWeb

    <Serializable()>
    Public Class GoObjectEventArgs
        Inherits GoInputEventArgs

        Public Sub New(obj As GoObject, evt As GoInputEventArgs)
            MyBase.New(evt)
            myObject = obj
        End Sub

        Public Property GoObject As GoObject
            Get
                Return myObject
            End Get
            Set(value As GoObject)
                myObject = value
            End Set
        End Property

        Private myObject As GoObject
    End Class
End Namespace

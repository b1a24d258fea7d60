' A marker attribute with no members, usable only on methods.
Namespace Web.UI
    <AttributeUsage(AttributeTargets.Method)> _
    Public NotInheritable Class MimeVexCallbackMethod
        Inherits Attribute
    End Class
End Namespace

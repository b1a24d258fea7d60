Namespace Common.ExcelLite
    ''' <summary>
    ''' Arguments of the row/sheet limit notification (LimitEventHandler); it carries nothing
    ''' beyond EventArgs.
    ''' </summary>
    Public Class LimitEventArgs
        Inherits EventArgs
    End Class
End Namespace

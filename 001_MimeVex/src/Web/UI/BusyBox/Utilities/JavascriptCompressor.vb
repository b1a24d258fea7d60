Imports NUglify

Namespace Web.UI.BusyBox.Utilities
    ''' <summary>
    ''' Minifies script text with NUglify; text it cannot parse is returned unchanged.
    ''' </summary>
    Friend Class JavascriptCompressor
        ''' <summary>
        ''' True crunches local names; False keeps them all.
        ''' </summary>
        Private ReadOnly _renameLocals As Boolean

        Public Sub New(ByVal renameLocals As Boolean)
            _renameLocals = renameLocals
        End Sub

        Public Function Compress(ByVal script As String) As String
            Dim settings As New JavaScript.CodeSettings()
            settings.LocalRenaming = If(_renameLocals, JavaScript.LocalRenaming.CrunchAll, JavaScript.LocalRenaming.KeepAll)
            Dim result As UglifyResult = Uglify.Js(script, settings)
            ' On any reported error the input is returned as it was, never partial output.
            If result.HasErrors Then Return script
            Return result.Code
        End Function
    End Class
End Namespace

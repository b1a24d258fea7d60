' Scale reference: MainContainer (value 0) or ParentContainer.
Namespace Win.UI.SizeLib
    Public Enum ScaleSource
        MainContainer
        ParentContainer
    End Enum
End Namespace

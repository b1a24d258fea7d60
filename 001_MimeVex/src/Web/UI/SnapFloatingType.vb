' Floating behavior: None (value 0), Instant or Smooth.
Namespace Web.UI
    Public Enum SnapFloatingType
        None
        Instant
        Smooth
    End Enum
End Namespace

' Template data modes; Table is value 0 and None is last.
Namespace Web.UI
    Public Enum TemplateDataModes
        Table
        SingleRow
        RunTime
        None
    End Enum
End Namespace

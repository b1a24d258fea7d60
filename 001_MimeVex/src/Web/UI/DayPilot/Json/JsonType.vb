' JSON value kinds; keyword names are bracketed; None is value 0.
Namespace Web.UI.DayPilot.Json
    Public Enum JsonType
        None
        [Object]
        Array
        [String]
        Int
        [Long]
        [Double]
        [Boolean]
    End Enum
End Namespace

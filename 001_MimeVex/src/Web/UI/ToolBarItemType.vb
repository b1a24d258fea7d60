' Toolbar item kinds; Command is value 0 and SplitDropDown is 6.
Namespace Web.UI
    Public Enum ToolBarItemType
        Command
        Separator
        ToggleCheck
        ToggleRadio
        ToggleRadioCheck
        DropDown
        SplitDropDown
    End Enum
End Namespace

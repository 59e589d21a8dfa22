''' <summary>
''' Kinds of user action, and the sources a command can come from.
''' </summary>
Public Enum eAction
    right_click
    toolbox_drop
    element_drop
    double_click
End Enum

Public Enum eCommandSource
    plugin
    file
    clipboard
End Enum

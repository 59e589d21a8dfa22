''' <summary>
''' Vertical and horizontal alignment choices for placing a control.
''' </summary>
Public Enum ControlVertAlignment
    Top
    Center
    Bottom
End Enum

Public Enum ControlHorizAlignment
    Left
    Center
    Right
End Enum

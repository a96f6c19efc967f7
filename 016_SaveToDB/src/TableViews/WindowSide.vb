Namespace TableViews
''' <summary>
''' The side of the active window at which DvApp.AddWindow places a new window.
''' </summary>
Public Enum WindowSide
    None
    Left
    Right
    Top
    Bottom
End Enum
End Namespace

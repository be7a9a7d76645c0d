''' <summary>
''' Full is zero, so an unassigned Location reads as Full.
''' </summary>
Public Enum Location
    Full
    Left
    Right
    Center
    Left_Center
    Right_Center
    Top
    Bottom
End Enum

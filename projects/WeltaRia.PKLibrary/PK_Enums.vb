''' <summary>
''' Enumerations for a sash split's application scope and each sash's fixed-or-operating side.
''' </summary>
Public Enum SashSplitApplicationScopes
    Windowset = 0
    Window = 1
End Enum

Public Enum SashOptions
    Left_Sash_Fixed
    Left_Sash_Operating
    Right_Sash_Fixed
    Right_Sash_Operating
End Enum

''' <summary>How a pattern fills between its bars: not set (NA) or no fill.</summary>
Public Enum GrilleBarFillType
    NA
    None
End Enum

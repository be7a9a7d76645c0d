''' <summary>
''' Keys for standard grille pattern counts, numbered 0 to 3.
''' </summary>
Public Enum GrillePatternStandardProperties
    NumberWide
    NumberHigh
    RadiusBarCount
    SpokeBarCount
End Enum

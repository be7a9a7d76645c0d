''' <summary>
''' Option group categories, numbered 0 to 10 in listed order.
''' </summary>
Public Enum OptionGroups
    Product
    Frame
    Glass
    Sash
    Grilles
    Hardware
    Screen
    Jamb
    IntCasing
    ExtCasing
    Wrapping_Other
End Enum

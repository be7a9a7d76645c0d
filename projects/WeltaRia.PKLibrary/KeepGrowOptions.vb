''' <summary>
''' Size handling choices: KeepSize is 0, GrowSize is 1, and the later values run from 2 to 7.
''' </summary>
Public Enum KeepGrowOptions
    KeepSize = 0
    GrowSize = 1
    KeepGrow
    KeepGrowChecked
    KeepGrowHeight
    KeepGrowUnchecked
    KeepNoGrow
    KeepOpenings
End Enum

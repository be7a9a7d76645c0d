''' <summary>
''' Options for bow calculations, holding only the keep-or-grow size choice.
''' </summary>
Public Structure BowCalculationOptions
    Public KeepGrowStatus As KeepGrowOptions
End Structure

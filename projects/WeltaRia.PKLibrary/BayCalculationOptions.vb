''' <summary>
''' Options for bay calculations, holding only the keep-or-grow size choice.
''' </summary>
Public Structure BayCalculationOptions
    Public KeepGrowStatus As KeepGrowOptions
End Structure

''' <summary>
''' Options for garden window calculations, holding only the keep-or-grow choice.
''' </summary>
Public Structure GardenWindowCalculationOptions
    Public KeepGrowStatus As KeepGrowOptions
End Structure

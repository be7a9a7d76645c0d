' Types of the PK library that its classes use and no part holds, written from their callers.

''' <summary>What an ADP is assigned to measure: the dimension and how it is read.</summary>
Public Class ADPAssignedDimensionInfo
End Class

''' <summary>The frame groups of a unit's common frame.</summary>
Public Class FrameGroupCollection
End Class

''' <summary>The performance ratings a description lists for a window group.</summary>
Public Class PerformanceRatingDefinitionList
End Class

''' <summary>How serious a status log message is.</summary>
Public Enum StatusErrorLevels
    OK
    Status_Log
    Warning
    HardError
End Enum

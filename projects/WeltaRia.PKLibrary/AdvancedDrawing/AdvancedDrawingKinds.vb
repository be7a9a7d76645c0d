' The advanced drawing engine's kinds that no given file holds, with the values their callers name.

''' <summary>Which way a recalculation runs through the ADP tree.</summary>
Public Enum RecalculationDirections
    Unknown
    FromParent
    FromChild
    FromCurrent
End Enum

''' <summary>How a cell of an ADP manager takes its size.</summary>
Public Enum RecalculationMethods
    Standard
    FromParent
    FromChild
End Enum

''' <summary>How one measurement of an ADP is sized.</summary>
Public Enum MeasurementSizingMethods
    NotSpecified
    Standard
    Fixed
    Proportional
End Enum

''' <summary>The shape metadata list an ADP looks its shapes up in.</summary>
Public Enum TwoDimensionalShapeMetadataLists
    NotSpecified
    RailList
End Enum

''' <summary>The end of a sliding door's track.</summary>
Public Enum TrackEndTypes
    NotSpecified
    TrackEnd
    Pocket
End Enum

''' <summary>How much of its children a parent ADP manages.</summary>
Public Enum ParentADPTypes
    Generic
    FullManagement
End Enum

''' <summary>Which of its dimensions an ADP reports when it draws them, and how.</summary>
Public Class StandardDimensionReportingLocations
    Public Property Width As Boolean
    Public Property Height As Boolean
    Public Property Radius As Boolean
    Public Property Shape As Boolean
    Public Property ShowComponentDimensions As Boolean
    Public Property ELMLength As Boolean

    ''' <summary>The decimals a reported value is rounded to.</summary>
    Public Property DecimalTolerance As Integer = 3

    ''' <summary>The text reported instead of an ELM's length, when set, and how far from it.</summary>
    Public Property ELMLengthTextOverride As String = ""
    Public Property ELMReportingOffset As Double
End Class

''' <summary>How a dimensioning template aligns a component.</summary>
Public Enum ComponentAlignmentOptions
    ModifyStartEnd
End Enum

''' <summary>The point of a component a template measurement is taken from.</summary>
Public Enum ComponentMeasurementAnchors
    StartPoint
    EndPoint
    MidPoint
End Enum

''' <summary>The point of a pair of components a template angle is taken at.</summary>
Public Enum ComponentAnglePairAnchors
    StartPoint
    EndPoint
End Enum

''' <summary>An end of a line.</summary>
Public Enum LinePointLocation
    StartPoint
    EndPoint
End Enum

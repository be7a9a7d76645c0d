''' <summary>Types of Managers included in the ADP application</summary>
Public Enum ADPManagerTypes
    ''' <summary>
    ''' NotSpecified is the zero value, so a field of this type that is never assigned reads as
    ''' NotSpecified; the same holds for the other enums here that start with NotSpecified.
    ''' </summary>
    NotSpecified
    SetManager
    GridManager
    PairManager
    GroupManager
End Enum
Public Enum ADPPairingMethods
    NotSpecified
    Top
    Bottom
    Left
    Right
End Enum
Public Enum ADPAssignedItemTypes
    NotSpecified
    Window
    Windowset
    WindowGroup
    Mull
End Enum
''' <summary>Sizing methods for grids</summary>
Public Enum ADPGridSizingMethods
    ''' <summary>
    ''' KeepSize is the zero value here and in ADPGroupSizingMethods, so an unassigned sizing field
    ''' means KeepSize, not GrowSize.
    ''' </summary>
    KeepSize
    GrowSize
End Enum
''' <summary>
''' The row and column sizing enums list the same four members in the same order (Absolute = 0
''' through Fill = 3), so an integer cast from one to the other keeps the member name.
''' </summary>
Public Enum ADPGridManagerRowSizingMethods
    Absolute
    Percentage
    FixedPercentage
    Fill
End Enum
Public Enum ADPGridManagerColumnSizingMethods
    Absolute
    Percentage
    FixedPercentage
    Fill
End Enum
Public Enum ADPGroupSizingMethods
    KeepSize
    GrowSize
End Enum
Public Enum ADPCellFillOptions
    Absolute
    Flood
    Proportional
End Enum
Public Enum AdvancedDrawingParametricTypes
    NotSpecified
    GeneralShape
    StandardFrame
    StandardSash
    StandardSlab
    StandardGlass
    SnRDoorSystem
    SnRDoor
    SnRSlab
    SnRStile
    SnRRail
    SnRContinuousIntermediateRail
    SnRConfigurationPanel
    SnRGlassPanel
    SnRWoodPanel
    SnRSpecialPanel
    SnRIntermediateRail
    SnRIntermediateStile
    GarageDoor
    GarageDoorPanel
    GarageDoorSection
    Mantons
    Panel
    Rail
    SashPocket
    Slab
    SlabGroup
    Stile
    StileAndRailDoor
    Traverse
End Enum
Public Enum ADPDrawingTypes
    Standard
    Dashed
End Enum

' Types of the PK library that its classes use and no part holds, written from their callers.

''' <summary>What an ADP is assigned to measure: the dimension and how it is read.</summary>
Public Class ADPAssignedDimensionInfo
End Class

''' <summary>The frame groups of a unit's common frame.</summary>
Public Class FrameGroupCollection
End Class


''' <summary>How serious a status log message is.</summary>
Public Enum StatusErrorLevels
    OK
    Status_Log
    Warning
    HardError
End Enum

''' <summary>The grille applications the PK libraries name by index.</summary>
Public Enum GrillAppIndex
    GrilleBetweenGlass
    GrilleInBetweenAirSpace
    NOGA
    Perfect_Divided_Lites
    True_Divided_Lites
End Enum

''' <summary>The grille patterns the PK libraries name by index.</summary>
Public Enum GPIValues
    SEM_Grid_Custom_Muntin_Grid
    SEM_Grid_Foot_Small_Varied_Grid
    SEM_Grid_No_Mntn_With_Exr_Brs
    SEM_Grid_Parting_Line_Muntin_Grid
    SEM_Grid_Quadrant_Full_Grid
    Transom_Grid_Custom_Muntin_Grid
    Transom_Grid_Foot_Small_Varied_Grid
    Transom_Grid_No_Mntn_With_Exr_Brs
    Transom_Grid_Parting_Line_Muntin_Grid
    Transom_Grid_Quandrant_Full_Grid
End Enum

''' <summary>The libraries a PK library names when it runs another library class.</summary>
Public Enum LIBRARY_TYPE
    ParadigmPlus
End Enum

''' <summary>The PK libraries by ID.</summary>
Public Enum LibraryEnum
    PK140 = 140
End Enum

''' <summary>The price books the PK libraries name.</summary>
Public Enum BackendPriceBooks
    pb2020
    pb2021
End Enum


''' <summary>The frame joints a sash BOM leaves out (set on a CompSettings construction type).</summary>
Public Enum CCInfo
    NoClipHead
    NoExtEyeSide
    NoExtHead
    NoExtSill
    NoEyeSill
    NoGothicHead
    NoPointHead
    NoPointSill
    NoQEyeTSide
    NoTrapSSide
    NoTrapTSide
End Enum

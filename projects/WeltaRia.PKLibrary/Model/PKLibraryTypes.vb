' Types of the PK library that its classes use and no project holds, written from their callers.

''' <summary>What an ADP is assigned to measure: the dimension and how it is read.</summary>
Public Class ADPAssignedDimensionInfo
End Class

''' <summary>The sizes a glass template gives (the screens' combination frames declare one).</summary>
Public Class TemplateSizingInfo
End Class

''' <summary>Units framed together in a common frame: the units (WIDs), the mulls between them and the group's name.</summary>
Public Class FrameGroup
    Public Property WIDs As New WindowList
    Public Property Mulls As New MullList
    Public Property GroupName As String = ""
    ''' <summary>The outer segments of the group's units (CalcComLengthHelpers.GetOuterSegments).</summary>
    Public Property OuterSegments As ArrayList
End Class

''' <summary>The frame groups of a unit's common frame.</summary>
Public Class FrameGroupCollection
    Inherits List(Of FrameGroup)
End Class


''' <summary>How serious a status log message is.</summary>
Public Enum StatusErrorLevels
    OK
    Status_Log
    Warning
    HardError
End Enum

''' <summary>The grille applications the PK libraries name by index: their GAIs, as CommonConstants.GetGrilleAppBackEndValue names them.</summary>
Public Enum GrillAppIndex
    GrilleBetweenGlass = 5
    GrilleInBetweenAirSpace = 10
    NOGA = 0
    Perfect_Divided_Lites = 15
    True_Divided_Lites = 20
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

''' <summary>The price books the PK libraries name by year.</summary>
Public Enum ePricebook
    Pricebook2019
End Enum

Namespace Global.TormeVex.Enumerations

    ''' <summary>The kinds of part a geometric BOM part is made as (passed as its part class).</summary>
    Public Enum BOMPartType
        WoodPart
        AluminumExtrusion
    End Enum

End Namespace

''' <summary>The library a bill of materials names when it runs the routings and assembly instructions (PK library 1029).</summary>
Public Enum LibType
    BillOfMaterial = 1029
End Enum

''' <summary>The class libraries a bill of materials names by kind: its hardware bill (PK library 1025).</summary>
Public Class VSATypes
    Public Enum VSAClassLibraryTypes
        VSAClassLibrary_BillOfMaterials = 1025
    End Enum
End Class

''' <summary>The route codes a bill of materials names (the IDs its other calls pass for the same routes).</summary>
Public Enum RouteCodes
    BradedorPurchasing = 107
End Enum

''' <summary>
''' Stores per-component offsets and thicknesses as Single values and the joint construction type
''' chosen for each rectangle, polygon and radius component; every field is public.
''' </summary>
Public Structure CompSettings

#Region " Comp Offsets "
    'common/fractional
    Dim SillO As Single
    ''' <summary>
    ''' Side, left side and right side each have their own offset, and nothing here keeps SideO in
    ''' step with LeftSideO or RightSideO.
    ''' </summary>
    Dim SideO As Single
    Dim LeftSideO As Single
    Dim RightSideO As Single
    Dim HeadO As Single

#End Region

#Region " Comp Thicknesses "
    'common/fractional
    Dim SillT As Single
    Dim SideT As Single
    Dim LeftSideT As Single
    Dim RightSideT As Single
    Dim HeadT As Single

#End Region

#Region " Construction Types "

    Dim RectSill As ConstructionType
    Dim RectHead As ConstructionType
    Dim PolyPointHead As ConstructionType
    Dim PolyPointSill As ConstructionType
    Dim PolyTrapSSide As ConstructionType
    Dim PolyTrapTSide As ConstructionType
    Dim PolyClipHead As ConstructionType
    Dim PolyParaSill As ConstructionType
    Dim PolyParaHead As ConstructionType
    Dim RadSill As ConstructionType
    Dim RadEyeSill As ConstructionType
    Dim RadQEyeTSide As ConstructionType
    Dim RadExtEyeSide As ConstructionType
    Dim RadGothicHead As ConstructionType

#End Region

End Structure

''' <summary>
''' Miter through LapSideThrough are fixed at 0 to 3 and the rest continue from 4, so Answers is 4;
''' a field that is never assigned reads as Miter.
''' </summary>
Public Enum ConstructionType
    Miter = 0
    LapSillThrough = 1
    LapHeadThrough = 2
    LapSideThrough = 3
    Answers
    BladeFinger
    Butt
    CutWidthPlus
    HalfLap
    HeadDown
    LapHead
    LapHT
    LapSide
    LapSill
    LapST
    LapTT
    NotSet
    PHD_Rect
    SillDown
    Slotted
    Socket
    Standard
    Through
    TransparentCut
    Visible
End Enum

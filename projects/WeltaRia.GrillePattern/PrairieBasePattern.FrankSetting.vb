Imports System
Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Imports ZALDETIA.Services
Imports ZALDETIA.DrawingTool.TabControl
Imports ZALDETIA.DrawingTool.DockablePropertyGrid

Imports ZALDETIA.ParadigmUICollection
Imports ZALDETIA.ParadigmLayerCollection
Imports ZALDETIA.TemplateLayerNameCollection
Imports WeltaRiaServerCollection


Imports ZALDETIA.Patterns.Prairie.frmMain
Imports ZALDETIA.Patterns.Prairie.TDLO_Calculator
Imports ZALDETIA.DoubleMath.DoubleCalculations
Imports ZALDETIA.WindowManufacturing.GasketManager
Imports ZALDETIA.Language
Imports ZALDETIA.ParadigmContentManagement

Imports ZALDETIA.Patterns.GridSupport.UserControls
Imports ZALDETIA.DoubleMath.NumericConstants

Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Assigning a FrankSetting copies every field. In an unset one each enum holds its 0
    ''' member, so FrankDivStartPoint is Based_From_DaylightOpening and
    ''' SecondFrankBarDivisionPoint is TallPoint.
    ''' </summary>
    Structure FrankSetting
        Public FrankSizeVisible As Boolean
        Public FrankDivStartPoint As FrankDivisionStartPoint
        Public FrankDivEndPoint As FrankDivisionEndPoint
        Public SecondFrankBarDivisionPoint As TopBarDivisionTypes
        Public AllowExtraVerticalBars As Boolean

        Public ExtraBarDivisionType As BasePatternLibrary.DivisionType

        Public FrankType As FLWType

    End Structure

#Region "Frank Properties"

    Structure SupportBarCustomizationPerShape
        Public HalfRoundAboveSpringline_SpringlineBarOffset As Single
        Public QuarterRoundAboveSpringline_SupportBarAdjust As Single
        Public ExtendedQuarterShapes_DrawBothHorizontalSupports As Boolean
    End Structure

    ''' <summary>
    ''' None is 3 and Centered is 4, while the 0 default is Top_And_Bottom.
    ''' </summary>
    Public Enum HorizontalBarOptions
        Top_And_Bottom
        Top_Only
        Bottom_Only
        None
        Centered
    End Enum
    Public Enum VerticalBarOptions
        Left_And_Right
        Left_Only
        Right_Only
        None
        Centered
    End Enum

    ''' <summary>
    ''' The gaps mean members cannot be indexed by position. Normal is 0 and is the default.
    ''' </summary>
    Public Enum OctagonPatternTypes
        Normal
        VerticalHorizontalBarsOnly = 5
        AngledBarsCutDown = 10
    End Enum

    ''' <summary>
    ''' An unset value is Prairie, because only Prairie is 0.
    ''' </summary>
    Public Enum PatternTypes
        Prairie
        DblPrairie = 5
        Ladder = 10
        Frank = 15
        NarrowEdgeLadder
        AllPrairies_with_VariAll_Style_With_No_Intermediate_Spokes_Option
        PerkinsDividedLight_SimulatedDivided_TriangleWithAllStyles
        EdgeMitred
        BarsAtPanelJoints
    End Enum

    ''' <summary>
    ''' Array fields start as Nothing. Copying an Offsets value copies only the array
    ''' references, so both copies share the same elements.
    ''' </summary>
    Structure Offsets
        Public HeadOffsets() As Single
        Public LeftOffsets() As Single
        Public RightOffsets() As Single
        Public SillOffsets() As Single
    End Structure

    Public Enum SpokeAngleTypes
        EqualArchLenghts
        EqualAngle
    End Enum
    Public Enum SpokeOptionsEnum
        NA
        Draw1Spoke
        AllowSpokeSelection
        Full
        SpokesorBlanket
    End Enum
    Public Enum StandardOptions
        Prairie
        Perimeter
        PerimeterAroundUnits = 5
        Wood
    End Enum
    ''' <summary>
    ''' Values 2 and 4 are unused, so conversions from Integer must use these numbers rather
    ''' than member positions.
    ''' </summary>
    Public Enum FrankDivisionStartPoint
        Based_From_DaylightOpening
        Based_From_Glass
        Based_From_OS_Frame = 3
        Based_From_True_DLO = 5
    End Enum
    Public Enum FrankHorBarDivisionType
        Frame ' target receives stub DLOs  positioned at the side frames
        DLO ' region receives stub DLOSs positioned edge to edge of DLO.
    End Enum

    Public Enum TopBarDivisionTypes
        TallPoint

        ShortPoint = 5
    End Enum

    Public Enum SupportBarDivision
        UnitHeight
        ' reference start point along the inside face of side frame with top and sill edge

        ShortSide = 5 ' reference start point at the SHORTER inside face of side frame 
        'Or region fixed in height and width with support bars drawn inside at the edge of the region
        'Dimension is 2 surfaces fixed on left and right of region to fixed location

        ExtQuarterCircleTallSide = 10 ' reference start point at the TALLER inside face of Extended Quarter or one side of the Extended Half
        'Or region upper portion fixed in width and height with support bars drawn inside at the sides of the
        'region
        'Dimension is 2 surfaces fixed on left and right of region to fixed location

        ExtQuarterEyebrowTallSideVisible = 11
        ''' <summary>
        ''' 11 and 12 fall between ExtQuarterCircleTallSide and BetweenPrairieBars, so numeric
        ''' comparisons place them there.
        ''' </summary>
        ExtEyebrowShortSideVisible = 12

        BetweenPrairieBars = 15
        ' reference start point is attached geometry lines relative to prairie bars in the pattern
        ' multi region pattern whereby one portion of the pattern contains prairie bars NOT attached to a frame
        Full
        All
    End Enum

    ''' <summary>
    ''' A variable left unset holds 0, which is AllComponents. None is 100, so drawing no
    ''' support bars must be set explicitly.
    ''' </summary>
    Public Enum SupportBarOrientations
        AllComponents
        VerticalComponentsOnly = 10
        Headonly = 15
        SillOnly = 20
        HorizontalComponentsOnly = 25
        SillAndSides = 30
        None = 100
        Both
        All
    End Enum

    ''' <summary>
    ''' None is 0, so an unset value means no supports.
    ''' </summary>
    Public Enum SupportBarsValid
        None
        StubSupports = 5
        FullSupports = 10
        OptionalSupports = 15
        MidBarSupport = 20
        Full
        All
        Bottom
        Middle
        Top
        Ladder
        Quarter
        Ladder_and_Quarter
    End Enum

#End Region


End Class

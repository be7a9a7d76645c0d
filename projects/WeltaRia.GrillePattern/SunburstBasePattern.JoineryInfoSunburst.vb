' Declares, inside the abstract partial SunburstBasePattern class, the data holders a sunburst
' grille layout works from: joinery settings, standards properties and the working state of an
' applied layout, plus the structures and enums they use. JoineryInfoSunburst and ScallopBar carry
' user and standards choices, StandardsPropertiesSunburst carries counts and types tied to a
' Glass, and ApplyLayoutPropertiesSunburst collects geometry and bar lists while a layout is
' built. Several reference-typed members are created on first read, so callers can read them
' without a null check. Setting one of them to Nothing makes the next read return a fresh, empty
' instance.
#Region "Imports"
Imports System
Imports Microsoft.VisualBasic
Imports WeltaRia
#End Region
#Region " Class Sunburst Base Pattern "
Partial Public MustInherit Class SunburstBasePattern
    Inherits WeltaRia.GrillePattern.PatternLibrary

#Region " Class JoineryInfo "
    ''' <summary>
    ''' Extends the library joinery info with spoke, hub, scallop, ellipse, springline and
    ''' lower-pattern settings. Fields that are never set keep their defaults: zero, False, or the
    ''' enum member whose value is 0. For example, PatternTypeInfo starts as Sunburst and
    ''' SpokeJoinery starts as StandardSpoke.
    ''' </summary>
    Public Class JoineryInfoSunburst
        Inherits BasePatternLibrary.JoineryInfo
        ''' <summary>
        ''' The getter creates a ScallopBar on first read, so an unset value gives default scallop
        ''' settings instead of Nothing. Those defaults include order = ScallopThenSpoke and
        ''' ScallopCorner = Centered, both value 0.
        ''' </summary>
        Public Property ScallopJoinery() As ScallopBar
            Get
                If _ScallopJoinery Is Nothing Then
                    _ScallopJoinery = New ScallopBar()
                End If
                Return _ScallopJoinery
            End Get
            Set(ByVal value As ScallopBar)
                _ScallopJoinery = value
            End Set
        End Property
        Private _ScallopJoinery As ScallopBar
        Public PatternTypeInfo As PatternType
        Public AlternatingSpokesValid As Boolean
        Public CenterVerticalContinuous As Boolean
        Public ScallopConfigValid As Boolean
        Public PrairieConfig As PrairieSetup
        Public SPO, SPOx, APO, APOx As Single
        Public Radius_Center_Point_Offset As Single
        Public Radius_Center_Point_Offset_Y As Single
        Public Arrayed_From_Inside_Hub_DLO_Offset As Single
        Public SpokeJoinery As SpokeJoinery
        Public SpokeJoineryStemWidth As Single
        ''' <summary>
        ''' SpokeAngleType has no member with value 0, so an unassigned field holds 0, which equals
        ''' none of the named angle types.
        ''' </summary>
        Public SpokeAngleType As SpokeAngleType
        Public OvalSpokes As OvalSpokeOrientation
        Public DoNotDrawSpokes As Boolean
        Public NoSpokesValid As Boolean
        ''' <summary>
        ''' Nothing until assigned, so callers must assign it or check for Nothing before indexing.
        ''' </summary>
        Public StaticSpokeAngles() As Double
        Public OpenHub2Valid As Boolean
        Public MinorRadCenterYonSprLine As Boolean
        Public EllipticalCalculationMethod As EllipticalCalculationOptions
        Public EllipticalCalculation_Proportion_Offset As Single
        ''' <summary>
        ''' SmallOpenHubSettings is a structure held in a field, so member writes such as
        ''' SmallOpenHubSettings.HubRadius = x change the stored value directly. The obsolete
        ''' property below relies on this.
        ''' </summary>
        Public SmallOpenHubSettings As SmallOpenHubValueSettings
        ''' <summary>
        ''' Forwards reads and writes to SmallOpenHubSettings.HubRadius, so both names always see
        ''' the same value.
        ''' </summary>
        <Obsolete("Use SmallOpenHubSettings.HubRadius")>
        Public Property SmallOpenHubRadius() As Single
            Get
                Return SmallOpenHubSettings.HubRadius
            End Get
            Set(ByVal value As Single)
                SmallOpenHubSettings.HubRadius = value
            End Set
        End Property
        ''' <summary>
        ''' A structure field like SmallOpenHubSettings, so assigning it replaces every solid hub
        ''' setting at once.
        ''' </summary>
        Public SolidhubSettings As SolidHubSettings
        Public TreatOpenHubAsSplit As Boolean
        Public SpringlineBarOffset As Single
        Public VertToSpringline As Boolean
        Public LadderSpringline As Boolean
        Public SprLineTypesVisible As Boolean
        Public EyebrowRadiusDivisionType As RadiusDivisionType
        Public EyebrowMultiplier As Single
        Public EllipseMultiplier As Single
        Public MinEyebrowRadiusRise As Single
        Public EllipticalBarValid As Boolean
        Public RadiusBarAlignmentPriority As RadiusBarAlignments
        Public UseStaticOvalBars As Boolean
        Public UseStaticOvalSolidHubs As Boolean
        Public StaticOvalBarOrientation As staticOvalOrientation
        Public StaticOvalBars() As StaticOvalBars
        Public ClosedHubType As ClosedHubTypes
        Public SpecifyHubWidth As SpecifyHubOptions
        Public HubWidthSpecifyValues() As Single
        Public LockMultiDLODivisionType As Boolean
        Public LowerRectangleYes_NoValid As Boolean
        Public LowerRectangleMinimumDLOLegHeight As Single
        Public UnlockLowerPattern As Boolean
        Public UnlockLowerPatternSettings As LowerPatternLockSettings
        Public MatchTopEdgeDLO As Boolean
        Public MatchDLOOffset As Single
        Public MatchTopEdgeDLO_ApplyUpperLitesRounding As MatchTopEdgeDLO_ApplyUpperLitesRoundingEnum
        Public VerticalAlignment As VerticalAlignmentOptions
        Public EllipseRotatedPlycurve As Boolean
        Public EllipseAsEyebrowSpokeAngle As Boolean
        Public EllipseCenterYDropDistance As Single
        ''' <summary>
        ''' Created empty on first read, keyed by an integer. Entries are structures, so reading
        ''' dict(key) returns a copy; to change a radius, build a new EllipticalBarOverrideSettings
        ''' and assign it back to dict(key).
        ''' </summary>
        Public Property EllipseBarOverrideSettings() As Dictionary(Of Integer, EllipticalBarOverrideSettings)
            Get
                If _EllipseBarOverrideSettings Is Nothing Then
                    _EllipseBarOverrideSettings = New Dictionary(Of Integer, EllipticalBarOverrideSettings)()
                End If
                Return _EllipseBarOverrideSettings
            End Get
            Set(ByVal value As Dictionary(Of Integer, EllipticalBarOverrideSettings))
                _EllipseBarOverrideSettings = value
            End Set
        End Property
        Private _EllipseBarOverrideSettings As Dictionary(Of Integer, EllipticalBarOverrideSettings)

        Public MinimumSpokeAngle As Single
        Public QtrRoundSpokeToDO As Boolean
        Public SillSupport As Boolean
        '''<summary>How many divisions will Occur when using hub(s)</summary>
        ''' <remarks>The number should be the same as divisions, unless there is a split vertical off the spring line on a ellipse</remarks>
        Public NumberOfHubDivisions As Integer
        ''' <summary>
        ''' These four settings go together: the flag and the three offsets for the outside radius
        ''' drop, the side offset and the springline offset.
        ''' </summary>
        Public RectangleAppliedasSunburst As Boolean
        Public RectangleAppliedasSunburst_OutSideRadiusDrop As Single
        Public RectangleAppliedasSunburst_OutsideRadiusOffset_at_Side As Single
        Public RectangleAppliedasSunburst_SpringlineOffset As Single
        Public MinDLODistance As Single
        Public MinDLODistance_First As Single
        Sub New()
            MyBase.new()
        End Sub
    End Class
#End Region

#Region " ScallopBar Join Info Class "
    ''' <summary>
    ''' Scallop joinery and sizing settings, reached through JoineryInfoSunburst.ScallopJoinery.
    ''' </summary>
    Public Class ScallopBar
        Public ScallopCorner As ScallopJoinery
        Public ScallopToSpoke As ScallopJoinery
        Public ScallopDistFromDLO As Single
        Public RadiusToRadiusMin As Single
        Public RadiusToRadiusMinDefault As Single

        Public MaxArc As Single
        Public MinArc As Single
        Public order As BarOrder
        ''' <summary>
        ''' Lazily creates an empty BaseGrilleStructure on first read, like the other on-demand
        ''' properties in this file.
        ''' </summary>
        Public Property ScallopStruct() As BasePatternLibrary.BaseGrilleStructure
            Get
                If _ScallopStruct Is Nothing Then
                    _ScallopStruct = New BasePatternLibrary.BaseGrilleStructure()
                End If

                Return _ScallopStruct
            End Get
            Set(ByVal value As BasePatternLibrary.BaseGrilleStructure)
                _ScallopStruct = value
            End Set
        End Property
        Private _ScallopStruct As BasePatternLibrary.BaseGrilleStructure
    End Class

#End Region

#Region " Class SmallOpenHub Value Struct "
    ''' <summary>
    ''' This structure is used to store the size of the small open hub(s) when the open hub question has been selected 
    ''' as a Radius or Ellipse.
    ''' </summary>
    ''' <remarks>Structure made public as of Gp1110.169 to be used with other patterns.</remarks>
    Public Structure SmallOpenHubValueSettings
        Public HubRadius As Single
        Public EllipseHubMinorRadius As Single
        Public EllipseHubMajorRadius As Single
        Public EllipseHubWidth As Single
        Public EllipseHubHeight As Single
        Public EllipseHubCenterYDropDistance As Single
        ''' <summary>
        ''' Derived, not stored: True when HubRadius &gt; 0 or EllipseHubWidth &gt; 0. For example,
        ''' HubRadius 0 with EllipseHubWidth 3 gives True, and both at 0 give False. The major
        ''' radius, minor radius and height are not checked.
        ''' </summary>
        Public ReadOnly Property SmallOpenHubValid() As Boolean
            Get
                Return (HubRadius > 0 OrElse EllipseHubWidth > 0)
            End Get
        End Property
    End Structure
#End Region

#Region " Class SolidHubSettings "
    ''' <summary>
    ''' This structure is used to store the settings that determine how a Solid Hub will be drawn in the 
    ''' scenarios when there is a Sunburst and radius hub.
    ''' </summary>
    ''' <remarks>Structure made public as of Gp1110.169 to be used with other patterns.</remarks>
    Public Structure SolidHubSettings
        Public CustomSpecifySolidHubValid As Boolean
        Public SolidHubRadius As Single
        ''' <summary>
        ''' A stored flag, unlike SmallOpenHubValid, so it does not follow the radius or width
        ''' values and must be set on its own.
        ''' </summary>
        Public SolidHubValid As Boolean
        Public SolidHubMjrRadius As Single
        Public SolidHubMnrRadius As Single
        Public SolidHubWidth As Single
        Public SolidHubHeight As Single
        Public SolidHubOffsetFromDO As Single
        Public SolidHubXOffsetFromDO As Single
        Public SolidHubEqualDO As Boolean
        Public SolidHubEqualDOwithNoLowerOnly As Boolean
        Public SolidHubType As SolidHubTypes
        Public SplitSolidHubValid As Boolean
        Public MultiRadiusValid As Boolean
        Public NoInternalSolidHub As Boolean
    End Structure
#End Region

#Region " Class StandardsProperties "
    ''' <summary>
    ''' Sunburst-specific standards values; the constructor passes the Glass straight to the base
    ''' class, so one must be supplied.
    ''' </summary>
    Public Class StandardsPropertiesSunburst
        Inherits BasePatternLibrary.StandardsProperties

        Public NumberOfRadiusBars As Integer
        Public NumberOfSpokes As Integer
        Public HubType As HubTypes
        ''' <summary>
        ''' SpokeConfig, HorizontalBars and AdditionalRectOptions are free strings, not enums, so
        ''' their values are not checked by type.
        ''' </summary>
        Public SpokeConfig As String
        Public HorizontalBars As String
        Public RadiusBarType As RadiusBarTypes
        Public AdditionalRectOptions As String
        Public Sub New(ByVal CurrentGlass As Glass)
            MyBase.New(CurrentGlass)
        End Sub
    End Class
#End Region

#Region " Class ApplyLayoutProperties "
    ''' <summary>
    ''' Working state shared by the steps that apply a layout. Each GrilleBarList field is created
    ''' with New, so every instance starts with its own empty lists, and lists are not shared
    ''' between layouts.
    ''' </summary>
    Public Class ApplyLayoutPropertiesSunburst
        Inherits BasePatternLibrary.ApplyLayoutProperties


        'This is the member variables list that I'm going to add as an "include for apply layout" 
        'eng 10478 changes
        'This is the part to add to the apply layout info into pattern library
        Public WindowWidth, WindowHeight As Single
        Public BarThickness As Single
        Public SprBarThickness As Single
        'eng 10478 changes added
        Public RadCenterY, RadCenterX As Single
        Public RadMultiplier As Single 'changed to single for floating point accuracy
        Public EllipseMultiplier As Single
        Public IRadius As Single
        Public IRadLS As Single
        Public TempSide As Single
        Public IMjrRadius As Single
        Public IMnrRadius As Single
        Public RadiusXA As Single
        Public RadiusYA As Single
        Public XA As Single
        Public YA As Single
        Public AMJR As Single
        Public AMNR As Single
        Public NumRadius As Integer
        Public NumSpokes As Integer
        Public HubType As HubTypes
        Public NumDivs As Integer
        Public Horizontalbars As String
        Public VerticalBars As String
        Public RPO As Single
        Public SPO As Single
        Public APO, APOx As Single
        Public TempStartY As Single
        Public TempHeight As Single
        Public TempEndY As Single
        Public Segments As SegmentList
        Public HeightO As Single
        Public WidthO As Single
        Public CheckHorz As Boolean
        ''' <summary>
        ''' Explicitly Nothing; callers must test for Nothing before reading upper Y locations.
        ''' </summary>
        Public SpecifyUpperYLocs() As Single = Nothing
        Public PrevRadiusBars As New GrilleBarList
        Public oGBList As New GrilleBarList
        Public iRightLadderBar As Integer
        Public iLeftLadderBar As Integer
        Public SprLineBar As GrilleBar
        Public OrigSprLineBar As GrilleBar
        Public oSurroundGlass As Glass
        Public oSpacerGlass As Glass
        Public SpokeBarList As New GrilleBarList
        Public ScallopBarList As New GrilleBarList
        Public HorizontalBarList As New GrilleBarList
        Public RadiusBarList As New GrilleBarList
        Public VerticalBarList As New GrilleBarList
        Public HubBarList As New GrilleBarList
        Public ISRadiusBar As GrilleBar
        Public OSRadiusBar As GrilleBar
        Public iRad As Single
        Public RightToLeft As Boolean
        Public hubPoints As Point() = Nothing
        Public RadCount As Integer
        Public bResetScallop As Boolean
        ''' <summary>
        ''' A VB bound of 100 gives 101 elements, indexes 0 to 100, all zero at first. ScallopPoints
        ''' entries start as zeroed structures.
        ''' </summary>
        Public ScallopEndX(100) As Single
        Public ScallopEndY(100) As Single
        Public ScallopPoints(100) As ScallopPoint
        Public ScallopAngle(100) As Single
        Public RightLadder As LineSegment
        Public LeftLadder As LineSegment
        ''' <summary>
        ''' Created as an empty list on first read, so callers can add to it straight away.
        ''' </summary>
        Public Property SpokeToRadius() As List(Of GrilleBar)
            Get
                If _SpokeToRadius Is Nothing Then
                    _SpokeToRadius = New List(Of GrilleBar)
                End If
                Return _SpokeToRadius
            End Get
            Set(ByVal value As List(Of GrilleBar))
                _SpokeToRadius = value
            End Set
        End Property
        Private _SpokeToRadius As List(Of GrilleBar)
    End Class
#End Region

#Region " Structure ComparePoint "
    ''' <summary>
    ''' Pairs two points with a distance. The distance is stored, not computed from Point1 and
    ''' Point2, so whoever sets the points must also set it.
    ''' </summary>
    Private Structure ComparePoint
        Private m_oPoint1 As Point
        Private m_oPoint2 As Point
        Private m_fDistanceBetweenPoint As Single
        Public Property Point1() As Point
            Get
                Return m_oPoint1
            End Get
            Set(ByVal value As Point)
                m_oPoint1 = value
            End Set
        End Property
        Public Property Point2() As Point
            Get
                Return m_oPoint2
            End Get
            Set(ByVal value As Point)
                m_oPoint2 = value
            End Set
        End Property
        Public Property DistanceBetweenPoints() As Single
            Get
                Return m_fDistanceBetweenPoint
            End Get
            Set(ByVal value As Single)
                m_fDistanceBetweenPoint = value
            End Set
        End Property
    End Structure
#End Region

    'Enums

#Region " Enum Hub Types "
    ''' <summary>
    ''' Members have implicit values from None = 0 to NoHub = 14. Near-duplicate names are separate
    ''' values, for example SolidHub = 3 and Solid = 6, or Open = 7 and OpenHub = 1, so a test for
    ''' one does not match the other.
    ''' </summary>
    Public Enum HubTypes
        None
        OpenHub
        SplitHub
        SolidHub
        SplitHubWithSolidHub
        SmallOpenHub
        Solid
        Open
        ClosedHub
        Split
        Closed
        SolidWSplit
        SmallOpen
        SolidSplitHub
        NoHub
    End Enum
#End Region

#Region " Enum Spoke Angle Type "
    ''' <summary>
    ''' After Specified = 10, EqualArchOnArc = 15 and EqualArchArcOnly = 20, the unnumbered members
    ''' continue from 21: VertHorz_Ellipse = 21 through STATIC_SPLIT = 29.
    ''' </summary>
    Public Enum SpokeAngleType As Integer
        EqualAngle = 1
        EqualArchLengths = 2
        EqualArchLengthsFromCorner = 5
        EqualArchLengthsFromBelowCorner = 6
        Specified = 10
        EqualArchOnArc = 15
        EqualArchArcOnly = 20
        VertHorz_Ellipse
        VertHorz_45
        Fixed
        Random
        SPOKE_ANGLE
        SPRING_SPLIT
        StaticArray
        AlwaysStatic
        STATIC_SPLIT
    End Enum
#End Region

#Region " Enum Spoke Joinery "
    ''' <summary>
    ''' The unnumbered members follow Arrayed_From_Inside_Hub = 11: NONE = 12, Notch = 13,
    ''' JOIN_TO_GRILLE = 14, Custom_45_APO = 15 and JOIN_TO_RADIUS = 16.
    ''' </summary>
    Public Enum SpokeJoinery As Integer
        StandardSpoke = 0
        Array = 2
        Arrayed_To_Center = 3
        Arrayed_From_Sill = 10
        Arrayed_From_Inside_Hub = 11
        NONE
        Notch
        JOIN_TO_GRILLE
        Custom_45_APO
        JOIN_TO_RADIUS
    End Enum
#End Region

#Region " Enum Oval Spoke Orientation "
    ''' <summary>
    ''' The values are spaced by five, so a stored integer maps to a member only if it is one of 0,
    ''' 5, 10 or 15.
    ''' </summary>
    Public Enum OvalSpokeOrientation As Integer
        Normal = 0
        AlwaysAtMjrAxis = 5
        AlwaysAtMnrAxis = 10
        UseSpokeConfigurationQuestion = 15
    End Enum
#End Region

#Region " Scallop Setup "
    ''' <summary>
    ''' ScallopThenSpoke is 0, so it is the default order for a new ScallopBar.
    ''' </summary>
    Public Enum BarOrder As Integer
        SpokeThenScallop = 5
        ScallopThenSpoke = 0
    End Enum
    ''' <summary>
    ''' The last two members take 16 and 17, continuing from OneCutSill = 15.
    ''' </summary>
    Public Enum ScallopJoinery As Integer
        Centered = 0
        LappedToSpoke = 2
        LappedToSill = 4
        LappedToHead = 5
        TwoCutCentered = 7
        OneCutSide = 10
        OneCutSill = 15
        LowerRectangleCentered
        LowerRectangleLappedToSpoke
    End Enum
    Public Structure ScallopPoint
        Public Barangle As Single
        Public x As Single
        Public y As Single
    End Structure
#End Region

#Region " Pattern Type Setup "
    ''' <summary>
    ''' OSOFromLowerRectangleSelectionIsNo takes 7, continuing from Ladder = 6.
    ''' </summary>
    Public Enum PatternType As Integer
        Sunburst = 0
        Scallops = 1
        Prairie = 5
        Ladder = 6
        OSOFromLowerRectangleSelectionIsNo
    End Enum
    Public Structure PrairieSetup
        Public PrairieSize As Single
        Public MinPrairieSize As Single
    End Structure
    Public Enum HorizontalBarOptions As Integer
        Top_And_Bottom = 0
        Top_Only = 1
        Bottom_Only = 2
        None = 3
    End Enum
#End Region

#Region " Hub Setup "
    ''' <summary>
    ''' OpenHubCutBackTwoSpokes = 2, Elliptical = 3 and _62_5 = 4. The underscore is needed because
    ''' a VB identifier cannot start with a digit.
    ''' </summary>
    Public Enum ClosedHubTypes As Integer
        ClosedHub = 0
        Connector = 1
        OpenHubCutBackTwoSpokes
        Elliptical
        _62_5
    End Enum
    Public Enum SolidHubTypes As Integer
        TrueRadius = 0
        Elliptical = 1
    End Enum
    ''' <summary>
    ''' NoHubSpecify is 0, so it is the value of an unassigned SpecifyHubWidth.
    ''' </summary>
    Public Enum SpecifyHubOptions As Integer
        NoHubSpecify = 0
        StandardsOnly = 1
        Always = 2
    End Enum
#End Region

#Region " Radius Bar Setup "
    ''' <summary>
    ''' Standard starts at 1, so Width = 4 and Height = 5, and an unassigned
    ''' EyebrowRadiusDivisionType holds 0, which matches no member.
    ''' </summary>
    Public Enum RadiusDivisionType
        Standard = 1
        Parallel_To_Head = 2
        EqualDivision = 3
        Width
        Height
    End Enum

#Region " Enum RadiusBarAlignment - PAT_RadiusBarAlignmentScenerios "
    ''' <summary>
    ''' Normal is implicitly 0 and is the default alignment; the other two values are fixed at 5 and
    ''' 10.
    ''' </summary>
    Public Enum RadiusBarAlignments
        Normal
        OutsideToInside = 5
        InsideToOutside = 10
    End Enum
#End Region

    ''' <summary>
    ''' RadialHorizontal takes 11, continuing from Normal = 10.
    ''' </summary>
    Public Enum RadiusBarTypes As Integer
        NotSet = 0
        Ellipse = 5
        Normal = 10
        RadialHorizontal
    End Enum

#End Region

#Region " Elliptical Setup "
    ''' <summary>
    ''' OSDisplayName takes 4, continuing from Proportion_from_Frame = 3.
    ''' </summary>
    Public Enum EllipticalCalculationOptions As Integer
        FollowMinorRadCenterYonSprLine = 0
        Standard = 1
        RotatedPlyCurve = 2
        Proportion_from_Frame = 3
        OSDisplayName
    End Enum
    Public Enum staticOvalOrientation As Integer
        HeightGreaterThanWidth = 0
        WidthGreaterThanHeight = 5
    End Enum
    ''' <summary>
    ''' Segs is an array, so copying this structure copies only the array reference. Element changes
    ''' made through one copy are seen by the other, and Segs is Nothing until assigned.
    ''' </summary>
    Public Structure StaticOvalBars
        Public BarNum As Integer
        Public Segs() As StaticSeg
    End Structure
    ''' <summary>
    ''' BarNumber is a Single here, while StaticOvalBars.BarNum is an Integer, so comparing the two
    ''' needs a conversion.
    ''' </summary>
    Public Structure StaticSeg
        Public Radius As Single
        Public XOffset As Single
        Public Yoffset As Single
        Public SweepAngle As Single
        Public BarNumber As Single
    End Structure
#End Region

#Region " Alignment Setup "
    ''' <summary>
    ''' Standard_RoundDown is 0 and is the default for MatchTopEdgeDLO_ApplyUpperLitesRounding.
    ''' </summary>
    Public Enum MatchTopEdgeDLO_ApplyUpperLitesRoundingEnum As Integer
        Standard_RoundDown = 0
        RoundDown_at_75 = 1
    End Enum
    ''' <summary>
    ''' Standard_True_Alignment is 0 and is the default VerticalAlignment.
    ''' </summary>
    Public Enum VerticalAlignmentOptions As Integer
        Standard_True_Alignment = 0
        Adjusted_Alignment_For_Non_Symmetrical_Alignment = 5
    End Enum
#End Region

    'End Enums

#Region " Lower Pattern Setup "
    Public Enum RectangleShapeTypes
        RectangleOnly
        AllowAllShapes
    End Enum
    ''' <summary>
    ''' Stored as values in JoineryInfoSunburst.EllipseBarOverrideSettings, keyed by an integer.
    ''' </summary>
    Public Structure EllipticalBarOverrideSettings
        Public StaticMinorRadius As Single
        Public StaticMajorRadius As Single
    End Structure
    ''' <summary>
    ''' Used through JoineryInfoSunburst.UnlockLowerPatternSettings; both flags start False.
    ''' </summary>
    Public Structure LowerPatternLockSettings
        Public LockNumberHigh As Boolean
        Public LockNumberWide As Boolean
    End Structure
#End Region

End Class
#End Region

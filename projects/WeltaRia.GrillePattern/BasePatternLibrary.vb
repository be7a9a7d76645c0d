Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports TormeVex
Imports WeltaRia.Interface.Common
Imports WeltaRia.Interface.Questions
Imports ZALDETIA.Controls.RenderControl.Primes

Public MustInherit Class BasePatternLibrary
    Inherits clsGrillePattern

#Region "Class Variables"
    ''' <summary>
    ''' This is cleared by Validate_Questions whenever a glass has no questions, and set again at
    ''' the end of it.
    ''' </summary>
    Private m_Validate_Questions_Called As Boolean 'Boolean value to keep track if the validate questions sub has been called.
    Private _OrigWindowGlassList As GlassList
    Private _alJoineryInfo As Dictionary(Of Glass, JoineryInfo)
#End Region

#Region "Properties & Indexers"
    Public Property Validate_Questions_Called() As Boolean
        Get
            Return m_Validate_Questions_Called
        End Get
        Set(ByVal value As Boolean)
            m_Validate_Questions_Called = value
        End Set
    End Property

    ''' <summary>
    ''' This is created on first read, so it never returns Nothing. An empty snapshot makes
    ''' ReorderGlass(True) restore an empty list.
    ''' </summary>
    Public Property OriginalwindowGlassList() As GlassList
        Get
            If _OrigWindowGlassList Is Nothing Then
                _OrigWindowGlassList = New GlassList
            End If
            Return _OrigWindowGlassList
        End Get
        Set(ByVal value As GlassList)
            _OrigWindowGlassList = value
        End Set
    End Property
    ''' <summary>
    ''' Entries are keyed by Glass instance, and the dictionary is cleared and rebuilt at the start
    ''' of every entry point.
    ''' </summary>
    Private Property GlassJoineryInfo As Dictionary(Of Glass, JoineryInfo)
        Get
            If _alJoineryInfo Is Nothing Then
                _alJoineryInfo = New Dictionary(Of Glass, JoineryInfo)
            End If
            Return _alJoineryInfo
        End Get
        Set(ByVal value As Dictionary(Of Glass, JoineryInfo))
            _alJoineryInfo = value
        End Set
    End Property

    ''' <summary>
    ''' For a glass with no entry, the getter returns a new default that is not stored, so changes
    ''' made to that object are lost. The setter adds the entry or replaces the existing one.
    ''' </summary>
    Public Property GlobalJoineryInfo(ByVal oGlass As Glass) As JoineryInfo
        Get
            If Not GlassJoineryInfo.ContainsKey(oGlass) Then
                Return New JoineryInfo
            End If
            Return GlassJoineryInfo(oGlass)
        End Get
        Set(ByVal value As JoineryInfo)
            GlassJoineryInfo(oGlass) = value
        End Set
    End Property

    ''' <summary>
    ''' Window-wide settings live on the first glass. With no window or no glass, the getter returns
    ''' a throwaway default and the setter does nothing.
    ''' </summary>
    Public Property GlobalJoineryInfo() As JoineryInfo
        Get
            If window IsNot Nothing AndAlso window.glass.Count > 0 Then
                Return Me.GlobalJoineryInfo(window.glass(0))
            End If
            Return New JoineryInfo
        End Get
        Set(ByVal value As JoineryInfo)
            If window IsNot Nothing AndAlso window.glass.Count > 0 Then
                Me.GlobalJoineryInfo(window.glass(0)) = value
            End If
        End Set
    End Property


#End Region

    'BASE ENTRY POINTS
    Public MustOverride Sub SetSpecifyValues(ByVal SourceGlass As Glass)
    Public MustOverride Sub SetSpecifyVisibility(ByVal SourceGlass As Glass)
    Public MustOverride Sub ValidateSpecifyOptions(ByVal SourceGlass As Glass, ByVal ChangedQuestion As Question, ByVal OrigQuestion As Question)
    Public MustOverride Function GetJoineryTypeClassForPattern() As JoineryInfo
    Public MustOverride Function GetStandardsPropertiesClassForPattern(ByVal SourceGlass As Glass) As StandardsProperties

    Public Enum BasePatternTypes
        None = 0
        Rectangle = 1
        Prairie = 2
        Ladder = 5
        Sunburst = 10
        Renaissance = 12
        Gothic = 13
        Special = 20
        Custom = 99
        bptRenaissance
        PRAIRIE_BASED
        GothicBase
    End Enum
    Public Enum WideHighReference
        Daylight_Opening = 0
        Number_Of_Bars = 1
        Window_Openning
        Lites
        Hubs
        Outside_to_Outside
        OuterFrame
        RoughOpening
        CenterLinetoCenterLine
        WidthHeightOutside
        WideHighSections
        DOReference
        Unit
        DLO
        DivisionLine
        Bars
        knOutside
        knFrame
        Adjacent
        Opposite
        OpeningHeight
        AlongTheSide
        BarCount
        TOTAL
        AddOneWideReference
        eDO
        Width
        Height
        DormerCenter
        High
        Low
        Outside
        Center
        Side
        High_HorzDiv_At_Left
        High_HorzDiv_At_Center
        HighSide
        Lite
        Division
        FromEdge
        HighisInclusive
        HighisExclusive
        Glass
        Inside
        Visiblecount
        BasedonVisible
        Deleaded
        CParallel
        LParallel
        Interior_Openings
        IGUs
        DOs
        Wide
        RabbetInside
        DivisionOpening
    End Enum

    Public Enum RoundEnum
        RoundAllValues = 0
        OnlyRoundUnchangedValues = 1
        NoRound = 2
        Tenth
        Nearest
        Range
        LESSTHANEQUAL
        ToEvenHoles
        RoundableOnly
        LastNumberChanged
    End Enum

    ''' <summary>Enumeration to determine if Custom Specify should be used vertically, horizontally or both directions
    ''' </summary>
    Public Enum CustomSpecifyDirections
        LeftToRight_BottomToTop_Only = 0
        LeftToRight_TopToBottom_Only = 1
        All = 2
        LTR_BTT_ONLY
        LTR_TTB_ONLY
        lefttoright_bottomtotop
        lefttoright_toptobottom
        UpToDown
        DowntoUp
        LeftToRightBottomToTopOnly
        LeftToRightTopToBottomOnly
        LowerLeftOnly
        UpperLeftOnly
    End Enum
    ''' <summary>BringThrough options specify if the specify numbers in a direction must match for Bring Throughs or if they can differ by direction. MustMatch forces vertical bits to agree for horz bar bring through etc.
    ''' </summary>
    Public Enum BringThroughOptions
        MustMatch = 0
        HorizontalVaries = 1
        VerticalVaries = 2
        Corners_Only
        EquallySpaced
        BringThroughBoth
        BringThroughVertical
        BringThroughHorizontal
        To_Frame
        Stop_at_First_Bar
        None
        BothHorAndVertBars
        HorizontalBarsOnly
        VerticalBarsOnly
        AlignDaylightOpenings
        BringThroughEntireGrille
        NoBringThrough
    End Enum
    ''' <summary>Enumeration used to determine what start point to use when dividing the glass/daylight opening. 
    ''' Prior to anything somewhere in (maybe) Paradigm (win.vb\GetDOSegments or GetGlassSegments) used the offset argument in the point argument to adjust the start point instead of using the Offset argument to shrink the resulting polygon.
    ''' This change allows us to use them to expand the poly resulting from using the daylights as the starting point instead of using the glass.
    ''' </summary>
    Public Enum DivisionStartPointEnum
        ''' <summary>
        ''' GetDOWidth, GetDOHeight and GetDOShortSide use this to choose DOSegments or
        ''' GlassSegments.
        ''' </summary>
        Daylight_Opening = 0
        Glass = 1
        LeftTop
        DOSegments
        GlassSegments
        SightLine
        Exterior
        Interior
        OutsideEdgeInsidePoint
        GlassBiteReference
        DivisionReference
        Based_From_Glass
        knParallelToGlass
        DaylightOpening
        [DO]
        Surround
        TrueDLO
        GlassSegmentDivisions
        Continuous
        Sash
        DivisionIsDLO
        GrilleInside
        GrilleCenter
        TrueDaylightOpening
        FullSize
        Based_From_DaylightOpening
        Window
        BarEnd
        GLAPoint
        DOPoint
        GlassDOStart
        GlassRBStart
        GlassRBEnd
        GlassDOEnd
        DOSTARTX_DOSTARTY
        StartOnDOSegments
        StartOnOpening
        END_OF_STRAIGHTLINE
        OS_UNIT
        CENTERLINE
        OutsideOpening
        Start_from_DLO_TopLeft_Corner
        Casing_Width
        End_of_Coping
    End Enum
    
    Public Enum DivisionType
        Equal_Daylights = 0
        Equal_CenterLines = 1
        None
        GrilleAppLightSpeed
        NoBar
        Equal
        TwoIG
        OneIG
        Muntins
        TrueDLO
        VinylMuttin
        Open
        Point
        Consolidate
        InsideToInside
        CenterToCenter
        Center
        Inside
        FractionalLites
        SDL
        Based_from_Centerline_of_Joinery
        Based_From_DaylightOpening
        GlassLtOpening
        CLsubtract
        CombinationbarsIL
        eContinuous
        eDaylightOpening
        Spaced
        CenterLine
        DLO
        Reference_Based_Division
        BrabeRen_Based_Division
        NoDivision
        DaylightOpening
        Layout
        Flat
        Fixed
        Variable
        Elliptical
        CustomNoDivision
        ' Other names of the two divisions, declared last so that the names above keep numbers of their own:
        ' the sunburst's (its bars between equal spaces, its centre lines equal), and Distance and Size.
        Distance = Equal_Daylights
        Size = Equal_CenterLines
        Equal_Spaces = Equal_Daylights
        Equal_Divisions = Equal_CenterLines
    End Enum
    ''' <summary>
    ''' Class to store all the joinery settings of a pattern.
    ''' </summary>
    Public Class JoineryInfo
        '-----VALUES FROM OLD GETJOINERTYPEFORPATTERN REGION OF GRILLEAPP-----
        Public PatternJoineryType As BasePatternTypes
        Public DivisionType As DivisionType ' Meaning of order in list ( Which ever part is larger or smaller ). Not to be used with Equal Lites
        Public DivisionStartPoint As DivisionStartPointEnum ' used to decide whether to divide based of DO or glass. if you use daylight you need to constrain the resulting polygon by the glass
        Public CustomSpecifyDLOTypesUseTrueDLO As Boolean ' if Custom Specify DO then make GL Drops use True DO

        ''' <summary>
        ''' The LightSpeed per-side properties use Single.MinValue to mean unset, and they then fall
        ''' back to these two values. For example, a height offset of 0.25 with Head set to 0.5
        ''' gives Head 0.5 and Sill 0.25. Assigning Single.MinValue restores the fallback.
        ''' </summary>
        Public LightSpeedHeightOffset As Single ' These 2 values are used as defaults for the LightSpeed_HeadOffset, _SillOffset... members.
        Public LightSpeedWidthOffset As Single
        Private _LightSpeed_SillOffset As Single = Single.MinValue
        Public Property LightSpeed_SillOffset As Single
            Get
                If _LightSpeed_SillOffset = Single.MinValue Then Return LightSpeedHeightOffset
                Return _LightSpeed_SillOffset
            End Get
            Set(value As Single)
                _LightSpeed_SillOffset = value
            End Set
        End Property
        Private _LightSpeed_HeadOffset As Single = Single.MinValue
        Public Property LightSpeed_HeadOffset As Single
            Get
                If _LightSpeed_HeadOffset = Single.MinValue Then Return LightSpeedHeightOffset
                Return _LightSpeed_HeadOffset
            End Get
            Set(value As Single)
                _LightSpeed_HeadOffset = value
            End Set
        End Property
        Private _LightSpeed_LeftOffset As Single = Single.MinValue
        Public Property LightSpeed_LeftOffset As Single
            Get
                If _LightSpeed_LeftOffset = Single.MinValue Then Return LightSpeedWidthOffset
                Return _LightSpeed_LeftOffset
            End Get
            Set(value As Single)
                _LightSpeed_LeftOffset = value
            End Set
        End Property
        Private _LightSpeed_RightOffset As Single = Single.MinValue
        Public Property LightSpeed_RightOffset As Single
            Get
                If _LightSpeed_RightOffset = Single.MinValue Then Return LightSpeedWidthOffset
                Return _LightSpeed_RightOffset
            End Get
            Set(value As Single)
                _LightSpeed_RightOffset = value
            End Set
        End Property

        Public WideHighReference As WideHighReference
        Public CustomSpecifyValid As Boolean
        Public CustomSpecifyRounding As RoundEnum
        Public AlwaysUseCustomSpecify As Boolean
        Public CustomSpecifyDirectionApplicable As CustomSpecifyDirections 'used with the ApplyCustomSpecify Function
        Public ReorderGlass As Boolean 'Whether or not to use ReorderGlass
        Public BringThroughOption As BringThroughOptions 'Bringthroughs may Match or Vary by Direction
        Public RoundBarXLocationsfromGlass As Boolean 'X Locations for Bars may be based off Glass location rather than Custom Specify values
        Public RoundBarYLocationsfromGlass As Boolean 'Y Locations for Bars may be based off Glass location rather than Custom Specify values
        Public RoundBarLocationsTolerance As Single ' +/- offset to Locations below which they are to be assigned the value of the lite / room edge
        Private _TDLSettings As TDLSettings

        Private _ExteriorGrilles As BaseGrilleStructure
        Private _InteriorGrilles As BaseGrilleStructure
        Private _InternalGrilles As BaseGrilleStructure

        Public AllowUnansweredWorkflow As Boolean

#Region "Obsolete"
        ''' <summary>
        ''' These members forward to InteriorGrilles and InternalGrilles, which are created on first
        ''' access.
        ''' </summary>
        <Obsolete("Use InteriorGrilles.SurroundSettings")>
        Public Property SurroundSettings As SurroundSettings
            Get
                return InteriorGrilles.SurroundSettings
            End Get
            set(value As SurroundSettings)
                InteriorGrilles.SurroundSettings = value
            End Set
        End Property
        <Obsolete("Use InternalGrilles.BarThickness property")>
        Public Property InternalBarThickness As single
            Get
                Return InternalGrilles.BarThickness
            End Get
            set(value As single)
                InternalGrilles.BarThickness = value
            End Set
        End Property
        <Obsolete("Use InternalGrilles.DrawToCutLength property")>
        Public Property InternalDrawn2InsideSpacer As Boolean
            Get
                Return InternalGrilles.DrawToCutLength
            End Get
            set(value As Boolean)
                InternalGrilles.DrawToCutLength = value
            End Set
        End Property
        <Obsolete("Use InternalGrilles.CopingOffset property")>
        Public Property InternalInsideSpacerOffset As Single
            Get
                Return InternalGrilles.CopingOffset
            End Get
            set(value As Single)
                InternalGrilles.CopingOffset = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Settings of the TDL glass which applies to the window opening. 
        ''' </summary>
        Public Property TDLSettings As TDLSettings
            Get
                IF _TDLSettings Is Nothing Then _TDLSettings = new TDLSettings
                Return _TDLSettings
            End Get
            Set(value As TDLSettings)
                _TDLSettings = value
            End Set
        End Property
        ''' <summary>
        ''' Object For structure of the Exterior Grilles, which are seprate from (but frequently related to) the exterior lights.
        ''' </summary>
        Public Property ExteriorGrilles As BaseGrilleStructure
            Get
                IF _ExteriorGrilles Is Nothing Then _ExteriorGrilles = new BaseGrilleStructure
                Return _ExteriorGrilles
            End Get
            Set(value As BaseGrilleStructure)
                _ExteriorGrilles = value
            End Set
        End Property
        ''' <summary>
        ''' Object for the Structure of the Interior (or true) divider grilles. These Grilles may be Surrounded as well. 
        ''' </summary>
        ''' <returns></returns>
        Public Property InteriorGrilles As BaseGrilleStructure
            Get
                IF _InteriorGrilles Is Nothing Then _InteriorGrilles = new BaseGrilleStructure
                Return _InteriorGrilles
            End Get
            Set(value As BaseGrilleStructure)
                _InteriorGrilles = value
            End Set
        End Property
        ''' <summary>
        ''' Object which defines the structure of internal grilles. These grilles follow a segmentlist and place the grilles compensated per their positions 
        ''' </summary>
        Public Property InternalGrilles As BaseGrilleStructure
            Get
                IF _InternalGrilles Is Nothing Then _InternalGrilles = new BaseGrilleStructure
                Return _InternalGrilles
            End Get
            Set(value As BaseGrilleStructure)
                _InternalGrilles = value
            End Set
        End Property
        
        
    End Class
    ''' <summary>
    ''' Class for Specifying if the window section should have surrounds and setting the values for the surrounds.
    ''' </summary>
    Public Class SurroundSettings
        ''' <summary>If the unit is to have a surround or not.
        ''' </summary>
        Public HasSurround As Boolean
        Public SurroundSillOffsetfromDLO As Single 'if Surround is Present, this is the distance from the Daylight of the bottom of the grille to the back (inside) edge of the surround 
        Public SurroundSideOffsetfromDLO As Single 'if Surround is Present, this is the distance from the Daylight of the side of the grille to the back (inside) edge of the surround
        Public SurroundHeadOffsetfromDLO As Single 'if Surround is Present, this is the distance from the Daylight of the top of the grille to the back (inside) edge of the surround
        Public SurroundSillWidth As Single ' if Surround is Present, this is the width of the sill surround from the back (inside) edge of the surround
        Public SurroundSideWidth As Single 'if Surround is Present, this is the width of the side surround from the back (inside) edge of the surround
        Public SurroundHeadWidth As Single 'if Surround is Present, this is the width of the head surround from the back (inside) edge of the surround 
    End Class
    ''' <summary>
    ''' Class for the TDL glass information which applies to the window opening. 
    ''' </summary>
    Public Class TDLSettings
        ''' <summary> 
        ''' Whether or not the opening has TDL glass. 
        ''' </summary>
        Public HasTDLGlass As Boolean
        Public TDLGlassOffsetfromGlass As Single 'if Has a Daylight Opening Glass, this is the distance from the Glass edge to the exterior (outer) edge of the Daylight Opening Glass Light
        Public TDLGlassOffsetfromCLGrille As Single 'if Has a Daylight Opening Glass, this is the distance from the edge of the Outer edge of the Daylight Opening Grille to the edge of the TDL Glass Light
    End Class
    ''' <summary>
    ''' Base class of properties of a Grille Settings.
    ''' </summary>
    Public Class BaseGrilleStructure
        ''' <summary>
        ''' WHether or not to draw the bars;
        ''' </summary>
        Public DrawGrilleBars As Boolean
        ''' <summary>
        ''' Thickness of the bars. 
        ''' </summary>
        Private _BarThickness As Single = Single.MinValue
        ''' <summary>
        ''' When unset, this reports 0.5 only if DrawGrilleBars is True. Otherwise it returns
        ''' Single.MinValue, so callers reading it without drawing bars must allow for that.
        ''' </summary>
        Public Property BarThickness As Single
            Get
                if _BarThickness = Single.MinValue AndAlso DrawGrilleBars then Return 0.5F
                return _BarThickness
            End Get
            Set(value As Single)
                _BarThickness = value
            End Set
        End Property
        ''' <summary>
        ''' False means no check rail.
        ''' </summary>
        Public HasCheckRail As Boolean
        ''' <summary>
        ''' Checkrail Bar Thickness
        ''' </summary>
        Public CheckRailBarThickness As Single
        Public DrawToCutLength As Boolean ' true if the bars should be drawn to the daylight opening 
        ''' <summary>
        ''' The distance to subtract from SL, SW, HW, TL, or TW (when DrawToCutLength is true)
        ''' </summary>
        Private _CopingOffset As Single = Single.MinValue
        ''' <summary>
        ''' Single.MinValue marks the value as unset, and an unset CopingOffset reads as 0.
        ''' </summary>
        Public Property CopingOffset As Single
            Get
                If _CopingOffset > Single.MinValue then Return _CopingOffset
                return 0
            End Get
            Set(value As Single)
                _CopingOffset = value
            End Set
        End Property
        Private _CopingOffsetSide As Single = Single.MinValue
        ''' <summary>
        ''' The side, sill and head offsets each fall back to CopingOffset when unset, and then to
        ''' 0. For example, with CopingOffset 0.125 and only Head set to 0.25, Side and Sill read
        ''' 0.125.
        ''' </summary>
        Public Property CopingOffsetSide As Single
            Get
                If _CopingOffsetSide = Single.MinValue Then
                    If _CopingOffset > Single.MinValue then Return CopingOffset
                    Return 0
                End If
                Return _CopingOffsetSide
            End Get
            Set(value As Single)
                _CopingOffsetSide = value
            End Set
        End Property
        Private _CopingOffsetSill As Single = Single.MinValue
        Public Property CopingOffsetSill As Single
            Get
                If _CopingOffsetSill = Single.MinValue Then
                    If _CopingOffset > Single.MinValue then Return CopingOffset
                    Return 0
                End If
                Return _CopingOffsetSill
            End Get
            Set(value As Single)
                _CopingOffsetSill = value
            End Set
        End Property
        Private _CopingOffsetHead As Single = Single.MinValue
        Public Property CopingOffsetHead As Single
            Get
                If _CopingOffsetHead = Single.MinValue Then
                    If _CopingOffset > Single.MinValue then Return CopingOffset
                    Return 0
                End If
                Return _CopingOffsetHead
            End Get
            Set(value As Single)
                _CopingOffsetHead = value
            End Set
        End Property
        ''' <summary>Specifies which Start Point should be used, DO or Glass when calculating the Division Start Point and Division Height
        ''' </summary>
        Public CopingStartPoint As DivisionStartPointEnum
        Public Glass As Glass
        Public GBList As GrilleBarList

        ''' <summary>
        ''' Object which has the information related to the Grille Bars and Surround (Check Rails). 
        ''' </summary>
        Private _SurroundSettings As SurroundSettings
        Public Property SurroundSettings As SurroundSettings
            get
                IF _SurroundSettings Is Nothing Then _SurroundSettings = new SurroundSettings()
                Return _SurroundSettings
            End get
            set(value As SurroundSettings)
                _SurroundSettings = value
            End set
        End Property
        
    End Class
    ''' <summary>Class to hold the standard pattern properties.
    ''' </summary>
    Public Class StandardsProperties
        Public Property SourceGlass As Glass
            Get
                Return _Glass
            End Get
            Set(value As Glass)
                _Glass = value
            End Set
        End Property
        Public NumberWide As Integer
        Public NumberHigh As Integer
        Public UseStandardPattern As Boolean = False 'If True, then Standard Wide/High combination are valid
        ''' <summary>
        ''' A value assigned through the setter wins from then on. Until then, the result is derived
        ''' live from whether the backend name of the Grille Division Type answer contains
        ''' "Typical", compared case-insensitively as a substring.
        ''' </summary>
        Public Property IsCurrentAnswerTypical As Boolean
            Get
                If _IsCurrentAnswerTypical_Set = True Then
                    Return _IsCurrentAnswerTypical
                End If
                Dim GridDivTypeQ As Question
                Dim CurrentGlass As Glass = SourceGlass
                If CurrentGlass IsNot Nothing Then
                    GridDivTypeQ = CurrentGlass.Questions("Grille Division Type")
                    If GridDivTypeQ IsNot Nothing Then
                        If GridDivTypeQ.CurrentAnswer IsNot Nothing Then
                            If InStr(GridDivTypeQ.CurrentAnswer.BackendName, "Typical", CompareMethod.Text) > 0 Then
                                Return True
                            End If
                        End If
                    End If
                End If
                Return False
            End Get
            Set(Value As Boolean)
                _IsCurrentAnswerTypical_Set = True
                _IsCurrentAnswerTypical = Value
            End Set
        End Property
        Private _IsCurrentAnswerTypical_Set As Boolean
        Private _IsCurrentAnswerTypical As Boolean
        Private _Glass As Glass
        Public Sub New(CurrentGlass As Glass)
            SourceGlass = CurrentGlass
        End Sub
    End Class
    ''' <summary>Class to be filled during the <see cref="BuildGlassWorkingList"></see> process. Each <see cref="Glass"></see> has one it is used in all subs after and holds all relevant information, both working and final.  
    ''' They build and work with a receiving ByRef instance of this object as arguement InstanceOfApplyLayoutProperties
    ''' </summary>
    Public Class ApplyLayoutProperties
        Public GlassShape As WindowTypes
        Public GlassFacing As FacingTypes
        Public DOStartX As Single
        Public DOStartY As Single
        Public DOEndX As Single
        Public DOEndY As Single
        Public DivWidth As Single
        Public DivHeight As Single
        Public DivStartX As Single
        Public DivStartY As Single
        Public NumWide As Integer
        Public NumHigh As Integer
        Public BHorzThrough As Boolean
        Public BVertThrough As Boolean
        Public SpecifyXLocs() As Single = Nothing
        Public SpecifyYLocs() As Single = Nothing
        Public BarXLoc() As Single = Nothing
        Public BarYLoc() As Single = Nothing
    End Class
    ''' <summary>Class holding the name and the placement of an image drawn on a glass.
    ''' </summary>
    Public Class ImageProperties
        Public ImageName As String
        Public StartX As Single
        Public StartY As Single
        Public Width As Single
        Public Height As Single
    End Class
    ''' <summary>Constants names used for the setting of the glass Descriptions
    ''' </summary>
    Private Const GLASS_DESCRIPTION_LEFT As String = "Left"
    Private Const GLASS_DESCRIPTION_LEFTCENTER As String = "Left Center"
    Private Const GLASS_DESCRIPTION_CENTER As String = "Center"
    Private Const GLASS_DESCRIPTION_RIGHTCENTER As String = "Right Center"
    Private Const GLASS_DESCRIPTION_RIGHT As String = "Right"
    Private Const GLASS_DESCRIPTION_LOWER As String = "Lower"
    Private Const GLASS_DESCRIPTION_UPPER As String = "Upper"
    Private Const GLASS_DESCRIPTION_DLONUMBER_PREFIX As String = "DLO "

#Region "Initialization Routines"
    'Method overwrites original and sets base for all handling
    'VB.NET does not allow Overloaded routines to notice Override statement in cascade inheritance
    Public NotOverridable Overrides Sub Initialize()
        'Check if glass hasn't been drawn
        If glass.Count <= 0 Then window.DrawMe()
        ' can't initialize things if there is no glass
        If glass.Count = 0 Then Return

        'Loop through each glass
        For Each tglass As Glass In glass
            ' A single invalid glass stops initialization, and questions and joinery are left
            ' untouched.
            If ValidGlass(tglass) = False Then Return
        Next

        Dim glassinfo As JoineryInfo
        Dim thisGlass As Glass
        Dim removeQuestion As Question

        ' Questions are synced before the joinery and filtering passes, so every glass carries the
        ' full question list.
        Validate_Questions()
        glassinfo = New JoineryInfo
        ' This is cleared so that entries for glass from an earlier pass do not linger.
        GlassJoineryInfo.Clear()
        GetJoineryTypeForPattern(window)

        glassinfo = Me.GlobalJoineryInfo 'get value from rulebase

        'Set values of OriginalwindowGlassList

        OriginalwindowGlassList = glass

        'Sort or Reorder Glass here as necessary
        If glassinfo.ReorderGlass = True Then
            ' OriginalwindowGlassList must be captured before reordering, because
            ' ReorderGlass(True) restores from that snapshot.
            ReorderGlass(False) 'no rounding glass locations here
        End If

        'Validate Current Answers
        For Each thisGlass In glass
            GrillePatternHelperFunctions.ValidateCurrentAnswers(thisGlass)
        Next

        'Initialize specifics
        InitializeForPattern()

        'Hide all the questions
        For Each removeQuestion In Questions
            ' Every pattern-level question is hidden, and per-glass visibility is already set by
            ' InitializeForPattern.
            removeQuestion.Visible = False
        Next

        'Return polygons to original order (redundantly)
        If glassinfo.ReorderGlass = True Then
            ' The window's original glass order is restored so that code outside sees the order it
            ' set.
            ReorderGlass(True)
        End If

    End Sub

    Public Overridable Sub InitializeForPattern()
        Dim tGlass As Glass
        For Each tGlass In window.glass
            SetGlassShape(window, tGlass)
            GrillePatternQuestionFilteringBase(tGlass)
        Next
    End Sub
#End Region

#Region "Question Change Logic"
    Public NotOverridable Overrides Sub QuestionChangeLogic(ByVal changedquestion As Question, ByVal origquestion As Question)
        ' can't do question changing if there is no glass

        'Check Glass. Glass has to be valid for question changing to take place.
        If glass.Count = 0 Then Return

        Dim glassinfo As JoineryInfo
        Dim thisGlass, LoopingGlass As Glass

        'Loop through each glass
        For Each LoopingGlass In glass
            If ValidGlass(LoopingGlass) = False Then Return
        Next

        glassinfo = New JoineryInfo
        thisGlass = Nothing

        ' QuestionChangeLogic uses the same preamble as Initialize: validate questions, rebuild
        ' joinery, snapshot, then reorder.
        Validate_Questions()
        GlassJoineryInfo.Clear()
        GetJoineryTypeForPattern(window)
        glassinfo = Me.GlobalJoineryInfo

        'Set values of OriginalwindowGlassList

        OriginalwindowGlassList = glass

        'Sort or Reorder Glass here as necessary
        If glassinfo.ReorderGlass = True Then
            ReorderGlass(False)
        End If

        ' The pattern hook and the specify update run against the reordered list, before it is
        ' restored.
        QuestionChangeLogicforPattern(changedquestion, origquestion)

        UpdateSpecifyOptions(changedquestion, origquestion)

        For Each thisGlass In window.glass
            ' Every lite is refiltered, because a change on one lite can alter descriptions and
            ' visibility on others.
            GrillePatternQuestionFilteringBase(thisGlass)
        Next

        'Return polygons to original order (redundantly)

        If glassinfo.ReorderGlass = True Then
            ReorderGlass(True)
        End If
    End Sub
    Public Overridable Sub QuestionChangeLogicForPattern(ByVal ChangedQuestion As Question, ByVal OrigQuestion As Question)

    End Sub
#End Region

#Region "Apply Layout Routines"
    Public NotOverridable Overrides Sub ApplyLayout()
        'Check if there is glass/validate current answers/etc. here
        If glass.Count = 0 Then Return

        ' Nothing is laid out without a grille engine or a positive bar thickness.
        If grilleEngine Is Nothing Then Return
        If Grilleapp.BarThickness <= 0.0 Then Return

        Dim glassinfo As JoineryInfo
        Dim thisGlass As Glass = Nothing
        'Loop through each glass
        For Each thisGlass In glass
            If Me.ValidGlass(thisGlass) = False Then Return
        Next
        ' When the first glass has no questions, the full Initialize runs instead, and it reorders
        ' and restores the glass itself.
        If glass(0).Questions.Count = 0 Then
            Initialize()
        Else
            Validate_Questions()
        End If

        Me.GlassJoineryInfo.Clear()
        GetJoineryTypeForPattern(window)
        glassinfo = Nothing
        glassinfo = Me.GlobalJoineryInfo

        'Set values of OriginalwindowGlassList
        OriginalwindowGlassList = glass

        'Sort or Reorder Glass here as necessary
        If glassinfo.ReorderGlass = True Then
            ReorderGlass(False)
        End If

        For Each thisGlass in glass
            ' Standards are set on each glass before Pattern Limitations is blanked and the
            ' pattern is laid out.
            SetPatternStandards(thisGlass)
            'zero out Pattern Limitations on each glass ( and make sure it's never visible or editable )
            If thisGlass.Questions.Item("Pattern Limitations") IsNot Nothing Then
                ' Pattern Limitations is reset by the engine on every layout, so any user value
                ' does not survive.
                thisGlass.Questions.Item("Pattern Limitations").SetCurrentStringValueAndAnsweredBy("", AnsweredBy.Engine)
            End If
            ' TDL glass from the prior layout is dropped on every glass before the new layout.
            thisGlass.TDLGlass.Clear()
        Next

        'Now Call the ApplyLayout for each pattern
        GrilleBars.Clear()

        ' The pattern layout runs on the reordered list, and the order is restored afterwards.
        ApplyLayoutForPattern()

        ' Return polygons to original order (redundantly)

        If glassinfo.ReorderGlass = True Then
            ReorderGlass(True)
        End If
    End Sub
    Public Overridable Sub ApplyLayoutForPattern()
        'Code in Original ApplyLayout function Goes in here

        ValidateGAIandGlass() ' This is step 1 when validating the standard grille pattern.

        Dim thisGlass As Glass
        'Loop through each glass and run pattern and other specific checks

        For Each thisGlass in glass
            ' Filtering below calls GetJoineryTypeForPattern(Glass), which replaces this glass's
            ' joinery entry without running the Before/Set/After hooks. The joinery is rebuilt for
            ' the whole window afterwards so that the drawing steps see the hook-applied values,
            ' such as the LightSpeed offsets from Grilleapp.
            GlassJoineryInfo.Clear()
            GetJoineryTypeForPattern(window)
          
            GrillePatternQuestionFilteringBase(thisGlass)
            ' Rebuilt a second time for the reason given above. Removing either rebuild leaves
            ' some glass with joinery that skipped the hooks.
            GlassJoineryInfo.Clear()
            GetJoineryTypeForPattern(window)

            ' This readiness test covers the whole window, so lites are either all drawn or all
            ' skipped.
            If IsPatternReadyForDrawing() = True Then

                ApplyGrillePattern(thisGlass)

                'Count the LitesandSections for each glass 
                CalcNumLites(thisGlass)
                ValidateConfigurationIsStandard(thisGlass)
                
                SetConfigString(thisGlass)

            End If
        Next

        ' Apply the image after all the calculations are made.
        ApplyImage(window)


    End Sub
    Public overridable Sub ApplyGrillePattern(SourceGlass as Glass)

        

    End Sub
    ''' <summary>
    ''' This walks consecutive grille engine steps. Where two windows meet with the glass's daylight
    ''' spanning the gap, it adds a horizontal REQUESTED bar at the gap's midpoint, unless a bar
    ''' already lies within three quarters of the bar thickness of it. It returns True only if at
    ''' least one bar was added.
    ''' </summary>
    Public Overridable Function GetPreviousHorizontalMulls(ByVal oGlass As Glass, ByVal window As AWindow, ByRef PrevGBList As GrilleBarList) As Boolean
        Dim Step1, Step2 As [Step]
        Dim CheckWin, NextWin As AWindow
        CheckWin = Nothing
        NextWin = Nothing

        Dim isMatched As Boolean = False 'Boolean returned to indicate that a grillebar was added.
        Dim yCheck As Single 'Store the horizonatl dividing line where the bars are associated with
        Dim thisBar As GrilleBar = Nothing 'Temporary object just used as a holding item for checks with objects store in possible grillebarlist

        Dim newGrilleBar As GrilleBar = Nothing 'the new grilblebar which is stored into PrevGBList

        Dim tolerance As Single = 0.0
        Dim IsMatchedAlready As Boolean 'Boolean that is used to keep track if the object has already been mapped to a bar.
        'Check supplied types
        If PrevGBList Is Nothing Then Return False
        If PrevGBList.Count <= 0 Then Return False
        If oGlass Is Nothing Then Return False
        If window Is Nothing Then Return False
        If window.GrilleEngine Is Nothing Then Return False

        'Loop through each step except the last which should return nothing
        'Check all possible grilles that could produce a mullion going all the way throughn at the top of the current glass. 
        For ctr As Integer = 0 To window.GrilleEngine.Steps.Count - 2
            Step1 = window.GrilleEngine.Steps(ctr)
            Step2 = window.GrilleEngine.Steps(ctr + 1)
            CheckWin = Step1.window
            NextWin = Step2.window
            yCheck = Single.NegativeInfinity
            ' Each step's window must have at least one grid position. Both conditions produce the
            ' same midpoint, so either one is enough.
            If CheckWin.GridPositions(0).Row + 1 = NextWin.GridPositions(0).Row Then
                ' This is the midpoint of the gap between the top of CheckWin and the start of
                ' NextWin. For example, StartY 0 with Height 30 and a next StartY of 31 gives
                ' 30.5.
                yCheck = CheckWin.StartY + CheckWin.Height + (NextWin.StartY - CheckWin.StartY - CheckWin.Height) / 2.0F
            End If
            If NextWin.StartY >= CheckWin.StartY + CheckWin.Height Then
                yCheck = CheckWin.StartY + CheckWin.Height + (NextWin.StartY - CheckWin.StartY - CheckWin.Height) / 2.0F
            End If
            ' The glass's daylight must strictly contain yCheck. A midpoint that falls exactly on
            ' the daylight edge adds nothing.
            If yCheck > Single.NegativeInfinity AndAlso oGlass.DOStartY < yCheck AndAlso oGlass.DOStartY + oGlass.DOHeight > yCheck Then
                'we are dealing with a horizontal grille 
                'Loop through each grillebar and compare with check
                IsMatchedAlready = False
                'check tolerance and bar width for existing bars in case you need to adjust the final locations to make them all match up
                tolerance = Grilleapp.BarThickness
                For Each thisBar In PrevGBList
                    ' With a BarThickness of 0.75, any existing bar whose DrawStartY lies within
                    ' ±0.5625 of yCheck counts as already present.
                    If thisBar.DrawStartY + (tolerance * 3.0F / 4.0F) > yCheck AndAlso thisBar.DrawStartY - (tolerance * 3.0F / 4.0F) < yCheck Then
                        IsMatchedAlready = True
                        Exit For
                    End If
                Next
                'if the proposed line was not already matched you will need to add a bar ther make a new one
                If Not IsMatchedAlready Then
                    ' Only the Y coordinates are set on the new bar, and both ends are at yCheck.
                    newGrilleBar = New GrilleBar
                    newGrilleBar.DrawStartY = yCheck
                    newGrilleBar.DrawEndY = yCheck
                    newGrilleBar.GrilleBarType = GrilleBarTypes.REQUESTED
                    ' add the bar into the list for use in 
                    PrevGBList.Add(newGrilleBar)
                    isMatched = True
                End If
            End If
        Next
        ' With fewer than two steps the loop does not run, and the result is False.
        Return isMatched
    End Function
    ''' <summary>Used mostly in the Legacy set layouts, this sets the GlassShape property of a glass and removes the Oct\Hex shape when 2 sashes are present on the window as the glass already take the basic shape already
    ''' </summary>
    ''' <param name="SourceWindow">Windows with the glass. Used to grab the Windowtype as a default shape</param>
    ''' <param name="SourceGlass">The glass which gets the shape set.</param>
    ''' <remarks></remarks>
    Public Overridable Sub SetGlassShape(SourceWindow As AWindow, SourceGlass As Glass)
        ' A glass with an undefined shape takes the window type, then falls back to Rectangle.
        ' With two or more lites only the first two are compared. The one lying lower is forced to
        ' Rectangle when the other's StartY exceeds its Height, for example a lower lite of height
        ' 20 and an upper lite at 22.
        If SourceWindow Is Nothing Or SourceGlass Is Nothing Then Return
        If SourceGlass.GlassShape = WindowTypes.Undefined Then
            SourceGlass.GlassShape = SourceWindow.WindowType
            If SourceGlass.GlassShape = WindowTypes.Undefined Then SourceGlass.GlassShape = WindowTypes.Rectangle
        End If
        If SourceWindow.glass.Count > 1 Then
            Dim GlassNumL = 0
            Dim GlassNumR = 1
            If SourceWindow.glass(GlassNumL).StartY > SourceWindow.glass(GlassNumR).Height Then
                GlassNumL = 1
                GlassNumR = 0
            ElseIf SourceWindow.glass(GlassNumR).StartY > SourceWindow.glass(GlassNumL).Height Then
                'the default order is good
            Else
                ' When neither lite clears the other's height, no shape is forced.
                GlassNumL = -1
                GlassNumR = -1
            End If

            If GlassNumL >= 0 And GlassNumR >= 0 Then
                SourceWindow.glass(GlassNumL).GlassShape = WindowTypes.Rectangle
            End If
        End If

    End Sub
    ''' <summary>Used to check if the glass should be considered a glass slited by the standard grille program.
    ''' </summary>
    ''' <param name="oGlass">The glass object being checked.</param>
    ''' <returns>Returns true if the object glass is valid for the standard grille programs. Returns false if the object glass does not meet the requirements.</returns>
    ''' <remarks></remarks>
    Public Overridable Function ValidGlass(oGlass As Glass) As Boolean
        ' A negative or infinite daylight width or height makes the glass invalid, and zero is
        ' accepted. Callers abort the whole operation on the first invalid glass.
        If Not oGlass Is Nothing Then
            If oGlass.DOWidth < 0 Or Single.IsInfinity(oGlass.DOWidth) Then Return False
            If oGlass.DOHeight < 0 Or Single.IsInfinity(oGlass.DOHeight) Then Return False
            Return True
        End If
        Return False
    End Function
    ''' <summary>Used to check if the standard glass is ready to be processed.
    ''' </summary>
    ''' <returns>Returns true if the object glass is valid for the standard grille programs. Returns false if the object glass does not meet the requirements.</returns>
    Public Overridable Function IsPatternReadyForDrawing() As Boolean
        ' Every glass is checked, so a single unanswered visible question stops drawing on all
        ' lites. Hidden or locked questions, and the Vertical and Horizontal Specify questions,
        ' are ignored.
        If grilleapp.BarThickness<= 0.0 Then Return False
        ''loop though the glass and all it's questions
        For Each tGlass As Glass In glass
            For Each tQuestion As Question In tGlass.Questions
                If tQuestion.Visible AndAlso Not tQuestion.Locked Then
                    ''Current Specifications are not used to tell if the object is ready for processing are usable.
                    If tQuestion.BackendName.StartsWith("Vertical Specify") _
                        Or tQuestion.BackendName.StartsWith("Horizontal Specify") Then
                        Continue For
                    End If

                    Select Case tQuestion.QuestionType
                        Case QuestionTypes.MultipleChoice, QuestionTypes.SingleChoice
                            If tQuestion.CurrentAnswer Is Nothing Then
                                'Question hasn't been answered
                                Return False
                            ElseIf tQuestion.CurrentAnswer IsNot Nothing Then
                                If tQuestion.CurrentAnswer.BackendName = "Unanswered" Then
                                    Return False
                                End If
                            End If
                        Case QuestionTypes.SingleNumber
                            ' A negative number counts as unanswered, and zero is accepted.
                            If tQuestion.CurrentFloatValue < 0 Then
                                'Question has no value
                                Return False
                            End If
                        Case QuestionTypes.Text
                            If Len(tQuestion.CurrentStringValue) = 0 Then
                                'Question has no value
                                Return False
                            End If
                    End Select
                End If    'Visible
            Next        'Tquestion
        Next            'TGlass
        Return True

    End Function
    ''' <summary>Looks at the status of Custom Specify, if it is currently active it changes the appropriate specs to match the type selected in Custom Specify Type.
    ''' </summary>
    ''' <param name="ChangedQuestion"></param>
    ''' <param name="OrigQuestion"></param>
    Public overridable  sub UpdateSpecifyOptions(ChangedQuestion As Question, OrigQuestion As Question)
        Dim CurrentGlass As Glass = Nothing
        ' When no glass owns the changed question, nothing is updated.
        CurrentGlass = GrillePatternHelperFunctions.FindQuestionOnGlass(ChangedQuestion, glass)

        If CurrentGlass IsNot Nothing Then
            Select Case ChangedQuestion.BackendName
                Case "Grille Division Type", "Custom Specify Type", "Lower Rectangle Specify Type", "Pattern Configuration"
                    ' Visibility is set before values so that SetSpecifyValues sees the Specify
                    ' questions in their new state.
                    SetSpecifyVisibility(CurrentGlass)
            End Select

            Select Case ChangedQuestion.BackendName
                Case "Grille Division Type"
                    If ChangedQuestion.CurrentAnswerBackendName = "Custom Specify" Then
                        SetSpecifyValues(CurrentGlass)
                    End If
                Case "Custom Specify Type", "Lower Rectangle Specify Type", "Pattern Configuration"
                    SetSpecifyValues(CurrentGlass)
            End Select

            ' A Specify value that changed by no more than 0.00001, for example 12.000004 against
            ' 12.0, is treated as unchanged and validated with no changed question. OrigQuestion
            ' must not be Nothing for these names. The match needs the trailing space, so
            ' "Horizontal Specify" alone does not match.
            If ((InStr(ChangedQuestion.BackendName, "Horizontal Specify ") > 0) Or (InStr(ChangedQuestion.BackendName, "Vertical Specify ") > 0)) AndAlso (Math.Abs(ChangedQuestion.CurrentFloatValue - OrigQuestion.CurrentFloatValue) <= 0.00001) Then
                ValidateSpecifyOptions(CurrentGlass)
            Else
                ValidateSpecifyOptions(CurrentGlass, ChangedQuestion, OrigQuestion)
            End If
        End If

    End Sub
    ''' <summary>
    ''' This is True only when the joinery flag is set, Grille Division Type is exactly "Custom
    ''' Specify", and Custom Specify Type is exactly "Daylight Opening". The string comparisons are
    ''' case-sensitive.
    ''' </summary>
    Public Overridable Function ShouldCustomSpecifyDLOTypesUseTrueDLO(ByVal SourceGlass As Glass, ByVal SourceJoineryInfo As JoineryInfo) As Boolean
        Dim Rv As Boolean = False
        Dim GridDivTypeQ As Question
        If SourceJoineryInfo.CustomSpecifyDLOTypesUseTrueDLO = True Then
            GridDivTypeQ = SourceGlass.Questions("Grille Division Type")
            If GridDivTypeQ IsNot Nothing Then
                If GridDivTypeQ.CurrentStringValue = "Custom Specify" Then
                    GridDivTypeQ = SourceGlass.Questions("Custom Specify Type")
                    If GridDivTypeQ IsNot Nothing Then
                        If GridDivTypeQ.CurrentStringValue = "Daylight Opening" Then
                            Rv = True
                        End If
                    End If
                End If
            End If
        End If
        Return Rv
    End Function
    Public Overridable Sub ValidateSpecifyOptions(ByVal SourceGlass As Glass)
        ValidateSpecifyOptions(SourceGlass, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The order matters: descriptions for every lite, then default visibility, the Typical filter,
    ''' pattern filtering, the Unanswered rule, and subunit overrides. Subunit QA runs last among
    ''' the filters so that its visibility wins.
    ''' </summary>
    Public Overridable Sub GrillePatternQuestionFilteringBase(ByVal SourceGlass As Glass)
        Dim WasChanged As Boolean

        'Establish visibility protocol for Special dependacies in Questions
        SetGlassQuestionDescriptions(window.glass)
        SetDefaultVisibility(SourceGlass)


        'Establish visibility of questions for Valid Standard Conditions
        'Disallow standard grilles not in available choices
        FilterGrilleDivisionTypeTypical(SourceGlass)


        'Process Question Visibility through Pattern.
        GrillePatternQuestionFiltering(SourceGlass)
        AfterCustomGrillePatternQuestionFiltering(SourceGlass)
        GrillePatternQuestionFilteringBySubunitQA(SourceGlass)

        'Validate Question Visibility and update
        WasChanged = ValidateQuestionVisibility(SourceGlass)

        'Process Invalid Current Answers
        GrillePatternHelperFunctions.ValidateCurrentAnswers(SourceGlass)

        ' When an answer was hidden above, the three filters run once more so that dependent
        ' visibility catches up. The result of the second check is not used, so there is no
        ' further pass.
        If WasChanged = True Then
            GrillePatternQuestionFiltering(SourceGlass)
            AfterCustomGrillePatternQuestionFiltering(SourceGlass)
            grillePatternQuestionFilteringBySubunitQA(SourceGlass)
            WasChanged = ValidateQuestionVisibility(SourceGlass)
        End If

        'Debug.Questions
        FilterDebugQuestions(SourceGlass)

    End Sub
    ''' <summary>Checks to make sure that the question visibility is correct, for any question ( Multiple Choices / Single Choice basis) 
    ''' make sure the most appropriate answers are visible to the user, if there are only 1 answer as the answers then make it invisible and auto assign it.
    ''' Pickers with 2 or more answers don't have restrictions at this point, however there may be other considerations at a higher level.
    ''' </summary>
    ''' <param name="SourceGlass">Used tpo source glasses questions.</param>
    ''' <returns>Used to track if it is true (at least one was assigned and changed) otherwise it is false even if no questions were changed. </returns>
    Public Overridable Function ValidateQuestionVisibility(ByVal SourceGlass As Glass) As Boolean
        ' This acts only on choice questions with exactly two visible answers, one of them
        ' "Unanswered". It hides "Unanswered" when that answer comes before the other in the
        ' visible list. For example, [Unanswered, Typical] hides Unanswered and returns True.
        Dim TQuestion As Question
        Dim OnlyVisibleAnswer, CheckAnswer As Answer
        Dim WasChanged As Boolean = False
        If Not SourceGlass Is Nothing Then
            'Loop through questions only dealing with those visible
            For Each TQuestion In SourceGlass.Questions.VisibleQuestions
                Dim Visible As Boolean = TQuestion.Visible
                Select Case TQuestion.QuestionType
                    Case QuestionTypes.MultipleChoice, QuestionTypes.SingleChoice
                        Select Case TQuestion.VisibleAnswerCount
                            Case 0,1
                                ''if there are either no visible answers for the question or there is only one then do nothing
                                Visible = False
                            Case 2
                                OnlyVisibleAnswer = Nothing
                                ' This first pass only finds out whether "Unanswered" is among the
                                ' two visible answers. If it is not, the question is left alone.
                                For Each CheckAnswer In TQuestion.Answers.GetVisibleAnswers
                                    Select Case CheckAnswer.BackendName
                                        Case "Unanswered"
                                            ''if one of them is unanswered get out of the for loop
                                            Visible = False
                                            Exit For
                                        Case Else
                                    End Select
                                Next
                                If Visible = True Then Exit Select
                                For Each CheckAnswer In TQuestion.Answers.GetVisibleAnswers
                                    Select Case CheckAnswer.BackendName
                                        Case "Unanswered"
                                            ''remember the unanswered answer
                                            OnlyVisibleAnswer = CheckAnswer
                                        Case Else
                                            ''if we already checked something then it means that the one we checked was the only vilible answer other than unanswered then make it invisible
                                            If OnlyVisibleAnswer Is nothing Then Exit For
                                            OnlyVisibleAnswer.Visible = False
                                            WasChanged = True
                                            Exit For
                                    End Select
                                Next
                            Case Else
                        End Select

                End Select
           Next
        End If

        Return WasChanged   ''lets us know that not answer visibility was changed.
    End Function

    ''' <summary>
    ''' GetJoineryTypeForPattern(SourceGlass) replaces this glass's stored joinery as a side effect.
    ''' Every question's "Unanswered" answer is then shown or hidden to match
    ''' AllowUnansweredWorkflow.
    ''' </summary>
    Public Overridable Sub GrillePatternQuestionFiltering(ByVal SourceGlass As Glass)
        Dim JoineryI As JoineryInfo
        Dim UnansweredAnswer As Answer
        Dim TQuestion As Question

        JoineryI = GetJoineryTypeForPattern(SourceGlass)

        If JoineryI IsNot Nothing Then
            'All glass remains under Unanswered Sections ( for now )
            For Each TQuestion In SourceGlass.Questions
                'JoineryI.AllowUnansweredWorkflow can be set only by the custom pattern (currently), see GetJoinery for example
                UnansweredAnswer = Nothing
                UnansweredAnswer = TQuestion.Answers("Unanswered")
                If UnansweredAnswer IsNot Nothing Then
                    UnansweredAnswer.Visible = JoineryI.AllowUnansweredWorkflow
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' This applies the same Unanswered rule as GrillePatternQuestionFiltering, and it also
    ''' replaces the stored joinery for this glass. It is private, so overrides of
    ''' GrillePatternQuestionFiltering cannot skip it.
    ''' </summary>
    Private Sub AfterCustomGrillePatternQuestionFiltering(ByVal SourceGlass As Glass)

        Dim JoineryI As JoineryInfo
        Dim tquestion As Question

        JoineryI = GetJoineryTypeForPattern(SourceGlass)

        If JoineryI IsNot Nothing Then
            For Each tquestion In SourceGlass.Questions
                FilterUnanswered(SourceGlass, tquestion, JoineryI)
            Next tquestion
        End If

    End Sub

    Public Sub FilterUnanswered(ByVal SourceGlass As Glass, ByVal oQuestion As Question)
        Dim JoineryI As JoineryInfo
        JoineryI = GetJoineryTypeForPattern(SourceGlass)

        If JoineryI IsNot Nothing Then
            FilterUnanswered(SourceGlass, oQuestion, JoineryI)
        End If
    End Sub

    Public Sub FilterUnanswered(ByVal SourceGlass As Glass, ByVal oQuestion As Question, ByVal JoineryI As JoineryInfo)
        Dim UnansweredAnswer As Answer

        UnansweredAnswer = Nothing
        UnansweredAnswer = oQuestion.Answers("Unanswered")
        If UnansweredAnswer IsNot Nothing Then
            UnansweredAnswer.Visible = JoineryI.AllowUnansweredWorkflow
        End If
    End Sub

    ''' <summary>
    ''' A subunit question named "GPFiltering-" plus this question's backend name, for example
    ''' "GPFiltering-Number Wide", copies its answers' visibility onto same-named answers here.
    ''' Answers it does not list are left as they are.
    ''' </summary>
    Public Overridable Sub grillePatternQuestionFilteringBySubunitQA(ByVal SourceGlass As Glass)

        Dim thisSubunit As AWindow
        Dim thisQ, thatQ As Question
        Dim thisA, thatA As Answer

        thisSubunit = GrillePatternHelperFunctions.FindGlassSubunit(SourceGlass, window)

        'Get Answers that really determine pattern and apply to passed glass
        If Not thisSubunit Is Nothing Then
            thisQ = Nothing
            thatQ = Nothing
            For Each thisQ In SourceGlass.Questions
                'Find Group Question
                thatQ = thisSubunit.QuestionGroups.FindQuestion("GPFiltering-" & thisQ.BackendName)
                If Not thatQ Is Nothing Then
                    If thatQ.Answers.Count > 0 Then
                        'Now Loop through answers and match to thisQuestion
                        For Each thatA In thatQ.Answers
                            thisA = Nothing
                            thisA = thisQ.Answers(thatA.BackendName)
                            If Not thisA Is Nothing Then
                                thisA.Visible = thatA.Visible
                            End If
                        Next thatA
                    End If
                End If
            Next thisQ
        End If

    End Sub
    ''' <summary>
    ''' "Typical" is hidden unless the standard properties allow a standard pattern. Those
    ''' properties are rebuilt through all hooks on every call.
    ''' </summary>
    Private Sub FilterGrilleDivisionTypeTypical(ByVal SourceGlass As Glass)
        If SourceGlass Is Nothing Then Exit Sub

        Dim GridDivTypeQ As Question
        Dim TypicalA As Answer
        Dim CurPatt As StandardsProperties


        GridDivTypeQ = Nothing
        GridDivTypeQ = SourceGlass.Questions("Grille Division Type")
        If GridDivTypeQ IsNot Nothing Then
            TypicalA = GridDivTypeQ.Answers("Typical")

            If TypicalA IsNot Nothing Then
                CurPatt = Nothing
                CurPatt = Me.GetStandardPatternProperties(SourceGlass)
                TypicalA.Visible = False
                If Not CurPatt Is Nothing Then
                    If CurPatt.UseStandardPattern = True Then
                        TypicalA.Visible = True
                    End If
                End If
            End If

            ' The current answer is revalidated after Typical's visibility may have changed, even
            ' when the question has no Typical answer.
            GrillePatternHelperFunctions.ValidateCurrentAnswer(GridDivTypeQ)


        End If
    End Sub

    ''' <summary>
    ''' This acts only in debug mode, and because DebugMode is True inside that branch, the listed
    ''' count questions are shown but locked. Special and None patterns are skipped.
    ''' </summary>
    Private Sub FilterDebugQuestions(ByVal SourceGlass As Glass)
        Dim JoineryI As JoineryInfo
        Dim tqsNoShowDebug As List(Of String)
        Dim tstr As String
        Dim tQ As Question
        JoineryI = GetJoineryTypeForPattern(SourceGlass)
        If JoineryI IsNot Nothing Then
            Select Case JoineryI.PatternJoineryType

                ' Special and None patterns get no debug questions.
                Case BasePatternLibrary.BasePatternTypes.Special, BasePatternLibrary.BasePatternTypes.None
                    'nothing to do for these patterns
                Case Else
                    'rectangle level and beyond XML patterns should implement to both NoShowDebug and Shows
                    If LibraryObject.DataAccess.DebugMode = True Then
                        tQ = Nothing
                        tqsNoShowDebug = New List(Of String)

                        tqsNoShowDebug.AddRange(Split("Number of Rectangle Lites,Number of Radius Lites,Number of Lites,Number of Gothic Lites,Number of Spider Lites", ","))
                        For Each tstr In tqsNoShowDebug
                            tQ = SourceGlass.questions(tstr)
                            If tQ IsNot Nothing Then
                                tQ.Visible = LibraryObject.DataAccess.DebugMode
                                tQ.Locked = LibraryObject.DataAccess.DebugMode
                            End If
                        Next
                    End If

            End Select
        End If
    End Sub
#End Region

#Region "Set Joinery Type Routines"
    Public overridable  Sub BeforeSetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As JoineryInfo)

        ' These are the defaults that every per-side LightSpeed offset falls back to. An override
        ' that skips the base call leaves them at whatever the joinery class set.
        JoineryI.LightSpeedHeightOffset = Grilleapp.LightSpeedOffsetHead
        JoineryI.LightSpeedWidthOffset = Grilleapp.LightSpeedOffsetSide

    End Sub
    Public Overridable Sub AfterSetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As JoineryInfo)

    End Sub
    Public Overridable Sub SetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As JoineryInfo)
        ' This acts only when the stored entry is Nothing. For a glass with no entry the getter
        ' returns a new JoineryInfo rather than Nothing, so a missing key does not trigger it.
        If GlobalJoineryInfo(SourceGlass) Is Nothing Then
            GlobalJoineryInfo(SourceGlass) = GetJoineryTypeClassForPattern
        End If
    End Sub
    ''' <summary>
    ''' Each glass first gets a new JoineryInfo, so settings from an earlier pass are dropped. The
    ''' hooks then run in the order Before, Set, After.
    ''' </summary>
    Public Sub GetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlassList As GlassList)
        Dim thisGlass As Glass
        For Each thisGlass In SourceGlassList
            'Create New Object Just to Make Sure that the previous settings are removed
            GlobalJoineryInfo(thisGlass) = GetJoineryTypeClassForPattern
            ' Passing a property ByRef makes VB copy the argument back through the setter after
            ' the call. A hook that assigns a new object to JoineryI therefore replaces the stored
            ' entry for this glass.
            BeforeSetJoineryTypeForPattern(SourceWindow, thisGlass, GlobalJoineryInfo(thisGlass))
            SetJoineryTypeForPattern(SourceWindow, thisGlass, GlobalJoineryInfo(thisGlass))
            AfterSetJoineryTypeForPattern(SourceWindow, thisGlass, GlobalJoineryInfo(thisGlass))
        Next
    End Sub
    Public Sub GetJoineryTypeForPattern(ByVal SourceWindow As AWindow)
        If SourceWindow IsNot Nothing Then
            GetJoineryTypeForPattern(SourceWindow, SourceWindow.glass)
        End If
    End Sub
    ''' <summary>
    ''' This overload only stores a fresh GetJoineryTypeClassForPattern result. The Before/Set/After
    ''' hooks are not run, so anything set only in those hooks is absent from the returned object.
    ''' </summary>
    Public Function GetJoineryTypeForPattern(ByVal SourceGlass As Glass) As JoineryInfo
        GlobalJoineryInfo(SourceGlass) = GetJoineryTypeClassForPattern

        Return GlobalJoineryInfo(SourceGlass)
    End Function

    Public Overridable Sub CalcNumLites(ByVal sourceGlass As Glass)


    End Sub
    
    Public Overridable Sub ValidateConfigurationIsStandard(ByVal SourceGlass As Glass)


    End Sub
    Public Overridable Sub SetConfigString(ByVal SourceGlass As Glass)


    End Sub
#End Region
#Region "Glass Description Region"
    ''' <summary>
    ''' Descriptions are always computed against window.glass, whatever list is passed in. A glass
    ''' with no joinery entry gets a default JoineryInfo, so reordering is off for it.
    ''' </summary>
    Public Overridable Sub SetGlassQuestionDescriptions(ByVal alGlassToRename As GlassList)
        Dim TGlass As Glass
        Dim thisGlassDescription As String

        For Each TGlass In alGlassToRename
            thisGlassDescription = ""
            thisGlassDescription = Me.GetGlassDescription(TGlass, window.glass, window, GlobalJoineryInfo(TGlass))
            SetGlassQuestionDescriptions(TGlass, thisGlassDescription)
        Next
    End Sub

    ''' <summary>
    ''' In the format string, {0} is the question name and {1} is the DLO number. For example, "DLO
    ''' 7" gives "DLO {1} {0}", which renders as "DLO 7 Number Wide", and "Left" gives "Left Number
    ''' Wide". An empty description leaves tr as Nothing, and no names are changed.
    ''' </summary>
    Public overridable  Sub SetGlassQuestionDescriptions(ByVal SourceGlass As Glass, ByVal GlassDescription As String)

        Dim DLNumber As String = Nothing
        Dim tr As String = Nothing ''This is the format of the translation from the translation table for the type of glass.

        If Len(GlassDescription) > 0 Then
            Dim GlassDescriptionTranslationID As String = Nothing
            If GlassDescription.StartsWith(GLASS_DESCRIPTION_DLONUMBER_PREFIX) Then
                DLNumber = GlassDescription.Substring(GLASS_DESCRIPTION_DLONUMBER_PREFIX.Length)
                tr = "DLO {1} {0}"
                GlassDescriptionTranslationID = "3508"
            Else
                tr = GlassDescription & " {0}"
                Select Case GlassDescription
                    Case GLASS_DESCRIPTION_CENTER
                        GlassDescriptionTranslationID = "3501"
                    Case GLASS_DESCRIPTION_LEFT
                        GlassDescriptionTranslationID = "3502"
                    Case GLASS_DESCRIPTION_RIGHT
                        GlassDescriptionTranslationID = "3503"
                    Case GLASS_DESCRIPTION_LOWER
                        GlassDescriptionTranslationID = "3504"
                    Case GLASS_DESCRIPTION_UPPER
                        GlassDescriptionTranslationID = "3505"
                    Case GLASS_DESCRIPTION_LEFTCENTER
                        GlassDescriptionTranslationID = "3506"
                    Case GLASS_DESCRIPTION_RIGHTCENTER
                        GlassDescriptionTranslationID = "3507"
                End Select
            End If
            ' The string is translated only when the description matched a known constant and a
            ' window exists. Otherwise the untranslated format is used.
            If (GlassDescriptionTranslationID IsNot Nothing) AndAlso (window IsNot Nothing) Then
                tr = window.DataAccess.TranslateMessage(tr, GlassDescriptionTranslationID, TranslationTables.DisplayMessages)
            End If
        End If

        If Len(tr) > 0 Then
            Dim oTQuestion As Question
            Dim InternalGrillePatternQuestion As Question
            Dim tOrignalSubunitQuestionName As String
            For Each oTQuestion In SourceGlass.Questions
                InternalGrillePatternQuestion = Nothing  'The Pattern that is displayed on the Window, it is selected by the code library (clsGrillePattern) for InternalGrilles
                If window IsNot Nothing Then
                    If window.Grillepattern IsNot Nothing Then
                        ' The base name comes from the pattern's own question, or from the backend
                        ' name, and never from this glass's current DisplayName. This keeps
                        ' repeated calls from stacking prefixes such as "Left Left Number Wide".
                        InternalGrillePatternQuestion = window.Grillepattern.Questions.Item(oTQuestion.BackendName)
                    End If
                End If
                If InternalGrillePatternQuestion IsNot Nothing Then
                    tOrignalSubunitQuestionName = InternalGrillePatternQuestion.DisplayName
                Else
                    tOrignalSubunitQuestionName = oTQuestion.BackendName
                End If
                oTQuestion.DisplayName = String.Format(tr, tOrignalSubunitQuestionName, DLNumber)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Listed questions are only made visible here, never hidden, and later filters decide the
    ''' final state.
    ''' </summary>
    Public Overridable Sub SetDefaultVisibility(ByVal SourceGlass As Glass)
        Dim HUGrilleCL_DOQuestions As List(Of String) = GetQuestionsToRename(SourceGlass)
        Dim tq As Question
        If HUGrilleCL_DOQuestions IsNot Nothing Then
            For Each tqString As String In HUGrilleCL_DOQuestions
                tq = Nothing
                tq = SourceGlass.Questions(tqString)
                If tq IsNot Nothing Then tq.Visible = True
            Next
        End If
    End Sub
    Public Overridable Function GetQuestionsToRename(ByVal SourceGlass As Glass) As List(Of String)
        Dim result As New List(Of String)

        'block added to just color in the default choices for the interior grille questions
        result.AddRange(Split("Grille Division Type,Number Wide,Number High", ","))
        result.AddRange(Split("Lower Rectangle Pattern,Number of Spokes,Number of Radius Bars", ","))
        result.AddRange(Split("Horizontal Bars,Vertical Bars", ","))

        Return result
    End Function
    ''' <summary>
    ''' GetGlassDescription returns a description for a given light that indicates it's relative location on the window
    ''' The simple ones are determined via the original glass list using distances in 
    ''' x or y (Lower,Upper,Left,Right,LeftCenter...RightCenter).
    ''' With more than 4 lights the DLO number of the light is returned.
    ''' </summary>
    ''' <returns>Returns a string of the location type of the glass.
    ''' </returns>
    ''' <remarks></remarks>
    Public Overridable Function GetGlassDescription(ByVal oglass As Glass, ByVal FullGlassList As GlassList, ByVal oWindow As AWindow, ByRef Joinery As JoineryInfo) As String
        ' When ReorderGlass is set, ReorderGlass(FullGlassList, True) returns
        ' OriginalwindowGlassList, so positions and labels are taken from the snapshot order and
        ' not from the list that was passed in.
        Dim thisGlass As Glass
        Dim answerPosition As Integer ' 1 relative
        Dim returnAnswer As String = ""

        If Joinery.ReorderGlass = True Then
            FullGlassList = ReorderGlass(FullGlassList, True)
        End If

        ' The position is 1-based. A glass that is not found in the list ends at Count + 1.
        answerposition = 1

        For Each thisGlass In FullGlassList
            If GrillePatternHelperFunctions.GlassCompare(oglass, thisGlass) = True Then
                Exit For
            Else
                answerposition = answerposition + 1
            End If
        Next
        Select Case FullGlassList.Count

            ' A single lite gets an empty description, which leaves its question names unchanged.
            Case 1
            Case 2
                ' Two lites count as stacked when the first one's vertical midpoint lies below the
                ' other's start. For example, DOStartY 0 with DOHeight 20 has midpoint 10, which
                ' is less than 22, so lite 0 is Lower and lite 1 is Upper. The stacked tests run
                ' before the side-by-side tests, and if no test passes the description is empty.
                If FullGlassList(0).DOStartY + FullGlassList(0).DOHeight / 2.0 < FullGlassList(1).DOStartY Then
                    'handles horizontal bar splitting light
                    If GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(0)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_LOWER
                    ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(1)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_UPPER
                    End If
                ElseIf FullGlassList(1).DOStartY + FullGlassList(1).DOHeight / 2.0 < FullGlassList(0).DOStartY Then
                    'handles horizontal bar splitting light
                    If GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(1)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_LOWER
                    ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(0)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_UPPER
                    End If
                ElseIf FullGlassList(0).DOStartX + FullGlassList(0).DOWidth / 2.0 < FullGlassList(1).DOStartX Then
                    'handles vertical bar splitting light
                    If GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(0)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_LEFT
                    ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(1)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_RIGHT
                    End If
                ElseIf FullGlassList(1).DOStartX + FullGlassList(1).DOWidth / 2.0 < FullGlassList(0).DOStartX Then
                    'handles vertical bar splitting light
                    If GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(1)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_LEFT
                    ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(0)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_RIGHT
                    End If
                End If
            Case 3
                Dim returnAnswerHorizontalTest As Boolean = False 'True when the three lites are positioned side by side
                ' Only lites 0 and 1 decide between the side-by-side and stacked layouts. The
                ' labels then follow list order and not measured position.
                If FullGlassList(0).DOStartY + FullGlassList(0).DOHeight / 2.0 < FullGlassList(1).DOStartY Then
                    'lites are stacked
                ElseIf FullGlassList(1).DOStartY + FullGlassList(1).DOHeight / 2.0 < FullGlassList(0).DOStartY Then
                    'lites are stacked
                ElseIf FullGlassList(0).DOStartX + FullGlassList(0).DOWidth / 2.0 < FullGlassList(1).DOStartX Then
                    returnAnswerHorizontalTest = True
                ElseIf FullGlassList(1).DOStartX + FullGlassList(1).DOWidth / 2.0 < FullGlassList(0).DOStartX Then
                    returnAnswerHorizontalTest = True

                End If

                If returnAnswerHorizontalTest = True Then
                    If GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(0)) = True Then
                        returnAnswer = glass_Description_left
                    ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(1)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_CENTER
                    ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(2)) = True Then
                        returnAnswer = glass_description_right
                    End If
                Else
                    If GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(0)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_LOWER
                    ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(1)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_CENTER
                    ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(2)) = True Then
                        returnAnswer = GLASS_DESCRIPTION_UPPER
                    End If

                End If
            Case 4
                ' With four lites, the labels always run Left to Right in list order, and no
                ' position test is made.
                If GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(0)) = True Then
                    returnAnswer = GLASS_DESCRIPTION_LEFT
                ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(1)) = True Then
                    returnAnswer = GLASS_DESCRIPTION_LEFTCENTER
                ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(2)) = True Then
                    returnAnswer = GLASS_DESCRIPTION_RIGHTCENTER
                ElseIf GrillePatternHelperFunctions.GlassCompare(oglass, FullGlassList(3)) = True Then
                    returnAnswer = GLASS_DESCRIPTION_RIGHT
                End If
            Case Else
                'If there are more than 4, ( or FullGlassList.Count > 4)
                'return DLO Number
                returnAnswer = GLASS_DESCRIPTION_DLONUMBER_PREFIX & answerposition

        End Select
        Return returnAnswer
    End Function
#End Region

#Region "Reorder Glass Region"
    Public Sub ReorderGlass()
        ReorderGlass(False)
    End Sub

    ''' <summary>
    ''' Both the pattern's glass list and window.glass are replaced, so they always stay the same
    ''' list.
    ''' </summary>
    Public sub ReorderGlass(ByVal ResetToOriginal As Boolean)
        Dim Newglass As New GlassList

        Newglass = ReorderGlass(glass, ResetToOriginal)

        If IsNothing(NewGlass) = False Then
            glass = NewGlass
            window.glass = NewGlass
        End If
    End Sub
    ''' <summary>
    ''' Reset returns the snapshot list itself. Otherwise exactly two lites come back swapped in a
    ''' new list, for example [A, B] becomes [B, A], and any other count returns the same list
    ''' unchanged.
    ''' </summary>
    Public Overridable Function ReorderGlass(ByVal FullGlassList As GlassList, Optional ByVal ResetToOriginal As Boolean = False) As GlassList
        Dim ReturnGlassList As GlassList = Nothing
        Dim TGlassList As GlassList
        Dim numberOfGlasses As Integer
        '1. IF resetoriginal=true then return the OriginalwindowGlassList
        '2. Assign a temp window list so we don't mess with the original order

        TGlassList = Nothing

        If ResetToOriginal = True Then
            ReturnGlassList = New GlassList
            ReturnGlassList = OriginalwindowGlassList

        Else
            TGlassList = FullGlassList

            If IsNothing(ReturnGlassList) = True Then
                numberOfGlasses = FullGlassList.Count

                Select Case numberOfGlasses
                    Case 2
                        ReturnGlassList = New GlassList
                        ReturnGlassList.Add(FullGlassList(1))
                        ReturnGlassList.Add(FullGlassList(0))
                    Case Else
                        ReturnGlassList = TGlassList

                End Select

            End If
        End If
        Return ReturnGlassList
    End Function
#End Region
    ''' <summary>
    ''' The grille engine steps are set up first when they are empty, so that window.glass exists
    ''' before any drawing. The flag is cleared whenever any window glass has no questions, and it
    ''' is set to True on exit even when no sync was needed.
    ''' </summary>
    Public Overridable Sub Validate_Questions()

        If grilleEngine IsNot Nothing AndAlso grilleEngine.Steps.Count = 0 Then
            'This line allows to access glasslist in window below before drawing has occurred.
            grilleEngine.SetupSteps() 'Used to ensure steps have been put in originally the GrilleEngine.setupsteps calls this
        End If

        'Question List //VALIDATE GLASS
        For Each TGlass As Glass In window.glass
            If TGlass.Questions.Count = 0 Then
                m_Validate_Questions_Called = False
            End If
        Next

        'If questions weren't validated then validate them
        'Base Class sets variable Validate_Questions_Called as True)
        ' It is public and as long as BaseClass Initialize is called, 
        ' all workflows should validate questions when the variable is false and validate questions sets it to true
        If Not Validate_Questions_Called Then

            Dim tAnswer As Answer = Nothing
            Dim tQuestion As Question = Nothing

            Dim tQuestionList As QuestionList = Questions

            For Each tGlass As Glass In glass
                Dim bNeedsValidation = False

                ' A glass is resynced when its question count differs or when any pattern question
                ' or answer is missing by backend name.
                If tGlass.Questions.Count <> tQuestionList.Count Then
                    bNeedsValidation = True
                Else
                    For Each tQuestion In tQuestionList
                        If tGlass.Questions(tQuestion.BackendName) Is Nothing Then
                            bNeedsValidation = True
                            Exit For
                        Else
                            If tQuestion.Answers.Count <> tGlass.Questions(tQuestion.BackendName).Answers.Count Then
                                bNeedsValidation = True
                                Exit For
                            Else
                                For Each tAnswer In tQuestion.Answers
                                    If tGlass.Questions(tQuestion.BackendName).Answers(tAnswer.BackendName) Is Nothing Then
                                        bNeedsValidation = True
                                        Exit For
                                    End If
                                Next 'tAnswer
                                If bNeedsValidation Then
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If

                If bNeedsValidation Then
                    Dim tempQuestionList As QuestionList = Nothing
                    ' The clone is taken before the question list is replaced, so that previous
                    ' values can be copied back by backend name. Questions that no longer exist
                    ' lose their values, and every restored value is marked AnsweredBy.Engine.
                    tempQuestionList = CType(tGlass.Questions.Clone(), QuestionList)

                    tGlass.Questions = tQuestionList

                    ''restore the backed up answers 
                    For Each tempQuestion As Question In tempQuestionList
                        tQuestion = tGlass.Questions(tempQuestion.BackendName)
                        If Not tQuestion Is Nothing Then
                            Select Case tQuestion.QuestionType
                                Case QuestionTypes.SingleNumber
                                    tQuestion.SetCurrentFloatValueAndAnsweredBy(tempQuestion.CurrentFloatValue, AnsweredBy.Engine)
                                Case QuestionTypes.Text
                                    tQuestion.SetCurrentStringValueAndAnsweredBy(tempQuestion.CurrentStringValue, AnsweredBy.Engine)
                                Case Else
                                    If tQuestion.Answers.Count > 0 Then
                                        If Not tempQuestion.CurrentAnswer Is Nothing Then
                                            tQuestion.SetCurrentAnswerAndAnsweredBy(tQuestion.Answers(tempQuestion.CurrentAnswer.BackendName), AnsweredBy.Engine)
                                        End If
                                    End If
                            End Select
                        End If
                    Next
                End If

            Next
        End If

        Validate_Questions_Called = True

    End Sub

    ''' <summary>
    ''' Validates if the Grille Pattern Surround Design Type and Grille Division Type <see cref="GrillePattern"></see> were valid. This method only calls the second version if the arguement is not filled
    ''' to help allow population of the arguement list.
    ''' This method also is used with the Class Library rather than <see cref="GrillePatternHelperFunctions"></see>.
    ''' </summary>
    Public overridable Sub ValidateGAIandGlass()
        'Declare here
        Dim bCheckAllNone As Boolean = True
        Dim tQuestion As Question = Nothing
        Dim tGlass As Glass
        Dim valid As New Dictionary(Of Glass, Boolean)
        Dim oSubunit As AWindow = Nothing
        Dim gid As String = ""
        'Establish validity dictionary object placeholder with placeholder value of true
        For Each tGlass In glass
            valid(tGlass) = True
            oSubunit = GrillePatternHelperFunctions.FindGlassSubunit(tGlass, window)
            If oSubunit IsNot Nothing Then
                tQuestion = oSubunit.QuestionGroups.FindQuestion("Valid For Grilles")
                If tQuestion IsNot Nothing Then

                    Select Case tQuestion.QuestionType
                        'Set value of gid variable based on question type
                        'needed to have strings for tryparse 
                        Case QuestionTypes.MultipleChoice, QuestionTypes.SingleChoice
                            gid = tQuestion.CurrentAnswerBackendName
                        Case QuestionTypes.Text
                            gid = tQuestion.CurrentStringValue
                        Case QuestionTypes.SingleNumber
                            gid = tQuestion.CurrentFloatValue.ToString
                    End Select
                    ' use boolean function to determine if the value was chosen as valid or invalid
                    If Boolean.TryParse(gid, valid(tGlass)) = False Then
                        valid(tGlass) = True
                    End If
                End If
            End If
        Next
        ' The dictionary is passed ByRef, so overrides may mark glass invalid or replace the
        ' dictionary. It must still hold every glass, because the loops below index it, and the
        ' indexer throws for a missing key.
        ValidateGAIandGlass(valid)
        'Get the valid result and populate the data
        For Each tGlass In glass

            tQuestion = tGlass.Questions("Grille Division Type")
            If Not tQuestion Is Nothing Then
                ' A valid, visible question that was locked is moved to Typical, or to Custom when
                ' Typical is hidden, and then unlocked. An invalid glass is forced to a visible
                ' None and locked.
                If valid(tGlass) Then
                    If tQuestion.Visible Then
                        If tQuestion.Locked Then
                            If tQuestion.Answers("Typical").Visible Then
                                tQuestion.SetCurrentAnswerAndAnsweredBy(tQuestion.Answers("Typical"), AnsweredBy.Engine)
                                SetStandardNum(tGlass)
                            Else
                                tQuestion.SetCurrentAnswerAndAnsweredBy(tQuestion.Answers("Custom"), AnsweredBy.Engine)
                            End If
                        End If
                        tQuestion.Locked = False
                    End If
                Else
                    Dim ansNone As Answer = tQuestion.Answers("None")
                    If ansNone IsNot Nothing Then
                        ansNone.Visible = True
                        tQuestion.SetCurrentAnswerAndAnsweredBy(ansNone, AnsweredBy.Engine)
                    End If
                    tQuestion.Locked = True
                End If
                Select Case tQuestion.CurrentAnswerBackendName
                    Case "None"
                        Continue For
                    Case Else
                        bCheckAllNone = False
                End Select
            End If
        Next

        ' When every glass that has the question ended on None, the valid ones are moved back to
        ' Typical or Custom. Glass without the question does not affect this test.
        If bCheckAllNone Then
            For Each tGlass In glass
                If valid(tGlass) Then
                    tQuestion = tGlass.Questions("Grille Division Type")
                
                    If Not tQuestion Is Nothing Then 
                        If tQuestion.Answers("Typical").Visible Then
                            tQuestion.SetCurrentAnswerByAnswerNameAndAnsweredBy("Typical", AnsweredBy.Engine)
                        Else
                            tQuestion.SetCurrentAnswerByAnswerNameAndAnsweredBy("Custom", AnsweredBy.Engine)
                        End If
                    End If
                End If
            Next
        End If
        
    End Sub
    
    ''' <summary>
    ''' Validates if the Grille Pattern Surround Design Type and Grille Division Type <see cref="GrillePattern"></see> were valid. This was the first occurrance of this
    ''' method is Class Library rather than <see cref="GrillePatternHelperFunctions"></see>. 
    ''' </summary>
    Public overridable Sub ValidateGAIandGlass(ByRef Valid As Dictionary(Of Glass, Boolean))

        If Valid Is Nothing Then
            Valid = New Dictionary(Of Glass, Boolean)
            For Each tGlass As Glass In glass
                Valid(tGlass) = True
            Next
        End If

    End Sub

    ''' <summary>
    ''' An index at or beyond the glass count is ignored.
    ''' </summary>
    Public Sub SetStandardNum(ByVal GlassNum As Integer)
        If glass.Count > GlassNum Then
            SetPatternStandards(glass(GlassNum))
        End If
    End Sub
    Public Sub SetStandardNum(ByVal oGlass As Glass)

        SetPatternStandards(oGlass)

    End Sub
    Public Overridable Sub SetPatternStandards(SourceGlass As Glass)

        ''This will have to be moved to each pattern that legacy uses

    End Sub
    ''' <summary>
    ''' A new object comes from the pattern's factory on each call and is then passed through the
    ''' Before, main and After hooks. Before fills it from the subunit's questions.
    ''' </summary>
    Public Function GetStandardPatternProperties(ByVal SourceGlass As Glass) As StandardsProperties
        Dim rv As StandardsProperties = GetStandardsPropertiesClassForPattern(SourceGlass)

        BeforeGetStandardPatternProperties(SourceGlass,rv)
        GetStandardPatternProperties(SourceGlass, rv)
        AfterGetStandardPatternProperties(SourceGlass, rv)

        Return rv
    End Function
    Public Overridable Sub BeforeGetStandardPatternProperties(ByVal SourceGlass As Glass, ByRef oStandardProperties As StandardsProperties)
        FindStandardPropertiesQA(SourceGlass, oStandardProperties)
    End Sub
    Public Overridable Sub GetStandardPatternProperties(ByVal SourceGlass As Glass, ByRef oStandardProperties As StandardsProperties)
    End Sub
    ''' <summary>
    ''' When no subunit is found, the window's questions are used. UseStandardPattern is always
    ''' overwritten with the result.
    ''' </summary>
    Public Sub FindStandardPropertiesQA(ByVal SourceGlass As Glass, ByVal oStandardProperties As StandardsProperties)

        If SourceGlass Is Nothing OrElse oStandardProperties Is Nothing Then Return

        Dim oGlassSubunit As AWindow = Nothing
        oGlassSubunit = GrillePatternHelperFunctions.FindGlassSubunit(SourceGlass, window) 'If no subunit is found, the window is used for populating the properties.
        If oGlassSubunit Is Nothing Then oGlassSubunit = window
        oStandardProperties.UseStandardPattern = PopulateStandardPropertiesFromQA(SourceGlass, oGlassSubunit, oStandardProperties)

    End Sub
    ''' <summary>
    ''' Method to Populate The oStandardProperties object based on the information in the GlassSubunit
    ''' </summary>
    ''' <param name="SourceGlass"></param>
    ''' <param name="oGlassSubunit"></param>
    ''' <param name="oStandardProperties"></param>
    ''' <returns></returns>
    Public Overridable Function PopulateStandardPropertiesFromQA(ByVal SourceGlass As Glass, ByVal oGlassSubunit As AWindow, ByVal oStandardProperties As StandardsProperties) As Boolean
        'THE SourceGlass  NOT USED IN THIS MODULE'
        Dim Rv As Boolean = False
        Dim tQ As Question = Nothing

        If Not oGlassSubunit Is Nothing Then
            tQ = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Number Wide")
            If tQ IsNot Nothing Then
                Rv = Integer.TryParse(GrillePatternHelperFunctions.GetQuestionNumericValue(tQ).ToString, oStandardProperties.NumberWide)
            End If

            If Rv Then
                tQ = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Number High")
                If tQ IsNot Nothing Then
                    Rv = Integer.TryParse(GrillePatternHelperFunctions.GetQuestionNumericValue(tQ).ToString, oStandardProperties.NumberHigh) AndAlso Rv
                End If
            End If

            If Rv Then
                Rv = Not ((oStandardProperties.NumberWide < 0) OrElse oStandardProperties.NumberHigh < 0)
            End If
        End If

        Return Rv
    End Function
    Public Overridable Sub AfterGetStandardPatternProperties(SourceGlass As Glass, ByRef oStandardProperties As StandardsProperties)

    End Sub
    ''' <summary>
    ''' Gets the start and the width of the division area of the glass.
    ''' </summary>
    ''' <param name="SourceGlass"></param>
    ''' <param name="DivStartX"></param>
    ''' <param name="DivWidth"></param>
    ''' <param name="JoineryI"></param>
    Public Overridable Sub GetDOWidth(ByVal SourceGlass As Glass, ByVal owindow As AWindow, ByRef DivStartX As Single, ByRef DivWidth As Single, ByVal JoineryI As JoineryInfo)

        Dim compSettings As DrawSurroundRoutines.CompSettings

        Dim lengths() As DrawSurroundRoutines.CompSegment = Nothing
        Dim compSegments() As DrawSurroundRoutines.CompSegment

        Dim tSegList As SegmentList
        ' DivisionStartPoint selects the daylight or the glass segments, and the LightSpeed
        ' offsets are passed negated.
        If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening Then
            tSegList = sourceglass.DOSegments
        Else
            tSegList = sourceglass.GlassSegments
        End If

        compSettings.HeadO = -JoineryI.LightSpeed_HeadOffset
        compSettings.LeftSideO = -JoineryI.LightSpeed_LeftOffset
        compSettings.SillO = -JoineryI.LightSpeed_SillOffset
        compSettings.RightSideO = -JoineryI.LightSpeed_RightOffset

        If Not IsNothing(tSegList) Then

            compSegments = DrawSurroundRoutines.GetCompSegments(tSegList, sourceglass.GlassShape, sourceglass.GlassFacing)

            lengths = DrawSurroundRoutines.CalcCompLengths(compSegments, compSettings)

        End If

        ' Only the first comp length is used. With no segments or no result, the start and the
        ' width are both 0.
        If Not IsNothing(lengths) AndAlso lengths.Length > 0 Then
            DivStartX = lengths(0).OAStartX
            DivWidth = lengths(0).OAWidth

        Else
            DivStartX = 0.0
            DivWidth = 0.0
        End If

    End Sub
    ''' <summary>
    ''' Gets the start and the height of the division area of the glass.
    ''' </summary>
    ''' <param name="SourceGlass"></param>
    ''' <param name="DivStartY"></param>
    ''' <param name="DivHeight"></param>
    ''' <param name="JoineryI"></param>
    Public Overridable Sub GetDOHeight(ByVal SourceGlass As Glass, ByVal owindow As AWindow, ByRef DivStartY As Single, ByRef DivHeight As Single, ByVal JoineryI As JoineryInfo)


        Dim compSettings As DrawSurroundRoutines.CompSettings

        Dim lengths() As DrawSurroundRoutines.CompSegment = Nothing
        Dim compSegments() As DrawSurroundRoutines.CompSegment

        Dim tSegList As SegmentList
        If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening Then
            tSegList = sourceglass.DOSegments
        Else
            tSegList = sourceglass.GlassSegments
        End If

        compSettings.HeadO = -JoineryI.LightSpeed_HeadOffset
        compSettings.LeftSideO = -JoineryI.LightSpeed_LeftOffset
        compSettings.SillO = -JoineryI.LightSpeed_SillOffset
        compSettings.RightSideO = -JoineryI.LightSpeed_RightOffset

        If Not IsNothing(tSegList) Then

            compSegments = DrawSurroundRoutines.GetCompSegments(tSegList, sourceglass.GlassShape, sourceglass.GlassFacing)

            lengths = DrawSurroundRoutines.CalcCompLengths(compSegments, compSettings)

        End If

        ' Only the first comp length is used. With no segments or no result, the start and the
        ' height are both 0.
        If Not IsNothing(lengths) AndAlso lengths.Length > 0 Then
            DivHeight = lengths(0).OAHeight
            DivStartY = lengths(0).OAStartY
        Else
            DivHeight = 0.0
            DivStartY = 0.0
        End If

    End Sub
    ''' <summary>
    ''' Returns the shorter of the left and right side lengths of the glass.
    ''' </summary>
    Public Overridable Function GetDOShortSide(ByVal SourceGlass As Glass, ByVal oWindow As AWindow, ByRef doShortSide As Single, ByRef JoineryI As JoineryInfo) As Single

        Dim compSettings As DrawSurroundRoutines.CompSettings
        Dim lengths() As DrawSurroundRoutines.CompSegment = Nothing
        Dim compSegments() As DrawSurroundRoutines.CompSegment
        Dim tSegList As SegmentList
        Dim tSS, tOAWidth, tOAHeight As Single

        If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Glass Then
            tSegList = SourceGlass.GlassSegments
        Else
            tSegList = SourceGlass.DOSegments
        End If
        compSettings.HeadO = -JoineryI.LightSpeed_HeadOffset
        compSettings.LeftSideO = -JoineryI.LightSpeed_LeftOffset
        compSettings.SillO = -JoineryI.LightSpeed_SillOffset
        compSettings.RightSideO = -JoineryI.LightSpeed_RightOffset
        If Not IsNothing(tSegList) Then

            compSegments = DrawSurroundRoutines.GetCompSegments(tSegList, SourceGlass.GlassShape, SourceGlass.GlassFacing)

            lengths = DrawSurroundRoutines.CalcCompLengths(compSegments, compSettings)

        End If

        If Not IsNothing(lengths) Then
            For Each tseg In lengths
                Select Case tseg.Orientation
                    Case DrawSurroundRoutines.Orientation.LeftSide
                        tOAWidth = CType(tseg.CompLength, Single)
                    Case DrawSurroundRoutines.Orientation.RightSide
                        tOAHeight = CType(tseg.CompLength, Single)
                    Case Else
                End Select
            Next
        End If
        If tOAWidth > 0.0 Then
            tSS = tOAWidth
        End If
        ' The result is the smaller of the positive left and right lengths. For example, left 30
        ' and right 24 give 24, left 0 and right 24 give 24, and both 0 give 0. The last segment
        ' of each orientation wins.
        If tOAHeight > 0.0 AndAlso tOAHeight < tSS OrElse tSS <= 0.0 Then
            tSS = tOAHeight
        End If

        doShortSide = tSS
        Return doShortSide
    End Function
    ''' <summary>Gets the primary shape of the Glass
    ''' </summary>
    Public Sub GetGlassShape(ByVal SourceGlass As Glass, ByRef Shape As WindowTypes)
        ' Facing is discarded by this overload.
        GetGlassShape(SourceGlass, Shape, Nothing)
    End Sub
    ''' <summary>Returns the basic glass shape and facing for the SourceGlass Object. If the glass has none, the window's values are used.
    ''' </summary>

    Public Overridable Sub GetGlassShape(ByVal SourceGlass As Glass, ByRef Shape As WindowTypes, ByRef Facing As FacingTypes)
        ' Shape and facing fall back to the window's values, and Undefined can remain. When
        ' SourceGlass is Nothing, both outputs are left untouched.
        If Not SourceGlass Is Nothing Then
            Shape = SourceGlass.GlassShape
            If SourceGlass.GlassShape = WindowTypes.Undefined Then
                Shape = window.WindowType
            Else
                Shape = SourceGlass.GlassShape
            End If

            Facing = FacingTypes.Undefined
            If SourceGlass.GlassFacing <> FacingTypes.Undefined Then
                Facing = SourceGlass.GlassFacing
            Else
                If window.Facing <> FacingTypes.Undefined Then
                    Facing = window.Facing
                End If
            End If
        End If
    End Sub



#Region "ApplyImage"

    ''' <summary>
    ''' All primes are cleared first, so each call redraws from scratch. Images from every glass go
    ''' into one "GrilleImage" layer, which is added only when it holds something.
    ''' </summary>
    Public Overridable Sub ApplyImage(ByVal window As Window)
        Dim imLayer As New LayerContainer
        Dim sourceLayer As New LayerContainer
        Dim oprime As Object
        Dim tImageProperties As BasePatternLibrary.ImageProperties

        oPC.ID = window.ID

        ' Clear the Primes List before redrawing the grille.
        oPC.ClearPrimes()
        sourceLayer.sLayerName = "GrilleImage"
        For Each oGlass As Glass In window.glass
            tImageProperties = GetImageProperties(window, oGlass)

            ' A glass with no image name is skipped. The base GetImageProperties never sets a
            ' name, so the base class draws nothing.
            If Not String.IsNullOrEmpty(tImageProperties.ImageName) AndAlso Len(tImageProperties.ImageName) > 0 Then
                imLayer = DrawImagePattern(tImageProperties)

                If imLayer IsNot Nothing Then
                    For Each oprime In imLayer.oPrimes
                        sourceLayer.AddPrime(oprime)
                    Next
                    imLayer.oPrimes.Clear()
                End If
            End If
        Next
        If sourceLayer.oPrimes.Count > 0 Then oPC.oLayers.Add(sourceLayer)
    End Sub

    Public Overridable Function GetImageProperties(ByVal window As AWindow, ByVal oGlass As Glass) As ImageProperties
        ' A new object is created for each glass, so values from one glass never carry over to the
        ' next.
        GetImageProperties = New BasePatternLibrary.ImageProperties ' Values are cleared here as new values are compared with other glass changed by reference.

        With GetImageProperties
            .StartX = oGlass.StartX
            .StartY = oGlass.StartY
            .Width = oGlass.Width
            .Height = oGlass.Height
        End With

    End Function

    Public Overridable Function DrawImagePattern(ByVal oImageProperties As ImageProperties) As LayerContainer

        DrawImagePattern = New LayerContainer("Pattern Images")

        Dim oLine As New DrawRegion()
        Dim Width, Height As Single
        Dim x1, x2, y1, y2 As Single
        Dim StartX, StartY As Single
        Dim centerX, centerY As Single
        'Set Height and Width
        If oImageProperties.Width = 0 And oImageProperties.Height = 0 Then
            Width = 25
            Height = 25
        Else
            Width = oImageProperties.Width
            Height = oImageProperties.Height
        End If

        StartX = oImageProperties.StartX
        StartY = oImageProperties.StartY
        x1 = StartX
        x2 = StartX + Width
        y1 = StartY
        y2 = StartY + Height
        centerX = x2 - x1
        centerY = y2 - y1
        'Verify that Image Exists
        If Not String.IsNullOrEmpty(oImageProperties.ImageName) Then
            'Draw Surround Image.
            oLine.AddLine(x1, y1, x1, y2)
            oLine.AddLine(x1, y2, x2, y2)
            oLine.AddLine(x2, y2, x2, y1)
            oLine.AddLine(x2, y1, x1, y1)
            oLine.SetImage(oImageProperties.ImageName)
            DrawImagePattern.AddPrime(oLine)
        End If
    End Function
#End Region
End Class

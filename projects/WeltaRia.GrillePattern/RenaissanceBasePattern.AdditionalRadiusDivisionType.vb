' Declares the option enumerations, a solid-hub settings structure and three field-only data
' classes, all nested in the partial, MustInherit RenaissanceBasePattern class that inherits
' PatternLibrary. The enums name the choices for laying out radii, spokes, horizontal divisions,
' corners, hubs and borders, and JoineryInfoRenaissance has a field of each of these enum types,
' plus numeric limits, in one record. The only logic here is the StandardsPropertiesRenaissance
' constructor, which passes its Glass to the base constructor. No field has an initializer, so
' every field starts at 0, False or the enum member worth 0 until other code assigns it.
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.CommonLibrary
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports WeltaRia.BasePatternLibrary


Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary


#Region "Constants/Enumerations/Structures"

    Public Enum AdditionalRadiusDivisionType As Integer
        ParallelHead = 0
        EqualDivision = 1
    End Enum

    ''' <summary>
    ''' SpokeIsMiter and SpokeIsFishMouth have no explicit value, so they continue from BelowCorner
    ''' = 2 and become 3 and 4; inserting a member above them would renumber them.
    ''' </summary>
    Public Enum CornerSpokeIntersectionType As Integer
        Centered = 0
        AboveCorner = 1
        BelowCorner = 2
        SpokeIsMiter
        SpokeIsFishMouth
    End Enum

    Public Enum HorizontalDivisionReference As Integer
        NumberHigh_At_Center = 0
        NumberHigh_At_Side = 1
        NumberHighByRectangle = 2
    End Enum

    Public Enum HorizontalDivisionType As Integer
        EqualDivisionfromCenter = 0
        EqualDivisionfromSide = 1
        EqualDivisionfromCenterofSpoke = 2
    End Enum

    ''' <summary>
    ''' The values jump from 4 to 10, 15, 20 and 25, so PatternConfiguration is not a dense range; a
    ''' new member needs a number that no existing member uses.
    ''' </summary>
    Public Enum PatternConfiguration As Integer
        Standard = 0
        VerticalsEndAtHorizontal = 1
        Ladder = 2
        ClosedHub = 3
        SolidHub = 4
        Border = 10
        TopHorzLadder = 15
        SplitHub = 20
        Ladder_Prairie = 25
    End Enum

    Public Enum PatternType As Integer
        Normal = 0
        Border = 5
    End Enum

    Public Enum RadiusDivisionType As Integer
        EqualDivisionfromCenter = 0
        RadiusSpecified = 1
        FollowVertDaylightOpening = 2
        EqualDivisionfromCenter_1stLightHalfHeight = 3
    End Enum

    ''' <summary>
    ''' This is a value type, so assigning it to a variable copies all five fields. In a default
    ''' instance SolidHubValid and SolidHubEqualDO are False and the three Single values are 0.
    ''' </summary>
    Public Structure SolidHubSettings

        Public SolidHubValid As Boolean
        Public SolidHubOffsetFromDO As Single
        Public SolidHubXOffsetFromDO As Single
        Public SolidHubRadius As Single
        Public SolidHubEqualDO As Boolean

    End Structure

    ''' <summary>
    ''' The listed order is not the numeric order. EqualArchLengthsFromCorner is 0, so it, not
    ''' EqualArchLengths, is the value of a SpokeAngleType field that has never been set.
    ''' </summary>
    Public Enum SpokeAngleType As Integer
        EqualArchLengths = 2
        EqualArchLengthsFromCorner = 0
        ProportionedAngles = 15
    End Enum

    Public Enum SpokeDefaultOptions As Integer
        MatchNumberWide = 0
        Always3forLadder_Border = 1
    End Enum

    Public Enum SpokeJoinery As Integer
        StandardSpoke = 0
        Array = 2
        Arrayed_To_Center = 3
    End Enum

    ''' <summary>
    ''' An unset field of this type reads as OverrideFlankerPA, because it is the member worth 0.
    ''' </summary>
    Public Enum TriCornerAboveCornerBehavior As Integer
        OverrideFlankerPA = 0
        DropRadius = 5
    End Enum

    Public Enum TriCornerConstruction As Integer
        Tri_Corner = 0
        HeadSideMitered_SpokeLappedToSide = 3
        HeadSideMitered_SpokeLappedToHead = 4
        HeadSideMitered_SpokeMiteredToCenter = 5
        SideSpokeMitered_HeadLappedToSpoke = 6
        ''' <summary>
        ''' The last four members have no explicit value and continue from
        ''' SideSpokeMitered_HeadLappedToSpoke = 6. This makes CornerIsBlock 7,
        ''' MeetTriCornerInCenter 8, TriCornerBacksToRailGap 9 and MeetCornerAtCenterWithoutBlock
        ''' 10.
        ''' </summary>
        CornerIsBlock
        MeetTriCornerInCenter
        TriCornerBacksToRailGap
        MeetCornerAtCenterWithoutBlock
    End Enum

    Public Enum VerticalAlignmentOptions As Integer
        Standard_True_Alignment = 0
        Adjusted_Alignment_For_Non_Symmetrical_Alignment = 5
    End Enum

#End Region

#Region "Classes"

#Region "Pattern Info"

    Public Class StandardsPropertiesRenaissance
        Inherits StandardsProperties

        'Class to maniuplate all layout properties
        Public NumRadius As Integer
        Public NumSpokes As Integer
        Public PatternConfig As PatternConfiguration

        ''' <summary>
        ''' The constructor only forwards the Glass. NumRadius, NumSpokes and PatternConfig stay 0,
        ''' 0 and Standard until they are assigned.
        ''' </summary>
        Public Sub New(ByVal CurrentGlass As Glass)
            MyBase.New(CurrentGlass)

        End Sub

    End Class

    Public Class ApplyLayoutPropertiesRenaissance
        Inherits ApplyLayoutProperties

        'Class to maniuplate all layout properties
        Public WindowWidth As Single
        Public WindowHeight As Single
        Public HeightO As Single
        Public WidthO As Single
        Public BarThickness As Single
        '-------------------------------
        Public DivEndY As Single
        Public DivEndX As Single
        Public iRadius As Single
        '-------------------------------
        Public RadCenterX As Single
        Public RadCenterY As Single
        '-------------------------------
        Public RadiusXA As Single
        Public RadiusYA As Single
        Public FrameYA As Single
        Public RPO As Single
        '-------------------------------
        Public NumSpokes As Integer
        Public NumRadius As Integer

    End Class

#End Region

#Region "Joineries"

    Public Class JoineryInfoRenaissance
        Inherits JoineryInfo

        Public PatternConfig As PatternConfiguration
        Public HorizontalDivisionType As HorizontalDivisionType
        Public HorizontalDivisionReference As HorizontalDivisionReference
        Public RadiusDivisionType As RadiusDivisionType
        ''' <summary>
        ''' The field has the type AdditionalRadiusDivisionType, not RadiusDivisionType, and
        ''' defaults to ParallelHead (0).
        ''' </summary>
        Public MultipleRadiusDivisionType As AdditionalRadiusDivisionType
        Public MultipleRadiusStemWidth As Single
        Public SpokeAngleType As SpokeAngleType
        Public SpecifySpokeAngle As Boolean
        Public SpecifyMinSpokeAngle As Single
        Public SpecifyMaxSpokeAngle As Single
        Public SpecifySpokeAngleBelowCorner As Boolean
        Public SpokeJoinery As SpokeJoinery
        Public FlankerSpokeValidationBehavior As TriCornerAboveCornerBehavior
        Public MinimumFlankerVertical As Single
        Public MinimumSpokeAngle As Single
        Public MinimumFlankerVertical_fromHorizontalNotch As Single
        Public MaxNumberOfRadiusBars As Integer
        Public RadiusSpecifiedValue As Single
        Public CornerSpokeIntersection As CornerSpokeIntersectionType
        Public TriCornerType As TriCornerConstruction
        Public UnlockLowerPattern As Boolean
        Public TwoWideVisible As Boolean
        Public CenterVerticalContinuous As Boolean
        Public Patterntype As PatternType
        Public BorderValid As Boolean
        Public BorderSize As Single
        Public DefaultBorderSize As Single
        Public SplitHubValid As Boolean
        Public ClosedHubValid As Boolean
        ''' <summary>
        ''' Because this is a field and not a property, a member can be set in place, for example
        ''' info.SolidHubSettings.SolidHubRadius = r. Copying the field into a local first gives a
        ''' separate copy, and changes to that copy do not reach this object.
        ''' </summary>
        Public SolidHubSettings As SolidHubSettings
        Public TopHorizontalLadderValid As Boolean
        Public LockMultiDLODivisionType As Boolean
        Public MatchTopEdgeDLO As Boolean
        Public MatchDLOOffset As Single
        Public VerticalAlignment As VerticalAlignmentOptions
        Public SpokeDefaulting As SpokeDefaultOptions


    End Class

#End Region

#End Region


End Class

' Describes a two-dimensional outline made of straight line and radius components by counting
' their kinds, slope directions, arc shapes, sweep directions and locations, and uses those counts
' to recognise named shapes. GenerateMetadataInformation walks the components of one drawing and
' fills a fresh instance, running an inner pass over every pair of components for the pairwise
' tests. The two Get...Dictionary functions build fixed template instances keyed by
' ExtendedShapes. DoesMetadataMatch compares two instances: it always checks the basic counts and
' checks each optional group only when either side's Compair flag is set.
' GetMatchedStandardExtendedShapes and GetMatchedRailExtendedShapes run that comparison of the
' current instance against every template of one set and return the keys that pass.
Imports System.Drawing

Public Class TwoDimensionalShapeMetadata

#Region "Variables"

    ''' <summary>
    ''' Counts filled by GenerateMetadataInformation or set by the templates. LineCount takes every
    ''' component whatever its type, while StraightLineCount and RadiusLineCount split lines from
    ''' radii. Vertical, Horizontal and Sloped split the straight lines again, and each straight
    ''' line adds to exactly one of them, so for generated data Vertical + Horizontal + Sloped
    ''' equals StraightLineCount.
    ''' </summary>
    Private iLineCount As Integer = 0
    Private iStraightLineCount As Integer = 0
    Private iRadiusLineCount As Integer = 0
    Private iVerticalLineCount As Integer = 0
    Private iHorizontalLineCount As Integer = 0
    Private iSlopedLineCount As Integer = 0

    ''' <summary>
    ''' Full arch tallies per radius family. The plain names are for arcs with both ends in the
    ''' upper half [0, π], and the Inverse names for arcs with both ends in [π, 2π]. The Quarter
    ''' names are for arcs whose two ends lie at unequal distances from the midpoint angle of their
    ''' half. Full means at least one end lies within 0.001 of an edge angle of the half: both ends
    ''' for an arch, one end for a quarter arch.
    ''' </summary>
    Private iFullArchCount As Integer = 0
    Private iFullInverseArchCount As Integer = 0
    Private iFullQuarterArchCount As Integer = 0
    Private iFullInverseQuarterArchCount As Integer = 0

    ''' <summary>
    ''' Partial counterparts of the four tallies above. An arc lands here when neither of its ends
    ''' lies within 0.001 of the edge angles of its half, which are 0 and π for the upper half and π
    ''' and 2π for the lower.
    ''' </summary>
    Private iPartialArchCount As Integer = 0
    Private iPartialInverseArchCount As Integer = 0
    Private iPartialQuarterArchCount As Integer = 0
    Private iPartialInverseQuarterArchCount As Integer = 0

    ''' <summary>
    ''' Sweep direction tallies. A negative SweepAngle counts as counter-clockwise, and zero or
    ''' positive counts as clockwise. Every radius therefore adds to exactly one of the two, so
    ''' their sum equals RadiusLineCount for generated data.
    ''' </summary>
    Private iClockwiseRadiusLines As Integer = 0
    Private iCounterClockwiseRadiusLines As Integer = 0
    ''' <summary>
    ''' Number of radius components whose start angle, or failing that whose end angle, lies within
    ''' 0.0001 of a multiple of π/2. A radius adds at most 1 here, even when both of its ends
    ''' qualify.
    ''' </summary>
    Private iRadiusComponentStartEndAtQuarterCount As Integer = 0

    ''' <summary>
    ''' Counts ordered pairs of distinct radius components whose BrabeRen points match within 0.001
    ''' on both axes but whose Radius values differ. Each such pair is seen from both sides, so one
    ''' pair adds 2.
    ''' </summary>
    Private iParallelRadiusComponents As Integer = 0

    ''' <summary>
    ''' Horizontal, Vertical or NotSpecified, decided from the bounding width and height in
    ''' GenerateMetadataInformation. NotSpecified is also what a template keeps when it does not set
    ''' this.
    ''' </summary>
    Private oGeneralOrientation As GeneralOrientations = GeneralOrientations.NotSpecified
    ''' <summary>
    ''' Tally of components per ComponentLocation, with one key for each distinct location.
    ''' Templates add their entries through the property getter, so every new instance starts with
    ''' an empty dictionary here.
    ''' </summary>
    Private oComponentLocationCounts As New Dictionary(Of ComponentLocations, Integer)
    ''' <summary>
    ''' Number of vertical scanlines that GenerateMetadataInformation casts across the shape. It
    ''' reads this from the new instance it creates, so the count used there is always this default
    ''' of 2.
    ''' </summary>
    Private iVerticalScanlineTestCount As Integer = 2
    ''' <summary>
    ''' True when every scanline that meets the outline at exactly two points spans the same height
    ''' within 0.001.
    ''' </summary>
    Private bVerticalScanlinesEqual As Boolean = False

    ''' <summary>
    ''' Sloped line tallies, split by the sign of each axis of the line's direction. Each sloped
    ''' line adds to one X tally and one Y tally. For generated data, PositiveX + NegativeX and
    ''' PositiveY + NegativeY each equal SlopedLineCount.
    ''' </summary>
    Private iPositiveXSlopedLineCount As Integer = 0
    Private iNegativeXSlopedLineCount As Integer = 0
    Private iPositiveYSlopedLineCount As Integer = 0
    Private iNegativeYSlopedLineCount As Integer = 0

    ''' <summary>
    ''' Both of the first two start True, so a shape with no radius components reports a shared
    ''' BrabeRen and equal radii. Generation only ever clears AllRadiiSame, and it sets or clears
    ''' the BrabeRen flag as radii arrive. IsConvex starts False and generation only ever sets it
    ''' True.
    ''' </summary>
    Private bRadiiShareCommonBrabeRen As Boolean = True
    Private bAllRadiiSame As Boolean = True
    Private bIsConvex As Boolean = False

    ''' <summary>
    ''' The Compair flags choose which optional groups DoesMetadataMatch checks, and a group is
    ''' checked when either instance has its flag True. Only CompairPartialToFull defaults to True;
    ''' it selects the exact per-kind arch comparison instead of the summed one.
    ''' </summary>
    Private bCompairPartialToFull As Boolean = True
    Private bCompairGeneralOrientations As Boolean = False
    Private bCompairStartEndRadiusComponents As Boolean = False
    Private bCompairComponentLocationCounts As Boolean = False
    Private bCompairSharedCommonBrabeRen As Boolean = False
    Private bCompairParallelComponents As Boolean = False
    Private bCompairSameRadii As Boolean = False
    Private bCompairIsConvex As Boolean = False
    Private bCompairVerticalScanlineEquality As Boolean = False
    Private bCompairPositiveNegativeSlopedXLineCount As Boolean = False
    Private bCompairPositiveNegativeSlopedYLineCount As Boolean = False

#End Region

#Region "Properties"

    Public Property LineCount As Integer
        Get
            Return iLineCount
        End Get
        Set(value As Integer)
            iLineCount = value
        End Set
    End Property

    Public Property StraightLineCount As Integer
        Get
            Return iStraightLineCount
        End Get
        Set(value As Integer)
            iStraightLineCount = value
        End Set
    End Property

    Public Property RadiusLineCount As Integer
        Get
            Return iRadiusLineCount
        End Get
        Set(value As Integer)
            iRadiusLineCount = value
        End Set
    End Property

    Public Property VerticalLineCount As Integer
        Get
            Return iVerticalLineCount
        End Get
        Set(value As Integer)
            iVerticalLineCount = value
        End Set
    End Property

    Public Property HorizontalLineCount As Integer
        Get
            Return iHorizontalLineCount
        End Get
        Set(value As Integer)
            iHorizontalLineCount = value
        End Set
    End Property

    Public Property SlopedLineCount As Integer
        Get
            Return iSlopedLineCount
        End Get
        Set(value As Integer)
            iSlopedLineCount = value
        End Set
    End Property

    Public Property FullArchCount As Integer
        Get
            Return iFullArchCount
        End Get
        Set(value As Integer)
            iFullArchCount = value
        End Set
    End Property

    Public Property FullInverseArchCount As Integer
        Get
            Return iFullInverseArchCount
        End Get
        Set(value As Integer)
            iFullInverseArchCount = value
        End Set
    End Property

    Public Property FullQuarterArchCount As Integer
        Get
            Return iFullQuarterArchCount
        End Get
        Set(value As Integer)
            iFullQuarterArchCount = value
        End Set
    End Property

    Public Property FullInverseQuarterArchCount As Integer
        Get
            Return iFullInverseQuarterArchCount
        End Get
        Set(value As Integer)
            iFullInverseQuarterArchCount = value
        End Set
    End Property

    Public Property PartialArchCount As Integer
        Get
            Return iPartialArchCount
        End Get
        Set(value As Integer)
            iPartialArchCount = value
        End Set
    End Property

    Public Property PartialInverseArchCount As Integer
        Get
            Return iPartialInverseArchCount
        End Get
        Set(value As Integer)
            iPartialInverseArchCount = value
        End Set
    End Property

    Public Property PartialQuarterArchCount As Integer
        Get
            Return iPartialQuarterArchCount
        End Get
        Set(value As Integer)
            iPartialQuarterArchCount = value
        End Set
    End Property

    Public Property PartialInverseQuarterArchCount As Integer
        Get
            Return iPartialInverseQuarterArchCount
        End Get
        Set(value As Integer)
            iPartialInverseQuarterArchCount = value
        End Set
    End Property

    Public Property ClockwiseRadiusLines As Integer
        Get
            Return iClockwiseRadiusLines
        End Get
        Set(value As Integer)
            iClockwiseRadiusLines = value
        End Set
    End Property

    Public Property CounterClockwiseRadiusLines As Integer
        Get
            Return iCounterClockwiseRadiusLines
        End Get
        Set(value As Integer)
            iCounterClockwiseRadiusLines = value
        End Set
    End Property

    Public Property RadiusComponentStartEndAtQuarterCount As Integer
        Get
            Return iRadiusComponentStartEndAtQuarterCount
        End Get
        Set(value As Integer)
            iRadiusComponentStartEndAtQuarterCount = value
        End Set
    End Property

    Public Property ParallelRadiusComponents As Integer
        Get
            Return iParallelRadiusComponents
        End Get
        Set(value As Integer)
            iParallelRadiusComponents = value
        End Set
    End Property

    Public Property GeneralOrientation As GeneralOrientations
        Get
            Return oGeneralOrientation
        End Get
        Set(value As GeneralOrientations)
            oGeneralOrientation = value
        End Set
    End Property

    ''' <summary>
    ''' The template code and DoesMetadataMatch call members on this dictionary directly, so the
    ''' setter must never be given Nothing. Replacing it also replaces what later tallying and
    ''' comparison work on.
    ''' </summary>
    Public Property ComponentLocationCounts As Dictionary(Of ComponentLocations, Integer)
        Get
            Return oComponentLocationCounts
        End Get
        Set(value As Dictionary(Of ComponentLocations, Integer))
            oComponentLocationCounts = value
        End Set
    End Property

    Public Property VerticalScanlineTestCount As Integer
        Get
            Return iVerticalScanlineTestCount
        End Get
        Set(value As Integer)
            iVerticalScanlineTestCount = value
        End Set
    End Property

    Public Property VerticalScanlinesEqual As Boolean
        Get
            Return bVerticalScanlinesEqual
        End Get
        Set(value As Boolean)
            bVerticalScanlinesEqual = value
        End Set
    End Property

    Public Property PositiveXSlopedLineCount As Integer
        Get
            Return iPositiveXSlopedLineCount
        End Get
        Set(value As Integer)
            iPositiveXSlopedLineCount = value
        End Set
    End Property

    Public Property NegativeXSlopedLineCount As Integer
        Get
            Return iNegativeXSlopedLineCount
        End Get
        Set(value As Integer)
            iNegativeXSlopedLineCount = value
        End Set
    End Property

    Public Property PositiveYSlopedLineCount As Integer
        Get
            Return iPositiveYSlopedLineCount
        End Get
        Set(value As Integer)
            iPositiveYSlopedLineCount = value
        End Set
    End Property

    Public Property NegativeYSlopedLineCount As Integer
        Get
            Return iNegativeYSlopedLineCount
        End Get
        Set(value As Integer)
            iNegativeYSlopedLineCount = value
        End Set
    End Property

    Public Property RadiiShareCommonBrabeRen As Boolean
        Get
            Return bRadiiShareCommonBrabeRen
        End Get
        Set(value As Boolean)
            bRadiiShareCommonBrabeRen = value
        End Set
    End Property

    Public Property AllRadiiSame As Boolean
        Get
            Return bAllRadiiSame
        End Get
        Set(value As Boolean)
            bAllRadiiSame = value
        End Set
    End Property

    Public Property IsConvex As Boolean
        Get
            Return bIsConvex
        End Get
        Set(value As Boolean)
            bIsConvex = value
        End Set
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''the below properties are flags for which components of the metadata need to be compaired
    ''these are not optional instance metadata descriptors.

    Public Property CompairPartialToFull As Boolean
        Get
            Return bCompairPartialToFull
        End Get
        Set(value As Boolean)
            bCompairPartialToFull = value
        End Set
    End Property

    Public Property CompairGeneralOrientations As Boolean
        Get
            Return bCompairGeneralOrientations
        End Get
        Set(value As Boolean)
            bCompairGeneralOrientations = value
        End Set
    End Property

    Public Property CompairStartEndRadiusComponents As Boolean
        Get
            Return bCompairStartEndRadiusComponents
        End Get
        Set(value As Boolean)
            bCompairStartEndRadiusComponents = value
        End Set
    End Property

    Public Property CompairComponentLocationCounts As Boolean
        Get
            Return bCompairComponentLocationCounts
        End Get
        Set(value As Boolean)
            bCompairComponentLocationCounts = value
        End Set
    End Property

    Public Property CompairSharedCommonBrabeRen As Boolean
        Get
            Return bCompairSharedCommonBrabeRen
        End Get
        Set(value As Boolean)
            bCompairSharedCommonBrabeRen = value
        End Set
    End Property

    Public Property CompairParallelComponents As Boolean
        Get
            Return bCompairParallelComponents
        End Get
        Set(value As Boolean)
            bCompairParallelComponents = value
        End Set
    End Property

    Public Property CompairSameRadii As Boolean
        Get
            Return bCompairSameRadii
        End Get
        Set(value As Boolean)
            bCompairSameRadii = value
        End Set
    End Property

    Public Property CompairIsConvex As Boolean
        Get
            Return bCompairIsConvex
        End Get
        Set(value As Boolean)
            bCompairIsConvex = value
        End Set
    End Property

    Public Property CompairVerticalScanlineEquality As Boolean
        Get
            Return bCompairVerticalScanlineEquality
        End Get
        Set(value As Boolean)
            bCompairVerticalScanlineEquality = value
        End Set
    End Property

    Public Property CompairPositiveNegativeSlopedXLineCount As Boolean
        Get
            Return bCompairPositiveNegativeSlopedXLineCount
        End Get
        Set(value As Boolean)
            bCompairPositiveNegativeSlopedXLineCount = value
        End Set
    End Property

    Public Property CompairPositiveNegativeSlopedYLineCount As Boolean
        Get
            Return bCompairPositiveNegativeSlopedYLineCount
        End Get
        Set(value As Boolean)
            bCompairPositiveNegativeSlopedYLineCount = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds a new set of template instances for the standard shapes on each call, so a caller may
    ''' change the returned objects without affecting later calls. Any count a template leaves unset
    ''' stays 0 and is still compared by DoesMetadataMatch; the Rectangle template therefore also
    ''' demands zero sloped lines and zero radii. Dictionary.Add throws if a key is added twice, so
    ''' each ExtendedShapes value may appear only once.
    ''' </summary>
    Public Shared Function GetStandardExtendedShapesMetadataDictionary() As Dictionary(Of ExtendedShapes, TwoDimensionalShapeMetadata)

        Dim oReturn As New Dictionary(Of ExtendedShapes, TwoDimensionalShapeMetadata)

        Dim oRectangleMetadata As New TwoDimensionalShapeMetadata
        With oRectangleMetadata
            .LineCount = 4
            .StraightLineCount = 4
            .HorizontalLineCount = 2
            .VerticalLineCount = 2
        End With
        oReturn.Add(ExtendedShapes.Rectangle, oRectangleMetadata)

        ' Four sloped lines with no slope-direction check. With the other groups off, any outline
        ' of four straight sides that has no vertical or horizontal side and no radius matches
        ' this template.
        Dim oDiamondMetadata As New TwoDimensionalShapeMetadata
        With oDiamondMetadata
            .LineCount = 4
            .StraightLineCount = 4
            .SlopedLineCount = 4
        End With
        oReturn.Add(ExtendedShapes.Diamond, oDiamondMetadata)

        Dim oRightTriangleMetadata As New TwoDimensionalShapeMetadata
        With oRightTriangleMetadata
            .LineCount = 3
            .StraightLineCount = 3
            .HorizontalLineCount = 1
            .VerticalLineCount = 1
            .SlopedLineCount = 1
            ' Only the X slope tallies are checked, and NegativeXSlopedLineCount must stay 0. The
            ' one sloped line needs a direction in [0, π/2), or one that falls to the last
            ' quadrant branch, because only those add to PositiveX. A hypotenuse drawn with a
            ' direction between π/2 and 3π/2 fails this template.
            .CompairPositiveNegativeSlopedXLineCount = True
            .PositiveXSlopedLineCount = 1
        End With
        oReturn.Add(ExtendedShapes.RightTriangle, oRightTriangleMetadata)

        Dim oExtendedRightTriangleMetadata As New TwoDimensionalShapeMetadata
        With oExtendedRightTriangleMetadata
            .LineCount = 4
            .StraightLineCount = 4
            .HorizontalLineCount = 1
            .VerticalLineCount = 2
            .SlopedLineCount = 1
            ' Same slope rule as RightTriangle, with one extra vertical side.
            .CompairPositiveNegativeSlopedXLineCount = True
            .PositiveXSlopedLineCount = 1
        End With
        oReturn.Add(ExtendedShapes.ExtendedRightTriangle, oExtendedRightTriangleMetadata)

        Dim oIsoscelesTriangleMetadata As New TwoDimensionalShapeMetadata
        With oIsoscelesTriangleMetadata
            .LineCount = 3
            .StraightLineCount = 3
            .HorizontalLineCount = 1
            .SlopedLineCount = 2
            ' Location tallies are checked because this template sets the flag. DoesMetadataMatch
            ' walks the dictionary of the instance it is called on. When generated data is the
            ' caller, each of its locations must appear here with the same count, so a shape with
            ' any other location, such as LeftSide, fails.
            .CompairComponentLocationCounts = True
            .ComponentLocationCounts.Add(ComponentLocations.LeftHead, 1)
            .ComponentLocationCounts.Add(ComponentLocations.RightHead, 1)
            .ComponentLocationCounts.Add(ComponentLocations.Sill, 1)
        End With
        oReturn.Add(ExtendedShapes.IsoscelesTriangle, oIsoscelesTriangleMetadata)

        Dim oExtendedIsoscelesTriangleMetadata As New TwoDimensionalShapeMetadata
        With oExtendedIsoscelesTriangleMetadata
            .LineCount = 5
            .StraightLineCount = 5
            .HorizontalLineCount = 1
            .VerticalLineCount = 2
            .SlopedLineCount = 2
            .CompairComponentLocationCounts = True
            .ComponentLocationCounts.Add(ComponentLocations.LeftSide, 1)
            .ComponentLocationCounts.Add(ComponentLocations.LeftHead, 1)
            .ComponentLocationCounts.Add(ComponentLocations.RightHead, 1)
            .ComponentLocationCounts.Add(ComponentLocations.RightSide, 1)
            .ComponentLocationCounts.Add(ComponentLocations.Sill, 1)
            ' Both scanline spans must agree and the convexity flag must come out False. IsConvex
            ' is set True as soon as any neighbouring pair's test line midpoint gives an even
            ' crossing number.
            .CompairVerticalScanlineEquality = True
            .VerticalScanlinesEqual = True
            .CompairIsConvex = True
            .IsConvex = False
        End With
        oReturn.Add(ExtendedShapes.ExtendedIsoscelesTriangle, oExtendedIsoscelesTriangleMetadata)

        ' ClippedCorner is the rectangle's counts plus one sloped line, and DoubleClippedCorner
        ' plus two.
        Dim oClippedCornerMetadata As New TwoDimensionalShapeMetadata
        With oClippedCornerMetadata
            .LineCount = 5
            .StraightLineCount = 5
            .HorizontalLineCount = 2
            .VerticalLineCount = 2
            .SlopedLineCount = 1
        End With
        oReturn.Add(ExtendedShapes.ClippedCorner, oClippedCornerMetadata)

        Dim oDoubleClippedCornerMetadata As New TwoDimensionalShapeMetadata
        With oDoubleClippedCornerMetadata
            .LineCount = 6
            .StraightLineCount = 6
            .HorizontalLineCount = 2
            .VerticalLineCount = 2
            .SlopedLineCount = 2
        End With
        oReturn.Add(ExtendedShapes.DoubleClippedCorner, oDoubleClippedCornerMetadata)

        ' Hexagon differs from Diamond only by its two horizontal sides, and Octagon adds two
        ' vertical sides to the hexagon's counts.
        Dim oHexagonMetadata As New TwoDimensionalShapeMetadata
        With oHexagonMetadata
            .LineCount = 6
            .StraightLineCount = 6
            .HorizontalLineCount = 2
            .SlopedLineCount = 4
        End With
        oReturn.Add(ExtendedShapes.Hexagon, oHexagonMetadata)

        Dim oOctagonMetadata As New TwoDimensionalShapeMetadata
        With oOctagonMetadata
            .LineCount = 8
            .StraightLineCount = 8
            .HorizontalLineCount = 2
            .VerticalLineCount = 2
            .SlopedLineCount = 4
        End With
        oReturn.Add(ExtendedShapes.Octagon, oOctagonMetadata)

        Dim oHalfRoundMetadata As New TwoDimensionalShapeMetadata
        With oHalfRoundMetadata
            .LineCount = 2
            .StraightLineCount = 1
            .RadiusLineCount = 1
            .HorizontalLineCount = 1
            ' The single arc must classify as a full arch, with each end within 0.001 of 0 or π.
            ' It must also have a negative sweep.
            .FullArchCount = 1
            .CounterClockwiseRadiusLines = 1
        End With
        oReturn.Add(ExtendedShapes.HalfRound, oHalfRoundMetadata)

        Dim oExtendedHalfRoundMetadata As New TwoDimensionalShapeMetadata
        With oExtendedHalfRoundMetadata
            .LineCount = 4
            .StraightLineCount = 3
            .RadiusLineCount = 1
            .HorizontalLineCount = 1
            .VerticalLineCount = 2
            .FullArchCount = 1
            .CounterClockwiseRadiusLines = 1
        End With
        oReturn.Add(ExtendedShapes.ExtendedHalfRound, oExtendedHalfRoundMetadata)

        Dim oEyebrowMetadata As New TwoDimensionalShapeMetadata
        With oEyebrowMetadata
            .LineCount = 2
            .StraightLineCount = 1
            .RadiusLineCount = 1
            .HorizontalLineCount = 1
            ' Same as HalfRound, except the arc must be a partial arch: its ends are equally far
            ' from π/2 but neither is at 0 or π, as with π/6 and 5π/6.
            .PartialArchCount = 1
            .CounterClockwiseRadiusLines = 1
        End With
        oReturn.Add(ExtendedShapes.Eyebrow, oEyebrowMetadata)

        Dim oExtendedEyebrowMetadata As New TwoDimensionalShapeMetadata
        With oExtendedEyebrowMetadata
            .LineCount = 4
            .StraightLineCount = 3
            .RadiusLineCount = 1
            .HorizontalLineCount = 1
            .VerticalLineCount = 2
            .PartialArchCount = 1
            .CounterClockwiseRadiusLines = 1
        End With
        oReturn.Add(ExtendedShapes.ExtendedEyebrow, oExtendedEyebrowMetadata)

        Dim oQuarterRoundMetadata As New TwoDimensionalShapeMetadata
        With oQuarterRoundMetadata
            .LineCount = 3
            .StraightLineCount = 2
            .RadiusLineCount = 1
            .HorizontalLineCount = 1
            .VerticalLineCount = 1
            ' The arc must be a full quarter arch. For example, start 0 and end π/2 lie π/2 and 0
            ' away from π/2; those differ, and one of them equals π/2.
            .FullQuarterArchCount = 1
            .CounterClockwiseRadiusLines = 1
        End With
        oReturn.Add(ExtendedShapes.QuarterRound, oQuarterRoundMetadata)

        Dim oExtendedQuarterRoundMetadata As New TwoDimensionalShapeMetadata
        With oExtendedQuarterRoundMetadata
            .LineCount = 4
            .StraightLineCount = 3
            .RadiusLineCount = 1
            .HorizontalLineCount = 1
            .VerticalLineCount = 2
            .FullQuarterArchCount = 1
            .CounterClockwiseRadiusLines = 1
        End With
        oReturn.Add(ExtendedShapes.ExtendedQuarterRound, oExtendedQuarterRoundMetadata)

        Dim oQuarterEyebrowMetadata As New TwoDimensionalShapeMetadata
        With oQuarterEyebrowMetadata
            .LineCount = 3
            .StraightLineCount = 2
            .RadiusLineCount = 1
            .HorizontalLineCount = 1
            .VerticalLineCount = 1
            ' The arc must be a partial quarter arch. For example, start π/3 and end π/2 lie π/6
            ' and 0 away from π/2; those differ, and neither is π/2.
            .PartialQuarterArchCount = 1
            .CounterClockwiseRadiusLines = 1
        End With
        oReturn.Add(ExtendedShapes.QuarterEyebrow, oQuarterEyebrowMetadata)

        Dim oGothicEyebrowMetadata As New TwoDimensionalShapeMetadata
        With oGothicEyebrowMetadata
            .LineCount = 3
            .StraightLineCount = 1
            .RadiusLineCount = 2
            .HorizontalLineCount = 1
            ' Two counter-clockwise arcs. Because CompairPartialToFull is True, both must classify
            ' exactly as partial quarter arches and not as full ones.
            .PartialQuarterArchCount = 2
            .CounterClockwiseRadiusLines = 2
        End With
        oReturn.Add(ExtendedShapes.GothicEyebrow, oGothicEyebrowMetadata)

        Dim oExtendedGothicEyebrowMetadata As New TwoDimensionalShapeMetadata
        With oExtendedGothicEyebrowMetadata
            .LineCount = 5
            .StraightLineCount = 3
            .RadiusLineCount = 2
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialQuarterArchCount = 2
            .CounterClockwiseRadiusLines = 2
        End With
        oReturn.Add(ExtendedShapes.ExtendedGothicEyebrow, oExtendedGothicEyebrowMetadata)

        Dim oFullCircleMetadata As New TwoDimensionalShapeMetadata
        With oFullCircleMetadata
            ' No arch count is set here. An arc that spans both halves, such as 0 to 2π, fails
            ' both half-range tests in GenerateMetadataInformation and adds to no arch tally.
            .LineCount = 1
            .RadiusLineCount = 1
            .CounterClockwiseRadiusLines = 1
        End With
        oReturn.Add(ExtendedShapes.FullCircle, oFullCircleMetadata)

        Return oReturn

    End Function

    ''' <summary>
    ''' Builds the rail template set fresh on each call. Most of these templates set
    ''' CompairPartialToFull False, which asks DoesMetadataMatch to compare the full and partial
    ''' arches of a family as one sum. That relaxation only holds when the other instance also has
    ''' the flag False, and new instances start with it True.
    ''' </summary>
    Public Shared Function GetSnRRailExtendedShapesMetadataDictionary() As Dictionary(Of ExtendedShapes, TwoDimensionalShapeMetadata)

        Dim oReturn As New Dictionary(Of ExtendedShapes, TwoDimensionalShapeMetadata)

        Dim oStandardRectMetadata As New TwoDimensionalShapeMetadata
        With oStandardRectMetadata
            .LineCount = 4
            .StraightLineCount = 4
            .HorizontalLineCount = 2
            .VerticalLineCount = 2
            ' Orientation is compared but left at NotSpecified. This template therefore matches
            ' only rectangles whose bounding width and height agree within 0.001.
            .CompairGeneralOrientations = True
        End With
        oReturn.Add(ExtendedShapes.StandardRect, oStandardRectMetadata)

        Dim oStandardVerticalRectMetadata As New TwoDimensionalShapeMetadata
        With oStandardVerticalRectMetadata
            .LineCount = 4
            .StraightLineCount = 4
            .HorizontalLineCount = 2
            .VerticalLineCount = 2
            ' Vertical requires the bounding height to exceed the width by at least 0.001; the
            ' horizontal template below needs the reverse.
            .GeneralOrientation = GeneralOrientations.Vertical
            .CompairGeneralOrientations = True
        End With
        oReturn.Add(ExtendedShapes.StandardVerticalRect, oStandardVerticalRectMetadata)

        Dim oStandardHorizontalRectMetadata As New TwoDimensionalShapeMetadata
        With oStandardHorizontalRectMetadata
            .LineCount = 4
            .StraightLineCount = 4
            .HorizontalLineCount = 2
            .VerticalLineCount = 2
            .GeneralOrientation = GeneralOrientations.Horizontal
            .CompairGeneralOrientations = True
        End With
        oReturn.Add(ExtendedShapes.StandardHorizontalRect, oStandardHorizontalRectMetadata)

        Dim oArchOutArchInMetadata As New TwoDimensionalShapeMetadata
        With oArchOutArchInMetadata
            .LineCount = 4
            .StraightLineCount = 2
            .RadiusLineCount = 2
            .VerticalLineCount = 2
            .PartialArchCount = 2
            .ClockwiseRadiusLines = 1
            .CounterClockwiseRadiusLines = 1
            .CompairPartialToFull = False
            ' Two radii that share a BrabeRen but have different Radius values form one pair,
            ' which is counted from both sides to give the 2 required here.
            .ParallelRadiusComponents = 2
            .CompairParallelComponents = True
        End With
        oReturn.Add(ExtendedShapes.ArchOutArchIn, oArchOutArchInMetadata)

        Dim oArchOutRectInMetadata As New TwoDimensionalShapeMetadata
        With oArchOutRectInMetadata
            .LineCount = 4
            .StraightLineCount = 3
            .RadiusLineCount = 1
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialArchCount = 1
            ' The single partial arch must be counter-clockwise. That is the only thing that
            ' separates this template from RectOutArchIn, whose identical counts demand a
            ' clockwise arc.
            .CounterClockwiseRadiusLines = 1
            .CompairPartialToFull = False
        End With
        oReturn.Add(ExtendedShapes.ArchOutRectIn, oArchOutRectInMetadata)

        Dim oRectOutArchInMetadata As New TwoDimensionalShapeMetadata
        With oRectOutArchInMetadata
            .LineCount = 4
            .StraightLineCount = 3
            .RadiusLineCount = 1
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialArchCount = 1
            .ClockwiseRadiusLines = 1
            .CompairPartialToFull = False
        End With
        oReturn.Add(ExtendedShapes.RectOutArchIn, oRectOutArchInMetadata)

        Dim oInvArchOutInvArchInMetadata As New TwoDimensionalShapeMetadata
        With oInvArchOutInvArchInMetadata
            .LineCount = 4
            .StraightLineCount = 2
            .RadiusLineCount = 2
            .VerticalLineCount = 2
            .PartialInverseArchCount = 2
            .ClockwiseRadiusLines = 1
            .CounterClockwiseRadiusLines = 1
            .CompairPartialToFull = False
            .ParallelRadiusComponents = 2
            .CompairParallelComponents = True
        End With
        oReturn.Add(ExtendedShapes.InvArchOutInvArchIn, oInvArchOutInvArchInMetadata)

        Dim oInvArchOutRectInMetadata As New TwoDimensionalShapeMetadata
        With oInvArchOutRectInMetadata
            .LineCount = 4
            .StraightLineCount = 3
            .RadiusLineCount = 1
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialInverseArchCount = 1
            ' InvArchOutRectIn needs a clockwise inverse arc, and RectOutInvArchIn needs a
            ' counter-clockwise one; their counts are otherwise the same.
            .ClockwiseRadiusLines = 1
            .CompairPartialToFull = False
        End With
        oReturn.Add(ExtendedShapes.InvArchOutRectIn, oInvArchOutRectInMetadata)

        Dim oRectOutInvArchInMetadata As New TwoDimensionalShapeMetadata
        With oRectOutInvArchInMetadata
            .LineCount = 4
            .StraightLineCount = 3
            .RadiusLineCount = 1
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialInverseArchCount = 1
            .CounterClockwiseRadiusLines = 1
            .CompairPartialToFull = False
        End With
        oReturn.Add(ExtendedShapes.RectOutInvArchIn, oRectOutInvArchInMetadata)

        Dim oArchOutInvArchInMetadata As New TwoDimensionalShapeMetadata
        With oArchOutInvArchInMetadata
            .LineCount = 4
            .StraightLineCount = 2
            .RadiusLineCount = 2
            .VerticalLineCount = 2
            .PartialArchCount = 1
            .PartialInverseArchCount = 1
            .CounterClockwiseRadiusLines = 2
            .CompairPartialToFull = False
            ' The BrabeRen check must come out False and the radii check True. The two arcs need
            ' equal Radius values, and centres that differ by at least 0.001 on some axis.
            .RadiiShareCommonBrabeRen = False
            .CompairSharedCommonBrabeRen = True
            .AllRadiiSame = True
            .CompairSameRadii = True
        End With
        oReturn.Add(ExtendedShapes.ArchOutInvArchIn, oArchOutInvArchInMetadata)

        Dim oOgeeOutOgeeInMetadata As New TwoDimensionalShapeMetadata
        With oOgeeOutOgeeInMetadata
            .LineCount = 8
            .StraightLineCount = 2
            .RadiusLineCount = 6
            .VerticalLineCount = 2
            .PartialArchCount = 2
            .PartialInverseQuarterArchCount = 4
            .ClockwiseRadiusLines = 3
            .CounterClockwiseRadiusLines = 3
            .CompairPartialToFull = False
            ' Four of the six radii must start or end on a multiple of π/2, and all six must share
            ' one Radius value. The arc kinds are summed per family because CompairPartialToFull
            ' is False.
            .RadiusComponentStartEndAtQuarterCount = 4
            .CompairStartEndRadiusComponents = True
            .AllRadiiSame = True
            .CompairSameRadii = True
        End With
        oReturn.Add(ExtendedShapes.OgeeOutOgeeIn, oOgeeOutOgeeInMetadata)

        Dim oOgeeOutRectInMetadata As New TwoDimensionalShapeMetadata
        With oOgeeOutRectInMetadata
            .LineCount = 6
            .StraightLineCount = 3
            .RadiusLineCount = 3
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialArchCount = 1
            .PartialInverseQuarterArchCount = 2
            .ClockwiseRadiusLines = 2
            .CounterClockwiseRadiusLines = 1
            .CompairPartialToFull = False
            .RadiusComponentStartEndAtQuarterCount = 2
            .CompairStartEndRadiusComponents = True
            .AllRadiiSame = True
            .CompairSameRadii = True
        End With
        oReturn.Add(ExtendedShapes.OgeeOutRectIn, oOgeeOutRectInMetadata)

        Dim oRectOutOgeeInMetadata As New TwoDimensionalShapeMetadata
        With oRectOutOgeeInMetadata
            .LineCount = 6
            .StraightLineCount = 3
            .RadiusLineCount = 3
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialArchCount = 1
            .PartialInverseQuarterArchCount = 2
            .ClockwiseRadiusLines = 1
            .CounterClockwiseRadiusLines = 2
            .CompairPartialToFull = False
            .RadiusComponentStartEndAtQuarterCount = 2
            .CompairStartEndRadiusComponents = True
            .AllRadiiSame = True
            .CompairSameRadii = True
        End With
        oReturn.Add(ExtendedShapes.RectOutOgeeIn, oRectOutOgeeInMetadata)

        Dim oInvOgeeOutInvOgeeMetadata As New TwoDimensionalShapeMetadata
        With oInvOgeeOutInvOgeeMetadata
            .LineCount = 8
            .StraightLineCount = 2
            .RadiusLineCount = 6
            .VerticalLineCount = 2
            .PartialInverseArchCount = 2
            .PartialQuarterArchCount = 4
            .ClockwiseRadiusLines = 3
            .CounterClockwiseRadiusLines = 3
            .CompairPartialToFull = False
            .RadiusComponentStartEndAtQuarterCount = 4
            .CompairStartEndRadiusComponents = True
            .AllRadiiSame = True
            .CompairSameRadii = True
        End With
        oReturn.Add(ExtendedShapes.InvOgeeOutInvOgeeIn, oInvOgeeOutInvOgeeMetadata)

        Dim oInvOgeeOutRectInMetadata As New TwoDimensionalShapeMetadata
        With oInvOgeeOutRectInMetadata
            .LineCount = 6
            .StraightLineCount = 3
            .RadiusLineCount = 3
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialInverseArchCount = 1
            .PartialQuarterArchCount = 2
            .ClockwiseRadiusLines = 1
            .CounterClockwiseRadiusLines = 2
            .CompairPartialToFull = False
            .RadiusComponentStartEndAtQuarterCount = 2
            .CompairStartEndRadiusComponents = True
            .AllRadiiSame = True
            .CompairSameRadii = True
        End With
        oReturn.Add(ExtendedShapes.InvOgeeOutRectIn, oInvOgeeOutRectInMetadata)

        Dim oRectOutInvOgeeInMetadata As New TwoDimensionalShapeMetadata
        With oRectOutInvOgeeInMetadata
            .LineCount = 6
            .StraightLineCount = 3
            .RadiusLineCount = 3
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialInverseArchCount = 1
            .PartialQuarterArchCount = 2
            .ClockwiseRadiusLines = 2
            .CounterClockwiseRadiusLines = 1
            .CompairPartialToFull = False
            .RadiusComponentStartEndAtQuarterCount = 2
            .CompairStartEndRadiusComponents = True
            .AllRadiiSame = True
            .CompairSameRadii = True
        End With
        oReturn.Add(ExtendedShapes.RectOutInvOgeeIn, oRectOutInvOgeeInMetadata)

        Dim oOgeeOutInvOgeeInMetadata As New TwoDimensionalShapeMetadata
        With oOgeeOutInvOgeeInMetadata
            .LineCount = 8
            .StraightLineCount = 2
            .RadiusLineCount = 6
            .VerticalLineCount = 2
            .PartialArchCount = 1
            .PartialInverseArchCount = 1
            .PartialQuarterArchCount = 2
            .PartialInverseQuarterArchCount = 2
            .ClockwiseRadiusLines = 4
            .CounterClockwiseRadiusLines = 2
            .CompairPartialToFull = False
            .RadiusComponentStartEndAtQuarterCount = 4
            .CompairStartEndRadiusComponents = True
            .AllRadiiSame = True
            .CompairSameRadii = True
        End With
        oReturn.Add(ExtendedShapes.OgeeOutInvOgeeIn, oOgeeOutInvOgeeInMetadata)

        Dim oInvOgeeOutOgeeInMetadata As New TwoDimensionalShapeMetadata
        With oInvOgeeOutOgeeInMetadata
            .LineCount = 8
            .StraightLineCount = 2
            .RadiusLineCount = 6
            .VerticalLineCount = 2
            .PartialArchCount = 1
            .PartialInverseArchCount = 1
            .PartialQuarterArchCount = 2
            .PartialInverseQuarterArchCount = 2
            .ClockwiseRadiusLines = 2
            .CounterClockwiseRadiusLines = 4
            .CompairPartialToFull = False
            .RadiusComponentStartEndAtQuarterCount = 4
            .CompairStartEndRadiusComponents = True
            .AllRadiiSame = True
            .CompairSameRadii = True
        End With
        oReturn.Add(ExtendedShapes.InvOgeeOutOgeeIn, oInvOgeeOutOgeeInMetadata)

        Dim oFrenchOgeeOutFrenchOgeeInMetadata As New TwoDimensionalShapeMetadata
        With oFrenchOgeeOutFrenchOgeeInMetadata
            .LineCount = 6
            .StraightLineCount = 2
            .RadiusLineCount = 4
            .VerticalLineCount = 2
            .PartialArchCount = 2
            .PartialInverseArchCount = 2
            .ClockwiseRadiusLines = 2
            .CounterClockwiseRadiusLines = 2
            .CompairPartialToFull = False
            ' There are no quarter-angle or radius checks here. Instead, every scanline that
            ' crosses the outline twice, at one third and at two thirds of the width, must span
            ' the same height.
            .CompairVerticalScanlineEquality = True
            .VerticalScanlinesEqual = True
        End With
        oReturn.Add(ExtendedShapes.FrenchOgeeOutFrenchOgeeIn, oFrenchOgeeOutFrenchOgeeInMetadata)

        Dim oFrenchOgeeOutRectInMetadata As New TwoDimensionalShapeMetadata
        With oFrenchOgeeOutRectInMetadata
            .LineCount = 5
            .StraightLineCount = 3
            .RadiusLineCount = 2
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialArchCount = 1
            .PartialInverseArchCount = 1
            .ClockwiseRadiusLines = 1
            .CounterClockwiseRadiusLines = 1
            .CompairPartialToFull = False
            ' The location tallies tell this template apart from RectOutFrenchOgeeIn. That
            ' template has the same counts, but one Head and two Sill components instead of two
            ' Head and one Sill.
            .ComponentLocationCounts.Add(ComponentLocations.LeftSide, 1)
            .ComponentLocationCounts.Add(ComponentLocations.RightSide, 1)
            .ComponentLocationCounts.Add(ComponentLocations.Head, 2)
            .ComponentLocationCounts.Add(ComponentLocations.Sill, 1)
            .CompairComponentLocationCounts = True
        End With
        oReturn.Add(ExtendedShapes.FrenchOgeeOutRectIn, oFrenchOgeeOutRectInMetadata)

        Dim oRectOutFrenchOgeeInMetadata As New TwoDimensionalShapeMetadata
        With oRectOutFrenchOgeeInMetadata
            .LineCount = 5
            .StraightLineCount = 3
            .RadiusLineCount = 2
            .VerticalLineCount = 2
            .HorizontalLineCount = 1
            .PartialArchCount = 1
            .PartialInverseArchCount = 1
            .ClockwiseRadiusLines = 1
            .CounterClockwiseRadiusLines = 1
            .CompairPartialToFull = False
            .ComponentLocationCounts.Add(ComponentLocations.LeftSide, 1)
            .ComponentLocationCounts.Add(ComponentLocations.RightSide, 1)
            .ComponentLocationCounts.Add(ComponentLocations.Head, 1)
            .ComponentLocationCounts.Add(ComponentLocations.Sill, 2)
            .CompairComponentLocationCounts = True
        End With
        oReturn.Add(ExtendedShapes.RectOutFrenchOgeeIn, oRectOutFrenchOgeeInMetadata)

        Dim oBulletRailMetadata As New TwoDimensionalShapeMetadata
        With oBulletRailMetadata
            .LineCount = 8
            .StraightLineCount = 6
            .RadiusLineCount = 2
            .VerticalLineCount = 2
            .HorizontalLineCount = 4
            .PartialArchCount = 1
            .PartialInverseArchCount = 1
            .CounterClockwiseRadiusLines = 2
            .CompairPartialToFull = False
        End With
        oReturn.Add(ExtendedShapes.BulletRail, oBulletRailMetadata)

        Dim oTrueCircleRailMetadata As New TwoDimensionalShapeMetadata
        With oTrueCircleRailMetadata
            .LineCount = 4
            .StraightLineCount = 2
            .RadiusLineCount = 2
            .VerticalLineCount = 2
            .PartialArchCount = 1
            .PartialInverseArchCount = 1
            .CounterClockwiseRadiusLines = 2
            .CompairPartialToFull = False
            ' Unlike ArchOutInvArchIn, both arcs here must share one BrabeRen within 0.001. The
            ' radii check is off, so their Radius values may differ.
            .RadiiShareCommonBrabeRen = True
            .CompairSharedCommonBrabeRen = True
        End With
        oReturn.Add(ExtendedShapes.TrueCircleRail, oTrueCircleRailMetadata)

        Dim oPeakedOutInvPeakedInMetadata As New TwoDimensionalShapeMetadata
        With oPeakedOutInvPeakedInMetadata
            .LineCount = 6
            .StraightLineCount = 6
            .VerticalLineCount = 2
            .SlopedLineCount = 4
            ' Six straight lines with no horizontal ones, and the convexity flag must come out
            ' False.
            .CompairIsConvex = True
            .IsConvex = False
        End With
        oReturn.Add(ExtendedShapes.PeakedOutInvPeakedIn, oPeakedOutInvPeakedInMetadata)

        Dim oArchDefRectOutArchDefRectInMetadata As New TwoDimensionalShapeMetadata
        With oArchDefRectOutArchDefRectInMetadata
            .LineCount = 8
            .StraightLineCount = 6
            .RadiusLineCount = 2
            .HorizontalLineCount = 4
            .VerticalLineCount = 2
            .PartialArchCount = 2
            .ClockwiseRadiusLines = 1
            .CounterClockwiseRadiusLines = 1
            .CompairPartialToFull = False
            ' ParallelRadiusComponents is set without CompairParallelComponents. This value only
            ' takes part when the other instance being compared has that flag True.
            .ParallelRadiusComponents = 2
        End With
        oReturn.Add(ExtendedShapes.ArchDefRectOutArchDefRectIn, oArchDefRectOutArchDefRectInMetadata)

        Return oReturn

    End Function

    ''' <summary>
    ''' Builds metadata for one drawing. For each component it also makes an inner pass over all
    ''' components, so the pairwise work grows with the square of the component count. Each
    ''' component adds to the bounding extremes, to the line or radius tallies and to the location
    ''' tally. After the loop the bounds give a width and a height, which drive the scanline test
    ''' and the orientation. SourceADP and its component list must not be Nothing.
    ''' </summary>
    Public Shared Function GenerateMetadataInformation(ByVal SourceADP As AAdvacnedDrawingParametric) As TwoDimensionalShapeMetadata

        ' A fresh instance, so every count starts at 0, every flag at its default and
        ' VerticalScanlineTestCount at 2.
        Dim oReturn As New TwoDimensionalShapeMetadata

        ' Smallest and largest X and Y seen across all components. They start at the opposite
        ' extremes so that the first coordinate seen replaces them. With no line or radius
        ' components they keep those starting values.
        Dim dMinorComponentMidPointX As Double = Double.MaxValue
        Dim dMinorComponentMidPointY As Double = Double.MaxValue
        Dim dMajorComponentMidPointX As Double = Double.MinValue
        Dim dMajorComponentMidPointY As Double = Double.MinValue

        ' Bounding width and height, set after the loop. They stay Double.MinValue when no bounds
        ' were found.
        Dim dMinorXAxisComponentLocation As Double = Double.MinValue
        Dim dMinorYAxisComponentLocation As Double = Double.MinValue
        ' Reference BrabeRen for the shared-centre test. The first radius met stores its own
        ' BrabeRen here.
        Dim oCommonBrabeRenRadii As PointD = PointD.Empty

        ' Every component counts toward LineCount, whatever its type. Only the Line and Radius
        ' types feed the other tallies and the bounds.
        For Each oComponent As IComponent In SourceADP.Components

            ''set the metadata line count
            oReturn.LineCount += 1

            Select Case oComponent.ComponentType

                Case ComponentTypes.Line

                    Dim oLineComponent As LineComponent = CType(oComponent, LineComponent)

                    ' A straight line contributes both of its endpoints to the bounds.
                    If oComponent.StartPoint.X < dMinorComponentMidPointX Then dMinorComponentMidPointX = oComponent.StartPoint.X
                    If oComponent.EndPoint.X < dMinorComponentMidPointX Then dMinorComponentMidPointX = oComponent.EndPoint.X
                    If oComponent.StartPoint.Y < dMinorComponentMidPointY Then dMinorComponentMidPointY = oComponent.StartPoint.Y
                    If oComponent.EndPoint.Y < dMinorComponentMidPointY Then dMinorComponentMidPointY = oComponent.EndPoint.Y

                    If oComponent.StartPoint.X > dMajorComponentMidPointX Then dMajorComponentMidPointX = oComponent.StartPoint.X
                    If oComponent.EndPoint.X > dMajorComponentMidPointX Then dMajorComponentMidPointX = oComponent.EndPoint.X
                    If oComponent.StartPoint.Y > dMajorComponentMidPointY Then dMajorComponentMidPointY = oComponent.StartPoint.Y
                    If oComponent.EndPoint.Y > dMajorComponentMidPointY Then dMajorComponentMidPointY = oComponent.EndPoint.Y

                Case ComponentTypes.Radius

                    Dim oRadiusComponent As RadiusComponent = CType(oComponent, RadiusComponent)

                    ' A radius contributes the box returned by GetRadiusBox: Left and Right to X,
                    ' and Bottom and Top to Y. The box counts toward the bounds rather than only
                    ' the arc's endpoints.
                    Dim oRadiusRectangle As RectangleF = oRadiusComponent.GetRadiusBox()

                    If oRadiusRectangle.Left < dMinorComponentMidPointX Then dMinorComponentMidPointX = oRadiusRectangle.Left
                    If oRadiusRectangle.Bottom < dMinorComponentMidPointY Then dMinorComponentMidPointY = oRadiusRectangle.Bottom

                    If oRadiusRectangle.Right > dMajorComponentMidPointX Then dMajorComponentMidPointX = oRadiusRectangle.Right
                    If oRadiusRectangle.Top > dMajorComponentMidPointY Then dMajorComponentMidPointY = oRadiusRectangle.Top

            End Select

            ' A second Select over the same component, this time to classify it.
            Select Case oComponent.ComponentType

                Case ComponentTypes.Line

                    oReturn.StraightLineCount += 1

                    ' X is tested first, so a line whose endpoints match within 0.001 on both axes
                    ' counts as vertical. Example: (2, 0) to (2.0005, 5) is vertical, (0, 3) to
                    ' (4, 3) is horizontal, and anything else is sloped.
                    If Math.Abs(oComponent.StartPoint.X - oComponent.EndPoint.X) < 0.001 Then
                        oReturn.VerticalLineCount += 1
                    ElseIf Math.Abs(oComponent.StartPoint.Y - oComponent.EndPoint.Y) < 0.001 Then
                        oReturn.HorizontalLineCount += 1
                    Else
                        oReturn.SlopedLineCount += 1
                        ' Direction is compared against π/2, π and 3π/2 to pick a quadrant.
                        ' Example: π/4 adds to PositiveX and PositiveY, and 5π/4 adds to NegativeX
                        ' and NegativeY. Any direction at or beyond 3π/2, or below 0, falls to the
                        ' last branch and counts as positive X and negative Y.
                        Dim oLineVector As VectorComponent = CType(oComponent, LineComponent).GetVector()
                        ''positive x, positive y
                        If oLineVector.Direction >= 0 And oLineVector.Direction < (Math.PI / 2) Then
                            oReturn.PositiveXSlopedLineCount += 1
                            oReturn.PositiveYSlopedLineCount += 1
                            ''negative x, positive y
                        ElseIf oLineVector.Direction >= (Math.PI / 2) And oLineVector.Direction < (Math.PI) Then
                            oReturn.NegativeXSlopedLineCount += 1
                            oReturn.PositiveYSlopedLineCount += 1
                            ''negative x, negative y
                        ElseIf oLineVector.Direction >= (Math.PI) And oLineVector.Direction < (Math.PI * 1.5) Then
                            oReturn.NegativeXSlopedLineCount += 1
                            oReturn.NegativeYSlopedLineCount += 1
                            ''positive x, negative y
                        Else
                            oReturn.PositiveXSlopedLineCount += 1
                            oReturn.NegativeYSlopedLineCount += 1
                        End If
                    End If

                Case ComponentTypes.Radius

                    oReturn.RadiusLineCount += 1

                    Dim oRadius As RadiusComponent = CType(oComponent, RadiusComponent)
                    ' Distance of each end angle from the midpoint angle of the half it lies in.
                    ' Both half-range branches below fill these.
                    Dim dStartAngleDistanceFromRightAngle As Double = 0
                    Dim dEndAngleDistanceFromRightAngle As Double = 0

                    ''0 - 180 degrees
                    If (oRadius.StartAngle >= 0 And oRadius.StartAngle <= Math.PI) And (oRadius.EndAngle >= 0 And oRadius.EndAngle <= Math.PI) Then

                        ' Both ends must lie in [0, π] for this branch. Distances are measured
                        ' from π/2, so equal distances mean the arc is symmetric about the top of
                        ' the half circle. For example, start π/6 and end 5π/6 both lie π/3 away,
                        ' giving a partial arch. Start π/6 and end π/2 lie π/3 and 0 away; those
                        ' are unequal and neither is π/2, so it is a partial quarter arch. A full
                        ' arch needs both distances within 0.001 of π/2.
                        Dim dRightAngle As Double = Math.PI / 2
                        ' Example: start 0 and end π/2 give distances π/2 and 0, which differ, and
                        ' one of them equals π/2, so the quarter branch counts a full quarter
                        ' arch. Start 0 and end π give π/2 each, which is a full arch.
                        dStartAngleDistanceFromRightAngle = Math.Abs(dRightAngle - oRadius.StartAngle)
                        dEndAngleDistanceFromRightAngle = Math.Abs(dRightAngle - oRadius.EndAngle)

                        ''check to see if the radius is a full arch, a partial arch or a quarter arch
                        If Math.Abs(dStartAngleDistanceFromRightAngle - dEndAngleDistanceFromRightAngle) < 0.001 Then

                            ''this is a full or partial arch
                            If Math.Abs(dStartAngleDistanceFromRightAngle - (Math.PI / 2)) < 0.001 And Math.Abs(dEndAngleDistanceFromRightAngle - (Math.PI / 2)) < 0.001 Then
                                ''full arch
                                oReturn.FullArchCount += 1
                            Else
                                ''partial arch
                                oReturn.PartialArchCount += 1
                            End If

                        Else

                            ''this is a quarter arch
                            If (Math.Abs(dStartAngleDistanceFromRightAngle - (Math.PI / 2)) < 0.001 Or (Math.Abs(dEndAngleDistanceFromRightAngle - (Math.PI / 2)) < 0.001)) Then
                                ''full quarter arch
                                oReturn.FullQuarterArchCount += 1
                            Else
                                ''partial quarter arch
                                oReturn.PartialQuarterArchCount += 1
                            End If

                        End If

                        ''180 - 360 degrees
                    ElseIf (oRadius.StartAngle >= Math.PI And oRadius.StartAngle <= (Math.PI * 2)) And (oRadius.EndAngle >= Math.PI And oRadius.EndAngle <= (Math.PI * 2)) Then

                        ' Same test mirrored onto the lower half: both ends in [π, 2π],
                        ' and distances are taken from 3π/2. An arc with one end in each half, or
                        ' an angle outside [0, 2π], falls into neither branch and adds to no arch
                        ' count. It still counts as a radius line and still gets a rotation.
                        Dim dInverseRightAngle As Double = (Math.PI * 1.5)
                        dStartAngleDistanceFromRightAngle = Math.Abs(dInverseRightAngle - oRadius.StartAngle)
                        ' Example: start π and end 2π lie π/2 each from 3π/2, a full inverse arch.
                        ' Start 3π/2 and end 2π give 0 and π/2, a full inverse quarter arch. Start
                        ' 5π/4 and end 7π/4 lie π/4 each, a partial inverse arch. An end of
                        ' exactly π with the other end in [0, π] is taken by the upper branch,
                        ' which is tested first.
                        dEndAngleDistanceFromRightAngle = Math.Abs(dInverseRightAngle - oRadius.EndAngle)

                        ''check to see if the radius is a full arch, a partial arch or a quarter arch
                        If Math.Abs(dStartAngleDistanceFromRightAngle - dEndAngleDistanceFromRightAngle) < 0.001 Then

                            ''this is a full or partial arch
                            If Math.Abs(dStartAngleDistanceFromRightAngle - (Math.PI / 2)) < 0.001 And Math.Abs(dEndAngleDistanceFromRightAngle - (Math.PI / 2)) < 0.001 Then
                                ''full arch
                                oReturn.FullInverseArchCount += 1
                            Else
                                ''partial arch
                                oReturn.PartialInverseArchCount += 1
                            End If

                        Else

                            ''this is a quarter arch
                            If (Math.Abs(dStartAngleDistanceFromRightAngle - (Math.PI / 2)) < 0.001 Or (Math.Abs(dEndAngleDistanceFromRightAngle - (Math.PI / 2)) < 0.001)) Then
                                ''full quarter arch
                                oReturn.FullInverseQuarterArchCount += 1
                            Else
                                ''partial quarter arch
                                oReturn.PartialInverseQuarterArchCount += 1
                            End If

                        End If

                    End If

                    ' Every radius lands in exactly one of these two tallies, whether or not it
                    ' matched an arch kind above.
                    If oRadius.SweepAngle < 0 Then
                        oReturn.CounterClockwiseRadiusLines += 1
                    Else
                        oReturn.ClockwiseRadiusLines += 1
                    End If

                    ' The first radius stores its BrabeRen as the reference and sets the flag
                    ' True. Every later radius is compared with that first one, not with the
                    ' radius before it. A difference of 0.001 or more on either axis clears the
                    ' flag.
                    If oCommonBrabeRenRadii = PointD.Empty Then
                        oCommonBrabeRenRadii = oRadius.BrabeRen
                        oReturn.RadiiShareCommonBrabeRen = True
                    Else
                        If Math.Abs(oCommonBrabeRenRadii.X - oRadius.BrabeRen.X) < 0.001 And Math.Abs(oCommonBrabeRenRadii.Y - oRadius.BrabeRen.Y) < 0.001 Then
                            ''ok
                        Else
                            ''failed common center point metadata requirement
                            oReturn.RadiiShareCommonBrabeRen = False
                        End If
                    End If

                    ''this test may not work... no time to test it... not sure if it works...
                    If Math.Abs((oRadius.StartAngle / (Math.PI / 2)) Mod 1) < 0.0001 Or 1 - Math.Abs((oRadius.StartAngle / (Math.PI / 2)) Mod 1) < 0.0001 Then
                        ' Dividing by π/2 turns a quarter-turn angle into a whole number, and Mod
                        ' 1 keeps the fraction, whose sign follows the angle. Example: start π
                        ' gives 2 with fraction 0, so it counts. Start π/3 gives about 0.667, so
                        ' the end angle is tried instead, and an end of 3π/2 gives 3 and counts. A
                        ' fraction within 0.0001 of 1 also counts, which takes in values just
                        ' below a whole number.
                        oReturn.RadiusComponentStartEndAtQuarterCount += 1
                    ElseIf Math.Abs((oRadius.EndAngle / (Math.PI / 2)) Mod 1) < 0.0001 Or 1 - Math.Abs((oRadius.EndAngle / (Math.PI / 2)) Mod 1) < 0.0001 Then
                        oReturn.RadiusComponentStartEndAtQuarterCount += 1
                    End If

            End Select

            ' Tallies the component's location, adding a key with count 1 the first time that
            ' location appears.
            If oReturn.ComponentLocationCounts.ContainsKey(oComponent.ComponentLocation) Then
                ''increment
                oReturn.ComponentLocationCounts(oComponent.ComponentLocation) += 1
            Else
                ''add new
                oReturn.ComponentLocationCounts.Add(oComponent.ComponentLocation, 1)
            End If

            ''test for parallel radius components
            For Each oParallelComponent As IComponent In SourceADP.Components

                ''the components can't be the same component
                If (oComponent Is oParallelComponent) = False Then

                    ' For each other component, three pairwise tests run, and the first two need
                    ' both members to be radii. Every ordered pair is visited, so the pair (A, B)
                    ' is seen again as (B, A).
                    If oComponent.ComponentType = ComponentTypes.Radius And oParallelComponent.ComponentType = ComponentTypes.Radius Then

                        ''if the braberens are the same and the radius' are different...
                        Dim oRadius As RadiusComponent = CType(oComponent, RadiusComponent)
                        Dim oRadiusParallel As RadiusComponent = CType(oParallelComponent, RadiusComponent)

                        ' Example: two arcs centred on the same BrabeRen with Radius 5 and 8 add 1
                        ' as (A, B) and 1 again as (B, A), giving 2. Radius values are compared
                        ' exactly, with no tolerance.
                        If Math.Abs(oRadius.BrabeRen.X - oRadiusParallel.BrabeRen.X) < 0.001 And Math.Abs(oRadius.BrabeRen.Y - oRadiusParallel.BrabeRen.Y) < 0.001 Then
                            If oRadius.Radius <> oRadiusParallel.Radius Then
                                oReturn.ParallelRadiusComponents += 1
                            End If
                        End If

                    End If

                    ''evaluate the condition that all radius widths are the same
                    If oComponent.ComponentType = ComponentTypes.Radius And oParallelComponent.ComponentType = ComponentTypes.Radius Then

                        ''if the radii are not the same ('same' meaning having the same radius value)... then there are no parallel radius component that are the same
                        If CType(oComponent, RadiusComponent).Radius <> CType(oParallelComponent, RadiusComponent).Radius Then
                            ' Any two radii whose Radius values differ, compared exactly, clear
                            ' AllRadiiSame. With one radius or none there is no pair, so the flag
                            ' stays True.
                            oReturn.AllRadiiSame = False
                        End If

                    End If

                    ''check convexity, only check the immediatly adjacent component, not all components
                    Dim bEvaluateConvex As Boolean = False
                    ' Convexity only uses neighbouring pairs: component i is paired with i + 1,
                    ' and the last component with the first, so the outline is treated as closed.
                    ' The indices come from IndexOf, which returns the first occurrence, and it is
                    ' called on every inner step. With a single component the wrap pairs it with
                    ' itself, which the identity check above skips, so IsConvex stays False.
                    Dim iComponentIndex As Integer = SourceADP.Components.IndexOf(oComponent)
                    If iComponentIndex < SourceADP.Components.Count - 1 Then
                        ''if the index of the parallel component is the next component after the triggering component
                        If SourceADP.Components.IndexOf(oParallelComponent) = iComponentIndex + 1 Then
                            bEvaluateConvex = True
                        End If
                    Else
                        ''if the index of the parallel component is the first component
                        If SourceADP.Components.IndexOf(oParallelComponent) = 0 Then
                            bEvaluateConvex = True
                        End If
                    End If

                    If bEvaluateConvex = True Then
                        ' The test line runs from this component's start to the next component's
                        ' end, cutting the corner between them. Its midpoint is passed with all
                        ' vertices to GetCrossingNumber, and an even result sets IsConvex True.
                        ' Nothing sets it back to False, so one qualifying corner is enough.
                        Dim oConvexEvaluationLine As New LineComponent(oComponent.StartPoint, oParallelComponent.EndPoint, False)
                        If SharedLibrary.MathHelpers.GetCrossingNumber(oConvexEvaluationLine.MidPoint, SourceADP.GetAllVerticies()) Mod 2 = 0 Then
                            oReturn.IsConvex = True
                        End If
                    End If

                End If

            Next

        Next

        ''finish setting the metadata information that deals with raw data
        If dMinorComponentMidPointX < Double.MaxValue And dMajorComponentMidPointX > Double.MinValue Then dMinorXAxisComponentLocation = dMajorComponentMidPointX - dMinorComponentMidPointX
        ' The height is taken the same way as the width above. Example: X from 0 to 9 and Y from 0
        ' to 4 give a width of 9 and a height of 4.
        If dMinorComponentMidPointY < Double.MaxValue And dMinorComponentMidPointY > Double.MinValue Then dMinorYAxisComponentLocation = dMajorComponentMidPointY - dMinorComponentMidPointY

        ''set vertical scan line data
        Dim dScanlineLastValue As Double = Double.MinValue
        ' Starts True and is cleared only by a mismatch. A shape where fewer than two scanlines
        ' meet the outline at exactly two points keeps True.
        oReturn.VerticalScanlinesEqual = True
        For iCount As Integer = 1 To oReturn.VerticalScanlineTestCount
            ''perform checks
            Dim oScanlineVerticalComponent As New LineComponent(New PointD(dMinorComponentMidPointX + (dMinorXAxisComponentLocation * (iCount / (oReturn.VerticalScanlineTestCount + 1))), dMinorComponentMidPointY), New PointD(dMinorComponentMidPointX + (dMinorXAxisComponentLocation * (iCount / (oReturn.VerticalScanlineTestCount + 1))), dMajorComponentMidPointY), False)
            Dim oScanlinePoints As List(Of PointD) = oScanlineVerticalComponent.GetIntersectionPoints(SourceADP.Components.ToArray())
            ' Intersections are sought against every component, lines and radii alike. Only a
            ' scanline that meets them at exactly two points is measured, and any other count is
            ' skipped without changing the result. The first measured span becomes the reference,
            ' and each later span is compared with that one rather than with the span before it.
            If oScanlinePoints.Count = 2 Then
                Dim dScanlineVariance As Double = Math.Abs(oScanlinePoints(0).Y - oScanlinePoints(1).Y)
                If dScanlineLastValue > Double.MinValue Then
                    If Math.Abs(dScanlineVariance - dScanlineLastValue) <= 0.001 Then
                        ''passes
                    Else
                        oReturn.VerticalScanlinesEqual = False
                        Exit For
                    End If
                Else
                    dScanlineLastValue = dScanlineVariance
                End If
            End If
        Next

        ''get the general orientation of the shape
        If Math.Abs(dMinorXAxisComponentLocation - dMinorYAxisComponentLocation) < 0.001 Then
            ''if the difference between the x axis and y axis build is less then some marginal error - can't determine if the model is 'vertical' or 'horizontal', so there's no default orientation.  set to not specified
            oReturn.GeneralOrientation = GeneralOrientations.NotSpecified
        ElseIf dMinorXAxisComponentLocation > dMinorYAxisComponentLocation Then
            ''the horizontal axis has the major presence, so the shape is 'wide' or 'horizontal'
            oReturn.GeneralOrientation = GeneralOrientations.Horizontal
        ElseIf dMinorYAxisComponentLocation > dMinorXAxisComponentLocation Then
            ''the vertical axis has the major presence, so the shape is 'tall' or 'vertical'
            oReturn.GeneralOrientation = GeneralOrientations.Vertical
        End If

        ' Example: width 9 and height 4 give Horizontal. Width 4 and height 4.0005 give
        ' NotSpecified, because they differ by less than 0.001. With no bounds, both sizes stay
        ' Double.MinValue and are equal, so the orientation is NotSpecified.
        Return oReturn

    End Function

    ''' <summary>
    ''' Checks the six basic counts and both sweep-direction counts every time. It then checks each
    ''' optional group only when either instance's Compair flag for that group is True, and the
    ''' first difference returns False. Because of the Or, a flag set False on one side relaxes a
    ''' check only if the other side's flag is also False. The result is the same whichever instance
    ''' is the caller, except for the location check, which walks only this instance's dictionary.
    ''' </summary>
    Public Function DoesMetadataMatch(ByVal SourceMetadataComparison As TwoDimensionalShapeMetadata) As Boolean

        ''This method will return that the 'data' in this TwoDimensionalShapeMetdata object matches the data in the SourceMetadataComparison object.
        ''the 'comparison' config data logic prevents the need to compair every item.. its fine tunable.

        ''for now at least, the following metadata properties MUST match
        If LineCount <> SourceMetadataComparison.LineCount Then Return False
        If StraightLineCount <> SourceMetadataComparison.StraightLineCount Then Return False
        If RadiusLineCount <> SourceMetadataComparison.RadiusLineCount Then Return False
        If VerticalLineCount <> SourceMetadataComparison.VerticalLineCount Then Return False
        If HorizontalLineCount <> SourceMetadataComparison.HorizontalLineCount Then Return False
        If SlopedLineCount <> SourceMetadataComparison.SlopedLineCount Then Return False

        ' Orientation is compared by exact enum value, so NotSpecified matches only NotSpecified.
        If CompairGeneralOrientations = True Or SourceMetadataComparison.CompairGeneralOrientations = True Then
            If GeneralOrientation <> SourceMetadataComparison.GeneralOrientation Then Return False
        End If

        ''check the arch count
        If CompairPartialToFull = True Or SourceMetadataComparison.CompairPartialToFull = True Then

            ''count the full then partial
            If FullArchCount <> SourceMetadataComparison.FullArchCount Then Return False
            If FullInverseArchCount <> SourceMetadataComparison.FullInverseArchCount Then Return False
            If FullQuarterArchCount <> SourceMetadataComparison.FullQuarterArchCount Then Return False
            If FullInverseQuarterArchCount <> SourceMetadataComparison.FullInverseQuarterArchCount Then Return False
            If PartialArchCount <> SourceMetadataComparison.PartialArchCount Then Return False
            If PartialInverseArchCount <> SourceMetadataComparison.PartialInverseArchCount Then Return False
            If PartialQuarterArchCount <> SourceMetadataComparison.PartialQuarterArchCount Then Return False
            If PartialInverseQuarterArchCount <> SourceMetadataComparison.PartialInverseQuarterArchCount Then Return False

        Else

            ''this doesn't seem like the best code i've written.  it seems to test much of the same data twice.
            ''i don't have a good idea how to do it better. The data needs to match in summation, directly
            ''if the comparison config is set to false, then the arch types combine into a common sum that of all the arch types counts.

            Dim iArchCount_GeneralArchType As Integer = 0
            ' The full and partial counts of each family are added and the sums compared. Example:
            ' a template with PartialArchCount 2 matches a shape with FullArchCount 1 and
            ' PartialArchCount 1, since both sum to 2. The four families stay separate, so a plain
            ' arch never stands in for an inverse or quarter arch.
            Dim iInverseArchCount_GeneralArchType As Integer = 0
            Dim iQuarterArchCount_GeneralArchType As Integer = 0
            Dim iInverseQuarterArchCount_GeneralArchType As Integer = 0

            Dim iSourceCompairArchCount_GeneralArchType As Integer = 0
            Dim iSourceCompairInverseArchCount_GeneralArchType As Integer = 0
            Dim iSourceCompairQuarterArchCount_GeneralArchType As Integer = 0
            Dim iSourceCompairInverseQuarterArchCount_GeneralArchType As Integer = 0

            ''not this is logically nearly identical code to that found in the previous statements
            iArchCount_GeneralArchType += FullArchCount + PartialArchCount
            iInverseArchCount_GeneralArchType += FullInverseArchCount
            iInverseArchCount_GeneralArchType += PartialInverseArchCount

            iQuarterArchCount_GeneralArchType += FullQuarterArchCount
            iQuarterArchCount_GeneralArchType += PartialQuarterArchCount

            iInverseQuarterArchCount_GeneralArchType += FullInverseQuarterArchCount
            iInverseQuarterArchCount_GeneralArchType += PartialInverseQuarterArchCount

            iSourceCompairArchCount_GeneralArchType += SourceMetadataComparison.FullArchCount
            iSourceCompairArchCount_GeneralArchType += SourceMetadataComparison.PartialArchCount

            iSourceCompairInverseArchCount_GeneralArchType += SourceMetadataComparison.FullInverseArchCount
            iSourceCompairInverseArchCount_GeneralArchType += SourceMetadataComparison.PartialInverseArchCount

            iSourceCompairQuarterArchCount_GeneralArchType += SourceMetadataComparison.FullQuarterArchCount
            iSourceCompairQuarterArchCount_GeneralArchType += SourceMetadataComparison.PartialQuarterArchCount

            iSourceCompairInverseQuarterArchCount_GeneralArchType += SourceMetadataComparison.FullInverseQuarterArchCount
            iSourceCompairInverseQuarterArchCount_GeneralArchType += SourceMetadataComparison.PartialInverseQuarterArchCount

            If iArchCount_GeneralArchType <> iSourceCompairArchCount_GeneralArchType Then Return False
            If iInverseArchCount_GeneralArchType <> iSourceCompairInverseArchCount_GeneralArchType Then Return False
            If iQuarterArchCount_GeneralArchType <> iSourceCompairQuarterArchCount_GeneralArchType Then Return False
            If iInverseQuarterArchCount_GeneralArchType <> iSourceCompairInverseQuarterArchCount_GeneralArchType Then Return False

        End If

        ''test to see if the radii start points are at the end of a quarter arch
        If CompairStartEndRadiusComponents = True Or SourceMetadataComparison.CompairStartEndRadiusComponents = True Then
            ' Exact comparison of the count taken by the quarter-angle test in
            ' GenerateMetadataInformation.
            If RadiusComponentStartEndAtQuarterCount <> SourceMetadataComparison.RadiusComponentStartEndAtQuarterCount Then Return False
        End If

        ''test the parallel radius component count
        If CompairParallelComponents = True Or SourceMetadataComparison.CompairParallelComponents = True Then
            If ParallelRadiusComponents <> SourceMetadataComparison.ParallelRadiusComponents Then Return False
        End If

        If CompairComponentLocationCounts = True Or SourceMetadataComparison.CompairComponentLocationCounts = True Then
            ' Each location in this instance must appear in the other instance with the same
            ' count, and a location found only in the other dictionary is not checked. Example: if
            ' this instance has LeftSide 1 and Sill 1 and the other has LeftSide 1, Sill 1 and
            ' Head 2, the check passes.
            For Each oLocationKVP As KeyValuePair(Of ComponentLocations, Integer) In ComponentLocationCounts
                If SourceMetadataComparison.ComponentLocationCounts.ContainsKey(oLocationKVP.Key) Then
                    If oLocationKVP.Value <> SourceMetadataComparison.ComponentLocationCounts(oLocationKVP.Key) Then
                        Return False
                    End If
                Else
                    Return False
                End If
            Next
        End If

        If CompairSharedCommonBrabeRen = True Or SourceMetadataComparison.CompairSharedCommonBrabeRen = True Then
            If RadiiShareCommonBrabeRen <> SourceMetadataComparison.RadiiShareCommonBrabeRen Then Return False
        End If

        If CompairSameRadii = True Or SourceMetadataComparison.CompairSameRadii = True Then
            If AllRadiiSame <> SourceMetadataComparison.AllRadiiSame Then Return False
        End If

        ' The sweep-direction tallies are compared for every template, whatever the flags say.
        If ClockwiseRadiusLines <> SourceMetadataComparison.ClockwiseRadiusLines Then Return False
        If CounterClockwiseRadiusLines <> SourceMetadataComparison.CounterClockwiseRadiusLines Then Return False

        If CompairIsConvex = True Or SourceMetadataComparison.CompairIsConvex = True Then
            If IsConvex <> SourceMetadataComparison.IsConvex Then Return False
        End If

        If CompairVerticalScanlineEquality = True Or SourceMetadataComparison.CompairVerticalScanlineEquality = True Then
            If VerticalScanlinesEqual <> SourceMetadataComparison.VerticalScanlinesEqual Then Return False
        End If

        If CompairPositiveNegativeSlopedXLineCount = True Or SourceMetadataComparison.CompairPositiveNegativeSlopedXLineCount = True Then
            If PositiveXSlopedLineCount <> SourceMetadataComparison.PositiveXSlopedLineCount Then Return False
            If NegativeXSlopedLineCount <> SourceMetadataComparison.NegativeXSlopedLineCount Then Return False
        End If

        If CompairPositiveNegativeSlopedYLineCount = True Or SourceMetadataComparison.CompairPositiveNegativeSlopedYLineCount = True Then
            If PositiveYSlopedLineCount <> SourceMetadataComparison.PositiveYSlopedLineCount Then Return False
            If NegativeYSlopedLineCount <> SourceMetadataComparison.NegativeYSlopedLineCount Then Return False
        End If

        ''if this code is reached, then all of the metadata components match.
        ''if a mis-match was found, then the code would have returned false prior to this line.
        Return True

    End Function

    ''' <summary>
    ''' Compares this instance with each standard template, passing the template as the argument, so
    ''' this instance's location dictionary is the one walked. The template set is rebuilt on every
    ''' call. The result may hold several keys or none, in the order the dictionary enumerates them.
    ''' </summary>
    Public Function GetMatchedStandardExtendedShapes() As List(Of ExtendedShapes)

        Dim oReturn As New List(Of ExtendedShapes)

        For Each oMatchKVP As KeyValuePair(Of ExtendedShapes, TwoDimensionalShapeMetadata) In GetStandardExtendedShapesMetadataDictionary()
            If DoesMetadataMatch(oMatchKVP.Value) = True Then
                oReturn.Add(oMatchKVP.Key)
            End If
        Next

        Return oReturn

    End Function

    ''' <summary>
    ''' Same as GetMatchedStandardExtendedShapes, but against the rail templates from
    ''' GetSnRRailExtendedShapesMetadataDictionary.
    ''' </summary>
    Public Function GetMatchedRailExtendedShapes() As List(Of ExtendedShapes)

        Dim oReturn As New List(Of ExtendedShapes)

        For Each oMatchKVP As KeyValuePair(Of ExtendedShapes, TwoDimensionalShapeMetadata) In GetSnRRailExtendedShapesMetadataDictionary()
            If DoesMetadataMatch(oMatchKVP.Value) = True Then
                oReturn.Add(oMatchKVP.Key)
            End If
        Next

        Return oReturn

    End Function

#End Region

End Class

' Declares the option enums and settings holders for rectangle-based grille patterns, and
' overrides the two methods that find where the grille division starts and how far it runs.
' GetDOHeight and GetDOWidth each call the base method first, so the base start and size stand
' unless the glass's bar-type question asks to match the head, sill or sides. In that case the
' method takes the daylight-opening or glass segments, turns them into compensated segment lengths
' using the negated light-speed offsets, and replaces the start and size with the extreme
' coordinates of the matching segments. Both methods share only the JoineryInfo and Glass objects
' they are given.
#Region " Imports "
Option Strict On
Option Explicit On
Imports System.Math
Imports WeltaRia
Imports System.Text.RegularExpressions

#End Region

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary

#Region " Enums "
    ''' <summary>
    ''' Only the first three members have explicit values, so None is 3 and TwoCord is 4.
    ''' </summary>
    Public Enum OctagonDivisionType
        FollowDivisionType = 0
        ThreeDivsionToCorners = 1
        DivisionFromCorners = 2
        None
        TwoCord
    End Enum

    ''' <summary>
    ''' Style1 takes the next implicit value, 5.
    ''' </summary>
    Public Enum PatternTypes
        Rectangle = 0
        Diamond = 1
        Cross = 2
        PrairieSDH = 3
        PerimeterSDH = 4
        Style1
    End Enum

    ''' <summary>
    ''' Values step by 5 (0, 5, 10, 15). Code that stores or compares the numbers must use these
    ''' values, not 0 to 3.
    ''' </summary>
    Public Enum MatchHeadSill
        No = 0
        YesAlwaysHead = 5
        YesAlwaysSill = 10
        YesOptional = 15
    End Enum

    ''' <summary>
    ''' There is no member with the value 10, so the numbers do not line up with MatchHeadSill
    ''' except for No and YesOptional.
    ''' </summary>
    Public Enum MatchSides
        No = 0
        YesAlwaysSide = 5
        YesOptional = 15
    End Enum

    ''' <summary>
    ''' Between2Checkrail has no explicit value and follows SelectperBar, so it is 4.
    ''' </summary>
    Public Enum CheckRailSetups
        Vertical = 0
        Horizontal = 1
        VerticalAndHorizontal = 2
        SelectperBar = 3
        Between2Checkrail
    End Enum

    ''' <summary>
    ''' The first nine members number from 0 in order, from Daylight_Opening = 0 to OutsideDimension
    ''' = 8.
    ''' </summary>
    Public Enum WideHighReference
        Daylight_Opening
        Number_Of_Bars
        DiamondNumberOfTouches
        Side
        BarNumberAsNumberOfGrilleDivisions
        Diamond
        High
        Wide
        OutsideDimension
        ' The lite count's names of the references the layout reads by number: lites counted as they are,
        ' one more than the bars, and the diamond's touches.
        Inner = Daylight_Opening
        ''' <summary>
        ''' These three names are aliases, not new values: Inner is 0, Outer is 1 and SkewedMatch is
        ''' 2. A stored number such as 1 therefore reads back as whichever of Number_Of_Bars or
        ''' Outer the code names first.
        ''' </summary>
        Outer = Number_Of_Bars
        SkewedMatch = DiamondNumberOfTouches
    End Enum

    Public Enum VerticalAlignmentOptions
        Standard_True_Alignment = 0
        Adjusted_Alignment_For_Non_Symmetrical_Alignment = 5
    End Enum

    ''' <summary>
    ''' The numbers are reversed from the member order: Glass is 0 and Daylight_Opening is 5.
    ''' </summary>
    Public Enum InternalStartPointEnum
        Daylight_Opening = 5
        Glass = 0
    End Enum

    ''' <summary>
    ''' Values step by 5, as in the other option enums; CheckNoMinDistance is 15.
    ''' </summary>
    Public Enum BringThroughValidationOptions
        CheckAllMinDistance = 0
        CheckHorzMinDistance = 5
        CheckVertMinDistance = 10
        CheckNoMinDistance = 15
    End Enum
#End Region 'Enums

#Region " Structure "
    ''' <summary>
    ''' A private holder for separate lite tallies by lite shape plus a total. All fields start at 0
    ''' when declared.
    ''' </summary>
    Private Structure LiteCounts
        Public RectLites As Integer
        Public RadLites As Integer
        Public TotalLites As Integer
        Public GothicLites As Integer
        Public ScallopLites As Integer
    End Structure
#End Region 'Structure

#Region " Get Standards "
    ''' <summary>
    ''' Adds a cross size to the base standards. The constructor only passes the glass to the base
    ''' constructor, so Standard_Cross_Size stays 0 until it is set.
    ''' </summary>
    Public Class StandardsPropertiesRectangle
        Inherits BasePatternLibrary.StandardsProperties

        Public Standard_Cross_Size As Single
        Public Sub New(ByVal CurrentGlass As Glass)
            MyBase.New(CurrentGlass)
        End Sub
    End Class
#End Region  'Get Standards

    ''' <summary>
    ''' A one-flag settings structure. CountTDLLites defaults to False.
    ''' </summary>
    Public Structure LiteCountSettings
        Public CountTDLLites As Boolean
    End Structure

    ''' <summary>
    ''' Per-glass rectangle joinery settings that extend the base joinery info. The public fields
    ''' have no defaults or checks, so values of 0 or False mean "not set" unless the reader treats
    ''' them otherwise.
    ''' </summary>
    Public Class JoineryInfoRectangle
        Inherits BasePatternLibrary.JoineryInfo
        Public AllDOsSame As Boolean
        Public OctagonDivision As OctagonDivisionType
        Public OctagonOffsetFromCorner As Single
        Public MatchHeadSillValid As MatchHeadSill
        Public MatchSidesValid As MatchSides
        Public MatchHeadSillOffset As Single
        Public VerticalAlignment As VerticalAlignmentOptions
        Public InternalSpacerOffsetPoint As InternalStartPointEnum
        Public CheckrailThickness As Single
        Public CheckrailSetup As CheckRailSetups
        Public HasCheckrail As Boolean
        Public InternalBarThickness_Checkrail As Single
        Public CheckRailThickness_ForDivision As Single
        Public DiamondMinAngle As Single
        Public PatternType As PatternTypes
        ''' <summary>
        ''' Single.MinValue marks "never set". The properties below report that state as -99 instead
        ''' of the sentinel.
        ''' </summary>
        Private _LightSpeedHeightOffset_ForAnswerVis As Single = Single.MinValue
        Private _LightSpeedWidthOffset_ForAnswerVis As Single = Single.MinValue
        Public LockMultiDLODivisionType As Boolean
        Public MatchTopEdgeDLO As Boolean
        Public MatchDLOOffset As Single
        Public Filltype As GrilleBarFillType
        Public XPatternValid As Boolean
        Public SkipDiamondCornerBars As Boolean
        Public LiteCounterSettings As LiteCountSettings
        Public BringThroughValidation As BringThroughValidationOptions
        Public MinDLODistance As Single
        Public MinDLODistance_First As Single
        ''' <summary>
        ''' Reads -99 while the backing field still holds Single.MinValue. Storing Single.MinValue
        ''' on purpose also reads back as -99.
        ''' </summary>
        Public Property LightSpeedHeightOffset_ForAnswerVis() As Single
            Get
                If _LightSpeedHeightOffset_ForAnswerVis = Single.MinValue Then
                    Return -99
                Else
                    Return _LightSpeedHeightOffset_ForAnswerVis
                End If
            End Get
            Set(ByVal value As Single)
                _LightSpeedHeightOffset_ForAnswerVis = value
            End Set
        End Property
        ''' <summary>
        ''' Same sentinel rule as the height offset: unset, or set to Single.MinValue, reads as -99.
        ''' </summary>
        Public Property LightSpeedWidthOffset_ForAnswerVis() As Single
            Get
                If _LightSpeedWidthOffset_ForAnswerVis = Single.MinValue Then
                    Return -99
                Else
                    Return _LightSpeedWidthOffset_ForAnswerVis
                End If
            End Get
            Set(ByVal value As Single)
                _LightSpeedWidthOffset_ForAnswerVis = value
            End Set
        End Property

        Private _MaxDLODistance As Single
        ''' <summary>
        ''' A stored 0 reads back as Single.MinValue. Code that wants "no maximum" sets nothing or
        ''' 0, and callers must treat MinValue as unset rather than as a limit.
        ''' </summary>
        Public Property MaxDLODistance() As Single
            Get
                If _MaxDLODistance = 0 Then
                    Return System.Single.MinValue
                Else
                    Return _MaxDLODistance
                End If
            End Get
            Set(ByVal value As Single)
                _MaxDLODistance = value
            End Set
        End Property
        Public PrairieSize_Horz As Single 'This value will be how wide you will want the PrairieSDH to be. 
        Public PrairieSize_Vert As Single
        Public UseSingleVerticalCut As Boolean
    End Class

    'Calculate the Height of the Division which will be needed by all patterns except for perimeter grilles
    Public Overrides Sub GetDOHeight(ByVal oGlass As Glass, ByVal owindow As AWindow, ByRef DivStartY As Single, _
                                      ByRef DivHeight As Single, ByVal JoineryI As JoineryInfo)
        ' The base result is computed first and left in DivStartY and DivHeight. Everything below
        ' only overwrites it in the match-head or match-sill case.
        MyBase.GetDOHeight(oGlass, owindow, DivStartY, DivHeight, JoineryI)
        Dim CompSettings As DrawSurroundRoutines.CompSettings
        Dim OpenHeight As Single
        Dim OpenWidth As Single
        Dim CompSegments() As DrawSurroundRoutines.CompSegment = Nothing
        Dim CompLengths() As DrawSurroundRoutines.CompSegment = Nothing
        Dim CompSeg As DrawSurroundRoutines.CompSegment = Nothing
        Dim SegList As SegmentList = Nothing
        Dim LowestLowestYValue As Single
        Dim HighestHighestYValue As Single
        Dim TempLowYValue As Single
        Dim GrooveOffset As Single
        Dim LightSpeed_HeadOffset As Single
        Dim LightSpeed_SillOffset As Single
        Dim WideHighQuestion As Question

        ' A DivisionStartPoint of 0 selects the daylight-opening size and segments. Any other
        ' value selects the glass size and segments.
        If JoineryI.DivisionStartPoint = 0 Then
            'use the daylight opening ht
            OpenWidth = oGlass.DOWidth
            OpenHeight = oGlass.DOHeight
            SegList = oGlass.DOSegments
        Else
            'use the glass ht
            OpenWidth = oGlass.Width
            OpenHeight = oGlass.Height
            SegList = oGlass.GlassSegments
        End If

        'this seems weird - doesn't LightSpeedVertOffset and LightSpeedWidthOffset represent sill and jamb
        'and LighSpeed_HeadOffset represent head ?
        GrooveOffset = JoineryI.LightSpeedWidthOffset
        LightSpeed_SillOffset = JoineryI.LightSpeed_SillOffset
        LightSpeed_HeadOffset = JoineryI.LightSpeed_HeadOffset
        ' The offsets are negated before compensation, so a positive head offset of 0.5 goes in as
        ' HeadO = -0.5.
        With CompSettings
            .HeadO = -LightSpeed_HeadOffset
            .SideO = -GrooveOffset
            .SillO = -LightSpeed_SillOffset
        End With
        ' With no segment list, or no comp segments, CompLengths stays Nothing and the base height
        ' is kept.
        If Not IsNothing(SegList) Then
            CompSegments = DrawSurroundRoutines.GetCompSegments(SegList, oGlass.GlassShape, oGlass.GlassFacing)
            If Not CompSegments Is Nothing Then CompLengths = DrawSurroundRoutines.CalcCompLengths(CompSegments, CompSettings)
        End If
        If Not IsNothing(CompLengths) Then

            ' Looked up by its display name. A missing question or an unanswered one leaves the
            ' base result unchanged.
            WideHighQuestion = oGlass.Questions("Horizontal Bar Type")
            If Not IsNothing(WideHighQuestion) Then
                If Not IsNothing(WideHighQuestion.CurrentAnswer) Then
                    Select Case WideHighQuestion.CurrentAnswer.BackendName
                        Case "Match Head", "Match Sill"
                            Select Case oGlass.GlassShape
                                ' For these shapes only vertical segments are scanned, and both
                                ' ends of each count toward the lowest and highest Y. Example:
                                ' verticals from Y 0 to 30 and from Y 0 to 45 give a start of 0
                                ' and a height of 45.
                                Case WindowTypes.Arch, WindowTypes.Pentagon, WindowTypes.Trapezoid
                                    'Search out the vertical lines with the highest high and lowest low y vals
                                    LowestLowestYValue = Single.MaxValue
                                    HighestHighestYValue = Single.MinValue
                                    For Each CompSeg In CompLengths
                                        Select Case CompSeg.Orientation
                                            Case DrawSurroundRoutines.Orientation.Vertical
                                                LowestLowestYValue = Min(LowestLowestYValue, CompSeg.StartPoint.Y)
                                                HighestHighestYValue = Max(HighestHighestYValue, CompSeg.StartPoint.Y)
                                                LowestLowestYValue = Min(LowestLowestYValue, CompSeg.EndPoint.Y)
                                                HighestHighestYValue = Max(HighestHighestYValue, CompSeg.EndPoint.Y)
                                            Case Else
                                        End Select
                                    Next
                                Case Else
                                    'Search out the lines with the highest high and lowest low y vals
                                    LowestLowestYValue = -999
                                    HighestHighestYValue = -999
                                    For Each CompSeg In CompLengths
                                        'start with high
                                        TempLowYValue = -999
                                        Select Case CompSeg.Orientation
                                            Case DrawSurroundRoutines.Orientation.Diagleft, DrawSurroundRoutines.Orientation.Diagright
                                                ' The higher of the two endpoint Y values is kept,
                                                ' so a segment's direction of travel does not
                                                ' matter.
                                                TempLowYValue = CompSeg.StartPoint.Y
                                                If TempLowYValue < CompSeg.EndPoint.Y Then
                                                    TempLowYValue = CompSeg.EndPoint.Y
                                                End If

                                                'check if it was a radius, if so, use the top of the radius box
                                                If Not IsNothing(CompSeg.RadSeg) Then
                                                    TempLowYValue = CompSeg.RadiusBox.EndPoint.Y
                                                End If

                                                ' Right diagonals raise the top, and left diagonals
                                                ' raise the start. Both take the largest value seen.
                                                ' Example: a left diagonal topping at 30 and a right
                                                ' one at 50 give DivStartY = 30 and DivHeight = 20.
                                                Select Case CompSeg.Orientation
                                                    Case DrawSurroundRoutines.Orientation.Diagright
                                                        'always compare high value
                                                        If HighestHighestYValue < TempLowYValue Then
                                                            HighestHighestYValue = TempLowYValue
                                                        End If
                                                    Case DrawSurroundRoutines.Orientation.Diagleft
                                                        If LowestLowestYValue < TempLowYValue Then
                                                            LowestLowestYValue = TempLowYValue
                                                        End If
                                                End Select
                                        End Select
                                    Next
                            End Select
                            ' When no diagonal was found, both stay -999 and the base start and
                            ' height are kept.
                            If Not (LowestLowestYValue = -999 AndAlso HighestHighestYValue = -999) Then
                                DivHeight = HighestHighestYValue - LowestLowestYValue
                                DivStartY = LowestLowestYValue
                            End If
                    End Select
                End If
            End If
        End If
    End Sub

    'Calculate the Width of the Division which will be needed by all patterns except for perimeter grilles
    Public Overrides Sub GetDOWidth(ByVal oGlass As Glass, ByVal owindow As AWindow, ByRef DivStartX As Single, _
                                    ByRef DivWidth As Single, ByVal JoineryI As JoineryInfo)
        ' As in GetDOHeight, the base start and width are set first, and only the "Match Side"
        ' answer replaces them.
        MyBase.GetDOWidth(oGlass, owindow, DivStartX, DivWidth, JoineryI)
        Dim CompSettings As DrawSurroundRoutines.CompSettings
        Dim CompSegments() As DrawSurroundRoutines.CompSegment = Nothing
        Dim Complengths() As DrawSurroundRoutines.CompSegment = Nothing
        Dim CompSeg As DrawSurroundRoutines.CompSegment = Nothing
        Dim SegList As SegmentList = Nothing
        Dim LowestLowestXValue As Single
        Dim HighestHighestXValue As Single
        Dim VertQuestion As Question

        ' A missing or unanswered "Vertical Bar Type" question leaves the base result unchanged.
        VertQuestion = CType(oGlass.Questions.Item("Vertical Bar Type"), WeltaRia.Question)
        If Not IsNothing(VertQuestion) Then
            If Not IsNothing(VertQuestion.CurrentAnswer) Then
                Select Case VertQuestion.CurrentAnswer.BackendName
                    Case "Match Side"
                        'find the max high values for the glass - setting the beginnig width of the division
                        If JoineryI.DivisionStartPoint = 0 Then
                            'use the daylight opening segments
                            SegList = oGlass.DOSegments
                        Else
                            'use the glass segments
                            SegList = oGlass.GlassSegments
                        End If
                        'this seems weird - doesn't LightSpeedVertOffset and LightSpeedWidthOffset represent sill and jamb
                        'and LighSpeed_HeadOffset represent head ?
                        'load the comp settings
                        'need sill offsets for the top and bottom head for top and bottom of division
                        With CompSettings
                            ' The same negated offsets as in GetDOHeight, so the two methods
                            ' compensate the outline the same way.
                            .HeadO = -JoineryI.LightSpeed_HeadOffset
                            .SideO = -JoineryI.LightSpeedWidthOffset
                            .SillO = -JoineryI.LightSpeed_SillOffset
                        End With
                        If Not IsNothing(SegList) Then
                            CompSegments = DrawSurroundRoutines.GetCompSegments(SegList, oGlass.GlassShape, oGlass.GlassFacing)
                            If Not CompSegments Is Nothing Then Complengths = DrawSurroundRoutines.CalcCompLengths(CompSegments, CompSettings)
                        End If
                        'find the lowest low X value in glass - beginning X
                        LowestLowestXValue = Single.MaxValue
                        HighestHighestXValue = Single.MinValue
                        If Not IsNothing(Complengths) Then
                            For Each CompSeg In Complengths
                                Select Case CompSeg.Orientation
                                    ' Only horizontal segments count, with both ends taken.
                                    ' Example: horizontals spanning X 2 to 40 and X 5 to 38 give
                                    ' DivStartX = 2 and DivWidth = 38.
                                    Case DrawSurroundRoutines.Orientation.Horizontal
                                        LowestLowestXValue = Min(LowestLowestXValue, CompSeg.StartPoint.X)
                                        HighestHighestXValue = Max(HighestHighestXValue, CompSeg.StartPoint.X)
                                        LowestLowestXValue = Min(LowestLowestXValue, CompSeg.EndPoint.X)
                                        HighestHighestXValue = Max(HighestHighestXValue, CompSeg.EndPoint.X)
                                End Select
                            Next
                        End If
                        ' The base start and width are replaced only when a horizontal
                        ' segment was found in the comp lengths.
                        If LowestLowestXValue <= HighestHighestXValue Then
                            DivStartX = LowestLowestXValue
                            DivWidth = HighestHighestXValue - LowestLowestXValue
                        End If
                End Select
            End If
        End If
    End Sub
#Region " Other Support Code "
#End Region  '"Other Support Code"

#Region " Nested Classes "
#End Region  '"Nested Classes"

#Region "Helper Functions"

#End Region 'Helper functions


End Class

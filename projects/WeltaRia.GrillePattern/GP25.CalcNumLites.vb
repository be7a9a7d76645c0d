' Estimates how many lites a grille pattern divides a glass into and writes the rectangle, radius
' and total counts back into that glass's questions. It also holds the helpers the pattern uses
' for joinery settings, glass labels and bar construction. CalcNumLites either counts true
' divided-lite pieces through CalcNumLitesTDL or applies a formula to the Number Wide and Number
' High answers, after CalcNumtouches has adjusted those for diamond touch counts.
' GetPatternJoineryType fills a JoineryInfo and then derives unset fields from related ones, with
' SyncLayerSettings copying flat internal-grille values into their layer. GetGlassDescription
' labels each glass by position for SetGlassQuestionDescriptions, and GetLineGrilleBar assembles
' one bar's segment lists from the main, surround, spacer and exterior glass.
Option Explicit On 

Imports System.Collections.Generic
Imports ZALDETIA.Controls.RenderControl.Primes
Imports WeltaRia.Segments.Shapes
#Region " GP25 "
Partial Public Class GP25
    Inherits clsGrillePattern
#Region " Private Methods "
    '==========================================================================================
    'This sub estimates the lites in the glass.  It uses the grille division templates
    'to draw intersects between bars then count them to get an estimated lite number.
    '==========================================================================================
    Private Sub CalcNumLites(ByVal oglass As Glass)

        Dim bIsCrossBarOnOutsideOfVertical As Boolean
        Dim tempcrossbarstop As CompSettings
        Dim ctemp() As CompSegment
        Dim compcount As LiteCounts
        Dim numhigh As Integer
        Dim t As Integer
        Dim numwide As Integer
        Dim JoineryTypeAnswer As Question
        Dim HorizontalBarOptionsAnswer As Question
        Dim oSegment As CompSegment
        Dim crosssegsillarray() As CompSegment
        Dim radlites As Integer
        Dim rectlites As Integer

        ' Counts gather in compcount, which CalcNumLitesTDL receives ByRef and adds to, while the
        ' formula branch assigns RadLites and RectLites outright; either way the "None" check and
        ' the total below run afterward.
        If JoineryI.LiteCounterSettings.CountTDLLites = True Then
            CalcNumLitesTDL(Me, oglass, compcount, JoineryI)
        Else
            ' CInt rounds the float answers to whole numbers, using banker's rounding at .5.
            numwide = CInt(oglass.Questions.Item("Number Wide").CurrentFloatValue)
            numhigh = CInt(oglass.Questions.Item("Number High").CurrentFloatValue)

            ' For diamond patterns counted by touches, CalcNumtouches rewrites numwide and numhigh
            ' in place and may set SkipDiamondCornerBars, which the diamond formula below reads.
            Select Case JoineryI.WideHighReference

                Case WideHighReference.DiamondNumberOfTouches
                    CalcNumtouches(numwide, numhigh, JoineryI)

            End Select

            ' Pattern types not listed in either branch leave t and rectlites at 0.
            If JoineryI.PatternType = PatternTypes.Rectangle Or JoineryI.PatternType = PatternTypes.Cross Or JoineryI.PatternType = PatternTypes.PrairieSDH Or JoineryI.PatternType = PatternTypes.PerimeterSDH Then
                ' With Daylight_Opening the answers are lites across and up, so 3 wide by 2 high
                ' gives 6; otherwise they count bars, and n bars make n+1 lites, so 3 by 2 gives
                ' 4*3 = 12. Both formulas read the raw answers, not numwide and numhigh.
                If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
                    t = CInt(oglass.Questions.Item("Number Wide").CurrentFloatValue * oglass.Questions.Item("Number High").CurrentFloatValue)
                Else
                    t = CInt((oglass.Questions.Item("Number Wide").CurrentFloatValue + 1) * (oglass.Questions.Item("Number High").CurrentFloatValue + 1))
                End If
                rectlites = t

            ElseIf JoineryI.PatternType = PatternTypes.Diamond Then
                ' A diamond with no division is one lite; this test reads CurrentStringValue,
                ' while the later "None" check reads the answer's BackendName.
                If (oglass.Questions.Item("Grille Division Type").CurrentStringValue = "None") Then
                    t = 1
                Else
                    ' With numwide 2 and numhigh 3 the full diamond gives 2*6+2+3 = 17; when
                    ' corner bars are skipped, as CalcNumtouches does for a 1 by 1 touch count
                    ' turned into 2 by 2, the count is 2*2+1 = 5.
                    t = 2 * numwide * numhigh + numwide + numhigh
                    If JoineryI.SkipDiamondCornerBars = True Then t = numwide * numhigh + 1
                End If
                rectlites = t
            End If

            ' Determine if there is a horizontal bar connects to a radius on the top or bottom
            HorizontalBarOptionsAnswer = oglass.Questions.Item("Horizontal Bar Type")
            ' A missing or unanswered "Horizontal Bar Type" question leaves the flag False, so
            ' every formula lite stays rectangular.
            If Not IsNothing(HorizontalBarOptionsAnswer) Then
                If Not IsNothing(HorizontalBarOptionsAnswer.CurrentAnswer) Then
                    ' ctemp is assigned only when segments are found; otherwise it stays Nothing
                    ' and the loop is skipped.
                    crosssegsillarray = GetCompSegments(oglass.GlassSegments, oglass.GlassShape, oglass.GlassFacing)
                    If Not IsNothing(crosssegsillarray) Then
                        ctemp = CalcCompLengths(crosssegsillarray, tempcrossbarstop)
                    End If
                    If Not IsNothing(ctemp) Then
                        For Each oSegment In ctemp
                            ' "Match Head" sets the flag when any head segment carries a RadSeg,
                            ' "Match Sill" when any sill segment does; other answers never set it,
                            ' and once set it is never cleared.
                            Select Case HorizontalBarOptionsAnswer.CurrentAnswer.BackendName
                                Case "Match Head"
                                    Select Case oSegment.Orientation
                                        Case CSOrientation.Head
                                            If Not IsNothing(oSegment.RadSeg) Then
                                                bIsCrossBarOnOutsideOfVertical = True
                                            End If
                                    End Select
                                Case "Match Sill"
                                    Select Case oSegment.Orientation
                                        Case CSOrientation.Sill
                                            If Not IsNothing(oSegment.RadSeg) Then
                                                bIsCrossBarOnOutsideOfVertical = True
                                            End If
                                    End Select
                            End Select
                        Next
                    End If
                End If
            End If


            ' When horizontal bars follow a radius edge, every formula lite is reported as a
            ' radius lite instead, so 12 rectangle lites become 12 radius lites and 0 rectangle
            ' lites.
            If bIsCrossBarOnOutsideOfVertical = True Then
                radlites = rectlites
                rectlites = 0
            End If
            compcount.RadLites = radlites
            compcount.RectLites = rectlites

        End If

        ' This runs after both counting paths, so a "None" division reports zero lites of every
        ' kind even when TDL counting ran.
        JoineryTypeAnswer = oglass.Questions.Item("Grille Division Type")
        If Not IsNothing(JoineryTypeAnswer) Then
            If Not IsNothing(JoineryTypeAnswer.CurrentAnswer) Then
                Select Case JoineryTypeAnswer.CurrentAnswer.BackendName
                    Case "None"
                        compcount.GothicLites = 0
                        compcount.RadLites = 0
                        compcount.RectLites = 0
                        compcount.ScallopLites = 0

                End Select
            End If
        End If

        ' Neither counting path here assigns GothicLites or ScallopLites, so those terms add only
        ' what compcount already held.
        compcount.TotalLites = compcount.GothicLites + compcount.RadLites + compcount.RectLites + compcount.ScallopLites
        ' Any exception while writing these questions is swallowed, keeping the writes before it
        ' and skipping the rest; the count questions are hidden unless debug mode shows them
        ' read-only.
        Try
            oglass.Questions.Item("Number of Lites").CurrentFloatValue = compcount.TotalLites
            oglass.Questions.Item("Number of Rectangle Lites").CurrentFloatValue = compcount.RectLites
            oglass.Questions.Item("Number of Radius Lites").CurrentFloatValue = compcount.RadLites
            oglass.Questions.Item("Number of Lites").Visible = False
            oglass.Questions.Item("Number of Rectangle Lites").Visible = False
            oglass.Questions.Item("Number of Radius Lites").Visible = False
            If DebugMode = True Then
                oglass.Questions.Item("Number of Lites").Visible = True
                oglass.Questions.Item("Number of Rectangle Lites").Visible = True
                oglass.Questions.Item("Number of Radius Lites").Visible = True
                oglass.Questions.Item("Number of Lites").Locked = True
                oglass.Questions.Item("Number of Rectangle Lites").Locked = True
                oglass.Questions.Item("Number of Radius Lites").Locked = True
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Counts radius lites from this pattern's own bars: any bar that is also in the previous
    ''' horizontal or vertical division lists is excluded by reference identity before counting.
    ''' </summary>
    Private Function CalcRadlites(ByVal oGlass As Glass) As Integer
        'Grille bars of the previous horizontal and vertical divisions are left out of the count
        Dim LiteCounts As Integer
        Dim prevLHGrilleBars As GrilleBarList = GetPreviousHorizontalGrilleBars(oGlass)
        prevLHGrilleBars.AddRange(GetPreviousVerticalGrilleBars(oGlass))
        Dim currGrilleBars As New GrilleBarList
        Dim compare As Boolean
        For Each oGrilleBar As GrilleBar In GrilleBars
            compare = True
            For Each oPrevGB As GrilleBar In prevLHGrilleBars
                If oGrilleBar Is oPrevGB Then
                    compare = False
                    Exit For
                End If
            Next
            If compare = True Then
                currGrilleBars.Add(oGrilleBar)
            End If
        Next
        Dim oGrilleBar1 As GrilleBar
        Dim radLite As Boolean
        ' The glass outline itself counts as one radius lite when any of its segments is a radius;
        ' Trap1 and Trap2 shapes reset that to 0 but still go on to count bars.
        For Each oSegment As ISegment In oGlass.GlassSegments
            If oSegment.SegmentType = SegmentTypes.Radius Then
                LiteCounts = 1
                Exit For
            End If
        Next
        radLite = False
        Select Case oGlass.GlassShape
            Case WindowTypes.Trap1, WindowTypes.Trap2
                LiteCounts = 0
                radLite = True
            Case Else
                If LiteCounts > 0 Then
                    radLite = True
                End If
        End Select
        If radLite Then
            ' Each radius segment of a remaining bar adds one, but only on bars with at most four
            ' segments: a three-segment bar with two radius segments adds 2, a five-segment bar
            ' adds nothing.
            For Each oGrilleBar1 In currGrilleBars
                For Each oSegment1 As ISegment In oGrilleBar1.GrilleBarSegments
                    If oSegment1.SegmentType = SegmentTypes.Radius Then
                        If oGrilleBar1.GrilleBarSegments.Count <= 4 Then
                            LiteCounts = LiteCounts + 1
                        End If
                    End If
                Next
            Next
        End If
        Return LiteCounts
    End Function

    ''' <summary>
    ''' Turns touch counts into the values the diamond formula expects: 1 by 1 becomes 2 by 2 with
    ''' corner bars skipped, any other pair drops by one each, so 3 by 2 becomes 2 by 1. The flag is
    ''' reset first so an earlier call's setting never carries over.
    ''' </summary>
    Private Sub CalcNumtouches(ByRef numwide As Integer, ByRef numhigh As Integer, ByRef Joinery As JoineryInfo)

        Joinery.SkipDiamondCornerBars = False
        If JoineryI.WideHighReference = WideHighReference.DiamondNumberOfTouches Then
            If numwide = 1 And numhigh = 1 Then
                numwide = numwide + 1
                numhigh = numhigh + 1
                Joinery.SkipDiamondCornerBars = True
            Else
                numwide = numwide - 1
                numhigh = numhigh - 1
            End If

        End If

    End Sub

    ''' <summary>
    ''' Counts true divided lites by having the glass generate the pieces its bars cut from the
    ''' daylight opening, then classing each piece as radius when its drawing holds an arc and
    ''' rectangle otherwise. Results add to whatever LiteCounter already holds.
    ''' </summary>
    Private Sub CalcNumLitesTDL(ByVal oGP As AGrillePattern, ByVal oGlass As Glass, ByRef LiteCounter As LiteCounts, ByVal TempJoinery As JoineryInfo)

        Dim TDLGrilleBars As New GrilleBarList
        Dim SashOpeningGrilleBars As New GrilleBarList

        For Each oGB As GrilleBar In oGP.GrilleBars
            Dim NearDist As Single = 0.0625
            Dim CX As Single
            Dim CY As Single
            ' Straight bars are reoriented so the start has the smaller Y, swapping X along with Y
            ' so the bar keeps the same two ends.
            If oGB.GrilleBarType = GrilleBarTypes.Straight Then
                If oGB.DrawStartY > oGB.DrawEndY Then
                    Dim Temp As Single = oGB.DrawStartY
                    oGB.DrawStartY = oGB.DrawEndY
                    oGB.DrawEndY = Temp
                    Temp = oGB.DrawStartX
                    oGB.DrawStartX = oGB.DrawEndX
                    oGB.DrawEndX = Temp
                End If
            End If

            ' A bar is kept only if its midpoint lies within the daylight opening widened by
            ' NearDist (1/16) on every side: with DOStartX 10 and DOWidth 20, midpoint X 30.05
            ' passes since 30.05 - 0.0625 is at most 30, while 30.1 fails.
            CX = oGB.DrawStartX + ((oGB.DrawEndX - oGB.DrawStartX) / 2)
            CY = oGB.DrawStartY + ((oGB.DrawEndY - oGB.DrawStartY) / 2)
            If CX + NearDist >= oGlass.DOStartX And CX - NearDist <= oGlass.DOStartX + oGlass.DOWidth Then
                If CY + NearDist >= oGlass.DOStartY And CY - NearDist <= oGlass.DOStartY + oGlass.DOHeight Then
                    ' Sash opening lines are kept apart so they take no part in cutting the glass
                    ' pieces.
                    If oGB.GrilleBarType = GrilleBarTypes.SashOpeningLine Then
                        SashOpeningGrilleBars.Add(oGB)
                    Else
                        TDLGrilleBars.Add(oGB)
                    End If
                End If
            End If
        Next
        Dim RemoveNearDist As Single = 0.1
        Dim RemoveParallelDist As Single = 0.1

        ' 0.1 serves as both the near-removal and the parallel-removal tolerance.
        Dim TDLGlassList As TDLGlassList = oGlass.GenerateTDLGlass(TDLGrilleBars, RemoveNearDist, RemoveParallelDist, False)

        If Not IsNothing(TDLGlassList) Then
            If TDLGlassList.Count > 0 Then
                Dim bHasArc As Boolean
                For Each tGlass As TDLGlass In TDLGlassList
                    bHasArc = False
                    For Each LC As Controls.RenderControl.Primes.LayerContainer In tGlass.oPC.oLayers
                        For Each oP In LC.oPrimes
                            ' A primitive that cannot be converted to DrawArc raises an exception
                            ' that is caught and ignored, so only arcs set the flag; Exit For
                            ' leaves only this inner loop, and later layers cannot clear the flag.
                            Try
                                Dim tArc As ZALDETIA.Controls.RenderControl.Primes.DrawArc = oP
                                If Not IsNothing(tArc) Then
                                    bHasArc = True
                                    Exit For
                                End If
                            Catch ex As Exception
                            End Try
                        Next
                    Next
                    If bHasArc = True Then
                        LiteCounter.RadLites = LiteCounter.RadLites + 1
                    Else
                        LiteCounter.RectLites = LiteCounter.RectLites + 1
                    End If
                Next
            End If
        End If
        ' The total is computed here as well, and CalcNumLites computes it again after its "None"
        ' check.
        LiteCounter.TotalLites = LiteCounter.GothicLites + LiteCounter.RadLites + LiteCounter.RectLites + LiteCounter.ScallopLites

    End Sub

    ''' <summary>
    ''' Returns a position label for oglass among all glass in the unit, or Nothing when no label
    ''' applies, such as a single glass or two whose midpoints clear neither other's start on either
    ''' axis.
    ''' </summary>
    Private Function GetGlassDescription(ByVal oglass As Glass, ByVal FullGlassList As GlassList, ByVal oWindow As AWindow, ByRef Joinery As JoineryInfo) As String

        'Lunettes' glass may not be sorted correctly, so reorder them first
        Dim sGlassDescription As String
        ' The reordered list replaces only this method's reference, since FullGlassList arrives
        ' ByVal.
        If Joinery.ReorderGlass = True Then
            FullGlassList = ReorderGlass(FullGlassList, True)
        End If

        ' dloNumber becomes oglass's 1-based position by reference identity, or Count + 1 when it
        ' is absent; it is used only in the fallback label.
        Dim dloNumber As Integer = 1
        For Each dlo As Glass In FullGlassList
            If GlassCompare(oglass, dlo) Then
                Exit For
            Else
                dloNumber += 1
            End If
        Next

        Select Case FullGlassList.Count
            Case 1
            Case 2
                ' A glass is lower when its vertical midpoint is below the other's start Y: glass
                ' 0 at StartY 0 with height 20 has midpoint 10, so against glass 1 starting at 21
                ' it is "Lower". The X tests do the same for left and right, and the first test
                ' that holds decides.
                If CSng(FullGlassList(0).DOStartY + FullGlassList(0).DOHeight / 2) < CSng(FullGlassList(1).DOStartY) Then
                    If GlassCompare(oglass, FullGlassList(0)) Then
                        sGlassDescription = "Lower"
                    ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                        sGlassDescription = "Upper"
                    End If
                ElseIf CSng(FullGlassList(1).DOStartY + FullGlassList(1).DOHeight / 2) < CSng(FullGlassList(0).DOStartY) Then
                    If GlassCompare(oglass, FullGlassList(1)) Then
                        sGlassDescription = "Lower"
                    ElseIf GlassCompare(oglass, FullGlassList(0)) Then
                        sGlassDescription = "Upper"
                    End If
                ElseIf CSng(FullGlassList(0).DOStartX + FullGlassList(0).DOWidth / 2) < CSng(FullGlassList(1).DOStartX) Then
                    If GlassCompare(oglass, FullGlassList(0)) Then
                        sGlassDescription = "Left"
                    ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                        sGlassDescription = "Right"
                    End If
                ElseIf CSng(FullGlassList(1).DOStartX + FullGlassList(1).DOWidth / 2) < CSng(FullGlassList(0).DOStartX) Then
                    If GlassCompare(oglass, FullGlassList(1)) Then
                        sGlassDescription = "Left"
                    ElseIf GlassCompare(oglass, FullGlassList(0)) Then
                        sGlassDescription = "Right"
                    End If
                End If
            Case 3
                Dim horizontal As Boolean = False
                ' Only the first two pieces decide orientation, and labels then follow list order;
                ' if no test holds the pieces are treated as stacked.
                If CSng(FullGlassList(0).DOStartY + FullGlassList(0).DOHeight / 2) < CSng(FullGlassList(1).DOStartY) Then
                    'Vertical
                ElseIf CSng(FullGlassList(1).DOStartY + FullGlassList(1).DOHeight / 2) < CSng(FullGlassList(0).DOStartY) Then
                    'Vertical
                ElseIf CSng(FullGlassList(0).DOStartX + FullGlassList(0).DOWidth / 2) < CSng(FullGlassList(1).DOStartX) Then
                    horizontal = True
                ElseIf CSng(FullGlassList(1).DOStartX + FullGlassList(1).DOWidth / 2) < CSng(FullGlassList(0).DOStartX) Then
                    horizontal = True
                End If
                If horizontal = True Then
                    If GlassCompare(oglass, FullGlassList(0)) Then
                        sGlassDescription = "Left"
                    ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                        sGlassDescription = "Center"
                    ElseIf GlassCompare(oglass, FullGlassList(2)) Then
                        sGlassDescription = "Right"
                    End If
                Else
                    If GlassCompare(oglass, FullGlassList(0)) Then
                        sGlassDescription = "Lower"
                    ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                        sGlassDescription = "Center"
                    ElseIf GlassCompare(oglass, FullGlassList(2)) Then
                        sGlassDescription = "Upper"
                    End If
                End If
            Case 4
                ' Four pieces are labelled purely by list order as a left-to-right row, with no
                ' geometry check.
                If GlassCompare(oglass, FullGlassList(0)) Then
                    sGlassDescription = "Left"
                ElseIf GlassCompare(oglass, FullGlassList(1)) Then
                    sGlassDescription = "Left Center"
                ElseIf GlassCompare(oglass, FullGlassList(2)) Then
                    sGlassDescription = "Right Center"
                ElseIf GlassCompare(oglass, FullGlassList(3)) Then
                    sGlassDescription = "Right"
                End If
            Case Else
                ' Five or more pieces, or an empty list, fall back to a numbered label such as
                ' "DLO 5".
                sGlassDescription = "DLO " & dloNumber
        End Select
        Return sGlassDescription
    End Function
    ''' <summary>
    ''' Prefixes each question's display name with the description, such as "Upper " plus "Number
    ''' Wide", then shows or hides the three division questions. An empty description with qVisible
    ''' True resets display names to bare backend names.
    ''' </summary>
    Private Sub SetGlassQuestionDescriptions(ByVal oGlass As Glass, ByVal GlassDescription As String, ByVal qVisible As Boolean)
        Dim sName, vQuestion As String
        Dim vQuestions() As String = Split("Grille Division Type,Number Wide,Number High", ",")

        If Len(GlassDescription) > 0 Then
            GlassDescription.Trim()
            ' The trailing space separates the label from the backend name in the display name.
            GlassDescription = GlassDescription & " "
        End If
        If Len(GlassDescription) > 0 Or qVisible = True Then
            For Each oQ As Question In oGlass.Questions
                sName = oQ.BackendName
                oQ.DisplayName = GlassDescription & sName
            Next
        End If
        For Each vQuestion In vQuestions
            Dim oQ As Question = oGlass.Questions.Item(vQuestion)
            If Not IsNothing(oQ) Then
                oQ.Visible = qVisible
                ' Only the division type is unlocked when shown; Number Wide and Number High keep
                ' their lock state.
                If qVisible = True And vQuestion = "Grille Division Type" Then
                    oQ.Locked = False
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Pieces match only when they are the same object; two pieces with equal dimensions do not
    ''' match.
    ''' </summary>
    Private Function GlassCompare(ByVal Glass1 As Glass, ByVal Glass2 As Glass) As Boolean
        Dim bIsMatch As Boolean = False
        If Glass1 Is Glass2 Then
            bIsMatch = True
        End If
        Return bIsMatch
    End Function

    ''' <summary>
    ''' The -99 values are sentinels set before GetJoineryType so later checks can tell which fields
    ''' it left unset.
    ''' </summary>
    Private Function GetPatternJoineryType(Optional ByRef oglass As Glass = Nothing) As JoineryInfo

        GetPatternJoineryType.InternalGrilles.BarThickness = -99
        GetPatternJoineryType.LightSpeedHeightOffset_ForAnswerVis = -99
        GetPatternJoineryType.LightSpeedWidthOffset_ForAnswerVis = -99

        GetJoineryType(GetPatternJoineryType, oglass)

        'AE-37,
        'Special care for Wide/High Reference
        If GetPatternJoineryType.WideHighReference = WideHighReference.DiamondNumberOfTouches Then
            ' Touch counts apply only to diamond patterns; any other pattern type falls back to
            ' daylight-opening counts.
            If Not GetPatternJoineryType.PatternType = PatternTypes.Diamond Then
                GetPatternJoineryType.WideHighReference = WideHighReference.Daylight_Opening
            End If
        End If
        ' A single coping offset is spread to head, sill and side only when none of those three
        ' was set on its own.
        If GetPatternJoineryType.InteriorGrilles.CopingOffset <> 0 And _
            GetPatternJoineryType.InteriorGrilles.CopingOffsetHead = 0 And _
            GetPatternJoineryType.InteriorGrilles.CopingOffsetSill = 0 And _
            GetPatternJoineryType.InteriorGrilles.CopingOffsetSide = 0 Then
            GetPatternJoineryType.InteriorGrilles.CopingOffsetHead = GetPatternJoineryType.InteriorGrilles.CopingOffset
            GetPatternJoineryType.InteriorGrilles.CopingOffsetSill = GetPatternJoineryType.InteriorGrilles.CopingOffset
            GetPatternJoineryType.InteriorGrilles.CopingOffsetSide = GetPatternJoineryType.InteriorGrilles.CopingOffset
        End If

        ' The interior bar thickness always comes from Grilleapp, overriding whatever
        ' GetJoineryType supplied.
        GetPatternJoineryType.InteriorGrilles.BarThickness = Grilleapp.BarThickness

        GetPatternJoineryType.SkipDiamondCornerBars = False

        ' MinDLODistance defaults to Grilleapp's minimum, and the first distance is capped by it:
        ' with a minimum of 0.5 and a first distance of 0.75 or 0, the first becomes 0.5.
        If GetPatternJoineryType.MinDLODistance = 0 Then
            GetPatternJoineryType.MinDLODistance = Grilleapp.MinDistance
        End If
        If GetPatternJoineryType.MinDLODistance_First = 0 Or GetPatternJoineryType.MinDLODistance_First > GetPatternJoineryType.MinDLODistance Then
            GetPatternJoineryType.MinDLODistance_First = GetPatternJoineryType.MinDLODistance
        End If

        ' SyncLayerSettings treats the -99 internal bar thickness as unset unless GetJoineryType
        ' replaced it.
        SyncLayerSettings(GetPatternJoineryType)

        'Only head/sill applies for this back end field.
        'External Question driven to ensure parallel
        If GetPatternJoineryType.LightSpeedHeightOffset <> 0 And GetPatternJoineryType.LightSpeed_HeadOffset = 0 And GetPatternJoineryType.LightSpeed_SillOffset = 0 Then
            ' The single height offset is copied to head and sill only when both are still zero.
            GetPatternJoineryType.LightSpeed_HeadOffset = GetPatternJoineryType.LightSpeedHeightOffset
            GetPatternJoineryType.LightSpeed_SillOffset = GetPatternJoineryType.LightSpeedHeightOffset
        End If

        ' If either display offset is still the sentinel, height becomes the head and sill
        ' average, so head 0.25 and sill 0.75 give 0.5, and width takes the plain width offset.
        If GetPatternJoineryType.LightSpeedHeightOffset_ForAnswerVis = -99 Or GetPatternJoineryType.LightSpeedWidthOffset_ForAnswerVis = -99 Then
            GetPatternJoineryType.LightSpeedHeightOffset_ForAnswerVis = (GetPatternJoineryType.LightSpeed_HeadOffset + GetPatternJoineryType.LightSpeed_SillOffset) / 2
            GetPatternJoineryType.LightSpeedWidthOffset_ForAnswerVis = GetPatternJoineryType.LightSpeedWidthOffset
        End If

        ' The division checkrail thickness falls back to the general checkrail thickness when it
        ' is zero or negative.
        If GetPatternJoineryType.CheckRailThickness_ForDivision <= 0 And GetPatternJoineryType.CheckrailThickness > 0 Then
            GetPatternJoineryType.CheckRailThickness_ForDivision = GetPatternJoineryType.CheckrailThickness
        End If
    End Function


    ''' <summary>
    ''' Copies the flat internal-grille fields into the InternalGrilles layer only when that layer
    ''' lacks both a bar thickness and a coping offset. Since And binds tighter than Or, coping
    ''' counts as unset when CopingOffset is not positive, or when head, side and sill all are not
    ''' positive.
    ''' </summary>
    Private Sub SyncLayerSettings(ByRef CustomerJoinery As JoineryInfo)
        If CustomerJoinery.InternalGrilles.BarThickness <= 0 And (CustomerJoinery.InternalGrilles.CopingOffset <= 0 Or CustomerJoinery.InternalGrilles.CopingOffsetHead <= 0 And CustomerJoinery.InternalGrilles.CopingOffsetSide <= 0 And CustomerJoinery.InternalGrilles.CopingOffsetSill <= 0) Then
            If CustomerJoinery.InternalBarThickness > 0 Then CustomerJoinery.InternalGrilles.BarThickness = CustomerJoinery.InternalBarThickness
            CustomerJoinery.InternalGrilles.DrawToCutLength = CustomerJoinery.InternalDrawn2InsideSpacer
            If CustomerJoinery.InternalInsideSpacerOffset > 0 Then
                ' The spacer offset becomes the coping offset and is spread to head, sill and side
                ' if none of those was set.
                CustomerJoinery.InternalGrilles.CopingOffset = CustomerJoinery.InternalInsideSpacerOffset
                If CustomerJoinery.InternalGrilles.CopingOffset <> 0 And
                   CustomerJoinery.InternalGrilles.CopingOffsetHead = 0 And
                   CustomerJoinery.InternalGrilles.CopingOffsetSill = 0 And
                   CustomerJoinery.InternalGrilles.CopingOffsetSide = 0 Then
                    CustomerJoinery.InternalGrilles.CopingOffsetHead = CustomerJoinery.InternalGrilles.CopingOffset
                    CustomerJoinery.InternalGrilles.CopingOffsetSill = CustomerJoinery.InternalGrilles.CopingOffset
                    CustomerJoinery.InternalGrilles.CopingOffsetSide = CustomerJoinery.InternalGrilles.CopingOffset
                End If
            End If
            Select Case CustomerJoinery.InternalSpacerOffsetPoint
                Case InternalStartPointEnum.Daylight_Opening
                    CustomerJoinery.InternalGrilles.CopingStartPoint = DivisionStartPointEnum.Daylight_Opening
                Case InternalStartPointEnum.Glass
                    CustomerJoinery.InternalGrilles.CopingStartPoint = DivisionStartPointEnum.Glass
            End Select
            If CustomerJoinery.InternalBarThickness_Checkrail > 0 Then CustomerJoinery.InternalGrilles.CheckRailBarThickness = CustomerJoinery.InternalBarThickness_Checkrail
        End If
        ' A surround on the joinery as a whole is copied into the interior layer; without one the
        ' interior layer keeps its own surround settings.
        If CustomerJoinery.SurroundSettings.HasSurround = True Then
            CustomerJoinery.InteriorGrilles.SurroundSettings = CustomerJoinery.SurroundSettings
        End If
    End Sub

    ''' <summary>
    ''' Returns half the bar thickness divided by the sine of the angle's departure from a right
    ''' angle: for thickness 1 and an inside BarA of 60 degrees, theta is 30 degrees and the result
    ''' is 0.5 / 0.5 = 1.
    ''' </summary>
    Private Function CalculateBarCutLength(ByVal BarA As Single, ByVal bOutsideAngle As Boolean) As Single
        Dim h As Single
        Dim theta As Single

        ' The cut length calcs work with sash angles less than 90 degrees as well as with sash
        ' angles greater than 90 degrees.

        h = Grilleapp.BarThickness

        CalculateBarCutLength = 0

        If Grilleapp.BarThickness > 0 AndAlso BarA > 0 Then
            ' Get angle less than 90 degrees, based on 90 degrees.
            ' If the angle is outside of the main piece then use BarA-90 degrees, otherwise use
            ' 90-BarA degree
            If bOutsideAngle Then
                theta = CSng(BarA - (Math.PI / 2))
            Else
                theta = CSng((Math.PI / 2) - BarA)
            End If

            ' Theta must be positive, so a right angle, or an angle on the other side of 90
            ' degrees from what bOutsideAngle says, returns 0 instead of dividing by zero or going
            ' negative.
            If theta > 0 Then CalculateBarCutLength = CSng((Grilleapp.BarThickness / 2) / Math.Sin(theta))
        End If
    End Function
    ''' <summary>
    ''' Appends one line to a fixed text file, opening and closing it on every call and ignoring any
    ''' I/O error.
    ''' </summary>
    Private Sub WriteText(ByVal text As String)
        Try
            Dim sw As New System.IO.StreamWriter("c:\test\DLOSize.txt", True)
            sw.WriteLine(text)
            sw.Close()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' True when the interior, exterior or internal layer has a surround; otherwise the function
    ''' returns its default False.
    ''' </summary>
    Private Function UnitHasSurround(ByRef JoineryI As JoineryInfo) As Boolean

        If JoineryI.InteriorGrilles.SurroundSettings.HasSurround = True Then
            UnitHasSurround = True
        End If
        If JoineryI.ExteriorGrilles.SurroundSettings.HasSurround = True Then
            UnitHasSurround = True
        End If
        If JoineryI.InternalGrilles.SurroundSettings.HasSurround = True Then
            UnitHasSurround = True
        End If
    End Function
    ''' <summary>
    ''' Each call appends "::" and the text to the current value, so repeated limitations build up
    ''' as a "::"-separated list; nothing happens when the glass has no such question.
    ''' </summary>
    Private Sub AddPatternLimitation(ByVal oGlass As Glass, ByVal Text As String)
        If Not oGlass.Questions.Item("Pattern Limitations") Is Nothing Then
            Dim oQ As Question = oGlass.Questions.Item("Pattern Limitations")
            oQ.CurrentStringValue = oQ.CurrentStringValue & "::" & Text
        End If
    End Sub

    ''' <summary>
    ''' Drops bars with no segments in any of their four segment lists; removals are gathered first
    ''' and applied after the scan so the list is not changed while being enumerated.
    ''' </summary>
    Private Function RemoveInvalidGrilleBars(ByRef alGrilleBars As GrilleBarList) As Boolean

        Dim alToRemove As New GrilleBarList
        If Not alGrilleBars Is Nothing Then
            Dim intCount As Integer
            For Each oGB As GrilleBar In alGrilleBars
                intCount = 0
                intCount += oGB.GrilleBarSegments.Count
                intCount += oGB.GrilleBarSegmentsAirSpace.Count
                intCount += oGB.GrilleBarSegmentsForBOM.Count
                intCount += oGB.GrilleBarSegmentsInternal.Count

                If intCount = 0 Then
                    alToRemove.Add(oGB)
                End If
            Next
            For Each oGB As GrilleBar In alToRemove
                alGrilleBars.Remove(oGB)
            Next
        End If
    End Function

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Builds one bar at the given point and angle across oGlass, then replaces segment lists from
    ''' other outlines when supplied: the surround glass for main segments, the spacer glass for
    ''' internal segments and the exterior grille glass for airspace segments.
    ''' </summary>
    Public Function GetLineGrilleBar(ByVal xPoint As Single, ByVal yPoint As Single, ByVal angle As Single, ByVal BarThickness As Single, ByVal oGlass As Glass, ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, ByRef JoineryType As JoineryInfo) As GrilleBar

        Dim oGB As GrilleBar
        Dim tGB As GrilleBar

        Dim BarThickness_Internal As Single = -1
        If JoineryType.InternalGrilles.BarThickness > 0 Then
            BarThickness_Internal = JoineryType.InternalGrilles.BarThickness
            ' On a checkrail unit, a bar whose thickness equals the checkrail thickness within
            ' 0.0001 is taken as the checkrail bar and uses the internal checkrail thickness when
            ' one is set.
            If JoineryType.HasCheckrail = True And Math.Abs(BarThickness - JoineryType.CheckrailThickness) < 0.0001 Then
                If JoineryType.InternalGrilles.CheckRailBarThickness > 0 Then
                    BarThickness_Internal = JoineryType.InternalGrilles.CheckRailBarThickness

                End If
            End If
        End If

        ' The two-thickness overload is used only when an internal thickness was found, with -1
        ' marking none.
        If BarThickness_Internal > 0 Then
            oGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, BarThickness_Internal)
        Else
            oGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness)
        End If

        ' Surround segments replace the main segments unconditionally, even when the surround
        ' glass yields none.
        If Not oSurroundGlass Is Nothing Then
            tGB = oSurroundGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness)
            oGB.GrilleBarSegments = tGB.GrilleBarSegments
            tGB = Nothing
        End If

        If BarThickness_Internal > 0 And JoineryType.InternalGrilles.DrawToCutLength = True Then

            If Not oSpacerGlass Is Nothing Then
                tGB = oSpacerGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, BarThickness_Internal)
                ' Internal segments are replaced only when the spacer glass produced some, so an
                ' empty result keeps those from oGlass.
                If tGB.GrilleBarSegmentsInternal.Count > 0 Then
                    oGB.GrilleBarSegmentsInternal = tGB.GrilleBarSegmentsInternal
                End If
                tGB = Nothing
            End If

        End If

        ' Airspace segments use the exterior bar thickness, come from the exterior grille glass
        ' only when drawing to cut length and that glass exists, and replace the existing ones
        ' only when non-empty.
        If JoineryType.ExteriorGrilles.DrawGrilleBars = True Then

            'GrilleBar airspace should draw to modeled cut lengths only if drawn to cut length is true
            'and a exterior glass defined
            If JoineryType.ExteriorGrilles.DrawToCutLength = True AndAlso Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                tGB = JoineryType.ExteriorGrilles.Glass.GetLineGrilleBar(xPoint, yPoint, angle, JoineryType.ExteriorGrilles.BarThickness)
            Else
                tGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, JoineryType.ExteriorGrilles.BarThickness)
            End If
            If tGB.GrilleBarSegments.Count > 0 Then
                oGB.GrilleBarSegmentsAirSpace = tGB.GrilleBarSegments
            End If

        End If

        GetLineGrilleBar = oGB

    End Function

#End Region

End Class
#End Region

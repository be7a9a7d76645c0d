' Builds the prairie grille for one glass: it settles offsets from the glass's questions and the
' joinery settings, offsets the glass outline into oriented components, and turns each component
' into straight, radius, gothic or support bars. The steps run in a fixed order: surround and
' cut-length glasses first, then the bring-through answers and a second offset read, then two
' component passes (horizontal before sides, because side bars are trimmed to supports made during
' the arc work), then support, Frank, spoke and octagon steps. Local lists carry state between the
' stages: supportBars holds trim targets, compSupportMap records components for
' AddSupportGrilleBars, and headBars, leftBars, rightBars and sillBars keep drawn bars by
' orientation. Everything is gathered in barList and appended to the shared GrilleBars list only
' at the end.
Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary


#Region "Individual Bar Routines"

#Region " ApplyPrairiePattern"

    ''' <summary>
    ''' Builds the prairie bars for one glass and appends them to GrilleBars. The joineryInfo
    ''' coping offsets and the daylight-opening questions are changed along the way. Nothing
    ''' happens when "Grille Division Type" is "None".
    ''' </summary>
    Private Sub ApplyPrairiePattern(ByVal oGlass As Glass)

        Dim dAngle As Double
        Dim fDOHeight As Single
        Dim fDOStartX As Single
        Dim fDOStartY As Single
        Dim fDOWidth As Single
        Dim bDOSizing As Boolean
        Dim fArcLength As Single
        Dim fHorzBarDO As Single
        Dim fVertBarDO As Single
        Dim compSettingsRad As DrawSurroundRoutines.CompSettings
        Dim fHalfAngle As Single
        Dim fCenterY As Single
        Dim fSpan As Single
        Dim fLiteSize As Single
        Dim bFullHorizontal As Boolean
        Dim bFullVertical As Boolean
        Dim iNumWide As Integer
        Dim fBarThickness As Single
        Dim sillBars As GrilleBarList
        Dim bHorzThrough As Boolean
        Dim bVertThrough As Boolean
        Dim iLadderEnd As Integer
        Dim iLadder As Integer
        Dim sHorizontalBars As String
        Dim i As Integer
        Dim seg As ISegment
        Dim joineryInfo As JoineryInfoPrairie
        Dim leftBars As GrilleBarList
        Dim bar As GrilleBar
        Dim barList As GrilleBarList
        Dim oQuestion As Question
        Dim internalGlass As Glass
        ' interiorGlass and internalGlass are passed to every bar builder below. Each one stays
        ' Nothing unless the surround block or a cut-length setting supplies a glass for that
        ' layer, so the builders receive Nothing for any layer that has neither.
        Dim interiorGlass As Glass = Nothing
        internalGlass = Nothing
        Dim prevHorzBars As New GrilleBarList
        Dim prevVertBars As New GrilleBarList
        Dim rightBars As GrilleBarList
        Dim lastSupportBar As GrilleBar
        Dim iLadderStart As Integer
        Dim extraOffsets() As Double = Nothing
        barList = New GrilleBarList
        lastSupportBar = Nothing
        leftBars = New GrilleBarList
        rightBars = New GrilleBarList
        Dim radiusBars As GrilleBarList
        ' headBars, leftBars, rightBars and sillBars file drawn bars by component orientation as
        ' they are added. The split sill reads the newest head bar, and the Frank step reads the
        ' newest entry of each of the four lists.
        Dim headBars As New GrilleBarList
        sillBars = New GrilleBarList
        ' The bar thickness is read once here. Half of it is the usual shift between a division
        ' line and a bar edge in the geometry below, although several calls read
        ' Grilleapp.BarThickness directly.
        fBarThickness = Grilleapp.BarThickness
        barList = New GrilleBarList
        ' Start point, division type, surround, support, spoke and Frank settings all come from
        ' joineryInfo. Several of its members are rewritten further down (coping offsets, surround
        ' offsets), so any read after those writes sees the new values rather than the ones
        ' returned here.
        joineryInfo = GetJoineryTypeForPatternPrairie(oGlass)

        If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
            Dim sVerticalBars As String
            Dim iComp As Integer
            Dim bDrawComp As Boolean
            Dim fSpokeArc As Single
            Dim iPass As Integer
            Dim compSettings As DrawSurroundRoutines.CompSettings
            Dim eDivisionType As BasePatternLibrary.DivisionType
            ' Start point and division type are seeded from the joinery here; the division type is
            ' read from its DivisionEndPoint member, not from a member named for division type.
            Dim eStartPoint As DivisionStartPointEnum = joineryInfo.DivisionStartPoint
            eDivisionType = joineryInfo.DivisionEndPoint
            Dim startSegs As SegmentList
            Dim fEndAngle As Single
            Dim bHasSurround As Boolean
            Dim headOffsets() As Single
            Dim fSpokeInterval As Single
            Dim arcSegs As SegmentList
            Dim ladder As LadderSegs
            Dim leftOffsets() As Single
            Dim bMiddleSpoke As Boolean
            Dim fX As Single
            Dim fY As Single
            Dim barOffsets As Offsets
            Dim radSeg As RadiusSegment
            Dim surroundSegs As SegmentList
            Dim compSegs() As DrawSurroundRoutines.CompSegment
            Dim spokeBar As GrilleBar
            Dim spokeBars As GrilleBarList
            Dim compSource As SegmentList
            Dim arcBar As GrilleBar
            Dim rightOffsets() As Single
            Dim sillOffsets() As Single
            Dim supportBars As GrilleBarList
            Dim fStartAngle As Single
            Dim compSupportMap As Dictionary(Of DrawSurroundRoutines.CompSegment, DrawSurroundRoutines.CompSegment())
            Dim eSupportType As SupportBarsValid
            Dim surroundBars As GrilleBarList
            Dim dBarAngle As Double
            Dim offsetComps() As DrawSurroundRoutines.CompSegment
            Dim exteriorSurroundBars As GrilleBarList
            Dim internalSurroundBars As GrilleBarList
            Dim surroundBar As GrilleBar
            Dim otherSurroundBar As GrilleBar
            Dim iExt As Integer
            Dim iInt As Integer
            Dim lastBar As GrilleBar
            Dim rawComps() As DrawSurroundRoutines.CompSegment
            Dim radComps() As DrawSurroundRoutines.CompSegment
            Dim bBarProblem As Boolean
            Dim radComp As DrawSurroundRoutines.CompSegment
            Dim clipLine As LineSegment
            Dim bAnyProblem As Boolean
            Dim leftSupport As GrilleBar
            Dim rightSupport As GrilleBar
            Dim eGlassShape As WindowTypes
            Dim iRad As Integer
            Dim fMirrorX As Single
            Dim leftVertical As GrilleBar
            Dim rightVertical As GrilleBar
            Dim fHalfBarOffset As Single
            Dim fVertX As Single
            Dim fLeftOffset As Single
            Dim fGothicEndX As Single
            Dim bQuarterSupport As Boolean
            Dim quarterBar As GrilleBar
            Dim fSupportY As Single
            Dim fLineX As Single
            Dim fLeftOS As Single
            Dim fRadius As Single
            Dim fRightOS As Single
            Dim fRadCenterY As Single
            Dim fDX As Single
            Dim fDY As Single
            Dim vertGuide As GrilleBar
            Dim pt1 As Point
            Dim pt2 As Point
            Dim circle As RadiusSegment
            Dim vertLine As LineSegment
            Dim fThinBar As Single
            Dim mirrorGuide As GrilleBar
            Dim fMirrorGuideX As Single
            Dim fUnroundedX As Single
            Dim ptRight1 As Point
            Dim ptRight2 As Point
            Dim circleRight As RadiusSegment
            Dim rightGuide As GrilleBar
            Dim vertLineRight As LineSegment
            Dim fThinBarRight As Single
            Dim mirrorGuideRight As GrilleBar
            Dim fMirrorGuideRightX As Single
            Dim bHalfSupport As Boolean
            Dim halfBar As GrilleBar
            Dim leftGuide As GrilleBar
            Dim ptHalf1 As Point
            Dim ptHalf2 As Point
            Dim circleHalf As RadiusSegment
            Dim rightHalfGuide As GrilleBar
            Dim vertLineHalf As LineSegment
            Dim fHalfSupportY As Single
            Dim fHalfLineX As Single
            Dim fHalfLeftOS As Single
            Dim fHalfRadius As Single
            Dim fHalfCenterY As Single
            Dim fHalfDX As Single
            Dim fHalfDY As Single
            Dim springLine As LineSegment
            Dim dCompAngle As Double
            Dim sFacing As String
            Dim addedBar As GrilleBar
            Dim sideBar As GrilleBar
            Dim bSplitSill As Boolean
            Dim splitBar As GrilleBar
            Dim splitHeadBar As GrilleBar
            Dim addedSupports As GrilleBarList
            Dim supportComp As DrawSurroundRoutines.CompSegment
            Dim supportBar As GrilleBar
            Dim lastSillBar As GrilleBar
            Dim fWindowHeight As Single
            Dim frankHorzBar As GrilleBar
            Dim fStartX As Single
            Dim fFrankY As Single
            Dim eFrankType As FLWType
            Dim frankLeftBar As GrilleBar
            Dim frankBar As GrilleBar
            Dim frankRightBar As GrilleBar
            Dim frankTopBar As GrilleBar
            Dim fVerticalSpecify As Single
            Dim iFrankWide As Integer
            Dim divisions As List(Of Single)
            Dim eSpokeSupport As SupportBarsValid
            Dim bSkipSpoke As Boolean
            Dim bSpokeDrawn As Boolean
            Dim iSpokes As Integer
            Dim fAngleStep As Single
            Dim fStartAng As Single
            Dim fSweep As Single
            Dim angledBars As GrilleBarList
            Dim straightBars As GrilleBarList
            Dim angledBar As GrilleBar
            Dim fCutAngle As Single
            Dim barDistances As List(Of KeyValuePair(Of GrilleBar, Single))
            Dim distances As List(Of Single)
            Dim fMaxX As Single
            Dim fMaxY As Single
            Dim midPoint As Point
            Dim fMinX As Single
            Dim fMinY As Single
            Dim fPerpDist As Single
            Dim straightBar As GrilleBar
            Dim secondNearest As KeyValuePair(Of GrilleBar, Single)
            Dim nearest As KeyValuePair(Of GrilleBar, Single)
            Dim fDist As Single
            Dim pair As KeyValuePair(Of GrilleBar, Single)
            Dim cutBar As GrilleBar

            ' A visible "Custom Specify Type" overrides the joinery start point and division
            ' type. Any other answer keeps the joinery values.
            If oGlass.Questions("Custom Specify Type").Visible Then
                Select Case oGlass.Questions("Custom Specify Type").CurrentStringValue
                    ' Each answer pairs a start point with a division type. The three CL answers
                    ' give CenterLine division measured from the glass, the OS frame or the
                    ' daylight opening, and only the plain "Daylight Opening" answer gives DLO
                    ' division.
                    Case "CL Coordinates from Glass"
                        eStartPoint = DivisionStartPointEnum.Based_From_Glass
                        eDivisionType = BasePatternLibrary.DivisionType.CenterLine
                    Case "CL Coordinates from OS Unit"
                        eStartPoint = DivisionStartPointEnum.Based_From_OS_Frame
                        eDivisionType = BasePatternLibrary.DivisionType.CenterLine
                    Case "Daylight Opening"
                        eStartPoint = DivisionStartPointEnum.Based_From_DaylightOpening
                        eDivisionType = BasePatternLibrary.DivisionType.DLO
                    Case "CL Coordinates from Daylight Opening"
                        eStartPoint = DivisionStartPointEnum.Based_From_DaylightOpening
                        eDivisionType = BasePatternLibrary.DivisionType.CenterLine
                End Select
            End If
            ' The support type is read once and steers later choices: FullSupports draws gothic
            ' supports as a single line at angle 0, lets vertical side bars skip trimming on the
            ' side not named by the window facing, and changes how spokes are bounded.
            eSupportType = GetSupportBarType(oGlass, joineryInfo)
            ' GetDOWidth and GetDOHeight supply fDOStartX, fDOWidth, fDOStartY and fDOHeight.
            ' These bound the guide lines, leg lines and spring lines below, while other steps
            ' read the glass's own DOStartX, DOWidth, DOStartY and DOHeight instead, so the two
            ' sets of values are not interchangeable in this method.
            Me.GetDOWidth(oGlass, window, fDOStartX, fDOWidth, joineryInfo)
            Me.GetDOHeight(oGlass, window, fDOStartY, fDOHeight, joineryInfo)
            startSegs = Nothing
            ' OS-frame start points follow the joinery's own start point: glass segments if it
            ' is glass-based, DO segments otherwise. Unmatched start points leave startSegs as
            ' Nothing.
            If eStartPoint = DivisionStartPointEnum.Based_From_DaylightOpening Then
                startSegs = oGlass.DOSegments
            ElseIf eStartPoint = DivisionStartPointEnum.Based_From_Glass Then
                startSegs = oGlass.GlassSegments
            ElseIf eStartPoint = DivisionStartPointEnum.Based_From_OS_Frame Then
                If joineryInfo.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.Based_From_Glass Then
                    startSegs = oGlass.GlassSegments
                Else
                    startSegs = oGlass.DOSegments
                End If
            End If
            surroundBars = New GrilleBarList
            ' surroundSegs is the segment argument of every DrawSurround call below. Once those
            ' calls are done, a non-empty list becomes the daylight opening of the interior glass
            ' built further down.
            surroundSegs = New SegmentList
            bHasSurround = GrillePatternHelperFunctions.UnitHasSurround(joineryInfo)
            If bHasSurround Then
                surroundSegs = New SegmentList
                ' Nothing here marks an exterior or internal layer that has no surround; the merge
                ' below tests for Nothing before it pairs any bars.
                internalSurroundBars = Nothing
                exteriorSurroundBars = Nothing
                With joineryInfo.ExteriorGrilles.SurroundSettings
                    If .HasSurround Then
                        .SurroundHeadOffsetfromDLO = joineryInfo.ExteriorGrilles.CopingOffsetHead
                        .SurroundSideOffsetfromDLO = joineryInfo.ExteriorGrilles.CopingOffsetSide
                        .SurroundSillOffsetfromDLO = joineryInfo.ExteriorGrilles.CopingOffsetSill
                        ' The coping offsets are zeroed after being moved into the surround
                        ' settings. The GetCutLengthGlass call for these grilles further down
                        ' therefore receives zero coping offsets.
                        joineryInfo.ExteriorGrilles.CopingOffsetSill = 0
                        joineryInfo.ExteriorGrilles.CopingOffsetSide = 0
                        joineryInfo.ExteriorGrilles.CopingOffsetHead = 0
                        ' Glass-based coping also steps over the surround width. Example: head
                        ' offset 0.5 and head width 0.75 give 1.25.
                        Select Case joineryInfo.ExteriorGrilles.CopingStartPoint
                            Case BasePatternLibrary.DivisionStartPointEnum.Based_From_Glass
                                .SurroundHeadOffsetfromDLO += .SurroundHeadWidth
                                .SurroundSideOffsetfromDLO += .SurroundSideWidth
                                .SurroundSillOffsetfromDLO += .SurroundSillWidth
                        End Select
                        ' DrawSurround takes the sill, side and head offsets, then the sill, side
                        ' and head widths, the shared segment list and the layer's coping start
                        ' point. The exterior bars it returns are not drawn themselves; only their
                        ' segments are copied onto the interior bars in the merge below.
                        exteriorSurroundBars = DrawSurroundRoutines.DrawSurround(oGlass, .SurroundSillOffsetfromDLO, .SurroundSideOffsetfromDLO, .SurroundHeadOffsetfromDLO, .SurroundSillWidth, .SurroundSideWidth, .SurroundHeadWidth, surroundSegs, joineryInfo.ExteriorGrilles.CopingStartPoint)
                    End If
                End With
                ' The internal layer repeats the exterior steps with its own coping offsets,
                ' widths and coping start point, and its coping offsets are zeroed in the same
                ' way. Its bars feed GrilleBarSegmentsInternal in the merge below.
                With joineryInfo.InternalGrilles.SurroundSettings
                    If .HasSurround Then
                        .SurroundHeadOffsetfromDLO = joineryInfo.InternalGrilles.CopingOffsetHead
                        .SurroundSideOffsetfromDLO = joineryInfo.InternalGrilles.CopingOffsetSide
                        .SurroundSillOffsetfromDLO = joineryInfo.InternalGrilles.CopingOffsetSill
                        joineryInfo.InternalGrilles.CopingOffsetSill = 0
                        joineryInfo.InternalGrilles.CopingOffsetSide = 0
                        joineryInfo.InternalGrilles.CopingOffsetHead = 0
                        Select Case joineryInfo.InternalGrilles.CopingStartPoint
                            Case BasePatternLibrary.DivisionStartPointEnum.Based_From_Glass
                                .SurroundHeadOffsetfromDLO += .SurroundHeadWidth
                                .SurroundSideOffsetfromDLO += .SurroundSideWidth
                                .SurroundSillOffsetfromDLO += .SurroundSillWidth
                        End Select
                        internalSurroundBars = DrawSurroundRoutines.DrawSurround(oGlass, .SurroundSillOffsetfromDLO, .SurroundSideOffsetfromDLO, .SurroundHeadOffsetfromDLO, .SurroundSillWidth, .SurroundSideWidth, .SurroundHeadWidth, surroundSegs, joineryInfo.InternalGrilles.CopingStartPoint)
                    End If
                End With
                ' Unlike the exterior and internal blocks, the interior offsets are added onto
                ' the values already in the surround settings with +=. This block also runs
                ' when HasSurround is False. In that case the bars are still built and then
                ' have their segments cleared at the end, so they remain the index-matched
                ' base for the exterior and internal merge below.
                With joineryInfo.InteriorGrilles.SurroundSettings
                    .SurroundHeadOffsetfromDLO += joineryInfo.InteriorGrilles.CopingOffsetHead
                    .SurroundSideOffsetfromDLO += joineryInfo.InteriorGrilles.CopingOffsetSide
                    .SurroundSillOffsetfromDLO += joineryInfo.InteriorGrilles.CopingOffsetSill
                    joineryInfo.InteriorGrilles.CopingOffsetSill = 0
                    joineryInfo.InteriorGrilles.CopingOffsetSide = 0
                    joineryInfo.InteriorGrilles.CopingOffsetHead = 0
                    Select Case joineryInfo.InteriorGrilles.CopingStartPoint
                        Case BasePatternLibrary.DivisionStartPointEnum.Based_From_Glass
                            .SurroundHeadOffsetfromDLO += .SurroundHeadWidth
                            .SurroundSideOffsetfromDLO += .SurroundSideWidth
                            .SurroundSillOffsetfromDLO += .SurroundSillWidth
                    End Select
                    ' The interior surround is drawn from the DLO first, and redrawn from the
                    ' coping start point only when drawing to cut length.
                    surroundBars = DrawSurroundRoutines.DrawSurround(oGlass, .SurroundSillOffsetfromDLO, .SurroundSideOffsetfromDLO, .SurroundHeadOffsetfromDLO, .SurroundSillWidth, .SurroundSideWidth, .SurroundHeadWidth, surroundSegs, BasePatternLibrary.DivisionStartPointEnum.Based_From_DaylightOpening)
                    ' And evaluates both flags here. The redraw keeps the same offsets and widths
                    ' but measures from the interior coping start point, and its result replaces
                    ' the DLO-based bars entirely instead of adding to them.
                    If joineryInfo.InteriorGrilles.DrawGrilleBars And joineryInfo.InteriorGrilles.DrawToCutLength Then
                        surroundBars = DrawSurroundRoutines.DrawSurround(oGlass, .SurroundSillOffsetfromDLO, .SurroundSideOffsetfromDLO, .SurroundHeadOffsetfromDLO, .SurroundSillWidth, .SurroundSideWidth, .SurroundHeadWidth, surroundSegs, joineryInfo.InteriorGrilles.CopingStartPoint)
                    End If
                    If Not .HasSurround Then
                        For Each bar In surroundBars
                            bar.GrilleBarSegments.Clear()
                        Next
                    End If
                End With
                If Not IsNothing(surroundBars) Then
                    ' Exterior and internal surround bars are paired with the interior ones by
                    ' index only. They are merged only when the counts are equal; otherwise
                    ' their segments are not carried over.
                    If Not IsNothing(exteriorSurroundBars) AndAlso exteriorSurroundBars.Count = surroundBars.Count Then
                        ' Pairs where either bar is Nothing are skipped one by one. Each interior
                        ' bar receives the whole segment list of its exterior partner in
                        ' GrilleBarSegmentsAirSpace, so after both merges one interior bar holds
                        ' the segments of all three layers.
                        For iExt = 0 To exteriorSurroundBars.Count - 1
                            surroundBar = surroundBars(iExt)
                            otherSurroundBar = exteriorSurroundBars(iExt)
                            If Not IsNothing(surroundBar) AndAlso Not IsNothing(otherSurroundBar) Then
                                surroundBar.GrilleBarSegmentsAirSpace.AddRange(otherSurroundBar.GrilleBarSegments)
                            End If
                        Next
                    End If
                    ' The internal layer merges under the same equal-count and Nothing rules as
                    ' the exterior one, but into GrilleBarSegmentsInternal.
                    If Not IsNothing(internalSurroundBars) AndAlso internalSurroundBars.Count = surroundBars.Count Then
                        For iInt = 0 To internalSurroundBars.Count - 1
                            surroundBar = surroundBars(iInt)
                            otherSurroundBar = internalSurroundBars(iInt)
                            If Not IsNothing(surroundBar) AndAlso Not IsNothing(otherSurroundBar) Then
                                surroundBar.GrilleBarSegmentsInternal.AddRange(otherSurroundBar.GrilleBarSegments)
                            End If
                        Next
                    End If
                End If
                ' The interior glass keeps the outer glass geometry but uses the surround
                ' segments as its daylight opening.
                If surroundSegs.Count > 0 Then
                    ' A new Glass is built only when the surround produced segments; a surround
                    ' that produced none leaves interiorGlass as Nothing, and the bar builders
                    ' then get no interior glass.
                    interiorGlass = New Glass()
                    ' GetOAValues derives the new glass's DO start and size from the surround
                    ' outline in surroundSegs. The remaining properties below are taken from
                    ' oGlass, so only the daylight opening differs between the two glasses.
                    DrawSurroundRoutines.GetOAValues(surroundSegs, interiorGlass.DOStartX, interiorGlass.DOStartY, interiorGlass.DOWidth, interiorGlass.DOHeight)
                    interiorGlass.GlassFacing = oGlass.GlassFacing
                    interiorGlass.GlassSegments = oGlass.GlassSegments
                    interiorGlass.GlassShape = oGlass.GlassShape
                    interiorGlass.Height = oGlass.Height
                    interiorGlass.StartX = oGlass.StartX
                    interiorGlass.StartY = oGlass.StartY
                    interiorGlass.Width = oGlass.Width
                    interiorGlass.DOSegments = surroundSegs
                End If
            ElseIf joineryInfo.InteriorGrilles.DrawToCutLength Then
                ' Without a surround, an interior cut-length glass is built by GetCutLengthGlass
                ' and read back from InteriorGrilles.Glass. If neither this branch nor the
                ' surround branch sets it, interiorGlass stays Nothing.
                GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, joineryInfo.InteriorGrilles)
                interiorGlass = joineryInfo.InteriorGrilles.Glass
            End If
            ' The internal cut-length glass is built only for a layer with a positive bar
            ' thickness that is also drawn to cut length; And evaluates both conditions.
            If joineryInfo.InternalGrilles.BarThickness > 0 And joineryInfo.InternalGrilles.DrawToCutLength Then
                GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, joineryInfo.InternalGrilles)
                internalGlass = joineryInfo.InternalGrilles.Glass
            End If
            ' Unlike the interior and internal layers, the exterior layer gets a cut-length glass
            ' here with no condition attached.
            GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, joineryInfo.ExteriorGrilles)
            ' Both answers are tested by substring with InStr further down, for "Left", "Right",
            ' "Center", "Top" and "Bottom", so a single answer can name several sides at once.
            sVerticalBars = oGlass.Questions("Vertical Bars").CurrentStringValue
            sHorizontalBars = oGlass.Questions("Horizontal Bars").CurrentStringValue
            ladder = New LadderSegs()
            ' GetLadderCount fills the rung counts per side (Head, LeftSide, RightSide, Sill) that
            ' bound the rung loop in both passes; a side whose count is 0 draws nothing.
            GetLadderCount(oGlass, ladder)
            barOffsets = New Offsets()
            ' GetOffsets fills barOffsets with one offset per rung for each side. The rung loop
            ' indexes these arrays directly by rung number, so each must hold at least as many
            ' entries as the matching ladder count; a shorter array throws before the Try that
            ' guards arc drawing is reached.
            GetOffsets(oGlass, startSegs, ladder, eStartPoint, eDivisionType, barOffsets, extraOffsets)
            headOffsets = barOffsets.HeadOffsets
            sillOffsets = barOffsets.SillOffsets
            leftOffsets = barOffsets.LeftOffsets
            rightOffsets = barOffsets.RightOffsets
            bHorzThrough = False
            ' Visibility is read from glass(0), not from this glass. Only "Yes" counts for
            ' horizontal bars, while vertical bars also accept "Custom Aligned".
            If oGlass.Questions("Bring Horizontal Bars Through") IsNot Nothing AndAlso (oGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" And glass(0).Questions("Bring Horizontal Bars Through").Visible) Then
                bHorzThrough = True
            End If
            ' With all daylight openings the same, every glass after the first brings bars
            ' through.
            If joineryInfo.AllDOsSame AndAlso oGlass IsNot glass(0) Then
                bHorzThrough = True
            End If
            If bHorzThrough Then
                prevHorzBars = GetPreviousHorizontalGrilleBars(oGlass)
            End If
            bVertThrough = False
            If oGlass.Questions("Bring Vertical Bars Through") IsNot Nothing AndAlso (oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" Or oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned") AndAlso glass(0).Questions("Bring Vertical Bars Through").Visible Then
                bVertThrough = True
            End If
            If joineryInfo.AllDOsSame AndAlso oGlass IsNot glass(0) Then
                bVertThrough = True
            End If
            If bVertThrough Then
                ' "Custom Aligned" gathers previous points rather than previous vertical bars. Any
                ' other answer, including a glass forced through by AllDOsSame, takes the previous
                ' vertical bars.
                If oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned" Then
                    prevVertBars = GetPreviousPoints(oGlass)
                Else
                    prevVertBars = GetPreviousVerticalGrilleBars(oGlass)
                End If
            End If
            ' DO sizing applies only to rectangles.
            If joineryInfo.BringThroughOption = BasePatternLibrary.BringThroughOptions.AlignDaylightOpenings Then
                Select Case oGlass.GlassShape
                    Case WindowTypes.Rectangle
                        If joineryInfo.DOSizing Then
                            bDOSizing = True
                        End If
                End Select
            End If
            ' A "Typical" division type with no bring-through option also turns DO sizing on for
            ' rectangles, through the same DOSizing flag. bDOSizing is never turned off again once
            ' set.
            If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 AndAlso joineryInfo.BringThroughOption = BasePatternLibrary.BringThroughOptions.None Then
                Select Case oGlass.GlassShape
                    Case WindowTypes.Rectangle
                        If joineryInfo.DOSizing Then
                            bDOSizing = True
                        End If
                End Select
            End If
            ' The first sill offset (else the first head offset) is written negated into the
            ' question and locked. If neither array has entries, the stored value is based on
            ' 0. Example: -2 + 0.25 + 0.375 is stored as 1.375.
            If (bHorzThrough Or (bVertThrough And bDOSizing)) AndAlso Not joineryInfo.AllDOsSame Then
                If Not IsNothing(sillOffsets) AndAlso sillOffsets.Length > 0 Then
                    fHorzBarDO = sillOffsets(0)
                ElseIf Not IsNothing(headOffsets) AndAlso headOffsets.Length > 0 Then
                    fHorzBarDO = headOffsets(0)
                End If
                oQuestion = oGlass.Questions("Horizontal Bar Daylight Opening")
                If Not IsNothing(oQuestion) Then
                    ' Start point and division type each add their own term to the value. Example:
                    ' an OS-frame start with CenterLine division adds nothing, so a first sill
                    ' offset of -2 is stored as 2.
                    Select Case eStartPoint
                        Case DivisionStartPointEnum.Based_From_DaylightOpening
                            ' The light-speed width offset applies to DLO-based and
                            ' glass-based start points only.
                            fHorzBarDO += joineryInfo.LightSpeedWidthOffset
                        Case DivisionStartPointEnum.Based_From_Glass
                            fHorzBarDO += joineryInfo.LightSpeedWidthOffset
                    End Select
                    Select Case eDivisionType
                        Case BasePatternLibrary.DivisionType.DLO
                            fHorzBarDO += fBarThickness / 2
                    End Select
                    oQuestion.SetCurrentFloatValueAndAnsweredBy(-fHorzBarDO, AnsweredBy.Program)
                    oQuestion.Locked = True
                End If
            End If
            ' The vertical question follows the horizontal one: the first left offset, else the
            ' first right offset, then the same start-point and division terms, stored negated and
            ' locked. It runs for vertical bring-through, or for horizontal bring-through with DO
            ' sizing, unless all daylight openings are the same.
            If (bVertThrough Or (bHorzThrough And bDOSizing)) AndAlso Not joineryInfo.AllDOsSame Then
                If Not IsNothing(leftOffsets) AndAlso leftOffsets.Length > 0 Then
                    fVertBarDO = leftOffsets(0)
                ElseIf Not IsNothing(rightOffsets) AndAlso rightOffsets.Length > 0 Then
                    fVertBarDO = rightOffsets(0)
                End If
                oQuestion = oGlass.Questions("Vertical Bar Daylight Opening")
                If Not IsNothing(oQuestion) Then
                    Select Case eStartPoint
                        Case DivisionStartPointEnum.Based_From_DaylightOpening
                            fVertBarDO += joineryInfo.LightSpeedWidthOffset
                        Case DivisionStartPointEnum.Based_From_Glass
                            fVertBarDO += joineryInfo.LightSpeedWidthOffset
                    End Select
                    Select Case eDivisionType
                        Case BasePatternLibrary.DivisionType.DLO
                            fVertBarDO += fBarThickness / 2
                    End Select
                    oQuestion.SetCurrentFloatValueAndAnsweredBy(-fVertBarDO, AnsweredBy.Program)
                    oQuestion.Locked = True
                End If
            End If
            If bHorzThrough Or bVertThrough Then
                ' Offsets are fetched again after the daylight-opening questions are set, and
                ' they replace the arrays read earlier.
                GetOffsets(oGlass, startSegs, ladder, eStartPoint, eDivisionType, barOffsets, extraOffsets)
                headOffsets = barOffsets.HeadOffsets
                sillOffsets = barOffsets.SillOffsets
                leftOffsets = barOffsets.LeftOffsets
                rightOffsets = barOffsets.RightOffsets
            End If
            ' The OS frame uses DO segments here, while startSegs may have used glass segments
            ' for it.
            compSource = New SegmentList
            Select Case eStartPoint
                Case DivisionStartPointEnum.Based_From_DaylightOpening
                    compSource = oGlass.DOSegments
                Case DivisionStartPointEnum.Based_From_OS_Frame
                    compSource = oGlass.DOSegments
                Case Else
                    compSource = oGlass.GlassSegments
            End Select
            ' GetCompSegments splits the chosen outline into oriented components such as head,
            ' sides and sill. These drive both passes below and are the base that every rung
            ' offsets.
            compSegs = DrawSurroundRoutines.GetCompSegments(compSource, oGlass.GlassShape, oGlass.GlassFacing)
            compSettings = New DrawSurroundRoutines.CompSettings()
            ' A newly made CompSettings is used here before any offset is written to it, so these
            ' are the base components. Each rung later recomputes the whole array from compSegs
            ' with that rung's offsets.
            compSegs = DrawSurroundRoutines.CalcCompLengths(compSegs, compSettings)
            ' supportBars collects bars that only serve as trim targets: gothic, quarter-round and
            ' half-round supports go here, while the bars actually drawn go to barList. Its count
            ' also switches on support-dependent rules later in the rung loop.
            supportBars = New GrilleBarList
            ' compSupportMap maps each component drawn on its last rung to the whole offset
            ' component array of that rung. AddSupportGrilleBars reads both after the passes, and
            ' ContainsKey keeps a component from being recorded twice.
            compSupportMap = New Dictionary(Of DrawSurroundRoutines.CompSegment, DrawSurroundRoutines.CompSegment())
            ' Pass 0 draws horizontal (head and sill) components and pass 1 draws the sides.
            ' Side bars are trimmed against supportBars, which are only filled during the arc
            ' work of pass 0, so this order matters.
            For iPass = 0 To 1
                ' A zero-length component array gives UBound -1, so neither pass runs and only the
                ' later Frank, spoke and octagon steps can add bars.
                For i = 0 To UBound(compSegs)
                    bDrawComp = False
                    If iPass = 0 Then
                        Select Case compSegs(i).Orientation
                            Case DrawSurroundRoutines.Orientation.Sill
                                ' A sill bar is drawn for "Bottom" or "Center". Every
                                ' orientation other than sill and the two sides (head, left
                                ' head, right head) is drawn for "Top".
                                If InStr(sHorizontalBars, "Bottom") > 0 Or InStr(sHorizontalBars, "Center") > 0 Then
                                    bDrawComp = True
                                End If
                            ' Side components are left for pass 1.
                            Case DrawSurroundRoutines.Orientation.LeftSide, DrawSurroundRoutines.Orientation.RightSide
                            Case Else
                                If InStr(sHorizontalBars, "Top") > 0 Then
                                    bDrawComp = True
                                End If
                        End Select
                    ElseIf iPass = 1 Then
                        ' Pass 1 looks only at the two sides; every other orientation was handled
                        ' in pass 0 and is skipped here.
                        Select Case compSegs(i).Orientation
                            Case DrawSurroundRoutines.Orientation.LeftSide
                                ' "Center" in the vertical bars answer draws the left side
                                ' component but not the right one.
                                If InStr(sVerticalBars, "Left") > 0 Or InStr(sVerticalBars, "Center") > 0 Then
                                    bDrawComp = True
                                End If
                            Case DrawSurroundRoutines.Orientation.RightSide
                                If InStr(sVerticalBars, "Right") > 0 Then
                                    bDrawComp = True
                                End If
                        End Select
                    End If
                    If bDrawComp Then
                        ' All offsets are reset for each component, so only this component's
                        ' side is offset.
                        compSettings.HeadO = 0
                        compSettings.SideO = 0
                        compSettings.LeftSideO = 0
                        compSettings.RightSideO = 0
                        compSettings.SillO = 0
                        iLadderStart = 0
                        iLadderEnd = 0
                        ' Orientations not listed leave iLadderEnd at 0, which becomes -1
                        ' after the decrement, so the ladder loop does not run. A ladder count
                        ' of 0 has the same effect.
                        Select Case compSegs(i).Orientation
                            Case DrawSurroundRoutines.Orientation.Head, DrawSurroundRoutines.Orientation.LeftHead, DrawSurroundRoutines.Orientation.RightHead
                                iLadderEnd = ladder.Head
                            Case DrawSurroundRoutines.Orientation.LeftSide
                                iLadderEnd = ladder.LeftSide
                            Case DrawSurroundRoutines.Orientation.RightSide
                                iLadderEnd = ladder.RightSide
                            Case DrawSurroundRoutines.Orientation.Sill
                                iLadderEnd = ladder.Sill
                        End Select
                        iLadderEnd -= 1
                        ' One pass per ladder rung. Anything added only when iLadder =
                        ' iLadderEnd (support bars, the compSupportMap entries) belongs to the
                        ' last rung only.
                        For iLadder = iLadderStart To iLadderEnd
                            ' The orientation decides which offset array is indexed by iLadder and
                            ' which single offset field receives the value. LeftHead and RightHead
                            ' use the head offsets just as Head does.
                            Select Case compSegs(i).Orientation
                                Case DrawSurroundRoutines.Orientation.Head, DrawSurroundRoutines.Orientation.LeftHead, DrawSurroundRoutines.Orientation.RightHead
                                    If eDivisionType = BasePatternLibrary.DivisionType.DLO Then
                                        compSettings.HeadO = headOffsets(iLadder)
                                    Else
                                        compSettings.HeadO = headOffsets(iLadder)
                                    End If
                                Case DrawSurroundRoutines.Orientation.LeftSide
                                    If eDivisionType = BasePatternLibrary.DivisionType.DLO And Not bVertThrough Then
                                        compSettings.LeftSideO = leftOffsets(iLadder)
                                    Else
                                        compSettings.LeftSideO = leftOffsets(iLadder)
                                    End If
                                Case DrawSurroundRoutines.Orientation.RightSide
                                    If eDivisionType = BasePatternLibrary.DivisionType.DLO And Not bVertThrough Then
                                        compSettings.RightSideO = rightOffsets(iLadder)
                                    Else
                                        compSettings.RightSideO = rightOffsets(iLadder)
                                    End If
                                Case DrawSurroundRoutines.Orientation.Sill
                                    If eDivisionType = BasePatternLibrary.DivisionType.DLO Then
                                        compSettings.SillO = sillOffsets(iLadder)
                                    Else
                                        compSettings.SillO = sillOffsets(iLadder)
                                    End If
                            End Select
                            ' On a half round the side offsets follow the head offset, so the
                            ' arc and its legs move inward together.
                            If compSegs(i).Orientation = DrawSurroundRoutines.Orientation.Head Then
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.HalfRound
                                        compSettings.SideO = compSettings.HeadO
                                        compSettings.LeftSideO = compSettings.SideO
                                        compSettings.RightSideO = compSettings.SideO
                                End Select
                            End If
                            ' Once support bars exist, a negative side offset replaces the
                            ' head offset for this rung.
                            If supportBars.Count > 0 Then
                                ' SideO is tested first, then LeftSideO, then RightSideO, and the
                                ' first negative one wins. Example: a left-side rung with
                                ' LeftSideO -1.25 sets HeadO to -1.25, since SideO stays 0 for
                                ' that rung.
                                If compSettings.SideO < 0 Then
                                    compSettings.HeadO = compSettings.SideO
                                ElseIf compSettings.LeftSideO < 0 Then
                                    compSettings.HeadO = compSettings.LeftSideO
                                ElseIf compSettings.RightSideO < 0 Then
                                    compSettings.HeadO = compSettings.RightSideO
                                End If
                            End If
                            ' Offsets are applied to every component. Only those with the same
                            ' orientation as compSegs(i) are used below.
                            offsetComps = DrawSurroundRoutines.CalcCompLengths(compSegs, compSettings)
                            ' For each offset component with the same orientation, a pair where
                            ' both have a radius goes to arc drawing, and a pair where both have a
                            ' line segment goes to straight-bar drawing. A pair that fits neither
                            ' is passed over.
                            For iComp = 0 To UBound(offsetComps)
                                If offsetComps(iComp).Orientation = compSegs(i).Orientation Then
                                    ' A radius component is matched to the base component only
                                    ' when both have a radius and their centres agree within
                                    ' 1/32 (0.03125) in X and Y.
                                    If offsetComps(iComp).OSRadius > 0 And compSegs(i).OSRadius > 0 Then
                                        If Math.Abs(offsetComps(iComp).RadSeg.CenterX - compSegs(i).RadSeg.CenterX) < 0.03125 And Math.Abs(offsetComps(iComp).RadSeg.CenterY - compSegs(i).RadSeg.CenterY) < 0.03125 Then
                                            ' A fresh, unadjusted component set is taken so the
                                            ' head offset can be corrected by how far
                                            ' CalcCompLengths moved the radius. Example:
                                            ' adjusted radius 24 and raw radius 24.5 add -0.5 to
                                            ' HeadO.
                                            rawComps = DrawSurroundRoutines.GetCompSegments(compSource, oGlass.GlassShape, oGlass.GlassFacing)
                                            compSettingsRad.HeadO = compSettings.HeadO
                                            ' Index i is only meaningful in rawComps when both
                                            ' arrays have the same length.
                                            If UBound(compSegs) = UBound(rawComps) Then
                                                ' A component that holds its arc only in Seg gets
                                                ' RadSeg filled by casting, so both arrays expose a
                                                ' RadiusSegment for the radius difference that
                                                ' follows.
                                                If compSegs(i).RadSeg Is Nothing And compSegs(i).Seg IsNot Nothing Then
                                                    compSegs(i).RadSeg = CType(compSegs(i).Seg, RadiusSegment)
                                                End If
                                                If rawComps(i).RadSeg Is Nothing And rawComps(i).Seg IsNot Nothing Then
                                                    rawComps(i).RadSeg = CType(rawComps(i).Seg, RadiusSegment)
                                                End If
                                                If compSegs(i).RadSeg IsNot Nothing And rawComps(i).RadSeg IsNot Nothing Then
                                                    compSettingsRad.HeadO += (compSegs(i).RadSeg.Radius - rawComps(i).RadSeg.Radius)
                                                End If
                                            End If
                                            If compSegs(i).Orientation = DrawSurroundRoutines.Orientation.Head Then
                                                Select Case oGlass.GlassShape
                                                    Case WindowTypes.HalfRound
                                                        compSettings.SideO = compSettings.HeadO
                                                        compSettings.LeftSideO = compSettings.SideO
                                                        compSettings.RightSideO = compSettings.SideO
                                                End Select
                                            End If
                                            ' radComps are the raw components offset at the
                                            ' corrected head offset. They supply most arc
                                            ' endpoints below, while offsetComps supply most
                                            ' centres and radii.
                                            radComps = DrawSurroundRoutines.CalcCompLengths(rawComps, compSettingsRad)
                                            ' Any exception while building this arc is turned
                                            ' into a pattern limitation, and processing
                                            ' continues with the next rung.
                                            Try
                                                ' radComp is first taken at iComp, the position the
                                                ' matched component has in offsetComps.
                                                radComp = radComps(iComp)
                                                ' When the array lengths differ, the index no longer
                                                ' lines up. The component whose RadSeg is the same
                                                ' object as offsetComps(i).RadSeg is searched for
                                                ' instead.
                                                If radComps.Length <> offsetComps.Length AndAlso IsNothing(radComps(i).RadSeg) Then
                                                    For iRad = 0 To UBound(radComps)
                                                        If Not IsNothing(radComps(iRad).RadSeg) AndAlso radComps(iRad).RadSeg Is offsetComps(i).RadSeg Then
                                                            radComp = radComps(iRad)
                                                        End If
                                                    Next
                                                End If
                                                ' Half of the swept angle is added to the end angle.
                                                ' Example: start 0.5 rad and end 1.5 rad give half
                                                ' 0.5 and an end angle of 2.0.
                                                fStartAngle = CSng(SharedLibrary.DrawingHelpers.GetAngle(radComp.RadSeg.CenterX, radComp.RadSeg.CenterY, radComp.StartPoint.X, radComp.StartPoint.Y))
                                                fEndAngle = CSng(SharedLibrary.DrawingHelpers.GetAngle(radComp.RadSeg.CenterX, radComp.RadSeg.CenterY, radComp.EndPoint.X, radComp.EndPoint.Y))
                                                ' If the two angles are equal, neither branch runs
                                                ' and fHalfAngle keeps the value left by the
                                                ' previous arc (0 on the first one), which is then
                                                ' added to fEndAngle.
                                                If fStartAngle > fEndAngle Then
                                                    fHalfAngle = (fStartAngle - fEndAngle) / 2
                                                ElseIf fEndAngle > fStartAngle Then
                                                    fHalfAngle = (fEndAngle - fStartAngle) / 2
                                                End If
                                                fEndAngle += fHalfAngle
                                                eGlassShape = oGlass.GlassShape
                                                ' radiusBars is created fresh for each arc, so the
                                                ' problem check below sees only this arc's bars.
                                                radiusBars = New GrilleBarList
                                                ' The glass shape picks the arc builder: gothic
                                                ' halves, gothic halves with legs and supports,
                                                ' quarter or half rounds with optional spring-line
                                                ' supports, a full circle, or a plain radius bar for
                                                ' any other shape.
                                                Select Case eGlassShape
                                                    Case WindowTypes.Gothic
                                                        ' The half is chosen by comparing the arc's start X
                                                        ' with the centre X of the offset component: an arc
                                                        ' starting left of centre draws the left half from
                                                        ' its start point toward the centre.
                                                        If radComp.StartPoint.X < offsetComps(i).RadSeg.CenterX Then
                                                            radiusBars.AddRange(GetGrilleBarRoutines.GetGothicGrilleBar(radComp.StartPoint.X, radComp.StartPoint.Y, offsetComps(i).RadSeg.CenterX, offsetComps(i).RadSeg.CenterY, Grilleapp.BarThickness, WeltaRia.Glass.Direction.Left, WeltaRia.Glass.Gothic.Standard, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                        Else
                                                            ' The right half of a gothic arch is drawn from its
                                                            ' end point toward X mirrored past that point.
                                                            ' Example: end X 30 with centre X 20 gives 40.
                                                            fMirrorX = radComp.EndPoint.X + (radComp.EndPoint.X - offsetComps(i).RadSeg.CenterX)
                                                            radiusBars.AddRange(GetGrilleBarRoutines.GetGothicGrilleBar(radComp.EndPoint.X, radComp.EndPoint.Y, fMirrorX, offsetComps(i).RadSeg.CenterY, Grilleapp.BarThickness, WeltaRia.Glass.Direction.Right, WeltaRia.Glass.Gothic.Standard, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                        End If
                                                    Case WindowTypes.GothicWithLegs
                                                        ' The last (innermost) left offset sets the leg
                                                        ' line. Example: DOStartX 10, offset -2 and bar 0.75
                                                        ' give 12.375.
                                                        fLeftOffset = leftOffsets(UBound(leftOffsets))
                                                        ' Glass-based start points measure the leg line from
                                                        ' the glass edge and all others from the DO edge.
                                                        ' The offset is subtracted, so a negative offset
                                                        ' moves the line to the right.
                                                        Select Case eStartPoint
                                                            Case DivisionStartPointEnum.Based_From_Glass
                                                                fVertX = oGlass.StartX - fLeftOffset
                                                            Case Else
                                                                fVertX = oGlass.DOStartX - fLeftOffset
                                                        End Select
                                                        ' Both listed division types add half a bar, moving
                                                        ' the line from the offset edge to the bar centre;
                                                        ' any other division type leaves it on the edge.
                                                        Select Case eDivisionType
                                                            Case BasePatternLibrary.DivisionType.CenterLine
                                                                fVertX += fBarThickness / 2
                                                            Case BasePatternLibrary.DivisionType.DLO
                                                                fVertX += fBarThickness / 2
                                                        End Select
                                                        ' leftVertical lies half a bar left of fVertX and
                                                        ' spans the DO height; it is the trim target of the
                                                        ' second left support below.
                                                        leftVertical = GetGrilleBarRoutines.GetGenericLineGrilleBar(fVertX - fBarThickness / 2, fDOStartY, fVertX - fBarThickness / 2, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                        ' rightVertical mirrors the left guide across the
                                                        ' window's vertical centre line. Example: window
                                                        ' StartX 0, width 40 and a left guide at 5 give 35.
                                                        rightVertical = GetGrilleBarRoutines.GetGenericLineGrilleBar(2 * window.StartX + window.Width - (fVertX - fBarThickness / 2), fDOStartY, 2 * window.StartX + window.Width - (fVertX - fBarThickness / 2), fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                        ' A negative half bar is subtracted, so the first
                                                        ' support sits half a bar higher. The sign is
                                                        ' flipped before the second support.
                                                        fHalfBarOffset = -(Grilleapp.BarThickness / 2)
                                                        ' Full supports are built as a line at angle 0
                                                        ' through X (DOStartX + DOWidth) / 2 and the Y of
                                                        ' the first arc component's end point. Example:
                                                        ' DOStartX 10 and DOWidth 40 give X 25.
                                                        If eSupportType = SupportBarsValid.FullSupports Then
                                                            leftSupport = GetGrilleBarRoutines.GetLineGrilleBar((oGlass.DOStartX + oGlass.DOWidth) / 2, radComps(0).EndPoint.Y, 0, Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                        ElseIf radComp.StartPoint.X < offsetComps(i).RadSeg.CenterX Then
                                                            ' The left support runs from the DO's left edge to
                                                            ' half a bar past the arc's start point, touching at
                                                            ' its start end only.
                                                            leftSupport = GetGrilleBarRoutines.GetGenericLineGrilleBar(oGlass.DOStartX, radComps(0).EndPoint.Y - fHalfBarOffset, CSng(radComp.StartPoint.X + Grilleapp.BarThickness / 2), radComps(0).EndPoint.Y - fHalfBarOffset, Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            leftSupport.GrilleBarType = GrilleBarTypes.Horizontal
                                                            leftSupport.StartTouch = True
                                                            leftSupport.EndTouch = False
                                                        Else
                                                            ' The right-hand case runs from half a bar before
                                                            ' the arc's end point to the DO's right edge,
                                                            ' touching at its end only.
                                                            leftSupport = GetGrilleBarRoutines.GetGenericLineGrilleBar(CSng(radComp.EndPoint.X - Grilleapp.BarThickness / 2), radComps(0).EndPoint.Y - fHalfBarOffset, oGlass.DOStartX + oGlass.DOWidth, radComps(0).EndPoint.Y - fHalfBarOffset, Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            leftSupport.GrilleBarType = GrilleBarTypes.Horizontal
                                                            leftSupport.StartTouch = False
                                                            leftSupport.EndTouch = True
                                                        End If
                                                        ' This first support only joins supportBars and is
                                                        ' then dropped; whether anything is drawn depends on
                                                        ' the second support built below.
                                                        supportBars.Add(leftSupport)
                                                        ' Example: a first component end Y of 30 with a 0.75
                                                        ' bar puts the first support at 30.375 and the
                                                        ' second at 29.625.
                                                        fHalfBarOffset = Grilleapp.BarThickness / 2
                                                        leftSupport = Nothing
                                                        ' A second support is built only when the arc split
                                                        ' is not exactly three components.
                                                        If UBound(radComps) <> 2 Then
                                                            If eSupportType = SupportBarsValid.FullSupports Then
                                                                leftSupport = GetGrilleBarRoutines.GetLineGrilleBar((oGlass.DOStartX + oGlass.DOWidth) / 2, radComps(0).EndPoint.Y, 0, Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            ElseIf radComp.StartPoint.X < offsetComps(i).RadSeg.CenterX Then
                                                                ' The second support, when not full, is trimmed
                                                                ' against leftVertical or rightVertical, on the side
                                                                ' where the arc sits.
                                                                leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(fDOStartX, radComps(0).EndPoint.Y - fHalfBarOffset, 0, Grilleapp.BarThickness, True, leftVertical, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            Else
                                                                leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(CSng(radComp.EndPoint.X + Grilleapp.BarThickness / 2), radComps(0).EndPoint.Y - fHalfBarOffset, 0, Grilleapp.BarThickness, False, rightVertical, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            End If
                                                        End If
                                                        ' With five components and a spring line above the
                                                        ' DO start, arcs are clipped at the spring line;
                                                        ' otherwise they are clipped at the top edge of the
                                                        ' daylight opening.
                                                        If UBound(offsetComps) = 4 AndAlso radComps(0).EndPoint.Y > oGlass.DOStartY Then
                                                            ' Example: a five-component split whose first end Y
                                                            ' is 12 over a DO start Y of 0 clips at 12; a
                                                            ' four-component split clips at 0.
                                                            clipLine = New LineSegment(oGlass.DOStartX + oGlass.DOWidth, radComps(0).EndPoint.Y, oGlass.DOStartX, radComps(0).EndPoint.Y)
                                                        Else
                                                            clipLine = New LineSegment(oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY, oGlass.DOStartX, oGlass.DOStartY)
                                                        End If
                                                        If clipLine IsNot Nothing Then
                                                            If leftSupport IsNot Nothing Then
                                                                ' The support is drawn only on the last rung and
                                                                ' only when it clears the DO start by more than
                                                                ' MinDistance. When "Bottom" bars exist, the locked
                                                                ' sill daylight-opening answer is subtracted as
                                                                ' well. Example: 20 - 0.75 - 2 - 1.375 = 15.875,
                                                                ' which is above a MinDistance of 1, so the support
                                                                ' is kept.
                                                                If ((InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 AndAlso leftSupport.DrawStartY - Grilleapp.BarThickness - fDOStartY - oGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue > Grilleapp.MinDistance) Or (InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") = 0 AndAlso leftSupport.DrawStartY - Grilleapp.BarThickness - fDOStartY > Grilleapp.MinDistance)) AndAlso iLadder = iLadderEnd Then
                                                                    barList.Add(leftSupport)
                                                                End If
                                                            End If
                                                            ' Unlike plain Gothic, these halves are built with
                                                            ' clipLine as an extra bound, so they stop at the
                                                            ' spring line or at the DO's top edge.
                                                            If radComp.StartPoint.X < offsetComps(i).RadSeg.CenterX Then
                                                                radiusBars.AddRange(GetGrilleBarRoutines.GetGothicGrilleBar(radComp.StartPoint.X, radComp.StartPoint.Y, offsetComps(i).RadSeg.CenterX, offsetComps(i).RadSeg.CenterY, Grilleapp.BarThickness, WeltaRia.Glass.Direction.Left, WeltaRia.Glass.Gothic.Standard, clipLine, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                            Else
                                                                fGothicEndX = radComp.EndPoint.X + (radComp.EndPoint.X - offsetComps(i).RadSeg.CenterX)
                                                                radiusBars.AddRange(GetGrilleBarRoutines.GetGothicGrilleBar(radComp.EndPoint.X, radComp.EndPoint.Y, fGothicEndX, offsetComps(i).RadSeg.CenterY, Grilleapp.BarThickness, WeltaRia.Glass.Direction.Right, WeltaRia.Glass.Gothic.Standard, clipLine, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                            End If
                                                        End If
                                                    Case WindowTypes.QuarterRound, WindowTypes.QuarterRoundWithLegs
                                                        ' A quarter arc gets supports when it fails
                                                        ' CheckBarProblems, when the shape is a plain
                                                        ' QuarterRound, or when the inner edge of the arc
                                                        ' falls inside the daylight opening on the facing
                                                        ' side.
                                                        bQuarterSupport = False
                                                        ' This trial bar, at radComp's centre and radius,
                                                        ' feeds the problem check. Without supports it is
                                                        ' the bar added below; with supports it is rebuilt
                                                        ' from offsetComps.
                                                        quarterBar = GetGrilleBarRoutines.GetRadiusGrilleBar(radComp.RadSeg.CenterX, radComp.RadSeg.CenterY, radComp.OSRadius, fEndAngle, Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                        ' A True result from CheckBarProblems here marks the
                                                        ' arc as needing supports; the bar is not dropped at
                                                        ' this point.
                                                        If CheckBarProblems(oGlass, quarterBar) Then
                                                            bQuarterSupport = True
                                                        End If
                                                        Select Case eGlassShape
                                                            Case WindowTypes.QuarterRound
                                                                bQuarterSupport = True
                                                        End Select
                                                        ' Example: left facing, window StartX 0, centre X
                                                        ' 30, OSRadius 24 and bar 0.75 give 30 - 23.625 =
                                                        ' 6.375, which is larger than a DO start X of 5, so
                                                        ' supports are added.
                                                        If oGlass.GlassFacing = FacingTypes.Left Or (oGlass.GlassFacing = FacingTypes.Center And window.Facing = FacingTypes.Left) Then
                                                            If radComp.RadSeg.CenterX - window.StartX - (offsetComps(iComp).OSRadius - fBarThickness / 2) > fDOStartX - window.StartX Then
                                                                bQuarterSupport = True
                                                            End If
                                                        ElseIf (oGlass.GlassFacing = FacingTypes.Right Or (oGlass.GlassFacing = FacingTypes.Center And window.Facing = FacingTypes.Right)) AndAlso radComp.RadSeg.CenterX + offsetComps(iComp).OSRadius - fBarThickness / 2 < fDOStartX + fDOWidth Then
                                                            bQuarterSupport = True
                                                        End If
                                                        If bQuarterSupport Then
                                                            ' For DLO division the radius is measured to the bar
                                                            ' centre, so half a bar comes off.
                                                            If eDivisionType = BasePatternLibrary.DivisionType.DLO Then
                                                                fRadius = offsetComps(iComp).OSRadius - fBarThickness / 2
                                                            Else
                                                                fRadius = offsetComps(iComp).OSRadius
                                                            End If
                                                            ' The innermost (last) left and right offsets place
                                                            ' the leg line; each facing branch below uses only
                                                            ' its own side's offset.
                                                            fRadCenterY = offsetComps(iComp).RadSeg.CenterY
                                                            fLeftOS = leftOffsets(UBound(leftOffsets))
                                                            fRightOS = rightOffsets(UBound(rightOffsets))
                                                            ' Rounding to 5 and then to 4 places removes float
                                                            ' noise before the intersection test. Example:
                                                            ' 23.999996 becomes 24.0.
                                                            fRadius = CSng(Math.Round(Math.Round(fRadius, 5), 4))
                                                            If oGlass.GlassFacing = FacingTypes.Left Or (oGlass.GlassFacing = FacingTypes.Center And window.Facing = FacingTypes.Left) Then
                                                                Select Case eStartPoint
                                                                    Case DivisionStartPointEnum.Based_From_Glass
                                                                        fLineX = oGlass.StartX - fLeftOS
                                                                    Case Else
                                                                        fLineX = oGlass.DOStartX - fLeftOS
                                                                End Select
                                                                Select Case eDivisionType
                                                                    Case BasePatternLibrary.DivisionType.CenterLine
                                                                        fLineX += fBarThickness / 2
                                                                    Case BasePatternLibrary.DivisionType.DLO
                                                                        fLineX += fBarThickness / 2
                                                                End Select
                                                                ' fDX is the horizontal gap from the leg line to the
                                                                ' circle centre and is used only by the Pythagoras
                                                                ' fallback. Example: centre 30 and a line at 6.375
                                                                ' give 23.625.
                                                                fDX = offsetComps(iComp).RadSeg.CenterX - fLineX
                                                                fDX = CSng(Math.Round(Math.Round(fDX, 5), 4))
                                                                vertLine = New LineSegment(fLineX, fDOStartY, fLineX, fDOStartY + fDOHeight)
                                                                ' This is the circle at the bar's inner edge, with a
                                                                ' full sweep of 0 to 2π.
                                                                circle = New RadiusSegment(fRadius - fBarThickness / 2, offsetComps(iComp).RadSeg.CenterX, fRadCenterY, 0, 6.2831855F)
                                                                pt1 = Nothing
                                                                pt2 = Nothing
                                                                ' The support height is taken from the intersection
                                                                ' of the leg line with the inner circle. Without an
                                                                ' intersection, Pythagoras is used: r 24 and dx 10
                                                                ' give sqrt(576 - 100) = 21.817 above the centre.
                                                                ' When dx exceeds r, Math.Sqrt returns NaN.
                                                                DrawSurroundRoutines.GetLineRadiusConnectionPoints(vertLine, circle, pt1, pt2)
                                                                If Not IsNothing(pt1) Then
                                                                    fSupportY = pt1.Y
                                                                Else
                                                                    fDY = CSng(Math.Sqrt(fRadius ^ 2 - fDX ^ 2))
                                                                    fSupportY = fDY + fRadCenterY
                                                                End If
                                                                ' The height found at the inner circle is reduced by
                                                                ' half a bar before both supports are placed from
                                                                ' it.
                                                                fSupportY -= fBarThickness / 2
                                                                vertGuide = GetGrilleBarRoutines.GetGenericLineGrilleBar(fLineX + fBarThickness / 2, fDOStartY, fLineX + fBarThickness / 2, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                ' This first support, one bar higher, only goes into
                                                                ' supportBars for trimming other bars. The second
                                                                ' one, at the customised height, is what gets drawn.
                                                                leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX, fSupportY + fBarThickness, 0, Grilleapp.BarThickness, True, vertGuide, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                leftSupport.GrilleBarType = GrilleBarTypes.Horizontal
                                                                leftSupport.StartTouch = True
                                                                supportBars.Add(leftSupport)
                                                                ' The drawn support is trimmed to a guide half a bar
                                                                ' on the other side of fLineX and is offset by the
                                                                ' customisation adjust instead of a full bar.
                                                                ' Example: fSupportY 18.5 with adjust 0.5 gives
                                                                ' 19.0, while the trim-only support sat at 19.25
                                                                ' with a 0.75 bar.
                                                                vertGuide = GetGrilleBarRoutines.GetGenericLineGrilleBar(fLineX - fBarThickness / 2, fDOStartY, fLineX - fBarThickness / 2, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX, fSupportY + joineryInfo.SupportBarCustomization.QuarterRoundAboveSpringline_SupportBarAdjust, 0, Grilleapp.BarThickness, True, vertGuide, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                leftSupport.GrilleBarType = GrilleBarTypes.Horizontal
                                                                leftSupport.StartTouch = True
                                                                If iLadder = iLadderEnd Then
                                                                    barList.Add(leftSupport)
                                                                End If
                                                                If joineryInfo.VerticalSupportBarDivision = SupportBarDivision.ExtQuarterCircleTallSide And iLadder = iLadderEnd Then
                                                                    ' The extra support is trimmed to a guide mirrored
                                                                    ' about the DO centre C, at 2C - x. Example: DO from
                                                                    ' 0 with width 40 and guide at 8 gives 32.
                                                                    fMirrorGuideX = oGlass.DOStartX + oGlass.DOWidth / 2 + (oGlass.DOStartX + oGlass.DOWidth / 2 - vertGuide.DrawStartX)
                                                                    ' The mirrored guide spans the DO height at
                                                                    ' fMirrorGuideX and is the trim target of the extra
                                                                    ' tall-side support.
                                                                    mirrorGuide = GetGrilleBarRoutines.GetGenericLineGrilleBar(fMirrorGuideX, fDOStartY, fMirrorGuideX, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                    leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX, fSupportY + joineryInfo.SupportBarCustomization.QuarterRoundAboveSpringline_SupportBarAdjust, 0, Grilleapp.BarThickness, False, mirrorGuide, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                    barList.Add(leftSupport)
                                                                End If
                                                                ' A 0.01-thick bar at the support's centre line acts
                                                                ' only as the cut line for the arc end. The arc
                                                                ' starts at 3π/4 for left facing and at π/4 for
                                                                ' right facing.
                                                                fThinBar = 0.01F
                                                                ' Example: fSupportY 18.5 with a 0.75 bar places the
                                                                ' thin bar at 18.5 + 0.375 - 0.005 = 18.87.
                                                                leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(radComps(0).EndPoint.X, fSupportY + Grilleapp.BarThickness / 2 - fThinBar / 2, 0, fThinBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                ' The final arc uses the offset component's centre
                                                                ' and radius, with the thin bar as the cut line for
                                                                ' one of its ends.
                                                                quarterBar = GetGrilleBarRoutines.GetRadiusGrilleBar(offsetComps(iComp).RadSeg.CenterX, offsetComps(iComp).RadSeg.CenterY, offsetComps(iComp).OSRadius, 2.3561945F, Grilleapp.BarThickness, True, leftSupport, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                quarterBar.StartTouch = True
                                                                quarterBar.EndTouch = False
                                                            ElseIf oGlass.GlassFacing = FacingTypes.Right Or (oGlass.GlassFacing = FacingTypes.Center And window.Facing = FacingTypes.Right) Then
                                                                Select Case eStartPoint
                                                                    Case DivisionStartPointEnum.Based_From_Glass
                                                                        fLineX = oGlass.StartX + oGlass.Width + fRightOS
                                                                    Case Else
                                                                        fLineX = oGlass.DOStartX + oGlass.DOWidth + fRightOS
                                                                End Select
                                                                Select Case eDivisionType
                                                                    Case BasePatternLibrary.DivisionType.CenterLine
                                                                        fLineX -= fBarThickness / 2
                                                                    Case BasePatternLibrary.DivisionType.DLO
                                                                        fLineX -= fBarThickness / 2
                                                                End Select
                                                                fUnroundedX = fLineX
                                                                ' The right-facing leg line is rounded except on
                                                                ' QuarterRoundWithLegs. If the rounded line misses
                                                                ' the circle, the intersection is retried with the
                                                                ' unrounded X.
                                                                If eGlassShape <> WindowTypes.QuarterRoundWithLegs Then
                                                                    fLineX = CSng(Math.Round(Math.Round(fLineX, 5), 4))
                                                                End If
                                                                ' fDX is taken from centre to line here, the reverse
                                                                ' of the left branch, but only its square is used,
                                                                ' so the sign does not matter.
                                                                fDX = fLineX - offsetComps(iComp).RadSeg.CenterX
                                                                fDX = CSng(Math.Round(Math.Round(fDX, 5), 4))
                                                                vertLineRight = New LineSegment(fLineX, fDOStartY, fLineX, fDOStartY + fDOHeight)
                                                                circleRight = New RadiusSegment(fRadius - fBarThickness / 2, offsetComps(iComp).RadSeg.CenterX, fRadCenterY, 0, 6.2831855F)
                                                                ptRight1 = Nothing
                                                                ptRight2 = Nothing
                                                                DrawSurroundRoutines.GetLineRadiusConnectionPoints(vertLineRight, circleRight, ptRight1, ptRight2)
                                                                If Not IsNothing(ptRight1) Then
                                                                    fSupportY = ptRight1.Y
                                                                Else
                                                                    vertLineRight = New LineSegment(fUnroundedX, fDOStartY, fUnroundedX, fDOStartY + fDOHeight)
                                                                    circleRight = New RadiusSegment(fRadius - fBarThickness / 2, offsetComps(iComp).RadSeg.CenterX, fRadCenterY, 0, 6.2831855F)
                                                                    DrawSurroundRoutines.GetLineRadiusConnectionPoints(vertLineRight, circleRight, ptRight1, ptRight2)
                                                                    If Not IsNothing(ptRight1) Then
                                                                        fSupportY = ptRight1.Y
                                                                    Else
                                                                        fDY = CSng(Math.Sqrt(fRadius ^ 2 - fDX ^ 2))
                                                                        fSupportY = fDY + fRadCenterY
                                                                    End If
                                                                End If
                                                                fSupportY -= fBarThickness / 2
                                                                ' As on the left, the support one bar higher only
                                                                ' joins supportBars; it ends at the DO's right edge
                                                                ' and is trimmed by a guide half a bar left of
                                                                ' fLineX.
                                                                rightGuide = GetGrilleBarRoutines.GetGenericLineGrilleBar(fLineX - fBarThickness / 2, fDOStartY, fLineX - fBarThickness / 2, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                rightSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX + oGlass.DOWidth, fSupportY + fBarThickness, 0, Grilleapp.BarThickness, False, rightGuide, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                rightSupport.StartTouch = False
                                                                rightSupport.EndTouch = True
                                                                supportBars.Add(rightSupport)
                                                                rightGuide = GetGrilleBarRoutines.GetGenericLineGrilleBar(fLineX + fBarThickness / 2, fDOStartY, fLineX + fBarThickness / 2, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                rightSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX + oGlass.DOWidth, fSupportY + joineryInfo.SupportBarCustomization.QuarterRoundAboveSpringline_SupportBarAdjust, 0, Grilleapp.BarThickness, False, rightGuide, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                rightSupport.EndTouch = True
                                                                If iLadder = iLadderEnd Then
                                                                    barList.Add(rightSupport)
                                                                End If
                                                                If joineryInfo.VerticalSupportBarDivision = SupportBarDivision.ExtQuarterCircleTallSide And iLadder = iLadderEnd Then
                                                                    ' Example: DO start 0, width 40 and a guide at 33
                                                                    ' give 20 + (20 - 33) = 7.
                                                                    fMirrorGuideRightX = oGlass.DOStartX + oGlass.DOWidth / 2 + (oGlass.DOStartX + oGlass.DOWidth / 2 - rightGuide.DrawStartX)
                                                                    mirrorGuideRight = GetGrilleBarRoutines.GetGenericLineGrilleBar(fMirrorGuideRightX, fDOStartY, fMirrorGuideRightX, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                    leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX, fSupportY + joineryInfo.SupportBarCustomization.QuarterRoundAboveSpringline_SupportBarAdjust, 0, Grilleapp.BarThickness, True, mirrorGuideRight, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                    barList.Add(leftSupport)
                                                                End If
                                                                fThinBarRight = 0.01F
                                                                leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(radComps(0).EndPoint.X, fSupportY + Grilleapp.BarThickness / 2 - fThinBarRight / 2, 0, fThinBarRight, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                quarterBar = GetGrilleBarRoutines.GetRadiusGrilleBar(offsetComps(iComp).RadSeg.CenterX, offsetComps(iComp).RadSeg.CenterY, offsetComps(iComp).OSRadius, 0.7853982F, Grilleapp.BarThickness, False, leftSupport, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                quarterBar.StartTouch = False
                                                                quarterBar.EndTouch = True
                                                            End If
                                                        End If
                                                        ' One quarter bar per arc goes into radiusBars,
                                                        ' supported or not, unless an exception ends the Try
                                                        ' first.
                                                        radiusBars.Add(quarterBar)
                                                    Case WindowTypes.HalfRound, WindowTypes.HalfRoundWithLegs
                                                        bHalfSupport = False
                                                        ' As for quarter rounds, this trial bar is checked
                                                        ' for problems and is the one kept when no supports
                                                        ' are needed.
                                                        halfBar = GetGrilleBarRoutines.GetRadiusGrilleBar(radComp.RadSeg.CenterX, radComp.RadSeg.CenterY, radComp.OSRadius, fEndAngle, Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                        If CheckBarProblems(oGlass, halfBar) Then
                                                            bHalfSupport = True
                                                        End If
                                                        ' A plain HalfRound always takes supports;
                                                        ' HalfRoundWithLegs takes them only when the trial
                                                        ' bar has problems.
                                                        Select Case eGlassShape
                                                            Case WindowTypes.HalfRound
                                                                bHalfSupport = True
                                                        End Select
                                                        If bHalfSupport Then
                                                            ' Unlike the quarter case, the radius keeps OSRadius
                                                            ' with no DLO half-bar reduction and no rounding.
                                                            ' Example: DOStartX 2, left offset -1 and bar 0.75
                                                            ' put the leg line at 2 + 1 + 0.375 = 3.375.
                                                            fHalfRadius = offsetComps(iComp).OSRadius
                                                            fHalfCenterY = offsetComps(iComp).RadSeg.CenterY
                                                            fHalfLeftOS = leftOffsets(UBound(leftOffsets))
                                                            Select Case eStartPoint
                                                                Case DivisionStartPointEnum.Based_From_Glass
                                                                    fHalfLineX = oGlass.StartX - fHalfLeftOS
                                                                Case Else
                                                                    fHalfLineX = oGlass.DOStartX - fHalfLeftOS
                                                            End Select
                                                            Select Case eDivisionType
                                                                Case BasePatternLibrary.DivisionType.CenterLine
                                                                    fHalfLineX += fBarThickness / 2
                                                                Case BasePatternLibrary.DivisionType.DLO
                                                                    fHalfLineX += fBarThickness / 2
                                                            End Select
                                                            ' fHalfDX is used only by the Pythagoras fallback
                                                            ' when the leg line and the inner circle give no
                                                            ' intersection.
                                                            fHalfDX = offsetComps(iComp).RadSeg.CenterX - fHalfLineX
                                                            vertLineHalf = New LineSegment(fHalfLineX, fDOStartY, fHalfLineX, fDOStartY + fDOHeight)
                                                            circleHalf = New RadiusSegment(fHalfRadius - fBarThickness / 2, offsetComps(iComp).RadSeg.CenterX, fHalfCenterY, 0, 6.2831855F)
                                                            ptHalf1 = Nothing
                                                            ptHalf2 = Nothing
                                                            DrawSurroundRoutines.GetLineRadiusConnectionPoints(vertLineHalf, circleHalf, ptHalf1, ptHalf2)
                                                            If Not IsNothing(ptHalf1) Then
                                                                fHalfSupportY = ptHalf1.Y
                                                            Else
                                                                fHalfDY = CSng(Math.Sqrt(fHalfRadius ^ 2 - fHalfDX ^ 2))
                                                                fHalfSupportY = fHalfDY + fHalfCenterY
                                                            End If
                                                            fHalfSupportY -= fBarThickness / 2
                                                            leftGuide = GetGrilleBarRoutines.GetGenericLineGrilleBar(fHalfLineX + fBarThickness / 2, fDOStartY, fHalfLineX + fBarThickness / 2, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            ' The right guide is the left line mirrored about
                                                            ' the window centre, x' = 2·StartX + Width - x.
                                                            ' Example: StartX 0, width 48 and x 12 give 36.
                                                            rightHalfGuide = GetGrilleBarRoutines.GetGenericLineGrilleBar(2 * window.StartX + window.Width - fHalfLineX - fBarThickness / 2, fDOStartY, 2 * window.StartX + window.Width - fHalfLineX - fBarThickness / 2, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            ' The left support starts at DOStartX and the right
                                                            ' one a bar inside the DO's right edge. Both sit one
                                                            ' bar past fHalfSupportY, serve only as trim
                                                            ' targets, and are tried against guides half a bar
                                                            ' on the inner side of the leg lines.
                                                            leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX, fHalfSupportY + fBarThickness, 0, Grilleapp.BarThickness, True, leftGuide, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            leftSupport.GrilleBarType = GrilleBarTypes.Horizontal
                                                            leftSupport.StartTouch = True
                                                            rightSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX + oGlass.DOWidth - fBarThickness, fHalfSupportY + fBarThickness, 0, Grilleapp.BarThickness, False, rightHalfGuide, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            rightSupport.GrilleBarType = GrilleBarTypes.Horizontal
                                                            rightSupport.EndTouch = True
                                                            ' A half-round support is kept for trimming only if
                                                            ' it produced segments.
                                                            If leftSupport.GrilleBarSegments.Count > 0 Then
                                                                supportBars.Add(leftSupport)
                                                            End If
                                                            If rightSupport.GrilleBarSegments.Count > 0 Then
                                                                supportBars.Add(rightSupport)
                                                            End If
                                                            ' The drawn pair uses guides half a bar on the outer
                                                            ' side of the leg lines, the reverse of the
                                                            ' trim-only pair above.
                                                            leftGuide = GetGrilleBarRoutines.GetGenericLineGrilleBar(fHalfLineX - fBarThickness / 2, fDOStartY, fHalfLineX - fBarThickness / 2, fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            rightHalfGuide = GetGrilleBarRoutines.GetGenericLineGrilleBar(2 * window.StartX + window.Width - (fHalfLineX - fBarThickness / 2), fDOStartY, 2 * window.StartX + window.Width - (fHalfLineX - fBarThickness / 2), fDOStartY + fDOHeight, fBarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            ' Spring-line supports appear only when they clear
                                                            ' the DO start by more than MinDistance, with the
                                                            ' same sill rule used for the gothic support.
                                                            If (InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 AndAlso fHalfSupportY - fDOStartY - oGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue > Grilleapp.MinDistance) Or (InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") = 0 AndAlso fHalfSupportY - fDOStartY > Grilleapp.MinDistance) Then
                                                                ' HalfRoundAboveSpringline_SpringlineBarOffset sets
                                                                ' the drawn pair's height from the spring height.
                                                                ' Example: fHalfSupportY 20 with an offset of 0.25
                                                                ' gives 20.25.
                                                                leftSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX, fHalfSupportY + joineryInfo.SupportBarCustomization.HalfRoundAboveSpringline_SpringlineBarOffset, 0, Grilleapp.BarThickness, True, leftGuide, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                leftSupport.GrilleBarType = GrilleBarTypes.Horizontal
                                                                leftSupport.StartTouch = True
                                                                rightSupport = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX + oGlass.DOWidth - Grilleapp.BarThickness, fHalfSupportY + joineryInfo.SupportBarCustomization.HalfRoundAboveSpringline_SpringlineBarOffset, 0, Grilleapp.BarThickness, False, rightHalfGuide, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                                rightSupport.GrilleBarType = GrilleBarTypes.Horizontal
                                                                rightSupport.EndTouch = True
                                                                If iLadder = iLadderEnd Then
                                                                    barList.Add(leftSupport)
                                                                    barList.Add(rightSupport)
                                                                End If
                                                            End If
                                                            ' The arc is cut at the spring line only when that
                                                            ' line lies above the DO start; otherwise the full
                                                            ' π/2-based arc is drawn.
                                                            If fHalfSupportY + fBarThickness / 2 > fDOStartY Then
                                                                ' The spring line crosses the whole DO width at the
                                                                ' support's centre line and is passed as both bounds
                                                                ' of the arc, one for each end.
                                                                springLine = New LineSegment(fDOStartX, fHalfSupportY + fBarThickness / 2, fDOStartX + fDOWidth, fHalfSupportY + fBarThickness / 2)
                                                                halfBar = GetGrilleBarRoutines.GetRadiusGrilleBar(offsetComps(iComp).RadSeg.CenterX, offsetComps(iComp).RadSeg.CenterY, offsetComps(iComp).OSRadius, 1.5707964F, Grilleapp.BarThickness, springLine, springLine, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            Else
                                                                halfBar = GetGrilleBarRoutines.GetRadiusGrilleBar(offsetComps(iComp).RadSeg.CenterX, offsetComps(iComp).RadSeg.CenterY, offsetComps(iComp).OSRadius, 1.5707964F, Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                            End If
                                                        End If
                                                        radiusBars.Add(halfBar)
                                                        ' A supported half round needs both "Left" and
                                                        ' "Right" vertical bars. If either is absent a
                                                        ' limitation is recorded, but the bars are still
                                                        ' kept.
                                                        If bHalfSupport Then
                                                            If InStr(sVerticalBars, "Left") = 0 Or InStr(sVerticalBars, "Right") = 0 Then
                                                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Left and Right bars need to be selected")
                                                            End If
                                                        End If
                                                    Case WindowTypes.Circle
                                                        ' Circle bars take their centre in window
                                                        ' coordinates by adding window.StartX and StartY,
                                                        ' and use radComps(i) rather than radComp.
                                                        radiusBars.Add(GetGrilleBarRoutines.GetFullCircleGrilleBar(radComps(i).RadSeg.CenterX, radComps(i).RadSeg.CenterY, radComps(i).OSRadius, Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                        radiusBars(radiusBars.Count - 1).CenterX = CSng(radComps(i).RadSeg.CenterX + window.StartX)
                                                        radiusBars(radiusBars.Count - 1).CenterY = CSng(radComps(i).RadSeg.CenterY + window.StartY)
                                                        radiusBars(radiusBars.Count - 1).StartTouch = False
                                                        radiusBars(radiusBars.Count - 1).EndTouch = False
                                                        radiusBars(radiusBars.Count - 1).Radius = CSng(radComps(i).OSRadius)
                                                    Case Else
                                                        ' Any shape not named above gets a plain radius bar
                                                        ' from radComp's centre and radius to fEndAngle.
                                                        radiusBars.Add(GetGrilleBarRoutines.GetRadiusGrilleBar(radComp.RadSeg.CenterX, radComp.RadSeg.CenterY, radComp.OSRadius, fEndAngle, Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                End Select
                                                ' Until supports exist, the last radius bar's draw
                                                ' points are set to the component's end point and
                                                ' start point, in that reversed order. Eyebrows are
                                                ' exempt.
                                                If eGlassShape <> WindowTypes.Eyebrow AndAlso supportBars.Count = 0 Then
                                                    radiusBars(radiusBars.Count - 1).DrawStartX = radComps(i).EndPoint.X
                                                    radiusBars(radiusBars.Count - 1).DrawStartY = radComps(i).EndPoint.Y
                                                    radiusBars(radiusBars.Count - 1).DrawEndX = radComps(i).StartPoint.X
                                                    radiusBars(radiusBars.Count - 1).DrawEndY = radComps(i).StartPoint.Y
                                                End If
                                                ' Bars that fail CheckBarProblems are dropped one by
                                                ' one. A single limitation message covers all of
                                                ' them.
                                                bAnyProblem = False
                                                bBarProblem = False
                                                For Each bar In radiusBars
                                                    bBarProblem = False
                                                    bBarProblem = CheckBarProblems(oGlass, bar)
                                                    If bBarProblem Then
                                                        bAnyProblem = True
                                                    End If
                                                    If Not bBarProblem Then
                                                        ' Only problem-free bars reach barList here;
                                                        ' supports already added to barList above are not
                                                        ' checked in this loop.
                                                        barList.Add(bar)
                                                    End If
                                                Next
                                                If bAnyProblem Then
                                                    GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Selected prairie bar could not be drawn.")
                                                End If
                                            Catch ex As Exception
                                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Selected prairie bar could not be drawn.")
                                            End Try
                                        End If
                                        ' The newest bar in barList is filed under this
                                        ' orientation. The Frank routine reads the last entry
                                        ' of each of these lists.
                                        If barList.Count > 0 Then
                                            lastBar = barList(barList.Count - 1)
                                            ' LeftHead and RightHead components are filed with the
                                            ' head bars, so the split sill and the Frank top bar
                                            ' can use them.
                                            Select Case offsetComps(iComp).Orientation
                                                Case DrawSurroundRoutines.Orientation.Head, DrawSurroundRoutines.Orientation.LeftHead, DrawSurroundRoutines.Orientation.RightHead
                                                    headBars.Add(lastBar)
                                                Case DrawSurroundRoutines.Orientation.LeftSide
                                                    leftBars.Add(lastBar)
                                                Case DrawSurroundRoutines.Orientation.RightSide
                                                    rightBars.Add(lastBar)
                                                Case DrawSurroundRoutines.Orientation.Sill
                                                    sillBars.Add(lastBar)
                                            End Select
                                        End If
                                        ' Components are recorded only on the last rung,
                                        ' mapped to the full component set of that rung, for
                                        ' AddSupportGrilleBars.
                                        If iLadder = iLadderEnd Then
                                            If Not compSupportMap.ContainsKey(offsetComps(iComp)) Then
                                                compSupportMap.Add(offsetComps(iComp), offsetComps)
                                            End If
                                        End If
                                    ElseIf offsetComps(iComp).LineSeg IsNot Nothing And compSegs(i).LineSeg IsNot Nothing Then
                                        ' The first test compares the two segments' angles; the
                                        ' bar angle is then recomputed from the offset component's
                                        ' endpoints. Example: a difference of 0.02 rad passes the
                                        ' test below.
                                        dBarAngle = SharedLibrary.DrawingHelpers.GetAngle(offsetComps(iComp).LineSeg)
                                        dCompAngle = SharedLibrary.DrawingHelpers.GetAngle(compSegs(i).LineSeg)
                                        ' A straight component is used only when its angle is
                                        ' within 0.03125 rad of the base component's angle.
                                        If Math.Abs(dBarAngle - dCompAngle) < 0.03125 Then
                                            ' This GetAngle call takes point coordinates, giving
                                            ' the direction from the offset component's start
                                            ' point to its end point.
                                            dBarAngle = SharedLibrary.DrawingHelpers.GetAngle(offsetComps(iComp).StartPoint.X, offsetComps(iComp).StartPoint.Y, offsetComps(iComp).EndPoint.X, offsetComps(iComp).EndPoint.Y)
                                            ' The bar is placed through the component midpoint.
                                            ' Example: (0,10) to (40,10) gives (20,10).
                                            fX = offsetComps(iComp).StartPoint.X + (offsetComps(iComp).EndPoint.X - offsetComps(iComp).StartPoint.X) / 2
                                            fY = offsetComps(iComp).StartPoint.Y + (offsetComps(iComp).EndPoint.Y - offsetComps(iComp).StartPoint.Y) / 2
                                            ' Endpoints within 1/16 in X or in Y snap the angle
                                            ' to exactly vertical or horizontal.
                                            If Math.Abs(offsetComps(iComp).StartPoint.X - offsetComps(iComp).EndPoint.X) < 0.0625 Then
                                                dBarAngle = Math.PI / 2
                                            ElseIf Math.Abs(offsetComps(iComp).StartPoint.Y - offsetComps(iComp).EndPoint.Y) < 0.0625 Then
                                                dBarAngle = 0
                                            End If
                                            ' For Center facing sFacing stays "". InStr with an
                                            ' empty search string returns 1, so the "InStr(...)
                                            ' = 0" tests below are then always False and
                                            ' vertical side bars are always trimmed to a support
                                            ' bar.
                                            sFacing = ""
                                            Select Case window.Facing
                                                Case FacingTypes.Left
                                                    sFacing = "Left"
                                                Case FacingTypes.Right
                                                    sFacing = "Right"
                                                Case FacingTypes.Center
                                                    sFacing = ""
                                            End Select
                                            ' Only bars within 1° of vertical, and only after
                                            ' supports exist, are trimmed to a support bar.
                                            If dBarAngle - Math.PI / 180 < Math.PI / 2 And dBarAngle + Math.PI / 180 > Math.PI / 2 And supportBars.Count > 0 Then
                                                sideBar = Nothing
                                                If Not IsNothing(lastSupportBar) Then
                                                    ' Full supports on the side not named by the facing
                                                    ' draw the side bar full length, except on half
                                                    ' round and gothic-with-legs windows.
                                                    If eSupportType = SupportBarsValid.FullSupports And InStr(offsetComps(iComp).Orientation.ToString(), sFacing) = 0 And window.WindowType <> WindowTypes.HalfRound And window.WindowType <> WindowTypes.GothicWithLegs And window.WindowType <> WindowTypes.HalfRoundWithLegs Then
                                                        sideBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                    Else
                                                        sideBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, True, lastSupportBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                    End If
                                                    If sideBar IsNot Nothing Then
                                                        If sideBar.GrilleBarSegments.Count > 0 Then
                                                            barList.Add(sideBar)
                                                            ' Exit For here leaves the For iComp loop, not the
                                                            ' ladder loop. Once one side bar has been trimmed to
                                                            ' a support, the remaining components are skipped
                                                            ' for this ladder index.
                                                            Exit For
                                                        End If
                                                        sideBar = Nothing
                                                    End If
                                                End If
                                                ' This fallback walks supportBars in insertion
                                                ' order. In the full-support case it builds the
                                                ' untrimmed bar whatever the current support is, so
                                                ' the loop ends on the first support if that bar has
                                                ' segments.
                                                If IsNothing(sideBar) Or (Not IsNothing(sideBar) AndAlso sideBar.GrilleBarSegments.Count = 0) Then
                                                    For Each bar In supportBars
                                                        If eSupportType = SupportBarsValid.FullSupports And InStr(offsetComps(iComp).Orientation.ToString(), sFacing) = 0 And window.WindowType <> WindowTypes.HalfRound And window.WindowType <> WindowTypes.GothicWithLegs And window.WindowType <> WindowTypes.HalfRoundWithLegs Then
                                                            sideBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                        Else
                                                            ' Each support is tried in turn as the trim target
                                                            ' of the vertical bar.
                                                            sideBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, True, bar, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                        End If
                                                        If sideBar IsNot Nothing Then
                                                            If sideBar.GrilleBarSegments.Count > 0 Then
                                                                barList.Add(sideBar)
                                                                ' This Exit For leaves only the For Each over
                                                                ' supportBars. The first support bar that yields
                                                                ' segments is used, and the component loop carries
                                                                ' on.
                                                                Exit For
                                                            End If
                                                            ' A support that yields no segments clears sideBar,
                                                            ' so the full-length fallback below still runs after
                                                            ' the last support.
                                                            sideBar = Nothing
                                                        End If
                                                    Next
                                                End If
                                                ' If no support gives a trimmed bar, the side bar is
                                                ' drawn full length.
                                                If sideBar Is Nothing Then
                                                    barList.Add(GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                End If
                                            Else
                                                ' Non-vertical bars, and vertical bars before any
                                                ' support exists, are drawn full length unless the
                                                ' split-sill rule applies.
                                                bSplitSill = False
                                                ' A split sill is drawn as two halves, each trimmed
                                                ' against the latest head bar from one end. This
                                                ' needs at least one bar in headBars.
                                                If joineryInfo.SplitSillBar AndAlso headBars.Count > 0 AndAlso offsetComps(iComp).Orientation = DrawSurroundRoutines.Orientation.Sill Then
                                                    bSplitSill = True
                                                End If
                                                If Not bSplitSill Then
                                                    barList.Add(GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                Else
                                                    ' The newest head bar bounds both halves: the first
                                                    ' half is built with True and the second with False
                                                    ' against it.
                                                    splitHeadBar = headBars(headBars.Count - 1)
                                                    barList.Add(GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, True, splitHeadBar, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                    ' The first half is filed here; the second half is
                                                    ' filed by the block below.
                                                    If barList.Count > 0 Then
                                                        splitBar = barList(barList.Count - 1)
                                                        Select Case offsetComps(iComp).Orientation
                                                            Case DrawSurroundRoutines.Orientation.Head, DrawSurroundRoutines.Orientation.LeftHead, DrawSurroundRoutines.Orientation.RightHead
                                                                headBars.Add(splitBar)
                                                            Case DrawSurroundRoutines.Orientation.LeftSide
                                                                leftBars.Add(splitBar)
                                                            Case DrawSurroundRoutines.Orientation.RightSide
                                                                rightBars.Add(splitBar)
                                                            Case DrawSurroundRoutines.Orientation.Sill
                                                                sillBars.Add(splitBar)
                                                        End Select
                                                    End If
                                                    barList.Add(GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, False, splitHeadBar, oGlass, interiorGlass, internalGlass, joineryInfo))
                                                End If
                                            End If
                                            ' This filing takes barList's last entry, whichever
                                            ' branch added it: a full-length bar, a side bar
                                            ' trimmed in the supportBars loop, or the second
                                            ' split-sill half.
                                            If barList.Count > 0 Then
                                                addedBar = barList(barList.Count - 1)
                                                Select Case offsetComps(iComp).Orientation
                                                    Case DrawSurroundRoutines.Orientation.Head, DrawSurroundRoutines.Orientation.LeftHead, DrawSurroundRoutines.Orientation.RightHead
                                                        headBars.Add(addedBar)
                                                    Case DrawSurroundRoutines.Orientation.LeftSide
                                                        leftBars.Add(addedBar)
                                                    Case DrawSurroundRoutines.Orientation.RightSide
                                                        rightBars.Add(addedBar)
                                                    Case DrawSurroundRoutines.Orientation.Sill
                                                        sillBars.Add(addedBar)
                                                End Select
                                            End If
                                            ' Straight components are recorded on their last rung
                                            ' just as arcs are, for AddSupportGrilleBars.
                                            If iLadder = iLadderEnd AndAlso Not compSupportMap.ContainsKey(offsetComps(iComp)) Then
                                                compSupportMap.Add(offsetComps(iComp), offsetComps)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next
            Next
            ' Support bars are built for every recorded component. Bars for which
            ' ValidateDuplicateBar returns True are not added.
            If compSupportMap IsNot Nothing AndAlso compSupportMap.Count > 0 Then
                ' AddSupportGrilleBars receives the component, the full component array of its
                ' rung, the bars so far, the offsets and the bring-through flags. Results are
                ' gathered in addedSupports first, so no call sees another call's supports in
                ' barList.
                addedSupports = New GrilleBarList
                For Each supportComp In compSupportMap.Keys
                    addedSupports.AddRange(AddSupportGrilleBars(oGlass, supportComp, compSupportMap(supportComp), barList, barOffsets, joineryInfo, bVertThrough, bHorzThrough))
                Next
                ' Support bars are appended after the main bars and before the Frank and spoke
                ' bars.
                For Each supportBar In addedSupports
                    ' ValidateDuplicateBar checks each support against barList as it grows,
                    ' including supports appended just before it.
                    If Not ValidateDuplicateBar(barList, supportBar) Then
                        barList.Add(supportBar)
                    End If
                Next
            End If
            ' The Frank pattern adds a horizontal bar at the lite height, a second one halfway up
            ' the span for most types, and evenly spaced verticals between the newest side bars.
            If joineryInfo.PatternType = PatternTypes.Frank Then
                frankLeftBar = Nothing
                frankRightBar = Nothing
                frankTopBar = Nothing
                lastSillBar = Nothing
                eFrankType = joineryInfo.FrankSettings.FrankType
                ' Only an exact "Yes" sets either flag; both start False and are not reset in this
                ' method.
                oQuestion = oGlass.Questions("Full Horizontal Bar")
                If Not IsNothing(oQuestion) AndAlso oQuestion.CurrentStringValue = "Yes" Then
                    bFullHorizontal = True
                End If
                oQuestion = oGlass.Questions("Full Vertical Bar")
                If Not IsNothing(oQuestion) AndAlso oQuestion.CurrentStringValue = "Yes" Then
                    bFullVertical = True
                End If
                fWindowHeight = window.Height
                ' The lite size is read as a float; a missing question leaves it at 0, which the
                ' next test replaces.
                oQuestion = oGlass.Questions("Frank Lite Size")
                If Not IsNothing(oQuestion) Then
                    fLiteSize = oQuestion.CurrentFloatValue
                End If
                ' A missing or non-positive lite size defaults to half the window height.
                If fLiteSize <= 0 Then
                    fLiteSize = window.Height / 2
                    If oGlass.Width < oGlass.Height Then
                        i = 1
                        ' The scan stops at the first missing "Vertical Specify n" question,
                        ' or at the first whose "Vertical Changed n" is "FALSE".
                        Do While oGlass.Questions("Vertical Specify " & i) IsNot Nothing
                            If UCase(oGlass.Questions("Vertical Changed " & i).CurrentStringValue) = "FALSE" Then
                                fVerticalSpecify = oGlass.Questions("Vertical Specify " & i).CurrentFloatValue
                                Exit Do
                            End If
                            i += 1
                        Loop
                    End If
                End If
                ' This turns the lite size into a distance from the window top. Example:
                ' StartY 0, height 60, DO start 2 and DO height 56 add 2, so a size of 30
                ' becomes 32 and fFrankY = 28.
                Select Case joineryInfo.FrankSettings.FrankDivStartPoint
                    Case FrankDivisionStartPoint.Based_From_DaylightOpening
                        fLiteSize += window.StartY + fWindowHeight - (fDOHeight + fDOStartY)
                    Case FrankDivisionStartPoint.Based_From_Glass
                        ' Example: window StartY 0 and height 60 with glass StartY 1 and height 58
                        ' add 60 - 59 = 1.
                        fLiteSize += window.StartY + fWindowHeight - (oGlass.Height + oGlass.StartY)
                    Case FrankDivisionStartPoint.Based_From_True_DLO
                        fLiteSize += window.StartY + fWindowHeight - (oGlass.DOHeight + oGlass.DOStartY)
                End Select
                ' DLO end points add half a bar. Example: a lite size of 32 with a 0.75 bar
                ' becomes 32.375, so a window height of 60 gives fFrankY 27.625.
                Select Case joineryInfo.FrankSettings.FrankDivEndPoint
                    Case FrankDivisionEndPoint.DLO
                        fLiteSize += Grilleapp.BarThickness / 2
                End Select
                fFrankY = fWindowHeight - fLiteSize
                ' The fallback height is the middle of the reference area, relative to
                ' window.StartY. OS frame and true DLO both use the glass's DO; the OS frame has
                ' no case in the lite-size adjustment above, so its lite size is not shifted.
                Select Case joineryInfo.FrankSettings.FrankDivStartPoint
                    Case FrankDivisionStartPoint.Based_From_DaylightOpening
                        fCenterY = fDOStartY + fDOHeight / 2 - window.StartY
                    Case FrankDivisionStartPoint.Based_From_Glass
                        fCenterY = oGlass.StartY + oGlass.Height / 2 - window.StartY
                    Case FrankDivisionStartPoint.Based_From_OS_Frame
                        fCenterY = oGlass.DOStartY + oGlass.DOHeight / 2 - window.StartY
                    Case FrankDivisionStartPoint.Based_From_True_DLO
                        fCenterY = oGlass.DOStartY + oGlass.DOHeight / 2 - window.StartY
                End Select
                ' A frank height outside the daylight opening, relative to window.StartY,
                ' falls back to the centre height.
                If fFrankY < oGlass.DOStartY - window.StartY Then
                    fFrankY = fCenterY
                ElseIf fFrankY > oGlass.DOStartY + oGlass.DOHeight - window.StartY Then
                    fFrankY = fCenterY
                End If
                Select Case eFrankType
                    Case FLWType.LitePattern12
                        ' LitePattern12 allows a band only a third of the glass height inside
                        ' the opening.
                        If fFrankY < oGlass.DOStartY + oGlass.Height / 3 - window.StartY Then
                            fFrankY = fCenterY
                        ElseIf fFrankY > oGlass.DOStartY + oGlass.DOHeight - oGlass.Height / 3 - window.StartY Then
                            fFrankY = fCenterY
                        End If
                End Select
                ' Only the newest bar filed under each orientation bounds the Frank bars; a list
                ' left empty leaves its bar Nothing.
                If Not IsNothing(leftBars) AndAlso leftBars.Count > 0 Then
                    frankLeftBar = leftBars(leftBars.Count - 1)
                End If
                If Not IsNothing(rightBars) AndAlso rightBars.Count > 0 Then
                    frankRightBar = rightBars(rightBars.Count - 1)
                End If
                If Not IsNothing(headBars) AndAlso headBars.Count > 0 Then
                    frankTopBar = headBars(headBars.Count - 1)
                End If
                If Not IsNothing(sillBars) AndAlso sillBars.Count > 0 Then
                    lastSillBar = sillBars(sillBars.Count - 1)
                End If
                ' The span runs from the frank bar up to the top bar. Horizontal top bars use
                ' their start Y, arched shapes use centre plus radius, and other shapes use
                ' the higher of the two ends.
                If Not IsNothing(frankTopBar) Then
                    If frankTopBar.GrilleBarType = GrilleBarTypes.Horizontal Then
                        ' Example: a horizontal top bar at 50 with StartY 0 and fFrankY 28 gives a
                        ' span of 22.
                        fSpan = frankTopBar.DrawStartY - fFrankY - window.StartY
                    Else
                        Select Case oGlass.GlassShape
                            Case WindowTypes.HalfRound, WindowTypes.HalfRoundWithLegs, WindowTypes.Segment, WindowTypes.GothicWithLegs
                                ' Example: centre Y 40 and radius 20 with StartY 0 and fFrankY 28
                                ' give 60 - 28 = 32.
                                fSpan = frankTopBar.CenterY + frankTopBar.Radius - fFrankY - window.StartY
                            Case Else
                                If frankTopBar.DrawStartY > frankTopBar.DrawEndY Then
                                    fSpan = frankTopBar.DrawStartY - fFrankY - window.StartY
                                Else
                                    fSpan = frankTopBar.DrawEndY - fFrankY - window.StartY
                                End If
                        End Select
                    End If
                End If
                ' The horizontal bar passes through the glass's DO middle X and is trimmed from
                ' there.
                fX = oGlass.DOStartX + oGlass.DOWidth / 2
                ' DLO division centres the frank bar in the daylight opening and ignores
                ' fFrankY.
                Select Case joineryInfo.FrankDivType
                    Case FrankHorBarDivisionType.DLO
                        fY = oGlass.DOStartY + oGlass.DOHeight / 2
                    Case FrankHorBarDivisionType.Frame
                        fY = fFrankY + window.StartY
                    Case Else
                        fY = fFrankY + window.StartY
                End Select
                dBarAngle = 0
                ' The horizontal bar is trimmed between the latest side bars unless a full
                ' horizontal bar is asked for. If that gives nothing, the top bar is used
                ' together with whichever side reaches down to fY.
                If Not bFullHorizontal AndAlso Not IsNothing(frankLeftBar) AndAlso Not IsNothing(frankRightBar) Then
                    frankHorzBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, frankLeftBar, frankRightBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                    ' With no segments between the side bars, the left bar is paired with the top
                    ' bar if its end reaches fY, else the right bar is. If neither reaches, the
                    ' empty bar is still kept and added, since only Nothing is filtered.
                    If frankHorzBar.GrilleBarSegments.Count = 0 Then
                        If frankLeftBar.DrawEndY >= fY Then
                            frankHorzBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, frankLeftBar, frankTopBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                        ElseIf frankRightBar.DrawEndY >= fY Then
                            frankHorzBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, frankTopBar, frankRightBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                        End If
                    End If
                Else
                    ' A full horizontal bar, or a missing side bar, gives an untrimmed horizontal
                    ' bar through the DO middle X.
                    frankHorzBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                End If
                If Not IsNothing(frankHorzBar) Then
                    barList.Add(frankHorzBar)
                End If
                ' Except for LitePattern12, a second horizontal bar sits halfway up the span.
                ' Example: fFrankY 28 and span 20 give 38 plus StartY.
                If eFrankType <> FLWType.LitePattern12 AndAlso Not IsNothing(frankHorzBar) Then
                    fY = fFrankY + fSpan / 2
                    fY += window.StartY
                    dBarAngle = 0
                    ' The second bar is bounded like the first: the side bars first, then the top
                    ' bar with whichever side reaches fY.
                    frankBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, frankLeftBar, frankRightBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                    If frankBar.GrilleBarSegments.Count = 0 Then
                        If frankLeftBar.DrawEndY >= fY Then
                            frankBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, frankLeftBar, frankTopBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                        ElseIf frankRightBar.DrawEndY >= fY Then
                            frankBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, frankTopBar, frankRightBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                        End If
                    End If
                    If Not IsNothing(frankBar) Then
                        barList.Add(frankBar)
                    End If
                End If
                If Not IsNothing(frankLeftBar) AndAlso Not IsNothing(frankRightBar) Then
                    ' Verticals are spread evenly between the side bars. "Number Wide" n gives
                    ' n + 1 spaces, and 0 becomes 1 for LitePattern14 and LitePattern12.
                    fSpan = frankRightBar.DrawStartX - frankLeftBar.DrawStartX
                    iFrankWide = 0
                    divisions = New List(Of Single)
                    ' CInt rounds to the nearest whole number, with halves going to the even one,
                    ' so 2.5 gives 2.
                    iFrankWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
                    If iFrankWide = 0 Then
                        Select Case eFrankType
                            Case FLWType.LitePattern14, FLWType.LitePattern12
                                iFrankWide = 1
                        End Select
                    End If
                    fStartX = frankLeftBar.DrawStartX
                    ' DLO spacing starts half a bar in and loses one bar of span. Example:
                    ' sides at 10 and 40 with a 0.75 bar give start 10.375 and span 29.25.
                    Select Case joineryInfo.FrankSettings.ExtraBarDivisionType
                        Case BasePatternLibrary.DivisionType.DLO
                            fStartX += Grilleapp.BarThickness / 2
                            fSpan -= Grilleapp.BarThickness
                    End Select
                    ' Verticals pass through the DO's middle height at π/2 and are then cut by the
                    ' bounding bars chosen below.
                    fY = oGlass.DOStartY + oGlass.DOHeight / 2
                    dBarAngle = Math.PI / 2
                    ' GetEqualDivisions receives the division type, the space count, the span and
                    ' the start X, and returns the X of each vertical.
                    divisions = GetEqualDivisions(joineryInfo.FrankSettings.ExtraBarDivisionType, iFrankWide + 1, fSpan, fStartX)
                    ' For Each fX reuses fX as the loop variable, replacing the DO middle X set
                    ' earlier.
                    For Each fX In divisions
                        ' Without a full vertical, each vertical runs from the frank
                        ' horizontal bar to the top bar instead of from the latest sill bar.
                        If Not bFullVertical Then
                            lastSillBar = frankHorzBar
                        End If
                        ' With a lower bar the vertical spans between it and the top bar; with
                        ' only a top bar it is trimmed to that bar; with neither it is full
                        ' length.
                        If Not IsNothing(frankTopBar) AndAlso Not IsNothing(lastSillBar) Then
                            frankBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, lastSillBar, frankTopBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                        ElseIf frankTopBar IsNot Nothing Then
                            frankBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, True, frankTopBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                        Else
                            frankBar = GetGrilleBarRoutines.GetLineGrilleBar(fX, fY, CSng(dBarAngle), Grilleapp.BarThickness, oGlass, interiorGlass, internalGlass, joineryInfo)
                        End If
                        If Not IsNothing(frankBar) Then
                            barList.Add(frankBar)
                        End If
                    Next
                End If
            End If
            radSeg = Nothing
            spokeBar = Nothing
            spokeBars = New GrilleBarList
            arcBar = Nothing
            arcSegs = New SegmentList
            ' Spokes need a "Number of Spokes" question, a radius among the DO segments and a
            ' positive spoke count.
            If oGlass.Questions("Number of Spokes") IsNot Nothing Then
                For Each seg In oGlass.DOSegments
                    If seg.SegmentType = SegmentTypes.Radius Then
                        arcSegs.Add(seg)
                        radSeg = CType(seg, RadiusSegment)
                        ' EndAngle is used as the sweep, and the last radius segment wins.
                        ' Example: radius 24 with sweep π gives an arc length of 75.4.
                        fArcLength = CSng(Math.Abs(radSeg.EndAngle * radSeg.Radius))
                    End If
                Next
                ' Closed shapes divide the arc by the spoke count. Open arcs divide by count +
                ' 1 so no spoke lands on an end. Example: 75.4 / 4 = 18.85.
                If fArcLength > 0 And oGlass.Questions("Number of Spokes").CurrentFloatValue > 0 Then
                    Select Case oGlass.GlassShape
                        Case WindowTypes.Circle, WindowTypes.Oval
                            fSpokeInterval = fArcLength / oGlass.Questions("Number of Spokes").CurrentFloatValue
                        Case Else
                            fSpokeInterval = fArcLength / (oGlass.Questions("Number of Spokes").CurrentFloatValue + 1)
                    End Select
                    fSpokeArc = 0
                    ' iNumWide stays 0 when the question is hidden, which makes the odd-width test
                    ' below False.
                    If oGlass.Questions("Number Wide").Visible Then
                        iNumWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
                    End If
                    iSpokes = CInt(oGlass.Questions("Number of Spokes").CurrentFloatValue)
                    For i = 1 To iSpokes
                        ' fSpokeArc is the running arc length of this spoke. Example: an interval
                        ' of 18.85 gives 18.85, 37.7 and 56.55 for three spokes.
                        fSpokeArc += fSpokeInterval
                        bMiddleSpoke = False
                        bSpokeDrawn = False
                        bSkipSpoke = False
                        ' With an odd count, the middle spoke is i = n \ 2 + 1. Example: 3
                        ' spokes give i = 2.
                        If i - 1 = Math.Truncate(iSpokes / 2) And iSpokes Mod 2 <> 0 Then
                            bMiddleSpoke = True
                        End If
                        eSpokeSupport = eSupportType
                        ' On a QuarterCircle the middle spoke is supported as if by full
                        ' supports.
                        If bMiddleSpoke And eSpokeSupport = SupportBarsValid.MidBarSupport Then
                            Select Case oGlass.GlassShape
                                Case WindowTypes.QuarterCircle
                                    eSpokeSupport = SupportBarsValid.FullSupports
                            End Select
                        End If
                        ' With an odd "Number Wide" on eyebrow and half round shapes, the
                        ' middle spoke is not drawn for these support purposes.
                        If bMiddleSpoke And iNumWide Mod 2 = 1 Then
                            Select Case oGlass.GlassShape
                                Case WindowTypes.Eyebrow, WindowTypes.HalfRound
                                    Select Case joineryInfo.SupportBarPurpose
                                        Case SupportBarOrientations.AllComponents, SupportBarOrientations.Headonly, SupportBarOrientations.HorizontalComponentsOnly
                                            bSkipSpoke = True
                                    End Select
                            End Select
                        End If
                        If Not bSkipSpoke Then
                            ' Every arc segment long enough for the running length recomputes the
                            ' angle and arcBar, so with several arcs the last one that qualifies
                            ' decides. Example: 18.85 fits an arc with radius 24 and sweep π
                            ' (75.398).
                            For Each seg In arcSegs
                                radSeg = CType(seg, RadiusSegment)
                                ' The spoke must fall on this arc, compared at 3 decimals.
                                If Math.Round(fSpokeArc, 3) <= Math.Round(radSeg.EndAngle * radSeg.Radius, 3) Then
                                    Select Case joineryInfo.SpokeAngleType
                                        Case SpokeAngleTypes.EqualArchLenghts
                                            ' Equal arc lengths measure back from the arc's end.
                                            ' Example: start 0, sweep π, r 24 and arc 18.85 give
                                            ' π - 0.785 = 2.356.
                                            dAngle = radSeg.StartAngle + radSeg.EndAngle - fSpokeArc / radSeg.Radius
                                        Case SpokeAngleTypes.EqualAngle
                                            fSweep = 0
                                            fStartAng = 0
                                            Select Case oGlass.GlassShape
                                                Case WindowTypes.Rectangle
                                                ' Rectangles keep a sweep of 0, so every spoke there
                                                ' gets angle 0.
                                                Case WindowTypes.QuarterCircle, WindowTypes.QuarterRound, WindowTypes.QuarterRoundWithLegs, WindowTypes.QuarterEllipse, WindowTypes.QuarterOval, WindowTypes.QuarterEyebrow
                                                    ' Example: a left-facing quarter shape with one
                                                    ' spoke starts at π/2 and steps π/4, giving 3π/4.
                                                    If oGlass.GlassFacing = FacingTypes.Left Then
                                                        fStartAng = 1.5707964F
                                                    Else
                                                        fStartAng = 0
                                                    End If
                                                    fSweep = 1.5707964F
                                                Case WindowTypes.Octagon, WindowTypes.Circle, WindowTypes.Oval
                                                    fStartAng = 0
                                                    fSweep = 6.2831855F
                                                Case Else
                                                    fStartAng = 0
                                                    ' Other shapes, half rounds among them, sweep π from
                                                    ' angle 0.
                                                    fSweep = 3.1415927F
                                            End Select
                                            fAngleStep = 0
                                            ' Example: a half round with 3 spokes steps by π/4
                                            ' and gives π/4, π/2 and 3π/4. A circle with n
                                            ' spokes places the last spoke at 2π.
                                            Select Case oGlass.GlassShape
                                                Case WindowTypes.Circle, WindowTypes.Oval, WindowTypes.Octagon
                                                    fAngleStep = fSweep / iSpokes
                                                    dAngle = fStartAng + fAngleStep * i
                                                Case Else
                                                    fAngleStep = fSweep / (iSpokes + 1)
                                                    dAngle = fStartAng + fAngleStep * i
                                            End Select
                                    End Select
                                    For Each bar In barList
                                        ' The last radius bar in barList that passes this
                                        ' centre test becomes the arc that spokes end on.
                                        If bar.GrilleBarType = GrilleBarTypes.Radius AndAlso Math.Abs(bar.CenterX - radSeg.CenterX) <= 0.03125 AndAlso Math.Abs(bar.CenterY - radSeg.CenterY) <= 0.03125 Then
                                            arcBar = bar
                                        End If
                                    Next
                                End If
                            Next
                            ' When arcBar is still Nothing no spoke is tried, bSpokeDrawn stays
                            ' False and a limitation is recorded.
                            If Not IsNothing(arcBar) Then
                                Select Case eSpokeSupport
                                    Case SupportBarsValid.FullSupports
                                        For Each bar In barList
                                            Select Case bar.GrilleBarType
                                                Case GrilleBarTypes.Vertical, GrilleBarTypes.Horizontal
                                                    ' A straight bar that yields the spoke ends the
                                                    ' search. Otherwise the spoke is tried against the
                                                    ' arc, and a later straight bar may still replace
                                                    ' that result.
                                                    spokeBar = GetGrilleBarRoutines.GetLineGrilleBar(radSeg.CenterX, radSeg.CenterY, CSng(dAngle), Grilleapp.BarThickness, False, bar, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                    ' A spoke counts as drawn if it has segments or a
                                                    ' non-zero start X.
                                                    If spokeBar.DrawStartX <> 0 OrElse spokeBar.GrilleBarSegments.Count <> 0 Then
                                                        bSpokeDrawn = True
                                                        Exit For
                                                    End If
                                            End Select
                                            If Not bSpokeDrawn Then
                                                spokeBar = GetGrilleBarRoutines.GetLineGrilleBar(radSeg.CenterX, radSeg.CenterY, CSng(dAngle), Grilleapp.BarThickness, False, arcBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                If spokeBar.DrawStartX <> 0 OrElse spokeBar.GrilleBarSegments.Count <> 0 Then
                                                    bSpokeDrawn = True
                                                End If
                                            End If
                                        Next
                                    ' Other support types bound the spoke only by the arc bar,
                                    ' starting from the centre of radSeg.
                                    Case Else
                                        spokeBar = GetGrilleBarRoutines.GetLineGrilleBar(radSeg.CenterX, radSeg.CenterY, CSng(dAngle), Grilleapp.BarThickness, False, arcBar, oGlass, interiorGlass, internalGlass, joineryInfo)
                                        If spokeBar.DrawStartX <> 0 OrElse spokeBar.GrilleBarSegments.Count <> 0 Then
                                            bSpokeDrawn = True
                                        End If
                                End Select
                            End If
                            ' A drawn spoke for which ValidateDuplicateBar returns True is dropped
                            ' without a limitation. Spokes are not checked against each other,
                            ' since they reach barList only after the loop.
                            If bSpokeDrawn AndAlso Not IsNothing(spokeBar) Then
                                If Not ValidateDuplicateBar(barList, spokeBar) Then
                                    spokeBars.Add(spokeBar)
                                End If
                            Else
                                GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Spoke did not draw")
                            End If
                        End If
                    Next
                    ' Spokes go to the front of barList, ahead of every other bar.
                    barList.InsertRange(0, spokeBars)
                End If
            End If
            If barList IsNot Nothing Then
                ' Only octagons are post-processed, keyed on the BackendName of the "Octagon
                ' Pattern Type" answer; an answer that matches neither case changes nothing.
                Select Case oGlass.GlassShape
                    Case WindowTypes.Octagon
                        oQuestion = oGlass.Questions("Octagon Pattern Type")
                        If oQuestion IsNot Nothing AndAlso oQuestion.CurrentAnswer IsNot Nothing Then
                            Select Case oQuestion.CurrentAnswer.BackendName
                                Case "Vertical and Horizontal Bars Only"
                                    ' Removal runs backward so RemoveAt does not shift bars
                                    ' that have not been checked yet.
                                    For i = barList.Count - 1 To 0 Step -1
                                        Select Case barList(i).GrilleBarType
                                            Case GrilleBarTypes.Angled
                                                barList.RemoveAt(i)
                                        End Select
                                    Next
                                Case "Angled Bars Cut Down"
                                    angledBars = New GrilleBarList
                                    straightBars = New GrilleBarList
                                    ' Bars of other types, such as radius bars, join neither list
                                    ' and are left alone.
                                    For Each bar In barList
                                        Select Case bar.GrilleBarType
                                            Case GrilleBarTypes.Angled
                                                angledBars.Add(bar)
                                            Case GrilleBarTypes.Vertical, GrilleBarTypes.Horizontal
                                                straightBars.Add(bar)
                                        End Select
                                    Next
                                    ' Each angled bar is replaced by a bar at its midpoint and
                                    ' angle, trimmed between the two straight bars nearest to
                                    ' that midpoint. If neither order of the two bars gives
                                    ' segments, the angled bar stays.
                                    If angledBars IsNot Nothing AndAlso angledBars.Count > 0 AndAlso straightBars IsNot Nothing AndAlso straightBars.Count > 0 Then
                                        For Each angledBar In angledBars
                                            ' The midpoint is the centre of the bar's bounding
                                            ' box. Example: ends (2,8) and (10,4) give (6,6).
                                            fMinX = Math.Min(angledBar.DrawStartX, angledBar.DrawEndX)
                                            fMaxX = Math.Max(angledBar.DrawStartX, angledBar.DrawEndX)
                                            fMinY = Math.Min(angledBar.DrawStartY, angledBar.DrawEndY)
                                            fMaxY = Math.Max(angledBar.DrawStartY, angledBar.DrawEndY)
                                            midPoint = New Point(fMinX + Math.Abs(fMaxX - fMinX) / 2, fMinY + Math.Abs(fMaxY - fMinY) / 2)
                                            ' fCutAngle keeps the angled bar's own direction for
                                            ' its replacement.
                                            fCutAngle = Convert.ToSingle(SharedLibrary.DrawingHelpers.GetAngle(angledBar))
                                            distances = New List(Of Single)
                                            barDistances = New List(Of KeyValuePair(Of GrilleBar, Single))
                                            For Each straightBar In straightBars
                                                fPerpDist = 0
                                                ' Calculate_Perpendicular_Distance receives the
                                                ' straight bar's two draw ends and the midpoint, and
                                                ' its result is the ranking key for the neighbour
                                                ' search.
                                                fPerpDist = Convert.ToSingle(DrawSurroundRoutines.Calculate_Perpendicular_Distance(straightBar.DrawStartX, straightBar.DrawStartY, straightBar.DrawEndX, straightBar.DrawEndY, midPoint.X, midPoint.Y))
                                                ' Straight bars whose line passes exactly through
                                                ' the midpoint, at distance 0, are never candidates.
                                                If fPerpDist > 0 Then
                                                    barDistances.Add(New KeyValuePair(Of GrilleBar, Single)(straightBar, fPerpDist))
                                                    distances.Add(fPerpDist)
                                                End If
                                            Next
                                            ' distances holds the same values as barDistances,
                                            ' sorted ascending, so the search below visits bars
                                            ' nearest first.
                                            distances.Sort()
                                            If barDistances.Count > 1 Then
                                                nearest = Nothing
                                                secondNearest = Nothing
                                                ' Distances are taken in ascending order. The first
                                                ' unused bar at each distance fills nearest and then
                                                ' secondNearest, so two bars at the same distance
                                                ' can both be chosen.
                                                For Each fDist In distances
                                                    For Each pair In barDistances
                                                        ' A pair is skipped if its bar already holds either
                                                        ' slot, so one bar cannot fill both.
                                                        If pair.Value = fDist AndAlso pair.Key IsNot nearest.Key AndAlso pair.Key IsNot secondNearest.Key Then
                                                            If nearest.Key Is Nothing Then
                                                                nearest = pair
                                                                Exit For
                                                            End If
                                                            If secondNearest.Key Is Nothing Then
                                                                secondNearest = pair
                                                                Exit For
                                                            End If
                                                            ' Once both slots hold bars closer than the current
                                                            ' distance, the inner loop ends early.
                                                            If nearest.Value < fDist AndAlso secondNearest.Value < fDist Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                Next
                                                ' Both neighbours must be found before a replacement
                                                ' is tried.
                                                If nearest.Key IsNot Nothing AndAlso secondNearest.Key IsNot Nothing Then
                                                    cutBar = Nothing
                                                    ' The replacement is built at the midpoint with the
                                                    ' angled bar's angle and bounded by the two
                                                    ' neighbours in nearest-first order.
                                                    cutBar = GetGrilleBarRoutines.GetLineGrilleBar(midPoint.X, midPoint.Y, fCutAngle, fBarThickness, nearest.Key, secondNearest.Key, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                    If cutBar IsNot Nothing AndAlso cutBar.GrilleBarSegments.Count = 0 Then
                                                        cutBar = GetGrilleBarRoutines.GetLineGrilleBar(midPoint.X, midPoint.Y, fCutAngle, fBarThickness, secondNearest.Key, nearest.Key, oGlass, interiorGlass, internalGlass, joineryInfo)
                                                    End If
                                                    If cutBar IsNot Nothing AndAlso cutBar.GrilleBarSegments.Count > 0 Then
                                                        ' barList changes while angledBars is enumerated,
                                                        ' but angledBars is a separate list, so the loop is
                                                        ' unaffected.
                                                        barList.Add(cutBar)
                                                        barList.Remove(angledBar)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                            End Select
                        End If
                End Select
            End If
            If barList IsNot Nothing Then
                ' At this point barList runs: spokes, then main and support bars, then Frank bars,
                ' then any octagon replacement bars.
                GrilleBars.AddRange(barList)
            End If
            ' Invalid bars are removed from the whole GrilleBars list, not only from this
            ' glass's bars.
            GrillePatternHelperFunctions.RemoveInvalidGrilleBars(GrilleBars)
            ' The surround check is recomputed from joineryInfo rather than reusing the earlier
            ' result.
            bHasSurround = GrillePatternHelperFunctions.UnitHasSurround(joineryInfo)
            If bHasSurround Then
                For Each bar In GrilleBars
                    ' Example: a bar from (0,10) to (40,10) has midpoint (20,10), inside a DO
                    ' starting at (2,2) sized 36 by 56, so surroundBars are added.
                    fX = bar.DrawStartX + (bar.DrawEndX - bar.DrawStartX) / 2
                    fY = bar.DrawStartY + (bar.DrawEndY - bar.DrawStartY) / 2
                    ' Surround bars are added only if some bar's midpoint lies inside the
                    ' daylight opening, with Y compared at 3 decimals. Otherwise they are
                    ' never added.
                    If (fX >= oGlass.DOStartX And fX <= oGlass.DOStartX + oGlass.DOWidth) AndAlso (Math.Round(fY, 3) >= Math.Round(oGlass.DOStartY, 3) And Math.Round(fY, 3) <= Math.Round(oGlass.DOStartY + oGlass.DOHeight, 3)) Then
                        GrilleBars.AddRange(surroundBars)
                        ' Returning right after AddRange adds the surround bars at most once
                        ' and stops enumerating GrilleBars.
                        Return
                    End If
                Next
            End If
        End If

    End Sub
#End Region


#End Region
End Class

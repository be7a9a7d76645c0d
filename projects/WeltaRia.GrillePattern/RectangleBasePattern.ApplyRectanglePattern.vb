' Computes grille bar layouts for one glass and appends them to the pattern's shared GrilleBars
' list, for rectangle, cross, prairie, perimeter and diamond patterns. ApplyRectanglePattern first
' resolves the joinery info, the bar counts and the division extent. It then draws surround bars
' where configured and prepares base and internal cut-length glass. Next it fills horizontal and
' then vertical position arrays from aligned previous bars, specified coordinates, octagon
' corners, or distance or size division. Straight patterns turn each position into a bar through
' GetLineGrilleBar or GetRadiusGrilleBar, while the diamond pattern keeps both arrays as grid
' edges and draws two passes of diagonal bars between them. The new bars are then merged, filtered
' by RemoveInvalidGrilleBars, joined by surround bars and given the joinery fill type, and the
' glass answers are revalidated.
Imports WeltaRia
Imports System.Math
Imports ZALDETIA.SharedLibrary
Imports WeltaRia.BasePatternLibrary
Imports WeltaRia.GrillePattern.GrillePatternHelperFunctions
Imports WeltaRia.GrillePattern.DrawGrilles
Imports WeltaRia.GrillePattern.GetGrilleBarRoutines
Imports WeltaRia.GrillePattern.DrawGrilleBarRoutines
Imports WeltaRia.GrillePattern.ExceptionShapeRoutines

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary

#Region "Form Grille Generation"
    ''' <summary>
    ''' Builds the grille bars for oGlass in a local list and then merges them into GrilleBars;
    ''' nothing is returned. Besides GrilleBars it reads the shared window, glass and Grilleapp
    ''' members. It also writes back to the glass: it clears its TDL glass list and, in the X
    ''' pattern case, it can rewrite a question answer.
    ''' </summary>
    Private Sub ApplyRectanglePattern(ByVal oGlass As Glass)
        Dim oTempBars As New GrilleBarList
        Dim oTempVertBars As New GrilleBarList
        Dim aHorizBarPositions() As Double = {0}
        Dim aVertBarPositions() As Double = {0}
        ' Stays Nothing unless surround segments are collected or the interior grilles draw to cut
        ' length. The Match Head, Match Sill and Match Side branches test it to choose which
        ' segments to follow.
        Dim oBaseGlass As Glass = Nothing
        ' Starts as an empty Glass rather than Nothing, so every bar routine below receives an
        ' object for this argument. It is replaced only when the internal grilles have a positive
        ' bar thickness and draw to cut length.
        Dim oInternalGlass As New Glass

        Dim dStartX As Single, dStartY As Single, dWidth As Single, dHeight As Single

        Dim i As Integer
        Dim aBarPositions() As Double
        Dim aSpecifyVertical() As Double
        Dim aSpecifyHorizontal() As Double

        Dim oJoineryInfo As JoineryInfoRectangle

        Dim oCrossGrills As GrilleBarList
        Dim oEntireGrille As GrilleBarList
        Dim oBars1 As GrilleBarList

        Dim oBarLine As GrilleBar

        'Array of thicknesses of bars in the OG of a PG.
        Dim dThicknesses() As Single 'For Horizontal Bars
        Dim bHorizBarsThruValid As Boolean
        Dim bVertBarsThruValid As Boolean

        Dim sCheckrailLocation As String

        Dim dGrilleBarInDiamondAngle As Single

        Dim dTotalBarWidths As Single
        Dim bOctagonDividedToCorners As Boolean

        Dim dBarIntervalOffsetRatio As Single
        Dim dTotalBarLengths As Double
        Dim tempXarray() As Double

        Dim sSDLOrientation As String
        Dim dCenterAng1 As Single
        Dim dCenterAng2 As Single
        Dim dCenterAngleMidPoint As Single
        Dim dOldBarThickness As Single
        Dim bUseArchBar As Boolean

        Dim dCurrentX As Single
        Dim dCurrentY As Single

        Dim dBarWidth As Single

        Dim dPreviousStandardBarWidth As Single

        Dim dYAspectRatio As Single

        Dim iNumWide As Integer, iNumHigh As Integer

        Dim spacing As Double

        Dim dDOWidth As Single
        Dim dDOStartY As Single

        Dim dCurrentLocation As Double

        Dim dDiamondStartX As Double, dDiamondStartY As Double
        Dim dDiamondEndX As Double, dDiamondEndY As Double
        Dim dDiamondBarCenterX As Double
        Dim dDiamondBarCenterY As Double
        Dim dDiamondBarCutLength As Single
        Dim nIndex As Integer
        Dim dCheckrailY As Double

        Dim oGlassList As ArrayList
        Dim oTestGlassList As ArrayList

        ' Every later choice is read from this one object: the counts reference, surround,
        ' division type, pattern type, rounding and checkrail. The surround step below also writes
        ' its coping offsets back to zero.
        oJoineryInfo = GetJoineryTypeForPatternRectangle(oGlass)

        ' Emptied before any bars are computed, so TDL glass from an earlier layout of this glass
        ' does not carry over.
        oGlass.TDLGlass.Clear()

        oCrossGrills = New GrilleBarList

        ' Captured once as the default thickness. It seeds PopulateBarThicknesses and sets the
        ' half-bar offset in octagon corner division and in the Cross location. It is also the
        ' thickness of every diamond and checkrail bar.
        dOldBarThickness = Grilleapp.BarThickness

        SetSpecifyVisibility(oGlass)

        ValidateSpecifyOptions(oGlass)

        ' The counts are read as floats and rounded with CInt, which rounds halves to even (2.5
        ' becomes 2). After this block both hold division counts: positions are indexed 0 to count
        ' - 2, so a count of 1 or less draws no straight bars in that direction.
        iNumWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
        iNumHigh = CInt(oGlass.Questions("Number High").CurrentFloatValue)
        ' With reference 1 the answers are bar counts and are turned into division counts; for
        ' example, Number High 2 becomes 3, which later yields positions 0 and 1, two bars. With
        ' any reference other than 1 or 2 the answer is already a division count, so 3 yields two
        ' bars. Reference 2 hands both counts to CalcNumtouches, which adjusts them in place.
        If oJoineryInfo.WideHighReference = 1 Then
            iNumWide = iNumWide + 1
            iNumHigh = iNumHigh + 1
        ElseIf oJoineryInfo.WideHighReference = 2 Then
            CalcNumtouches(iNumWide, iNumHigh, oJoineryInfo)
        End If
        ' Re-created here, which discards the lists made at declaration. They hold previous-glass
        ' bars when bars are brought through, and oTempBars is reused at the end for the merged
        ' list.
        oTempBars = New GrilleBarList
        oTempVertBars = New GrilleBarList

        ' These calls fill dStartY/dHeight and dStartX/dWidth. That extent is used by distance and
        ' size division, the diamond grid and the Match bars. The octagon and rounding paths use
        ' the glass and DO extents instead.
        GetDOHeight(oGlass, window, dStartY, dHeight, oJoineryInfo)
        GetDOWidth(oGlass, window, dStartX, dWidth, oJoineryInfo)

        ' Each starts as a one-element array rather than Nothing and is replaced only when the
        ' division type asks for specified coordinates. The rounding steps later run only when
        ' these are Nothing, so rounding is skipped unless GetSpecifyCoordinates leaves them as
        ' Nothing.
        aSpecifyVertical = {0}
        aSpecifyHorizontal = {0}

        ' Any division answer containing "Specify" counts, as does AlwaysUseCustomSpecify. The
        ' same test is repeated in the horizontal and vertical steps to decide whether these
        ' arrays replace the computed positions.
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or oJoineryInfo.AlwaysUseCustomSpecify = True Then
            GetSpecifyCoordinates(oGlass, aSpecifyVertical, aSpecifyHorizontal)

        End If
        ' For X patterns the division height answer replaces dHeight, so horizontal division spans
        ' only that height from dStartY. A negative answer becomes 999 and is then capped at
        ' dHeight, and any capped value is written back to the question. Example with dHeight 40:
        ' an answer of -1 or 50 becomes 40 and is stored, while 30 shrinks dHeight to 30. If the
        ' question is missing, the empty Catch leaves dHeight unchanged.
        If oJoineryInfo.XPatternValid Then
            Try
                dYAspectRatio = oGlass.Questions("X Pattern Division Height").CurrentFloatValue
                If dYAspectRatio < 0 Then
                    dYAspectRatio = 999
                End If
                If dYAspectRatio > dHeight Then
                    dYAspectRatio = dHeight
                    oGlass.Questions("X Pattern Division Height").SetCurrentFloatValueAndAnsweredBy(dHeight, AnsweredBy.Application)
                End If
                dHeight = dYAspectRatio
            Catch
            End Try
        End If

        Dim oSegList As SegmentList

        ' Starts empty, so the surround merge near the end has a list even when the surround
        ' branch is not taken.
        oEntireGrille = New GrilleBarList

        ' Collects segments from each DrawSurround call below. If any arrive, they become the DO
        ' segments of oBaseGlass.
        oSegList = New SegmentList
        If UnitHasSurround(oJoineryInfo) Then
            oSegList = New SegmentList
            Dim oEntireGrilleBar As GrilleBar
            Dim oGlassBar As GrilleBar
            Dim oGlassGrille As GrilleBarList
            Dim oInternalGrille As GrilleBarList
            oInternalGrille = New GrilleBarList
            oGlassGrille = New GrilleBarList
            ' The exterior surround is drawn only when its settings report a surround. Its bars
            ' land in oGlassGrille and later feed the air-space segments of the matching interior
            ' bars.
            Dim surroundSet As SurroundSettings = oJoineryInfo.ExteriorGrilles.SurroundSettings
            If surroundSet.HasSurround Then
                ' The coping offsets move into the surround settings and are then zeroed on the
                ' joinery info. After this, only the surround offsets carry them, and later reads
                ' of the joinery offsets see 0.
                surroundSet.SurroundHeadOffsetfromDLO = oJoineryInfo.ExteriorGrilles.CopingOffsetHead
                surroundSet.SurroundSideOffsetfromDLO = oJoineryInfo.ExteriorGrilles.CopingOffsetSide
                surroundSet.SurroundSillOffsetfromDLO = oJoineryInfo.ExteriorGrilles.CopingOffsetSill

                oJoineryInfo.ExteriorGrilles.CopingOffsetSill = 0
                oJoineryInfo.ExteriorGrilles.CopingOffsetSide = 0
                oJoineryInfo.ExteriorGrilles.CopingOffsetHead = 0

                ' With DO the offsets stay at the coping values; with Surround the surround width
                ' is added on each side. Example: head coping 0.5 with head width 1 gives a head
                ' offset of 0.5 for DO and 1.5 for Surround.
                Select Case oJoineryInfo.ExteriorGrilles.CopingStartPoint
                    Case DivisionStartPointEnum.DO
                    Case DivisionStartPointEnum.Surround
                        surroundSet.SurroundHeadOffsetfromDLO += surroundSet.SurroundHeadWidth
                        surroundSet.SurroundSideOffsetfromDLO += surroundSet.SurroundSideWidth
                        surroundSet.SurroundSillOffsetfromDLO += surroundSet.SurroundSillWidth
                End Select

                ' Draws the exterior surround and appends its segments to oSegList. The bars are
                ' kept in oGlassGrille for the index-based merge below.
                oGlassGrille = DrawSurroundRoutines.DrawSurround(oGlass, surroundSet.SurroundSillOffsetfromDLO, surroundSet.SurroundSideOffsetfromDLO, _
                                                                surroundSet.SurroundHeadOffsetfromDLO, surroundSet.SurroundSillWidth, _
                                                                surroundSet.SurroundSideWidth, surroundSet.SurroundHeadWidth, oSegList, oJoineryInfo.ExteriorGrilles.CopingStartPoint)
            End If
            surroundSet = Nothing

            Dim surroundSetint As SurroundSettings = oJoineryInfo.InternalGrilles.SurroundSettings
            ' Same steps for the internal surround. Its bars go to oInternalGrille and later feed
            ' GrilleBarSegmentsInternal.
            If surroundSetint.HasSurround Then
                surroundSetint.SurroundHeadOffsetfromDLO = oJoineryInfo.InternalGrilles.CopingOffsetHead
                surroundSetint.SurroundSideOffsetfromDLO = oJoineryInfo.InternalGrilles.CopingOffsetSide
                surroundSetint.SurroundSillOffsetfromDLO = oJoineryInfo.InternalGrilles.CopingOffsetSill

                oJoineryInfo.InternalGrilles.CopingOffsetSill = 0
                oJoineryInfo.InternalGrilles.CopingOffsetSide = 0
                oJoineryInfo.InternalGrilles.CopingOffsetHead = 0

                Select Case oJoineryInfo.InternalGrilles.CopingStartPoint
                    Case DivisionStartPointEnum.DO
                    Case DivisionStartPointEnum.Surround
                        surroundSetint.SurroundHeadOffsetfromDLO += surroundSetint.SurroundHeadWidth
                        surroundSetint.SurroundSideOffsetfromDLO += surroundSetint.SurroundSideWidth
                        surroundSetint.SurroundSillOffsetfromDLO += surroundSetint.SurroundSillWidth
                End Select

                oInternalGrille = DrawSurroundRoutines.DrawSurround(oGlass, surroundSetint.SurroundSillOffsetfromDLO, surroundSetint.SurroundSideOffsetfromDLO, _
                                                                surroundSetint.SurroundHeadOffsetfromDLO, surroundSetint.SurroundSillWidth, _
                                                                surroundSetint.SurroundSideWidth, surroundSetint.SurroundHeadWidth, oSegList, oJoineryInfo.InternalGrilles.CopingStartPoint)
            End If
            surroundSetint = Nothing

            ' The interior surround is drawn with no HasSurround check. Unlike the two blocks
            ' above, its coping offsets are added to whatever offsets the settings already hold.
            ' Example: an existing head offset of 0.25 plus coping 0.5 gives 0.75, or 1.75 if the
            ' start point is Surround with width 1.
            Dim surroundSetVertical As SurroundSettings = oJoineryInfo.InteriorGrilles.SurroundSettings
            surroundSetVertical.SurroundHeadOffsetfromDLO += oJoineryInfo.InteriorGrilles.CopingOffsetHead
            surroundSetVertical.SurroundSideOffsetfromDLO += oJoineryInfo.InteriorGrilles.CopingOffsetSide
            surroundSetVertical.SurroundSillOffsetfromDLO += oJoineryInfo.InteriorGrilles.CopingOffsetSill

            oJoineryInfo.InteriorGrilles.CopingOffsetSill = 0
            oJoineryInfo.InteriorGrilles.CopingOffsetSide = 0
            oJoineryInfo.InteriorGrilles.CopingOffsetHead = 0

            Select Case oJoineryInfo.InteriorGrilles.CopingStartPoint
                Case DivisionStartPointEnum.DO
                Case DivisionStartPointEnum.Surround
                    surroundSetVertical.SurroundHeadOffsetfromDLO += surroundSetVertical.SurroundHeadWidth
                    surroundSetVertical.SurroundSideOffsetfromDLO += surroundSetVertical.SurroundSideWidth
                    surroundSetVertical.SurroundSillOffsetfromDLO += surroundSetVertical.SurroundSillWidth
            End Select

            ' First drawn from the DO start point. The result is replaced below, redrawn from the
            ' configured start point, when the interior grilles draw both bars and cut lengths.
            oEntireGrille = DrawSurroundRoutines.DrawSurround(oGlass, surroundSetVertical.SurroundSillOffsetfromDLO, surroundSetVertical.SurroundSideOffsetfromDLO, _
                                                            surroundSetVertical.SurroundHeadOffsetfromDLO, surroundSetVertical.SurroundSillWidth, _
                                                            surroundSetVertical.SurroundSideWidth, surroundSetVertical.SurroundHeadWidth, oSegList, DivisionStartPointEnum.DO)

            If oJoineryInfo.InteriorGrilles.DrawGrilleBars And oJoineryInfo.InteriorGrilles.DrawToCutLength Then
                oEntireGrille = DrawSurroundRoutines.DrawSurround(oGlass, surroundSetVertical.SurroundSillOffsetfromDLO, surroundSetVertical.SurroundSideOffsetfromDLO, _
                                                            surroundSetVertical.SurroundHeadOffsetfromDLO, surroundSetVertical.SurroundSillWidth, _
                                                            surroundSetVertical.SurroundSideWidth, surroundSetVertical.SurroundHeadWidth, oSegList, oJoineryInfo.InteriorGrilles.CopingStartPoint)
            End If
            'This code clears the surrounds from the grille bar list, if the surround settings are set... this looks like a bug but due to a "fix" from 1035 we're leaving this
            If Not surroundSetVertical.HasSurround Then
                ' The bars stay in the list with no segments. They still act as index-matched
                ' targets for the exterior and internal segments merged below.
                For Each vbar As GrilleBar In oEntireGrille
                    vbar.GrilleBarSegments.Clear()
                Next
            End If
            surroundSetVertical = Nothing

            If Not IsNothing(oEntireGrille) Then

                ' Segments are paired purely by list index, and only when both lists have the same
                ' length. Example: four exterior bars against four interior bars copy bar 0's
                ' segments into interior bar 0's air-space list, and so on. Three against four
                ' copy nothing.
                If Not IsNothing(oGlassGrille) AndAlso oGlassGrille.Count = oEntireGrille.Count Then
                    For joineryCount = 0 To oGlassGrille.Count - 1
                        oEntireGrilleBar = oEntireGrille.Item(joineryCount)
                        oGlassBar = oGlassGrille.Item(joineryCount)
                        If Not IsNothing(oEntireGrilleBar) AndAlso Not IsNothing(oGlassBar) Then
                            oEntireGrilleBar.GrilleBarSegmentsAirSpace.AddRange(oGlassBar.GrilleBarSegments)
                        End If
                    Next
                End If


                ' Internal surround segments are merged the same way, into
                ' GrilleBarSegmentsInternal.
                If Not IsNothing(oInternalGrille) AndAlso oInternalGrille.Count = oEntireGrille.Count Then
                    For joineryCount = 0 To oInternalGrille.Count - 1
                        oEntireGrilleBar = oEntireGrille.Item(joineryCount)
                        oGlassBar = oInternalGrille.Item(joineryCount)
                        If Not IsNothing(oEntireGrilleBar) AndAlso Not IsNothing(oGlassBar) Then
                            oEntireGrilleBar.GrilleBarSegmentsInternal.AddRange(oGlassBar.GrilleBarSegments)
                        End If
                    Next
                End If

            End If

            ' oBaseGlass takes its DO box from the combined surround segments through GetOAValues
            ' and its glass geometry from oGlass. The Match branches later read its GlassSegments
            ' in place of the glass's DO segments.
            If oSegList.Count > 0 Then
                oBaseGlass = New Glass
                DrawSurroundRoutines.GetOAValues(oSegList, oBaseGlass.DOStartX, oBaseGlass.DOStartY, oBaseGlass.DOWidth, _
                                oBaseGlass.DOHeight)
                oBaseGlass.GlassFacing = oGlass.GlassFacing
                oBaseGlass.GlassSegments = oGlass.GlassSegments
                oBaseGlass.GlassShape = oGlass.GlassShape
                oBaseGlass.Height = oGlass.Height
                oBaseGlass.StartX = oGlass.StartX
                oBaseGlass.StartY = oGlass.StartY
                oBaseGlass.Width = oGlass.Width
                oBaseGlass.DOSegments = oSegList

            End If

        Else
            ' Without a surround, the interior cut-length glass becomes oBaseGlass only when the
            ' interior grilles draw to cut length.
            If oJoineryInfo.InteriorGrilles.DrawToCutLength Then

                GetCutLengthGlass(oGlass, oJoineryInfo.InteriorGrilles)
                oBaseGlass = oJoineryInfo.InteriorGrilles.Glass
            End If
        End If

        oBars1 = New GrilleBarList

        'Internal Dividing Line from Specific Local Grille variable.
        If oJoineryInfo.InternalGrilles.BarThickness > 0 And oJoineryInfo.InternalGrilles.DrawToCutLength Then

            ' Internal cut-length glass is built only when the bar thickness is positive and the
            ' grilles draw to cut length. Otherwise oInternalGlass stays the empty Glass set at
            ' declaration.
            GetCutLengthGlass(oGlass, oJoineryInfo.InternalGrilles)
            oInternalGlass = oJoineryInfo.InternalGrilles.Glass

        End If

        ' Exterior cut-length glass is prepared in every case, and its result is not read here.
        ' The bar routines below receive oJoineryInfo, through which ExteriorGrilles is reachable.
        GetCutLengthGlass(oGlass, oJoineryInfo.ExteriorGrilles)

        '2.) Vertical Lines -- HORIZONTAL Bars
        If iNumHigh > 1 Then
            ' Horizontal bars are aligned with a previous glass when the answer is Yes and either
            ' the question is visible or, while it is hidden, all DOs are the same and this glass
            ' is not the first in the glass list.
            bHorizBarsThruValid = False
            If oGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" And (oGlass.Questions("Bring Horizontal Bars Through").Visible Or (oJoineryInfo.AllDOsSame And oGlass IsNot glass(0))) Then
                bHorizBarsThruValid = True
            End If
            If bHorizBarsThruValid Then  'Horizontal
                ' The previous glass decides the count. Example: three horizontal bars there give
                ' iNumHigh 4, and three positions are copied from their DrawStartY below. With no
                ' previous bars iNumHigh becomes 1 and the position array is sized empty.
                oTempBars = GetPreviousHorizontalGrilleBars(oGlass)
                iNumHigh = oTempBars.Count + 1
            End If

            ' One slot per bar, with upper bound iNumHigh - 2. dThicknesses is sized to match but
            ' is then replaced by the array PopulateBarThicknesses returns; bar i uses
            ' dThicknesses(i).
            ReDim aBarPositions(iNumHigh - 2)
            ReDim dThicknesses(UBound(aBarPositions))

            dThicknesses = PopulateBarThicknesses(oGlass, oJoineryInfo, "Horizontal", UBound(aBarPositions), dOldBarThickness, 0)

            dTotalBarWidths = 0
            ' Only the distance division reads this sum, to take bar material out of the height
            ' before spacing.
            dTotalBarWidths = TotalBarWidths(dThicknesses, True, oJoineryInfo)

            If bHorizBarsThruValid Then
                For i = 0 To iNumHigh - 2
                    aBarPositions(i) = oTempBars.Item(i).DrawStartY
                Next
            Else
                If (InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 _
                    Or oJoineryInfo.AlwaysUseCustomSpecify = True) _
                   And Not aSpecifyHorizontal Is Nothing Then
                    ' The specified array replaces the sized one. The bar loop later indexes it up
                    ' to iNumHigh - 2, so it must hold at least that many entries.
                    aBarPositions = aSpecifyHorizontal
                Else

                    bOctagonDividedToCorners = False
                    ' Octagon corner division applies to an octagon window with either exactly 3
                    ' divisions and ThreeDivsionToCorners, or more than 2 divisions and
                    ' DivisionFromCorners. It uses the smaller DO side, which is the height when
                    ' the window is wider. A regular octagon of across width D has a flat side of
                    ' D·tan(π/8), so (D - side) / 2 is the corner depth; for example, D 24 gives
                    ' side ≈ 9.941 and depth ≈ 7.029.
                    If Window.WindowType = WindowTypes.Octagon AndAlso _
                       ((iNumHigh = 3 And oJoineryInfo.OctagonDivision = OctagonDivisionType.ThreeDivsionToCorners) Or _
                        (iNumHigh > 2 And oJoineryInfo.OctagonDivision = OctagonDivisionType.DivisionFromCorners)) Then
                        If Window.Width > Window.Height Then
                            spacing = CSng(oGlass.DOHeight * Tan(PI / 8.0))
                            spacing = (oGlass.DOHeight - spacing) / 2
                        Else
                            spacing = CSng(oGlass.DOWidth * Tan(PI / 8.0))
                            spacing = (oGlass.DOWidth - spacing) / 2
                        End If

                        ' The first two bars sit on the two corner lines, moved inward by the
                        ' corner offset and half a bar. Example: DOStartY 0, depth 7.029, offset 0
                        ' and thickness 1 give 7.529 and 16.471.
                        aBarPositions(0) = oGlass.DOStartY + spacing + oJoineryInfo.OctagonOffsetFromCorner + (dOldBarThickness / 2)
                        aBarPositions(1) = oGlass.DOStartY + oGlass.DOHeight - spacing - oJoineryInfo.OctagonOffsetFromCorner - (dOldBarThickness / 2)
                        bOctagonDividedToCorners = True

                        'If the division by corner is coded AND there are more than 3 dividing lines. 
                        If iNumHigh > 3 And oJoineryInfo.OctagonDivision = OctagonDivisionType.DivisionFromCorners Then

                            ' -- Injected additional space calc 
                            spacing = (aBarPositions(1) - aBarPositions(0) - dOldBarThickness - (dOldBarThickness * (iNumHigh - 3))) / (iNumHigh - 2)

                            ' Further bars split the space between the two corner bars so each
                            ' neighbour pair has the same clear gap. Their positions follow index
                            ' 1, out of order until the sort below. Example with 4 divisions
                            ' between 7.529 and 16.471 at thickness 1: spacing (8.942 - 1 - 1) / 2
                            ' = 3.471, and the third bar lands at 12.0 with 3.471 clear on each
                            ' side.
                            aBarPositions(2) = aBarPositions(0) + spacing + dOldBarThickness

                            For i = 3 To UBound(aBarPositions)
                                aBarPositions(i) = aBarPositions(i - 1) + spacing + dOldBarThickness

                            Next

                        End If
                    End If
                    If Not bOctagonDividedToCorners Then
                        'Changed the divison logic to process according to the new window/door codes

                        If oJoineryInfo.DivisionType = DivisionType.Distance Then
                            ' Distance division makes the clear gaps equal: bar widths are
                            ' subtracted and the rest is split into iNumHigh gaps. Example:
                            ' dHeight 30 with two bars of width 1 and dTotalBarWidths 2 gives
                            ' spacing 28/3 ≈ 9.333. Bar 0 lands at dStartY + 9.833 and bar 1 at
                            ' dStartY + 20.167, leaving 9.333 above, between and below.
                            spacing = (dHeight - dTotalBarWidths) / iNumHigh
                            dBarWidth = 0
                            ' When a separate division thickness for the checkrail is set, a bar
                            ' whose thickness equals the checkrail thickness is spaced as if it
                            ' had the division thickness. The bar itself is still drawn with
                            ' dThicknesses(i). The loop applies the same swap to both neighbours.
                            dBarWidth = dThicknesses(0)

                            'injected to check the desired check rail thickness.
                            If oJoineryInfo.CheckRailThickness_ForDivision > 0 AndAlso oJoineryInfo.CheckRailThickness_ForDivision <> oJoineryInfo.CheckrailThickness Then
                                If oJoineryInfo.CheckrailThickness = dBarWidth Then

                                    dBarWidth = oJoineryInfo.CheckRailThickness_ForDivision

                                End If

                            End If
                            aBarPositions(0) = dStartY + (spacing) + dBarWidth / 2
                            For i = 1 To iNumHigh - 2
                                dPreviousStandardBarWidth = dThicknesses(i - 1)

                                'injected to check the desired check rail thickness.
                                If oJoineryInfo.CheckRailThickness_ForDivision > 0 AndAlso oJoineryInfo.CheckRailThickness_ForDivision <> oJoineryInfo.CheckrailThickness Then
                                    If oJoineryInfo.CheckrailThickness = dPreviousStandardBarWidth Then

                                        dPreviousStandardBarWidth = oJoineryInfo.CheckRailThickness_ForDivision

                                    End If

                                End If

                                dBarWidth = dThicknesses(i)

                                'injected to check the desired check rail thickness.
                                If oJoineryInfo.CheckRailThickness_ForDivision > 0 AndAlso oJoineryInfo.CheckRailThickness_ForDivision <> oJoineryInfo.CheckrailThickness Then
                                    If oJoineryInfo.CheckrailThickness = dBarWidth Then

                                        dBarWidth = oJoineryInfo.CheckRailThickness_ForDivision

                                    End If

                                End If

                                ' Each centre steps by one gap plus half of the previous width and
                                ' half of the current width.
                                aBarPositions(i) = aBarPositions(i - 1) + (spacing) + dPreviousStandardBarWidth / 2 + dBarWidth / 2
                            Next
                        ElseIf oJoineryInfo.DivisionType = DivisionType.Size Then
                            ' Size division ignores bar widths and spaces the centres evenly.
                            ' Example: dHeight 30 with iNumHigh 3 gives dStartY + 10 and dStartY +
                            ' 20.
                            spacing = dHeight / iNumHigh
                            aBarPositions(0) = dStartY + spacing
                            For i = 1 To iNumHigh - 2
                                aBarPositions(i) = aBarPositions(i - 1) + spacing
                            Next i
                        End If
                    End If
                End If
            End If

            ' These four pattern types draw one straight or matched bar per position. Diamond
            ' instead keeps the positions as grid edges, and any other type draws no horizontal
            ' bars here.
            If oJoineryInfo.PatternType = PatternTypes.Rectangle Or oJoineryInfo.PatternType = PatternTypes.Cross Or oJoineryInfo.PatternType = PatternTypes.PrairieSDH Or oJoineryInfo.PatternType = PatternTypes.PerimeterSDH Then  'HORIZONTAL bars
                ' Rounding keeps the outer extent fixed. The interior gaps between bars are
                ' snapped to multiples of the tolerance (CLng rounds halves to even), and half of
                ' the removed remainder goes to each end gap. Gaps are measured from the glass
                ' StartY and Height rather than from the division extent.
                If oJoineryInfo.RoundBarYLocationsfromGlass And aSpecifyHorizontal Is Nothing Then
                    dBarIntervalOffsetRatio = oJoineryInfo.RoundBarLocationsTolerance
                    ' Rounding runs only when CInt of the tolerance is 0, which is for tolerances
                    ' from -0.5 to 0.5 since CInt rounds halves to even, other than 0 itself,
                    ' which each gap is divided by.
                    If CInt(dBarIntervalOffsetRatio) = 0 AndAlso dBarIntervalOffsetRatio <> 0 Then
                        ' tempXarray holds n + 1 gaps for n bars: glass start to bar 0, each bar
                        ' to the next, and the last bar to the glass end. Example with tolerance
                        ' 0.25, glass height 40 and bars at 10.1, 20.3 and 30.0 relative to
                        ' StartY: the gaps are 10.1, 10.2, 9.7 and 10.0. The interior gaps become
                        ' 10.25 and 9.75, and the -0.1 remainder is split onto the ends (10.05,
                        ' 9.95), giving bars at 10.05, 20.30 and 30.05. With a single bar there
                        ' are no interior gaps and nothing moves.
                        ReDim tempXarray(UBound(aBarPositions) + 1)
                        For i = 0 To UBound(aBarPositions) 'x grid lines
                            If i = 0 Then
                                tempXarray(i) = aBarPositions(i) - oGlass.StartY
                            Else
                                tempXarray(i) = aBarPositions(i) - aBarPositions(i - 1)
                            End If
                            If i = UBound(aBarPositions) Then
                                tempXarray(i + 1) = oGlass.StartY + oGlass.Height - (aBarPositions(i))
                            End If
                        Next
                        dTotalBarLengths = 0.0
                        For i = 1 To UBound(tempXarray) - 1
                            dTotalBarLengths = dTotalBarLengths + (tempXarray(i) - (CLng(tempXarray(i) / dBarIntervalOffsetRatio) * dBarIntervalOffsetRatio))
                            tempXarray(i) = CLng(tempXarray(i) / dBarIntervalOffsetRatio) * dBarIntervalOffsetRatio
                        Next
                        tempXarray(0) = tempXarray(0) + (dTotalBarLengths / 2)
                        tempXarray(UBound(tempXarray)) = tempXarray(UBound(tempXarray)) + (dTotalBarLengths / 2)
                        For i = 0 To UBound(aBarPositions)
                            If i = 0 Then
                                aBarPositions(i) = oGlass.StartY + tempXarray(i)
                            Else
                                aBarPositions(i) = aBarPositions(i - 1) + tempXarray(i)
                            End If
                        Next
                    End If
                End If

                'Find the position in the OG for the dividing lines.
                Select Case window.WindowType
                    ' dDOWidth holds the X reference passed with angle 0 for a plain horizontal
                    ' bar. It is the glass centre for triangular and diagonal shapes, and the
                    ' window start otherwise.
                    Case WindowTypes.Triangle, WindowTypes.TriRightSquare, WindowTypes.TriRightCircle, WindowTypes.ShapeDQ, _
                        WindowTypes.DiagCirc, WindowTypes.DiagOblong, WindowTypes.DiagOblong2, WindowTypes.DiagSquare
                        dDOWidth = oGlass.StartX + (oGlass.Width / 2)
                    Case Else
                        dDOWidth = window.StartX
                End Select

                ' Sorting is needed because octagon corner division writes its middle bars after
                ' the two corner bars, and specified positions may arrive in any order.
                Array.Sort(aBarPositions)

                For i = 0 To iNumHigh - 2
                    oBarLine = Nothing
                    ' A Cross pattern places every horizontal bar at the same height. That height
                    ' is measured back from the far edge of the division extent by the Grille Bar
                    ' Spacing answer and half a bar. Example: dStartY 0, dHeight 30, spacing 8 and
                    ' thickness 1 give 21.5.
                    If oJoineryInfo.PatternType = PatternTypes.Cross Then
                        dCurrentLocation = dStartY + dHeight - oGlass.Questions("Grille Bar Spacing").CurrentFloatValue - (dOldBarThickness / 2)
                    Else
                        dCurrentLocation = aBarPositions(i)

                    End If

                    ' A missing question or answer leaves the orientation empty. It then matches
                    ' no case and goes straight to the plain bar below.
                    sSDLOrientation = ""
                    Dim questionSD As Question = oGlass.Questions("Horizontal Bar Type")
                    If Not IsNothing(questionSD) AndAlso Not IsNothing(questionSD.CurrentAnswer) Then
                        sSDLOrientation = questionSD.CurrentAnswer.BackendName
                    End If

                    Select Case sSDLOrientation
                        Case "Match Head", "Match Sill"
                            Dim oDesiredOrientationCompsegs() As DrawSurroundRoutines.CompSegment
                            Dim oSDLCompSeg As DrawSurroundRoutines.CompSegment
                            Dim compSegs As DrawSurroundRoutines.CompSegment()
                            Dim dOffsetFromDO As Single
                            Dim oComplexget As DrawSurroundRoutines.CompSettings

                            oDesiredOrientationCompsegs = Nothing
                            oSDLCompSeg = Nothing
                            compSegs = Nothing
                            dOffsetFromDO = 0
                            'getting the off set in a simple variable.
                            dOffsetFromDO = oJoineryInfo.MatchHeadSillOffset

                            ' Comp segments come from the glass DO segments. When oBaseGlass
                            ' exists, its glass segments are used instead and override this first
                            ' result.
                            oDesiredOrientationCompsegs = DrawSurroundRoutines.GetCompSegments(oGlass.DOSegments, oGlass.GlassShape, oGlass.GlassFacing)

                            If Not IsNothing(oBaseGlass) Then
                                oDesiredOrientationCompsegs = DrawSurroundRoutines.GetCompSegments(oBaseGlass.GlassSegments, oGlass.GlassShape, oGlass.GlassFacing)
                            End If


                            'calculating the link length for each segment. THis is done to determine the actual corner or every detail/panel
                            If oDesiredOrientationCompsegs IsNot Nothing Then
                                ' CalcCompLengths produces the segment list that is walked below;
                                ' each entry carries the Orientation that the loop tests.
                                compSegs = DrawSurroundRoutines.CalcCompLengths(oDesiredOrientationCompsegs, oComplexget)
                            End If

                            If compSegs IsNot Nothing Then
                                ' Match Head takes only Head segments and Match Sill only Sill
                                ' segments. The loop has no exit, so when several segments match,
                                ' the bar built from the last one is kept.
                                For Each oSDLCompSeg In compSegs

                                    Dim oSDLRadSeg As RadiusSegment = Nothing
                                    Dim oSDLLineSeg As LineSegment = Nothing

                                    Select Case oSDLCompSeg.Orientation
                                        Case DrawSurroundRoutines.Orientation.Head
                                            Select Case sSDLOrientation
                                                Case "Match Head"
                                                    If Not IsNothing(oSDLCompSeg.RadSeg) Then
                                                        oSDLRadSeg = oSDLCompSeg.RadSeg
                                                    ElseIf Not IsNothing(oSDLCompSeg.LineSeg) Then
                                                        oSDLLineSeg = oSDLCompSeg.LineSeg
                                                    End If
                                            End Select
                                        Case DrawSurroundRoutines.Orientation.Sill
                                            Select Case sSDLOrientation
                                                Case "Match Sill"
                                                    If Not IsNothing(oSDLCompSeg.RadSeg) Then
                                                        oSDLRadSeg = oSDLCompSeg.RadSeg
                                                    ElseIf Not IsNothing(oSDLCompSeg.LineSeg) Then
                                                        oSDLLineSeg = oSDLCompSeg.LineSeg
                                                    End If
                                            End Select
                                    End Select

                                    If Not IsNothing(oSDLRadSeg) Then

                                        dCenterAng2 = SharedLibrary.DrawingHelpers.GetAngle(oSDLRadSeg.CenterX, oSDLRadSeg.CenterY, oSDLCompSeg.StartPoint.X, oSDLCompSeg.StartPoint.Y)
                                        dCenterAng1 = SharedLibrary.DrawingHelpers.GetAngle(oSDLRadSeg.CenterX, oSDLRadSeg.CenterY, oSDLCompSeg.EndPoint.X, oSDLCompSeg.EndPoint.Y)

                                        ' The centre angle is half the span past the end-point
                                        ' angle. Example: an end angle of 0.5 rad and a start
                                        ' angle of 2.5 rad give 1.5 rad.
                                        dCenterAngleMidPoint = Abs((dCenterAng1 - dCenterAng2) / 2) + dCenterAng1

                                        ' An arc segment gives a radius bar. Its centre shares the
                                        ' segment centre's X, and its centre Y is dCurrentLocation
                                        ' shifted by the segment Radius. Its radius is OSRadius
                                        ' plus the match offset.
                                        oBarLine = GetRadiusGrilleBar(oSDLRadSeg.CenterX, CSng(dCurrentLocation - oSDLRadSeg.Radius), oSDLCompSeg.OSRadius + dOffsetFromDO, _
                                                dCenterAngleMidPoint, dThicknesses(i), oGlass, oBaseGlass, oInternalGlass, oJoineryInfo)
                                    ElseIf Not IsNothing(oSDLLineSeg) Then
                                        ' A straight segment gives a line bar at dStartX, shifted
                                        ' in Y by the match offset and tilted to the segment's
                                        ' angle.
                                        oBarLine = GetLineGrilleBar(dStartX, CSng(dCurrentLocation) + dOffsetFromDO, oSDLLineSeg.CalculateAngle(), _
                                                dThicknesses(i), oGlass, oBaseGlass, oInternalGlass, oJoineryInfo)
                                    End If

                                Next
                            End If
                    End Select

                    ' If matching found no segment, or the bar it built has no segments, a plain
                    ' horizontal bar at angle 0 through dDOWidth replaces it. Match Head and Match
                    ' Sill therefore fall back without any signal.
                    bUseArchBar = False
                    If IsNothing(oBarLine) Then
                        bUseArchBar = True
                    ElseIf oBarLine.GrilleBarSegments.Count <= 0 Then
                        bUseArchBar = True
                    End If

                    If bUseArchBar Then
                        oBarLine = GetLineGrilleBar(dDOWidth, CSng(dCurrentLocation), 0, dThicknesses(i), oGlass, _
                        oBaseGlass, oInternalGlass, oJoineryInfo)
                    End If

                    ' Bars that still come back as Nothing are dropped rather than added.
                    If Not IsNothing(oBarLine) Then
                        oCrossGrills.Add(oBarLine)
                    End If

                Next
            ElseIf oJoineryInfo.PatternType = PatternTypes.Diamond Then  'DIAMOND - Horizontal
                ' Diamond keeps the positions as grid edges instead of bars: dStartY, each
                ' computed position, then dStartY + dHeight. Example: dStartY 0, dHeight 30 and
                ' positions 10 and 20 give 0, 10, 20, 30.
                ReDim aHorizBarPositions(0)
                aHorizBarPositions(0) = dStartY
                For i = 0 To iNumHigh - 2
                    ReDim Preserve aHorizBarPositions(i + 1)
                    aHorizBarPositions(i + 1) = aBarPositions(i)
                Next
                ReDim Preserve aHorizBarPositions(UBound(aHorizBarPositions) + 1)
                aHorizBarPositions(UBound(aHorizBarPositions)) = dStartY + dHeight
            End If
        ElseIf oJoineryInfo.PatternType = PatternTypes.Diamond Then  'DIAMOND - Horizontal
            ' With no horizontal divisions, the diamond grid has only the two Y edges.
            ReDim aHorizBarPositions(1)
            aHorizBarPositions(0) = dStartY
            aHorizBarPositions(1) = dStartY + dHeight
        End If

        '2.) Vertical Lines -- VERTICAL Bars
        'Validation codes to check if the vertical divisions are valid.
        If iNumWide > 1 Then
            ' Vertical alignment also accepts Custom Aligned. Unlike the horizontal case, it
            ' always requires the question to be visible.
            bVertBarsThruValid = False
            If (oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" _
                Or oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned") _
               And oGlass.Questions("Bring Vertical Bars Through").Visible Then
                bVertBarsThruValid = True
            End If

            If bVertBarsThruValid Then  'Vertical
                ' Custom Aligned takes its bars from GetPreviousPoints; otherwise they come from
                ' the previous glass's vertical bars. Either way the count becomes bars + 1, and
                ' positions are copied from DrawStartX below.
                If oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned" Then
                    oTempVertBars = GetPreviousPoints(oGlass)

                    iNumWide = oTempVertBars.Count + 1
                Else 'normal aligned
                    oTempVertBars = GetPreviousVerticalGrilleBars(oGlass)
                    iNumWide = oTempVertBars.Count + 1
                End If
            End If

            'Divisoin logic is here.
            ReDim aBarPositions(iNumWide - 2)
            ' Sized as in the horizontal step, with one slot per vertical bar.
            ReDim dThicknesses(UBound(aBarPositions))

            dThicknesses = Me.PopulateBarThicknesses(oGlass, oJoineryInfo, "Vertical", UBound(aBarPositions), dOldBarThickness, 0)

            dTotalBarWidths = 0
            dTotalBarWidths = TotalBarWidths(dThicknesses, True, oJoineryInfo)

            If bVertBarsThruValid Then
                For i = 0 To iNumWide - 2 'Copy aligned bar positions.
                    aBarPositions(i) = oTempVertBars.Item(i).DrawStartX
                Next
            Else
                If (InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 _
                    Or oJoineryInfo.AlwaysUseCustomSpecify = True) _
                   And Not aSpecifyVertical Is Nothing Then
                    aBarPositions = aSpecifyVertical
                Else

                    bOctagonDividedToCorners = False
                    ' Same octagon corner rule as for horizontal bars, including the choice of the
                    ' smaller DO side, applied along X from DOStartX.
                    If Window.WindowType = WindowTypes.Octagon AndAlso _
                       ((iNumWide = 3 And oJoineryInfo.OctagonDivision = OctagonDivisionType.ThreeDivsionToCorners) Or _
                        (iNumWide > 2 And oJoineryInfo.OctagonDivision = OctagonDivisionType.DivisionFromCorners)) Then
                        If Window.Width > Window.Height Then
                            spacing = CSng(oGlass.DOHeight * Tan(PI / 8.0))
                            spacing = (oGlass.DOHeight - spacing) / 2
                        Else
                            spacing = CSng(oGlass.DOWidth * Tan(PI / 8.0))
                            spacing = (oGlass.DOWidth - spacing) / 2
                        End If

                        aBarPositions(0) = oGlass.DOStartX + spacing + oJoineryInfo.OctagonOffsetFromCorner + (dOldBarThickness / 2)
                        aBarPositions(1) = oGlass.DOStartX + oGlass.DOWidth - spacing - oJoineryInfo.OctagonOffsetFromCorner - (dOldBarThickness / 2)

                        bOctagonDividedToCorners = True


                        'If the division by corner is coded AND there are more than 3 dividing lines. 
                        If iNumWide > 3 And oJoineryInfo.OctagonDivision = OctagonDivisionType.DivisionFromCorners Then

                            ' -- Injected additional space calc 
                            spacing = (aBarPositions(1) - aBarPositions(0) - dOldBarThickness - (dOldBarThickness * (iNumWide - 3))) / (iNumWide - 2)

                            aBarPositions(2) = aBarPositions(0) + spacing + dOldBarThickness

                            For i = 3 To UBound(aBarPositions)
                                aBarPositions(i) = aBarPositions(i - 1) + spacing + dOldBarThickness
                            Next

                        End If

                    End If
                    If Not bOctagonDividedToCorners Then

                        If oJoineryInfo.DivisionType = DivisionType.Distance Then
                            ' Same equal-gap division along the width. The loop reads thickness i
                            ' into dPreviousStandardBarWidth and i - 1 into dBarWidth, the reverse
                            ' of the horizontal loop. Only their half-sum is used, so the
                            ' positions come out the same.
                            spacing = (dWidth - dTotalBarWidths) / iNumWide
                            dBarWidth = dThicknesses(0)
                            If oJoineryInfo.CheckRailThickness_ForDivision > 0 AndAlso oJoineryInfo.CheckRailThickness_ForDivision <> oJoineryInfo.CheckrailThickness Then
                                If oJoineryInfo.CheckrailThickness = dBarWidth Then

                                    dBarWidth = oJoineryInfo.CheckRailThickness_ForDivision

                                End If
                            End If
                            aBarPositions(0) = dStartX + spacing + dBarWidth / 2

                            For i = 1 To iNumWide - 2
                                dPreviousStandardBarWidth = dThicknesses(i)
                                If oJoineryInfo.CheckRailThickness_ForDivision > 0 AndAlso oJoineryInfo.CheckRailThickness_ForDivision <> oJoineryInfo.CheckrailThickness Then
                                    If oJoineryInfo.CheckrailThickness = dPreviousStandardBarWidth Then

                                        dPreviousStandardBarWidth = oJoineryInfo.CheckRailThickness_ForDivision

                                    End If
                                End If

                                dBarWidth = dThicknesses(i - 1)
                                If oJoineryInfo.CheckRailThickness_ForDivision > 0 AndAlso oJoineryInfo.CheckRailThickness_ForDivision <> oJoineryInfo.CheckrailThickness Then
                                    If oJoineryInfo.CheckrailThickness = dBarWidth Then

                                        dBarWidth = oJoineryInfo.CheckRailThickness_ForDivision

                                    End If
                                End If

                                aBarPositions(i) = aBarPositions(i - 1) + spacing + dPreviousStandardBarWidth / 2 + dBarWidth / 2

                            Next i
                        ElseIf oJoineryInfo.DivisionType = DivisionType.Size Then
                            ' Size division along the width, with centres every dWidth / iNumWide
                            ' from dStartX.
                            spacing = dWidth / iNumWide
                            aBarPositions(0) = dStartX + spacing
                            For i = 1 To iNumWide - 2
                                aBarPositions(i) = aBarPositions(i - 1) + spacing
                            Next i

                        End If
                    End If
                End If
            End If

            If oJoineryInfo.PatternType = PatternTypes.Rectangle Or oJoineryInfo.PatternType = PatternTypes.Cross Or oJoineryInfo.PatternType = PatternTypes.PrairieSDH Or oJoineryInfo.PatternType = PatternTypes.PerimeterSDH Then  'Vertical bars
                ' Same rounding as for horizontal bars, measured from the glass StartX and Width.
                If oJoineryInfo.RoundBarXLocationsfromGlass And aSpecifyVertical Is Nothing Then
                    dBarIntervalOffsetRatio = oJoineryInfo.RoundBarLocationsTolerance
                    If CInt(dBarIntervalOffsetRatio) = 0 AndAlso dBarIntervalOffsetRatio <> 0 Then
                        ReDim tempXarray(UBound(aBarPositions) + 1)
                        For i = 0 To UBound(aBarPositions) 'x grid lines

                            If i = 0 Then
                                tempXarray(i) = aBarPositions(i) - oGlass.StartX
                            Else
                                tempXarray(i) = aBarPositions(i) - aBarPositions(i - 1)
                            End If
                            If i = UBound(aBarPositions) Then
                                tempXarray(i + 1) = oGlass.StartX + oGlass.Width - (aBarPositions(i))
                            End If
                        Next
                        dTotalBarLengths = 0.0
                        For i = 1 To UBound(tempXarray) - 1
                            dTotalBarLengths = dTotalBarLengths + (tempXarray(i) - (CLng(tempXarray(i) / dBarIntervalOffsetRatio) * dBarIntervalOffsetRatio))
                            tempXarray(i) = CLng(tempXarray(i) / dBarIntervalOffsetRatio) * dBarIntervalOffsetRatio
                        Next
                        tempXarray(0) = tempXarray(0) + (dTotalBarLengths / 2)
                        tempXarray(UBound(tempXarray)) = tempXarray(UBound(tempXarray)) + (dTotalBarLengths / 2)
                        For i = 0 To UBound(aBarPositions)
                            If i = 0 Then
                                aBarPositions(i) = oGlass.StartX + tempXarray(i)
                            Else
                                aBarPositions(i) = aBarPositions(i - 1) + tempXarray(i)
                            End If
                        Next
                    End If
                End If

                'Find the position in the OG for the dividing lines.
                Select Case window.WindowType
                    ' dDOStartY is the Y reference of the default vertical bar. It is the DO
                    ' middle for DiagCirc and DiagSquare, and the window start otherwise.
                    Case WindowTypes.DiagCirc, WindowTypes.DiagSquare
                        dDOStartY = oGlass.DOStartY + (oGlass.DOHeight / 2)
                    Case Else
                        dDOStartY = window.StartY
                End Select


                ' Sorted for the same reason as the horizontal positions.
                Array.Sort(Of Double)(aBarPositions)
                'For all the bars to be populated.
                For i = 0 To iNumWide - 2
                    dCurrentLocation = aBarPositions(i)
                    oBarLine = Nothing

                    sSDLOrientation = ""

                    Dim questionSD As Question = oGlass.Questions("Vertical Bar Type")
                    If Not IsNothing(questionSD) AndAlso Not IsNothing(questionSD.CurrentAnswer) Then
                        sSDLOrientation = questionSD.CurrentAnswer.BackendName
                    End If

                    Select Case sSDLOrientation
                        ' Match Side takes the first left or right segment that is a line with
                        ' more than 0.03125 of X extent. A vertical side does not qualify, and the
                        ' default bar is then used.
                        Case "Match Side"
                            Dim oDesiredOrientationCompsegs() As DrawSurroundRoutines.CompSegment
                            Dim oSDLCompSeg As DrawSurroundRoutines.CompSegment
                            Dim compSegs As DrawSurroundRoutines.CompSegment()
                            Dim oComplexget As DrawSurroundRoutines.CompSettings
                            Dim oSDLLineSeg As LineSegment
                            oDesiredOrientationCompsegs = Nothing
                            oSDLCompSeg = Nothing
                            compSegs = Nothing
                            oSDLLineSeg = Nothing
                            oDesiredOrientationCompsegs = DrawSurroundRoutines.GetCompSegments(oGlass.DOSegments, oGlass.GlassShape, oGlass.GlassFacing)

                            If Not IsNothing(oBaseGlass) Then
                                oDesiredOrientationCompsegs = DrawSurroundRoutines.GetCompSegments(oBaseGlass.GlassSegments, oGlass.GlassShape, oGlass.GlassFacing)
                            End If

                            If oDesiredOrientationCompsegs IsNot Nothing Then
                                compSegs = DrawSurroundRoutines.CalcCompLengths(oDesiredOrientationCompsegs, oComplexget)
                            End If

                            If compSegs IsNot Nothing Then
                                For Each oSDLCompSeg In compSegs
                                    Select Case oSDLCompSeg.Orientation
                                        Case DrawSurroundRoutines.Orientation.LHS, DrawSurroundRoutines.Orientation.RHS
                                            If Not IsNothing(oSDLCompSeg.LineSeg) AndAlso Abs(oSDLCompSeg.LineSeg.EndX - oSDLCompSeg.LineSeg.StartX) > 0.03125 Then
                                                oSDLLineSeg = oSDLCompSeg.LineSeg
                                                Exit For
                                            End If
                                    End Select
                                Next
                            End If

                            If Not IsNothing(oSDLLineSeg) Then
                                ' The matched bar starts at dStartY at this X and follows the
                                ' side's angle.
                                oBarLine = GetLineGrilleBar(CSng(dCurrentLocation), dStartY, oSDLLineSeg.CalculateAngle(), dThicknesses(i), oGlass, oBaseGlass, oInternalGlass, oJoineryInfo)
                            End If
                    End Select
                    ' The default vertical bar runs at PI / 2 through dDOStartY and is the only
                    ' bar here marked as Mull. A matched side bar keeps whatever type
                    ' GetLineGrilleBar gave it.
                    If oBarLine Is Nothing Then
                        oCrossGrills.Add(GetLineGrilleBar(CSng(dCurrentLocation), dDOStartY, PI / 2, dThicknesses(i), oGlass, oBaseGlass, oInternalGlass, oJoineryInfo))
                        oCrossGrills(oCrossGrills.Count - 1).GrilleBarType = GrilleBarTypes.Mull
                    Else
                        oCrossGrills.Add(oBarLine)
                    End If
                Next
            Else  'DIAMOND - VERTICAL 
                ' Any pattern type other than the four above reaches this branch. It only builds
                ' the vertical edge array (dStartX, the positions, dStartX + dWidth), which only
                ' the diamond block below reads.
                ReDim aVertBarPositions(0)
                aVertBarPositions(0) = dStartX
                For i = 0 To iNumWide - 2
                    ReDim Preserve aVertBarPositions(i + 1)
                    aVertBarPositions(i + 1) = aBarPositions(i)
                Next
                ReDim Preserve aVertBarPositions(UBound(aVertBarPositions) + 1)
                aVertBarPositions(UBound(aVertBarPositions)) = dStartX + dWidth
            End If
        ElseIf oJoineryInfo.PatternType = PatternTypes.Diamond Then  'DIAMOND - VERTICAL 
            ' With no vertical divisions, the diamond grid has only the two X edges.
            ReDim aVertBarPositions(1)
            aVertBarPositions(0) = dStartX
            aVertBarPositions(1) = dStartX + dWidth
        End If

        ' Diamond bars join edge points of the grid in two passes, one per diagonal direction, for
        ' any division type except None. nIndex, UBound(vertical) + UBound(horizontal) - 1, is the
        ' number of bars per pass. Example: X edges 0, 10, 20, 30 and Y edges 0, 15, 30 give 3 + 2
        ' - 1 = 4.
        If oJoineryInfo.PatternType = PatternTypes.Diamond And oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then

            nIndex = UBound(aVertBarPositions)
            nIndex = nIndex + (UBound(aHorizBarPositions) - 1)

            ' First pass: starts walk the dStartY edge through the X edges, then the dStartX +
            ' dWidth edge through the Y edges. Ends walk the dStartX edge through the Y edges,
            ' then the dStartY + dHeight edge through the X edges. With the example above the bars
            ' are (10,0)-(0,15), (20,0)-(0,30), (30,0)-(10,30) and (30,15)-(20,30).
            For i = 1 To nIndex
                If i <= UBound(aVertBarPositions) Then
                    dDiamondStartX = aVertBarPositions(i)
                    dDiamondStartY = dStartY
                Else
                    dDiamondStartX = dStartX + dWidth
                    dDiamondStartY = aHorizBarPositions(i - UBound(aVertBarPositions))
                End If
                If i <= UBound(aHorizBarPositions) Then
                    dDiamondEndX = dStartX
                    dDiamondEndY = aHorizBarPositions(i)
                Else
                    dDiamondEndX = aVertBarPositions(i - UBound(aHorizBarPositions))
                    dDiamondEndY = dStartY + dHeight
                End If

                dGrilleBarInDiamondAngle = SharedLibrary.DrawingHelpers.GetAngle(dDiamondStartX, dDiamondStartY, dDiamondEndX, dDiamondEndY)
                ' With single vertical cuts, a start at the dStartX + dWidth corner of the dStartY
                ' edge moves inward along Y by the cut length. An end at the dStartY + dHeight
                ' corner of the dStartX edge moves back by the same amount. The angle is then
                ' recomputed from the moved ends.
                If oJoineryInfo.UseSingleVerticalCut Then
                    dDiamondBarCutLength = CalculateBarCutLength(dGrilleBarInDiamondAngle, True)
                    If dDiamondBarCutLength > 0 Then
                        If i <= UBound(aVertBarPositions) AndAlso dDiamondStartX = dStartX + dWidth Then
                            dDiamondStartY += dDiamondBarCutLength
                        End If
                        If i <= UBound(aHorizBarPositions) AndAlso dDiamondEndY = dStartY + dHeight Then
                            dDiamondEndY -= dDiamondBarCutLength
                        End If
                        dGrilleBarInDiamondAngle = SharedLibrary.DrawingHelpers.GetAngle(dDiamondStartX, dDiamondStartY, dDiamondEndX, dDiamondEndY)
                    End If
                End If

                ' Both branches take the midpoint of the two ends; Abs only changes a negative
                ' result.
                If oGlass.GlassShape = WindowTypes.Triangle Then
                    dDiamondBarCenterX = Abs(dDiamondStartX + ((dDiamondEndX - dDiamondStartX) / 2))
                    dDiamondBarCenterY = Abs(dDiamondStartY + ((dDiamondEndY - dDiamondStartY) / 2))
                Else
                    dDiamondBarCenterX = Abs(dDiamondStartX + ((dDiamondEndX - dDiamondStartX) / 2))
                    dDiamondBarCenterY = Abs(dDiamondStartY + ((dDiamondEndY - dDiamondStartY) / 2))
                End If

                'Supress the cuts if the diamond corners are within tolerance
                Select Case oGlass.GlassShape
                    Case WindowTypes.Triangle
                        ' On a triangle, a bar starting within 0.0625 of the DO right edge has its
                        ' centre moved left by (t/2 + 0.01) / sin(angle). That shifts the line
                        ' sideways by half a bar plus 0.01; for example, t = 1 at π/4 moves the
                        ' centre about 0.721.
                        If Abs(dDiamondStartX - (oGlass.DOStartX + oGlass.DOWidth)) < 0.0625 Then
                            dDiamondBarCenterX -= CSng((dOldBarThickness / 2 + 0.01) / Sin(PI - dGrilleBarInDiamondAngle))
                        End If
                End Select

                ' With SkipDiamondCornerBars, a bar whose squared length equals the squared
                ' diagonal of the extent, a corner-to-corner bar, is skipped. The comparison is
                ' exact, so a bar whose ends were moved by the cut length no longer matches.
                ' Example: a 30 by 30 extent with edges 0, 15, 30 both ways skips (30,0)-(0,30).
                If oJoineryInfo.SkipDiamondCornerBars And (Abs(dDiamondStartX - dDiamondEndX) ^ 2) + (Abs(dDiamondStartY - dDiamondEndY) ^ 2) = (dWidth ^ 2) + (dHeight ^ 2) Then
                    Continue For
                End If
                ' Diamond bars are placed by centre and angle, and all use dOldBarThickness rather
                ' than per-bar thicknesses.
                oCrossGrills.Add(GetLineGrilleBar(CSng(dDiamondBarCenterX), CSng(dDiamondBarCenterY), dGrilleBarInDiamondAngle, dOldBarThickness, oGlass, oBaseGlass, oInternalGlass, oJoineryInfo))
            Next

            ' Second pass, the other diagonal: starts walk the dStartX edge from the far Y end
            ' back, then the dStartY edge through the X edges. Ends walk the dStartY + dHeight
            ' edge, then the dStartX + dWidth edge back through the Y edges. With the example
            ' above the bars are (0,15)-(10,30), (0,0)-(20,30), (10,0)-(30,30) and (20,0)-(30,15).
            For i = 1 To nIndex
                If i <= UBound(aHorizBarPositions) Then
                    dDiamondStartX = dStartX
                    dDiamondStartY = aHorizBarPositions(UBound(aHorizBarPositions) - i)
                Else
                    dDiamondStartX = aVertBarPositions(i - UBound(aHorizBarPositions))
                    dDiamondStartY = dStartY
                End If
                If i <= UBound(aVertBarPositions) Then
                    dDiamondEndX = aVertBarPositions(i)
                    dDiamondEndY = dStartY + dHeight
                Else
                    dDiamondEndX = dStartX + dWidth
                    dDiamondEndY = aHorizBarPositions(UBound(aHorizBarPositions) - (i - UBound(aVertBarPositions)))
                End If
                dGrilleBarInDiamondAngle = SharedLibrary.DrawingHelpers.GetAngle(dDiamondStartX, dDiamondStartY, dDiamondEndX, dDiamondEndY)
                ' Cut adjustment for this direction: a start at the dStartY corner of the dStartX
                ' edge moves along Y by the cut length. An end at the dStartX + dWidth corner of
                ' the far edge moves back by the same amount.
                If oJoineryInfo.UseSingleVerticalCut Then
                    dDiamondBarCutLength = Me.CalculateBarCutLength(dGrilleBarInDiamondAngle, False)
                    If dDiamondBarCutLength > 0 Then
                        If i <= UBound(aHorizBarPositions) AndAlso dDiamondStartY = dStartY Then
                            dDiamondStartY += dDiamondBarCutLength
                        End If
                        If i <= UBound(aVertBarPositions) AndAlso dDiamondEndX = dStartX + dWidth Then
                            dDiamondEndY -= dDiamondBarCutLength
                        End If
                        dGrilleBarInDiamondAngle = SharedLibrary.DrawingHelpers.GetAngle(dDiamondStartX, dDiamondStartY, dDiamondEndX, dDiamondEndY)
                    End If
                End If

                If oGlass.GlassShape = WindowTypes.Triangle Then
                    dDiamondBarCenterX = Abs(dDiamondStartX + ((dDiamondEndX - dDiamondStartX) / 2))
                    dDiamondBarCenterY = Abs(dDiamondStartY + ((dDiamondEndY - dDiamondStartY) / 2))
                Else
                    dDiamondBarCenterX = Abs(dDiamondStartX + ((dDiamondEndX - dDiamondStartX) / 2))
                    dDiamondBarCenterY = Abs(dDiamondStartY + ((dDiamondEndY - dDiamondStartY) / 2))
                End If

                Select Case oGlass.GlassShape
                    Case WindowTypes.Triangle
                        ' Mirror of the first pass: on a triangle, a bar starting within 0.0625 of
                        ' the DO left edge moves right.
                        If Abs(dDiamondStartX - oGlass.DOStartX) < 0.0625 Then
                            dDiamondBarCenterX += CSng((dOldBarThickness / 2 + 0.01) / Sin(PI - dGrilleBarInDiamondAngle))
                        End If
                End Select

                If oJoineryInfo.SkipDiamondCornerBars And (Abs(dDiamondStartX - dDiamondEndX) ^ 2) + (Abs(dDiamondStartY - dDiamondEndY) ^ 2) = (dWidth ^ 2) + (dHeight ^ 2) Then
                    Continue For
                End If
                oCrossGrills.Add(GetLineGrilleBar(CSng(dDiamondBarCenterX), CSng(dDiamondBarCenterY), dGrilleBarInDiamondAngle, dOldBarThickness, oGlass, oBaseGlass, oInternalGlass, oJoineryInfo))
            Next
            ' With a checkrail and a Horizontal orientation answer, one more bar at angle 0 is
            ' drawn at the last Y edge, dStartY + dHeight, using the X centre of the last diamond
            ' bar computed. Any other answer adds nothing, and the empty Catch swallows a missing
            ' question.
            If oJoineryInfo.HasCheckrail Then
                Try
                    sCheckrailLocation = oGlass.Questions("Checkrail Orientation").CurrentStringValue

                    Select Case sCheckrailLocation
                        Case "Horizontal"
                            dCheckrailY = aHorizBarPositions(UBound(aHorizBarPositions))
                            oCrossGrills.Add(GetLineGrilleBar(CSng(dDiamondBarCenterX), CSng(dCheckrailY), 0, dOldBarThickness, oGlass, oBaseGlass, oInternalGlass, oJoineryInfo))
                    End Select
                Catch
                End Try
            End If
        End If

        ' TDL glass is generated from this call's bars only, with the two configured offsets,
        ' before they are merged into GrilleBars.
        If oJoineryInfo.TDLSettings.HasTDLGlass Then
            oGlassList = oGlass.GenerateTDLGlass(oCrossGrills, oJoineryInfo.TDLSettings.TDLGlassOffsetfromGlass, oJoineryInfo.TDLSettings.TDLGlassOffsetfromCLGrille)
        End If

        ' A second TDL glass list with fixed 0.1 offsets is generated only when lite counting is
        ' on and DataAccess.WorkingPath contains ":\test", compared case-insensitively.
        If oJoineryInfo.LiteCounterSettings.CountTDLLites And InStr(DataAccess.WorkingPath, ":\test", CompareMethod.Text) > 0 Then
            oTestGlassList = oGlass.GenerateTDLGlass(oCrossGrills, 0.1F, 0.1F)
        End If

        'Add the lines to the pattern in the FBL
        GrilleBars.AddRange(oCrossGrills)
        ' The merged list, including bars already in GrilleBars from earlier calls, goes through
        ' RemoveInvalidGrilleBars and is stored back. The surround bars added below are not part
        ' of this pass.
        oTempBars = GrilleBars
        RemoveInvalidGrilleBars(oTempBars)
        GrilleBars = oTempBars
        SetSpecifyValues(oGlass)

        ' Surround bars are added at most once, and only when at least one new bar's midpoint lies
        ' inside the DO box, edges included. A call that creates no bars, such as a rectangle
        ' pattern with both counts at 1, adds no surround bars.
        If UnitHasSurround(oJoineryInfo) Then

            For Each currentGrilleBar As GrilleBar In oCrossGrills
                dCurrentX = currentGrilleBar.DrawStartX + ((currentGrilleBar.DrawEndX - currentGrilleBar.DrawStartX) / 2)
                dCurrentY = currentGrilleBar.DrawStartY + ((currentGrilleBar.DrawEndY - currentGrilleBar.DrawStartY) / 2)
                If (dCurrentX >= oGlass.DOStartX And dCurrentX <= oGlass.DOStartX + oGlass.DOWidth) _
                    AndAlso (dCurrentY >= oGlass.DOStartY And dCurrentY <= oGlass.DOStartY + oGlass.DOHeight) Then
                    GrilleBars.AddRange(oEntireGrille)
                    Exit For
                End If
            Next
        End If

        ' Applies to everything in GrilleBars, including bars from earlier calls and the surround
        ' bars just added. GrilleBarFillType.None leaves the existing fill types alone.
        If oJoineryInfo.Filltype <> GrilleBarFillType.None Then
            For Each oGrille As GrilleBar In GrilleBars
                oGrille.FillType = oJoineryInfo.Filltype
            Next
        End If

        ' Runs last, after the X pattern height answer may have been rewritten above.
        ValidateCurrentAnswers(oGlass)

    End Sub    'ApplyRectanglePattern
#End Region

End Class

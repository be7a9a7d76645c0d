' Lays out the grille bars for each glass of a window by turning that glass's answered questions
' and the pattern's joinery settings into GrilleBar objects, which are collected in GrilleBars.
' For each glass it reads the wide and high counts and measures the opening. It may draw surround
' bars and build a coping glass. It then works out horizontal and vertical bar positions (equal
' daylights, equal centrelines, specified, carried through from the previous glass, octagon
' corners or diamond diagonals) and builds each bar with GetLineGrilleBar or GetRadiusGrilleBar.
' Afterwards it records whether the glass matches the standard counts and equal spacing. JoineryI
' is reloaded for each glass. The ReorderGlass(False) done at the start is undone by
' ReorderGlass(True) at the end.
#Region " Imports "

Imports ZALDETIA.Framework.CommonLibrary
Imports ZALDETIA.Framework.WindowClassLibrary
Imports ZALDETIA.Framework.ClassLibrary
Imports ZALDETIA.Framework.RenderControl
Imports ZALDETIA.Framework.DataAccessInterface
#End Region

Partial Public Class GP25
    Inherits clsGrillePattern

#Region " Apply Layout "

    ''' <summary>
    ''' Rebuilds GrilleBars from scratch. It returns before clearing anything when there is no
    ''' glass, no engine, no grille app, or the app is named None. Several steps depend on each
    ''' other. Questions must exist before they are read. Visibility must be set before the
    ''' bring-through tests look at Visible. The surround and cut-length glasses must be ready
    ''' before any bar is built, because every bar-building call receives them.
    ''' </summary>
    Public Overrides Sub ApplyLayout()

        ' Bars of the preceding glass that this glass carries through. When used, their count
        ' replaces the answered count and their DrawStartY values become the positions. Both lists
        ' are replaced with empty ones at the start of every glass.
        Dim PreviousHorizontalGrilleBars As New GrilleBarList
        Dim PreviousVerticalGrilleBars As New GrilleBarList
        ' Set when bars are carried through from the previous glass. They choose the source of the
        ' positions and later decide whether the Equal Spacing check compares against previous
        ' bars.
        Dim bDrawHorizontalThroughPerimeterBars As Boolean
        Dim bDrawVerticalThroughPerimeterBars As Boolean
        ' Specified bar coordinates, filled by GetSpecifyCoordinates only when the division type
        ' contains Specify or AlwaysUseCustomSpecify is set. While they are Nothing, computed
        ' spacing is used and the tolerance rounding is allowed.
        Dim htXLocations() As Double
        Dim htYLocations() As Double
        Dim nBarWidth As Single
        ' Position of the current glass in Me.glass, used as the key for SetStandardNum and
        ' GetStandardNum. It counts through the glass once in the pre-pass and is restarted at 0
        ' for the layout loop.
        Dim nWorkingWindowIndex As Integer = 0
        Dim nHeight As Single
        Dim nWidth As Single
        Dim nOALeft As Single
        Dim nOATop As Single
        Dim aryHorizontalBars() As Single
        Dim aryHorizontalYValues() As Double
        Dim aryHorizontalGaps() As Double
        Dim aryStandardNumWide() As Integer
        Dim aryStandardNumHigh() As Integer
        ' Edge-inclusive coordinate lists for the diamond pattern. The first entry is the
        ' opening's top or left, then each bar position follows, and the last entry is the bottom
        ' or right. The diagonals run between these points.
        Dim aryDiamondNumWide() As Double
        Dim aryDiamondNumHigh() As Double
        Dim bStandard As Boolean
        Dim bvalidNumWide As Boolean
        Dim bvalidNumHigh As Boolean
        Dim i As Integer
        Dim aryVerticalBars() As Single
        Dim aryVerticalXValues() As Double
        Dim aryVerticalGaps() As Double
        ' Y and X hold the reference point passed to GetLineGrilleBar: Y for horizontal bars and
        ' shared vertical starts, X for vertical bars and shared horizontal starts.
        Dim Y As Double
        Dim bFound As Boolean
        Dim bBarFound As Boolean
        Dim X As Single
        Dim Index As Integer
        ' Exterior surround bars of the current glass. Their segments are later merged into the
        ' interior surround bars as air-space segments.
        Dim redraw As GrilleBarList
        ' Internal surround bars. Their segments are merged into the interior surround bars as
        ' internal segments.
        Dim standardChangedGrilleBars As GrilleBarList
        Dim NumVerticals As Integer
        Dim NumHorizontals As Integer
        Dim retGrilleBar As GrilleBar
        Dim TempDouble As Double
        Dim SpaceBetweenLines As Double
        ' Used twice. Around Match Head and Match Sill it is the offset added to the bar position
        ' or radius. In the rounding step it collects the length removed from or added to the
        ' inner gaps.
        Dim Indent As Double
        Dim tempDouble2 As Double
        Dim tempBarList As GrilleBarList
        Dim CompList() As CompSegment
        Dim tempComp As CompSegment
        Dim CompList2() As CompSegment
        ' Passed to CalcCompLengths for head/sill and side matching respectively.
        Dim HeadCompSettings As CompSettings
        Dim SideCompSettings As CompSettings
        Dim RadSeg As RadiusSegment
        Dim LineSegment As LineSegment
        Dim AngleStart As Single
        Dim AngleEnd As Single
        Dim middle As Single
        Dim ApplySegmentSurround As Boolean
        ' Coping glass handed to every bar-building call as the DO glass. It is either built from
        ' the surround segments or taken from the interior cut-length glass.
        Dim tempDOGlass2 As Glass
        Dim tempInternalGlass As Glass
        Dim tempQuestion As Question

        Dim TempString As String
        Dim sideH As Double
        ' Set only when octagon corner placement filled the first positions. It makes the
        ' equal-spacing code for that direction be skipped.
        Dim bDrawVerticalsThroughHorizontals As Boolean
        Dim tempFloat As Single
        Dim sidevalue As Single
        Dim HeadValue As Single
        Dim LeftValue As Single
        ' Width of the first horizontal bar after the checkrail-for-division substitution, used to
        ' place the first bar under equal daylights.
        Dim TempfloatStorage As Single
        Dim tempGlass As Glass = Nothing

        'exit sub if there are no bars or no glass
        If glass.Count = 0 Or grilleEngine Is Nothing Or Grilleapp Is Nothing OrElse _
            Grilleapp.DisplayName = "None" Then Exit Sub

        ' Only the first glass is examined. Initialize runs when it has no questions, otherwise
        ' Validate_Questions runs. Both branches leave the loop after that single pass.
        For Each tempGlass In Me.glass ' make sure the questions are set up.
            If tempGlass.Questions.Count = 0 Then
                Me.Initialize()
                Exit For
            Else
                Me.Validate_Questions()
            End If
            Exit For
        Next

        If glass.Count > 0 Then
            ' The pattern-level joinery, not tied to any glass, is loaded first so the
            ' ReorderGlass setting can be read. Each glass later loads its own through
            ' GetPatternJoineryType(tempGlass).
            Me.JoineryI = Me.GetPatternJoineryType(Nothing)
        End If

        Me.ValidateGAIandGlass()
        Me.OrigWindowGlassList = Me.glass


        ' Reordering here is reversed by ReorderGlass(True) at the end of the method, so both
        ' calls must stay paired if this condition changes.
        If JoineryI.ReorderGlass Then
            Me.ReorderGlass(False)
        End If

        ' Pre-pass over all glass. Each glass whose Grille Division Type answer has Typical in its
        ' backend name gets SetStandardNum with its index. GetStandardNum later reads with the
        ' same index counting.
        For Each tempGlass In Me.glass
            If InStr(tempGlass.Questions("Grille Division Type").CurrentAnswer.BackendName, "Typical") > 0 Then
                SetStandardNum(nWorkingWindowIndex)
            End If
            nWorkingWindowIndex += 1
        Next

        ' Clear out old bars
        GrilleBars.Clear()

        ' Repeats the app and glass test; the whole per-glass layout runs only while it holds.
        Dim DrawGrilles As Boolean = False

        If Not Grilleapp Is Nothing And glass.Count > 0 AndAlso Grilleapp.DisplayName <> "None" Then
            DrawGrilles = True
        End If

        If DrawGrilles = True Then
            'if we have a valid app draw the bars

            'find bar width
            Dim barwidth As Single = Me.Grilleapp.BarThickness

            ' Restart the index so each glass in the layout loop lines up with the slot used in
            ' the pre-pass.
            nWorkingWindowIndex = 0

            For Each tempGlass In Me.glass
                ' 1. Erase the pattern limitations.
                If tempGlass.Questions("Pattern Limitations") IsNot Nothing Then
                    ' The limitation text and TDL glass are cleared first, so nothing from an
                    ' earlier layout of this glass remains. TDL glass is regenerated near the end
                    ' of the loop only when the TDL settings ask for it.
                    tempGlass.Questions("Pattern Limitations").CurrentStringValue = Nothing
                End If
                ' Clearing out the glass list
                tempGlass.TDLGlass.Clear()

                ' instantiate a new grillebar list
                tempBarList = New GrilleBarList


                ' Visibility is set before any question is tested, because the bring-through
                ' checks below depend on Visible. JoineryI is then reloaded for this glass, so
                ' every later setting read in this pass belongs to it.
                Me.SetVisibility(tempGlass)
                Me.SetAnswerVisibility(tempGlass)
                Me.SetSpecifyVisibility(tempGlass)
                Me.JoineryI = Me.GetPatternJoineryType(tempGlass)
                ValidateSpecifyOptions(tempGlass, Nothing, Nothing)

                'set the number of wide and highs 
                NumVerticals = CInt(tempGlass.Questions("Number Wide").CurrentFloatValue)
                ' With Number_Of_Bars the answers are bar counts, so one is added to get lite
                ' counts. For example, 2 bars wide gives NumVerticals 3 and an array of 2
                ' positions. For DiamondNumberOfTouches both counts are handed to CalcNumtouches
                ' along with JoineryI.
                NumHorizontals = CInt(tempGlass.Questions("Number High").CurrentFloatValue)

                ' Raise the Number of vertical and horizontals by one if we using these lines to draw.
                Select Case JoineryI.WideHighReference
                    Case WideHighReference.Number_Of_Bars
                        NumVerticals += 1
                        NumHorizontals += 1
                    Case WideHighReference.DiamondNumberOfTouches
                        CalcNumtouches(NumVerticals, NumHorizontals, Me.JoineryI)
                End Select

                ' Clear the grille bar lists.
                PreviousHorizontalGrilleBars = New GrilleBarList
                ' Fresh lists per glass, so a glass that does not bring bars through never reads
                ' the previous glass's carried bars.
                PreviousVerticalGrilleBars = New GrilleBarList

                ' get first height
                GetDOHeight(tempGlass, Window, nOATop, nHeight, JoineryI)
                ' The top, left, height and width filled here define the opening inside which all
                ' equal spacing is measured.
                GetDOWidth(tempGlass, Window, nOALeft, nWidth, JoineryI)

                ' Specified coordinates are fetched once up front, so both the horizontal and the
                ' vertical sections can use them instead of computed spacing.
                If InStr(tempGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or Me.JoineryI.AlwaysUseCustomSpecify Then
                    GetSpecifyCoordinates(tempGlass, htXLocations, htYLocations)
                End If


                ' 2. Limit the height of the X pattern.
                If JoineryI.XPatternValid Then
                    Try
                        ' A negative division height becomes 999, which the clamp below then
                        ' lowers to the opening height and writes back to the question. With
                        ' nHeight 40, an answer of -1 ends as 40. The limited value replaces
                        ' nHeight, so horizontal spacing is computed only within the X pattern
                        ' height. Any exception is ignored and leaves nHeight unchanged.
                        tempFloat = tempGlass.Questions("X Pattern Division Height").CurrentFloatValue
                        If tempFloat < 0.0! Then tempFloat = 999.0!
                        If tempFloat > nHeight Then
                            tempFloat = nHeight
                            tempGlass.Questions("X Pattern Division Height").CurrentFloatValue = nHeight
                        End If
                        nHeight = tempFloat
                    Catch
                    End Try
                End If

                Dim SurroundGrillebars As New GrilleBarList
                Dim OfficialCoperataionary As New SegmentList
                ApplySegmentSurround = UnitHasSurround(Me.JoineryI)
                ' Both start as Nothing for each glass, so a glass without a surround never reuses
                ' the previous glass's exterior bars or coping glass.
                redraw = Nothing
                tempDOGlass2 = Nothing
                If ApplySegmentSurround Then
                    OfficialCoperataionary = New SegmentList
                    ' 3a. Calculating the exterior surround coperationary
                    If Me.JoineryI.ExteriorGrilles.SurroundSettings.HasSurround Then
                        ' The exterior coping offsets become the surround offsets and are then
                        ' zeroed on JoineryI, so the surround carries the offset instead of the
                        ' bars. With a Glass start point each offset is widened by the matching
                        ' surround width; for example, a head offset of 0.25 plus a head width of
                        ' 1 gives 1.25.
                        Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.ExteriorGrilles.CopingOffsetHead
                        Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.ExteriorGrilles.CopingOffsetSide
                        Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.ExteriorGrilles.CopingOffsetSill
                        ' Assigning zero to the offsets, so the bar list can be generated.
                        JoineryI.ExteriorGrilles.CopingOffsetSill = 0.0!
                        JoineryI.ExteriorGrilles.CopingOffsetSide = 0.0!
                        JoineryI.ExteriorGrilles.CopingOffsetHead = 0.0!

                        ' Factoring in the glass threshold is applicable.
                        Select Case JoineryI.ExteriorGrilles.CopingStartPoint
                            Case DivisionStartPointEnum.Daylight_Opening
                                ' Do nothing, the copingOffset is already assigned!
                            Case DivisionStartPointEnum.Glass
                                ' Glass start point: each surround offset grows by its own
                                ' surround width, head, side and sill independently.
                                Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO + Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadWidth
                                Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO + Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideWidth
                                Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO + Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillWidth
                        End Select

                        ' Draw the Surrounds
                        ' Note that the surround regardless of the joinery always attaches to the DO, not the BL.
                        redraw = DrawSurround(tempGlass, Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO, _
                            Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO, _
                            Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO, _
                            Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillWidth, _
                            Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideWidth, _
                            Me.JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadWidth, OfficialCoperataionary, Me.JoineryI.ExteriorGrilles.CopingStartPoint)
                    End If

                    ' 3b. Calculating the Interior surround coperationary Note always calculate the exterior 1st, then the interior.
                    If Me.JoineryI.InternalGrilles.SurroundSettings.HasSurround Then
                        ' Same sequence for the internal grilles. Their surround bars go into
                        ' standardChangedGrilleBars for the merge below. The same
                        ' OfficialCoperataionary list is handed to each DrawSurround call and is
                        ' read afterwards to build the coping glass.
                        Me.JoineryI.InternalGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.InternalGrilles.CopingOffsetHead
                        Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.InternalGrilles.CopingOffsetSide
                        Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.InternalGrilles.CopingOffsetSill
                        ' Assigning zero to the offsets, so the bar list can be generated.
                        Me.JoineryI.InternalGrilles.CopingOffsetSill = 0.0!
                        Me.JoineryI.InternalGrilles.CopingOffsetSide = 0.0!
                        Me.JoineryI.InternalGrilles.CopingOffsetHead = 0.0!

                        ' Factoring in the glass threshold is applicable.
                        Select Case Me.JoineryI.InternalGrilles.CopingStartPoint
                            Case DivisionStartPointEnum.Daylight_Opening
                                ' Do nothing, the copingOffset is already assigned!
                            Case DivisionStartPointEnum.Glass
                                ' Same widening by surround width as for the exterior, applied to
                                ' the internal settings.
                                Me.JoineryI.InternalGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.InternalGrilles.SurroundSettings.SurroundHeadOffsetfromDLO + Me.JoineryI.InternalGrilles.SurroundSettings.SurroundHeadWidth
                                Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.InternalGrilles.SurroundSettings.SurroundSideOffsetfromDLO + Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSideWidth
                                Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.InternalGrilles.SurroundSettings.SurroundSillOffsetfromDLO + Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSillWidth
                        End Select

                        ' Draw the Surrounds
                        ' Note that the surround regardless of the joinery always attaches to the DO, not the BL.
                        standardChangedGrilleBars = DrawSurround(tempGlass, Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSillOffsetfromDLO, _
                            Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSideOffsetfromDLO, _
                            Me.JoineryI.InternalGrilles.SurroundSettings.SurroundHeadOffsetfromDLO, _
                            Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSillWidth, _
                            Me.JoineryI.InternalGrilles.SurroundSettings.SurroundSideWidth, _
                            Me.JoineryI.InternalGrilles.SurroundSettings.SurroundHeadWidth, OfficialCoperataionary, Me.JoineryI.InternalGrilles.CopingStartPoint)
                    End If

                    ' 3c. Calculating the Interior surround coperationary This is exactly like the prior steps but it
                    ' done irrespective of where we want or where the bars actually are.
                    Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO + JoineryI.InteriorGrilles.CopingOffsetHead
                    ' Unlike the exterior and internal blocks, the interior coping offsets are
                    ' added to whatever the surround offsets already hold rather than assigned.
                    ' This block also runs whether or not the interior has a surround.
                    Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO + JoineryI.InteriorGrilles.CopingOffsetSide
                    Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO + JoineryI.InteriorGrilles.CopingOffsetSill
                    ' Assigning zero to the offsets, so the bar list can be generated.
                    JoineryI.InteriorGrilles.CopingOffsetSill = 0.0!
                    JoineryI.InteriorGrilles.CopingOffsetSide = 0.0!
                    JoineryI.InteriorGrilles.CopingOffsetHead = 0.0!

                    ' Factoring in the glass threshold is applicable.
                    Select Case JoineryI.InteriorGrilles.CopingStartPoint
                        Case DivisionStartPointEnum.Daylight_Opening
                            ' Do nothing, the copingOffset is already assigned!
                        Case DivisionStartPointEnum.Glass
                            ' With a Glass start point the interior offsets also grow by the
                            ' surround widths, on top of the coping offsets added just above.
                            Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO + Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadWidth
                            Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO + Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSideWidth
                            Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO + Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSillWidth
                    End Select

                    ' Draw the Surrounds
                    ' Note that the surround regardless of the joinery always attaches to the DO, not the BL.
                    SurroundGrillebars = DrawSurround(tempGlass, Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO, _
                        Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO, _
                        Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO, _
                        Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSillWidth, _
                        Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSideWidth, _
                        Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadWidth, OfficialCoperataionary, DivisionStartPointEnum.Daylight_Opening)

                    ' In here we are trying to draw the actually length of the Interior DG bars.
                    If JoineryI.InteriorGrilles.DrawGrilleBars And _
                                JoineryI.InteriorGrilles.DrawToCutLength Then
                        ' Draw the Surrounds
                        ' Note that the surround regardless of the joinery always attaches to the DO, not the BL.
                        SurroundGrillebars = DrawSurround(tempGlass, Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO, _
                            Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO, _
                            Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO, _
                            Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSillWidth, _
                            Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundSideWidth, _
                            Me.JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadWidth, OfficialCoperataionary, JoineryI.InteriorGrilles.CopingStartPoint)
                    End If

                    ' Erase the list if not applied.
                    If Me.JoineryI.InteriorGrilles.SurroundSettings.HasSurround = False Then
                        ' Without an interior surround the bars are kept but emptied of segments,
                        ' so the list keeps its count for the index pairing below.
                        For Each retGrilleBar In SurroundGrillebars
                            retGrilleBar.GrilleBarSegments.Clear()
                        Next
                    End If

                    ' Formating the 3 grille bar lists.
                    If Not IsNothing(SurroundGrillebars) Then
                        ' The surround lists are paired by index. Each exterior bar adds its
                        ' segments to the interior bar's air-space segments, and each internal bar
                        ' adds its segments to the interior bar's internal segments. A list is
                        ' merged only when its count equals the interior count, and pairs with a
                        ' Nothing bar on either side are passed over.
                        If Not IsNothing(redraw) AndAlso redraw.Count = SurroundGrillebars.Count Then
                            For Index = 0 To redraw.Count - 1
                                Dim tempInterior As GrilleBar = SurroundGrillebars.Item(Index)
                                Dim tempExterior As GrilleBar = redraw.Item(Index)
                                If Not IsNothing(tempInterior) AndAlso Not IsNothing(tempExterior) Then
                                    tempInterior.GrilleBarSegmentsAirSpace.AddRange(tempExterior.GrilleBarSegments)
                                End If
                            Next
                        End If
                        If Not IsNothing(standardChangedGrilleBars) AndAlso standardChangedGrilleBars.Count = SurroundGrillebars.Count Then
                            For Index = 0 To standardChangedGrilleBars.Count - 1
                                Dim tempInterior As GrilleBar = SurroundGrillebars.Item(Index)
                                Dim tempInternalGB As GrilleBar = standardChangedGrilleBars.Item(Index)
                                If Not IsNothing(tempInterior) AndAlso Not IsNothing(tempInternalGB) Then
                                    tempInterior.GrilleBarSegmentsInternal.AddRange(tempInternalGB.GrilleBarSegments)
                                End If
                            Next
                        End If
                    End If

                    ' When the surrounds produced coping segments, a second Glass is built. Its DO
                    ' start and size come from GetOAValues over those segments, and its shape,
                    ' facing, size and glass segments are taken from the real glass. It is then
                    ' passed as the DO glass to every bar built for this glass.
                    If OfficialCoperataionary.Count > 0 Then
                        tempDOGlass2 = New Glass
                        Me.GetOAValues(OfficialCoperataionary, tempDOGlass2.DOStartX, tempDOGlass2.DOStartY, tempDOGlass2.DOWidth, tempDOGlass2.DOHeight)
                        With tempDOGlass2
                            .GlassFacing = tempGlass.GlassFacing
                            .GlassSegments = tempGlass.GlassSegments
                            .GlassShape = tempGlass.GlassShape
                            .Height = tempGlass.Height
                            .StartX = tempGlass.StartX
                            .StartY = tempGlass.StartY
                            .Width = tempGlass.Width
                            .DOSegments = OfficialCoperataionary
                        End With
                    End If
                ElseIf JoineryI.InteriorGrilles.DrawToCutLength Then
                    ' Without a surround but with interior draw-to-cut-length, GetCutLengthGlass
                    ' leaves its result on InteriorGrilles.Glass, which becomes the DO glass for
                    ' the bars.
                    GetCutLengthGlass(tempGlass, JoineryI.InteriorGrilles)
                    tempDOGlass2 = JoineryI.InteriorGrilles.Glass
                End If

                ' The internal cut-length glass is built only for internal grilles that have a
                ' thickness and draw to cut length.
                If JoineryI.InternalGrilles.BarThickness > 0.0! And _
                    JoineryI.InternalGrilles.DrawToCutLength Then
                    ' Here we need get the cutlength of the glass.
                    GetCutLengthGlass(tempGlass, Me.JoineryI.InternalGrilles)
                    tempInternalGlass = Me.JoineryI.InternalGrilles.Glass
                End If

                ' We need to get the exterior glasshape.
                GetCutLengthGlass(tempGlass, Me.JoineryI.ExteriorGrilles)


                ' A horizontal bar exists only with two or more lites high. With one lite, the
                ' else branch only sets the diamond's top and bottom edges.
                If NumHorizontals > 1 Then
                    ' 1 EVALUATE IF LITES ON SOME HORIZONTAL LINES
                    bDrawHorizontalThroughPerimeterBars = False
                    ' Horizontal bars come through when the answer is Yes and either the question
                    ' is visible or, with AllDOsSame, the glass is not the first one. And/Or here
                    ' evaluate every operand.
                    If tempGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" And _
                        (tempGlass.Questions("Bring Horizontal Bars Through").Visible Or _
                            (Me.JoineryI.AllDOsSame And tempGlass IsNot Me.glass(0))) Then
                        bDrawHorizontalThroughPerimeterBars = True
                    End If
                    If bDrawHorizontalThroughPerimeterBars Then
                        ' The count comes from the previous glass's bars, so NumHorizontals
                        ' becomes that count plus one and the arrays below are sized from it.
                        PreviousHorizontalGrilleBars = Me.GetPreviousHorizontalGrilleBars(tempGlass)
                        NumHorizontals = PreviousHorizontalGrilleBars.Count + 1
                    End If
                    ' An upper bound of NumHorizontals - 2 gives one slot per bar, so 3 lites high
                    ' gives 2 bars. Every bar starts at the app's thickness, and checkrail bars
                    ' are widened below.
                    ReDim aryHorizontalYValues(NumHorizontals - 2)
                    ReDim aryHorizontalBars(UBound(aryHorizontalYValues))
                    For i = 0 To UBound(aryHorizontalBars)
                        aryHorizontalBars(i) = barwidth
                    Next
                    ' Apply the checkrail thickness.
                    If Me.JoineryI.HasCheckrail Then
                        ' Check the distribution of bars.
                        If Me.JoineryI.CheckrailSetup = CheckRailSetups.SelectperBar Then
                            ' Question Horizontal Applied i refers to bar i, stored at index i -
                            ' 1. Questions that don't exist leave that bar at normal width.
                            For i = 1 To NumHorizontals - 1
                                If Not IsNothing(tempGlass.Questions("Horizontal Applied " & CStr(i))) Then
                                    If tempGlass.Questions("Horizontal Applied " & CStr(i)).CurrentAnswer.BackendName = "Yes" Then
                                        aryHorizontalBars(i - 1) = Me.JoineryI.CheckrailThickness
                                    End If
                                End If
                            Next
                        Else
                            ' We already know that there is only one.
                            Try
                                ' Checkrail Bar Number is one-based, so bar 2 is stored at index
                                ' 1. An index outside the array throws, the Catch ignores it, and
                                ' every bar stays at normal width.
                                If Me.JoineryI.CheckrailThickness > 0.0! AndAlso _
                                    tempGlass.Questions("Checkrail Orientation").CurrentStringValue = "Horizontal" Then
                                    aryHorizontalBars(CInt(tempGlass.Questions("Checkrail Bar Number").CurrentFloatValue - 1.0!)) = Me.JoineryI.CheckrailThickness
                                End If
                            Catch
                            End Try
                        End If
                    End If

                    nBarWidth = 0.0!
                    ' The total from TotalBarWidths is the allowance taken off the opening height
                    ' in equal-daylight spacing.
                    nBarWidth = TotalBarWidths(aryHorizontalBars, True, Me.JoineryI)
                    If bDrawHorizontalThroughPerimeterBars Then
                        ' 3 IF THROUGH, SET HORIZONTAL LEVELS
                        For i = 0 To NumHorizontals - 2
                            ' Positions are copied straight from each previous bar's DrawStartY,
                            ' in list order.
                            aryHorizontalYValues(i) = PreviousHorizontalGrilleBars(i).DrawStartY
                        Next

                    ElseIf (InStr(tempGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or _
                        Me.JoineryI.AlwaysUseCustomSpecify) And Not htYLocations Is Nothing Then
                        ' 3 IF MANUAL, SET HORIZONTAL LEVELS
                        aryHorizontalYValues = htYLocations
                    Else
                        ' Deal with the octagon. Only if nothing is spacified.
                        bDrawVerticalsThroughHorizontals = False
                        ' Octagon windows with three lites in ThreeDivsionToCorners, or more than
                        ' two in DivisionFromCorners, put the first two bars at the corner breaks
                        ' instead of using equal spacing.
                        If Window.WindowType = WindowTypes.Octagon And _
                            ((NumHorizontals = 3 And Me.JoineryI.OctagonDivision = OctagonDivisionType.ThreeDivsionToCorners) _
                            Or (NumHorizontals > 2 And Me.JoineryI.OctagonDivision = OctagonDivisionType.DivisionFromCorners)) Then
                            Dim SegWidth As Double
                            If Window.Width > Window.Height Then
                                ' The angle is pi/8, so Tan gives about 0.4142, a regular
                                ' octagon's side relative to its across-flats size. Half of what
                                ' remains is the corner inset. For a DO 24 high the side is about
                                ' 9.94 and SegWidth about 7.03.
                                SegWidth = CSng(Math.Tan(22.5 * 2 * Math.PI / 360) * tempGlass.DOHeight)
                                SegWidth = (tempGlass.DOHeight - SegWidth) / 2
                            Else
                                SegWidth = CSng(Math.Tan(22.5 * 2 * Math.PI / 360) * tempGlass.DOWidth)
                                SegWidth = (tempGlass.DOWidth - SegWidth) / 2
                            End If
                            ' Bars 0 and 1 are centred half a bar further in than the inset plus
                            ' OctagonOffsetFromCorner, so a bar edge lies at that distance from
                            ' the DO top or bottom.
                            aryHorizontalYValues(0) = tempGlass.DOStartY + SegWidth + Me.JoineryI.OctagonOffsetFromCorner + barwidth / 2
                            aryHorizontalYValues(1) = tempGlass.DOStartY + tempGlass.DOHeight - SegWidth - Me.JoineryI.OctagonOffsetFromCorner - barwidth / 2
                            bDrawVerticalsThroughHorizontals = True
                            If NumHorizontals > 3 And _
                                Me.JoineryI.OctagonDivision = OctagonDivisionType.DivisionFromCorners Then
                                ' Further bars are spread evenly between the two corner bars. The
                                ' span, less one full bar (two halves) and the N-3 inner bars, is
                                ' divided into N-2 gaps. With bars at 8 and 16, width 1 and four
                                ' lites, (8 - 1 - 1) / 2 = 3, so the third bar sits at 12. These
                                ' bars follow the corner ones in the array, so it is sorted before
                                ' drawing.
                                SegWidth = (aryHorizontalYValues(1) - aryHorizontalYValues(0) - barwidth - barwidth * (NumHorizontals - 3)) / (NumHorizontals - 2)
                                aryHorizontalYValues(2) = aryHorizontalYValues(0) + SegWidth + barwidth
                                For i = 3 To UBound(aryHorizontalYValues)
                                    aryHorizontalYValues(i) = _
                                        aryHorizontalYValues(i - 1) + SegWidth + barwidth
                                Next
                            End If
                        End If
                        If Not bDrawVerticalsThroughHorizontals Then
                            If Me.JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                                ' calculate the height of the divisions
                                SpaceBetweenLines = (nHeight - nBarWidth) / NumHorizontals
                                TempfloatStorage = 0
                                TempfloatStorage = aryHorizontalBars(0)
                                ' When a checkrail-for-division thickness is set and differs from
                                ' CheckrailThickness, any bar whose width equals
                                ' CheckrailThickness is spaced as if it had the division
                                ' thickness. The drawn width in aryHorizontalBars stays unchanged.
                                ' A normal bar whose width happens to equal the checkrail
                                ' thickness is treated the same way.
                                If Me.JoineryI.CheckRailThickness_ForDivision > 0 Then
                                    If Me.JoineryI.CheckRailThickness_ForDivision <> Me.JoineryI.CheckrailThickness Then
                                        If Me.JoineryI.CheckrailThickness = TempfloatStorage Then
                                            TempfloatStorage = Me.JoineryI.CheckRailThickness_ForDivision
                                        End If
                                    End If
                                End If
                                aryHorizontalYValues(0) = nOATop + SpaceBetweenLines + TempfloatStorage / 2
                                ' Now, set the Y values for horizontal divisions 2 through n-1
                                For i = 1 To NumHorizontals - 2
                                    HeadValue = aryHorizontalBars(i - 1)
                                    If Me.JoineryI.CheckRailThickness_ForDivision > 0 Then
                                        If Me.JoineryI.CheckRailThickness_ForDivision <> Me.JoineryI.CheckrailThickness Then
                                            If Me.JoineryI.CheckrailThickness = HeadValue Then
                                                HeadValue = Me.JoineryI.CheckRailThickness_ForDivision
                                            End If
                                        End If
                                    End If
                                    sideH = aryHorizontalBars(i)
                                    If Me.JoineryI.CheckRailThickness_ForDivision > 0 Then
                                        If Me.JoineryI.CheckRailThickness_ForDivision <> Me.JoineryI.CheckrailThickness Then
                                            If Me.JoineryI.CheckrailThickness = sideH Then
                                                sideH = Me.JoineryI.CheckRailThickness_ForDivision
                                            End If
                                        End If
                                    End If
                                    ' Each step covers one opening plus half of the previous bar
                                    ' and half of this bar, both after the checkrail substitution.
                                    aryHorizontalYValues(i) = aryHorizontalYValues(i - 1) + _
                                        SpaceBetweenLines + HeadValue / 2 + sideH / 2
                                Next i
                            ElseIf Me.JoineryI.DivisionType = DivisionType.Equal_CenterLines Then
                                'calculate the height of the divisions
                                SpaceBetweenLines = (nHeight) / NumHorizontals
                                ' Now, set the Y values for horizontal divisions ONE through n-1
                                aryHorizontalYValues(0) = nOATop + SpaceBetweenLines
                                ' Equal centrelines ignore bar widths. Height 30 with three lites
                                ' puts bars at top + 10 and top + 20.
                                For i = 1 To NumHorizontals - 2
                                    aryHorizontalYValues(i) = aryHorizontalYValues(i - 1) + SpaceBetweenLines
                                Next i
                            End If
                        End If
                    End If

                    ' Line-based patterns draw one bar per position. The diamond pattern only
                    ' records edge-inclusive positions here and draws its diagonals later.
                    If Me.JoineryI.PatternType = PatternTypes.Rectangle Or _
                        Me.JoineryI.PatternType = PatternTypes.Cross Or _
                        Me.JoineryI.PatternType = PatternTypes.PrairieSDH Or _
                        Me.JoineryI.PatternType = PatternTypes.PerimeterSDH Then
                        ' 4.5  Adjust the bars so they lie half a top and half a bottom on round bars(indenting)
                        If Me.JoineryI.RoundBarYLocationsfromGlass And htYLocations Is Nothing Then
                            ' We want to move the horizonal bar a bit.
                            ' Find out what the tolerance is for sticking to the glass.
                            tempFloat = Me.JoineryI.RoundBarLocationsTolerance
                            ' This block runs only when the tolerance rounds to 0 under CInt,
                            ' which means magnitudes below 0.5 plus exactly 0.5. Gaps are
                            ' divided by the tolerance, so a tolerance of exactly 0 skips it.
                            If CInt(tempFloat) = 0 AndAlso tempFloat <> 0 Then
                                'Resize the array to hold proper size
                                ReDim aryHorizontalGaps(UBound(aryHorizontalYValues) + 1)
                                'Loop through and find the distance between all the grillebars
                                For i = 0 To UBound(aryHorizontalYValues)
                                    'Setup the top bar
                                    If i = 0 Then
                                        ' Gaps are measured from the glass StartY (not the opening
                                        ' top) to the first bar, between bars, and from the last
                                        ' bar to the glass bottom, so there is one more gap than
                                        ' bars.
                                        aryHorizontalGaps(i) = aryHorizontalYValues(i) - tempGlass.StartY
                                    Else
                                        aryHorizontalGaps(i) = aryHorizontalYValues(i) - aryHorizontalYValues(i - 1)
                                    End If
                                    'setup the bottom bar.
                                    If i = UBound(aryHorizontalYValues) Then
                                        aryHorizontalGaps(i + 1) = tempGlass.StartY + tempGlass.Height - aryHorizontalYValues(i)
                                    End If
                                Next

                                Indent = 0
                                ' Cycle through the middle widths and round down
                                ' We can't round the top and bottom right now
                                For i = 1 To UBound(aryHorizontalGaps) - 1
                                    ' Each inner gap is rounded to the nearest multiple of the
                                    ' tolerance with CLng, and the difference accumulates in
                                    ' Indent. With tolerance 0.125 and bars at 10.06 and 20.0 in
                                    ' glass 0 to 30, the inner gap 9.94 becomes 80 * 0.125 = 10.0
                                    ' and Indent is -0.06. The outer gaps then become 10.03 and
                                    ' 9.97, and the bars move to 10.03 and 20.03.
                                    Indent = Indent + aryHorizontalGaps(i) - CLng(aryHorizontalGaps(i) / tempFloat) * tempFloat
                                    aryHorizontalGaps(i) = CLng(aryHorizontalGaps(i) / tempFloat) * tempFloat
                                Next

                                ' add the leftover indent to the top and bottom glasses
                                aryHorizontalGaps(0) = aryHorizontalGaps(0) + Indent / 2
                                ' Half of the accumulated difference goes to each outer gap, so
                                ' the gaps still add up to the glass height.
                                aryHorizontalGaps(UBound(aryHorizontalGaps)) = aryHorizontalGaps(UBound(aryHorizontalGaps)) + Indent / 2

                                ' Get the locations for the actual bars
                                For i = 0 To UBound(aryHorizontalYValues)
                                    If i = 0 Then
                                        ' Positions are rebuilt from the glass StartY by adding
                                        ' gaps in order. Only the outer gaps absorb the rounding,
                                        ' so the first and last lites change size while the inner
                                        ' ones are exact multiples.
                                        aryHorizontalYValues(i) = tempGlass.StartY + aryHorizontalGaps(i)
                                    Else
                                        aryHorizontalYValues(i) = aryHorizontalYValues(i - 1) + aryHorizontalGaps(i)
                                    End If
                                Next
                            End If
                        End If

                        Select Case Window.WindowType
                            Case WindowTypes.Diamond, WindowTypes.Arch, _
                                WindowTypes.Circle, WindowTypes.Ellipse, _
                                WindowTypes.Sardinian, WindowTypes.DiamondCatherDral, _
                                WindowTypes.DiamondCircle, WindowTypes.TriCircle
                                ' X is the reference point handed to GetLineGrilleBar for
                                ' horizontal bars. Diamond, arched, round and similar shapes use
                                ' the glass's horizontal centre; all others use the window's
                                ' StartX.
                                X = tempGlass.StartX + (tempGlass.Width / 2)
                            Case Else
                                X = Window.StartX
                        End Select

                        ' Octagon fill-in, specified coordinates or rounding can leave positions
                        ' out of order, so they are sorted before position i is paired with width
                        ' aryHorizontalBars(i).
                        Array.Sort(aryHorizontalYValues)

                        For i = 0 To NumHorizontals - 2 ' aryHorizontalYValues is Xarray
                            retGrilleBar = Nothing
                            If Me.JoineryI.PatternType = PatternTypes.Cross Then
                                ' For the Cross pattern every bar uses the same Y, set Grille Bar
                                ' Spacing plus half a bar in from the opening bottom, instead of
                                ' the computed positions.
                                Y = nOATop + nHeight - tempGlass.Questions("Grille Bar Spacing").CurrentFloatValue - barwidth / 2
                            Else
                                Y = aryHorizontalYValues(i)
                            End If
                            TempString = ""
                            Dim HorizontalBarQuestion As Question = tempGlass.Questions("Horizontal Bar Type")
                            If Not IsNothing(HorizontalBarQuestion) AndAlso _
                                    Not IsNothing(HorizontalBarQuestion.CurrentAnswer) Then
                                TempString = HorizontalBarQuestion.CurrentAnswer.BackendName
                            End If
                            ' Match Head and Match Sill try to follow the head or sill shape. Any
                            ' other answer, including a missing question, falls through to the
                            ' straight bar below.
                            Select Case TempString
                                Case "Match Head", "Match Sill"
                                    CompList = Nothing
                                    tempComp = New CompSegment
                                    CompList2 = Nothing
                                    Indent = 0
                                    ' MatchHeadSillOffset moves the matched bar away from the head
                                    ' or sill: added to the radius for arcs, and to Y for straight
                                    ' segments.
                                    Indent = Me.JoineryI.MatchHeadSillOffset

                                    ' Segments come from the glass DO, or from the coping glass
                                    ' when one was built, in which case its glass segments are
                                    ' used instead.
                                    CompList = Me.GetCompSegments(tempGlass.DOSegments, tempGlass.GlassShape, tempGlass.GlassFacing)
                                    If Not IsNothing(tempDOGlass2) Then
                                        CompList = Me.GetCompSegments(tempDOGlass2.GlassSegments, tempGlass.GlassShape, tempGlass.GlassFacing)
                                    End If
                                    If CompList IsNot Nothing Then
                                        CompList2 = CalcCompLengths(CompList, HeadCompSettings)
                                    End If
                                    If Not IsNothing(CompList2) Then
                                        ' Every comp segment is checked. A matching head or sill
                                        ' segment with a radius gives an arched bar, and a
                                        ' straight one gives a line bar at its angle. Other
                                        ' orientations reset RadSeg and LineSegment but leave
                                        ' retGrilleBar alone, so the last matching segment decides
                                        ' the bar.
                                        For Each tempComp In CompList2
                                            RadSeg = Nothing
                                            LineSegment = Nothing
                                            Select Case tempComp.Orientation
                                                Case CSOrientation.Head
                                                    Select Case TempString
                                                        Case "Match Head"
                                                            If Not IsNothing(tempComp.RadSeg) Then
                                                                RadSeg = tempComp.RadSeg
                                                            ElseIf Not IsNothing(tempComp.LineSeg) Then
                                                                LineSegment = tempComp.LineSeg
                                                            End If
                                                    End Select
                                                Case CSOrientation.Sill
                                                    Select Case TempString
                                                        Case "Match Sill"
                                                            If Not IsNothing(tempComp.RadSeg) Then
                                                                RadSeg = tempComp.RadSeg
                                                            ElseIf Not IsNothing(tempComp.LineSeg) Then
                                                                LineSegment = tempComp.LineSeg
                                                            End If
                                                    End Select
                                            End Select

                                            If Not IsNothing(RadSeg) Then
                                                AngleStart = CSng(GetAngle(RadSeg.CenterX, RadSeg.CenterY, tempComp.StartPoint.X, tempComp.StartPoint.Y))
                                                AngleEnd = CSng(GetAngle(RadSeg.CenterX, RadSeg.CenterY, tempComp.EndPoint.X, tempComp.EndPoint.Y))
                                                ' The middle angle is half the sweep added to the
                                                ' end angle; start 150 and end 30 give 60 + 30 = 90.
                                                ' The arc centre is placed at Y minus the segment
                                                ' radius, with the offset radius plus Indent as its
                                                ' radius.
                                                middle = Math.Abs((AngleEnd - AngleStart) / 2.0!) + AngleEnd
                                                retGrilleBar = GetRadiusGrilleBar(RadSeg.CenterX, CSng(Y - RadSeg.Radius), tempComp.OSRadius + Indent, middle, aryHorizontalBars(i), tempGlass, tempDOGlass2, tempInternalGlass, JoineryI)
                                            ElseIf Not IsNothing(LineSegment) Then
                                                ' A straight head or sill segment gives a bar
                                                ' anchored at the opening's left edge and at Y plus
                                                ' the offset, tilted to that segment's angle.
                                                retGrilleBar = GetLineGrilleBar(nOALeft, CSng(Y) + Indent, LineSegment.CalculateAngle(), aryHorizontalBars(i), tempGlass, tempDOGlass2, tempInternalGlass, JoineryI)
                                            End If
                                        Next
                                    End If
                            End Select
                            ' if no bar was made to match the head or sill, draw a normal bar across.
                            Dim PerformNormalBarDrawing As Boolean = False
                            ' A straight bar at angle 0 is drawn when no match was found or the
                            ' matched bar has no segments, so a failed match still yields a bar at
                            ' this position.
                            If IsNothing(retGrilleBar) Then
                                PerformNormalBarDrawing = True
                            ElseIf retGrilleBar.GrilleBarSegments.Count <= 0 Then
                                PerformNormalBarDrawing = True
                            End If
                            If PerformNormalBarDrawing Then
                                retGrilleBar = GetLineGrilleBar(X, CSng(Y), 0, aryHorizontalBars(i), tempGlass, tempDOGlass2, tempInternalGlass, JoineryI)
                            End If
                            If Not retGrilleBar Is Nothing Then
                                ' A Nothing result adds no bar for this position.
                                tempBarList.Add(retGrilleBar)
                            End If
                        Next i

                    ElseIf Me.JoineryI.PatternType = PatternTypes.Diamond Then
                        ' diamond donn't have any lines
                        ReDim aryDiamondNumHigh(0)
                        ' Diamond heights are the top edge, each horizontal position in array
                        ' order, then the bottom edge. Height 30, top 0 and bars at 10 and 20 give
                        ' 0, 10, 20, 30.
                        aryDiamondNumHigh(0) = nOATop

                        For i = 0 To NumHorizontals - 2 ' aryHorizontalYValues is Xarray
                            ReDim Preserve aryDiamondNumHigh(i + 1)
                            aryDiamondNumHigh(i + 1) = aryHorizontalYValues(i)
                        Next

                        ReDim Preserve aryDiamondNumHigh(UBound(aryDiamondNumHigh) + 1)
                        aryDiamondNumHigh(UBound(aryDiamondNumHigh)) = nOATop + nHeight


                    End If

                Else ' no lites on horizontals
                    ' With one lite high the diamond still needs its top and bottom edges as end
                    ' points for the diagonals.
                    If Me.JoineryI.PatternType = PatternTypes.Diamond Then
                        ReDim aryDiamondNumHigh(1)
                        aryDiamondNumHigh(0) = nOATop
                        aryDiamondNumHigh(1) = nOATop + nHeight
                    End If
                End If

                ' The vertical section mirrors the horizontal one, with X for Y and width for
                ' height. The differences are noted where they occur.
                If NumVerticals > 1 Then
                    ' 1 EVALUATE IF LITES ON SOME VERTICAL LINES

                    bDrawVerticalThroughPerimeterBars = False
                    ' Unlike horizontals, verticals come through only when the question is
                    ' visible. They also accept Custom Aligned, which takes positions from
                    ' GetPreviousPoints instead of the previous vertical bars.
                    If (tempGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" Or tempGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned") And _
                        tempGlass.Questions("Bring Vertical Bars Through").Visible = True Then
                        bDrawVerticalThroughPerimeterBars = True
                    End If

                    If bDrawVerticalThroughPerimeterBars Then
                        If tempGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned" Then
                            PreviousVerticalGrilleBars = Me.GetPreviousPoints(tempGlass)
                            NumVerticals = PreviousVerticalGrilleBars.Count + 1
                        Else
                            PreviousVerticalGrilleBars = Me.GetPreviousVerticalGrilleBars(tempGlass)
                            NumVerticals = PreviousVerticalGrilleBars.Count + 1
                        End If
                    End If
                    ' One slot per vertical bar, each starting at the app thickness.
                    ReDim aryVerticalXValues(NumVerticals - 2)
                    ReDim aryVerticalBars(UBound(aryVerticalXValues))
                    For i = 0 To UBound(aryVerticalBars)
                        aryVerticalBars(i) = barwidth
                    Next

                    ' Apply the checkrail thickness.
                    If Me.JoineryI.HasCheckrail Then
                        If Me.JoineryI.CheckrailSetup = CheckRailSetups.SelectperBar Then
                            ' Vertical Applied i maps to bar index i - 1, as in the horizontal
                            ' case.
                            For i = 1 To NumVerticals - 1
                                If Not IsNothing(tempGlass.Questions("Vertical Applied " & CStr(i))) Then
                                    If tempGlass.Questions("Vertical Applied " & CStr(i)).CurrentAnswer.BackendName = "Yes" Then
                                        aryVerticalBars(i - 1) = Me.JoineryI.CheckrailThickness
                                    End If
                                End If
                            Next
                        Else
                            ' We already know that there is only one.
                            Try
                                If Me.JoineryI.CheckrailThickness > 0.0! AndAlso _
                                    tempGlass.Questions("Checkrail Orientation").CurrentStringValue = "Vertical" Then
                                    ' The one-based Checkrail Bar Number picks the vertical bar. A
                                    ' bad index is swallowed by the Catch.
                                    aryVerticalBars(CInt(tempGlass.Questions("Checkrail Bar Number").CurrentFloatValue - 1.0!)) = Me.JoineryI.CheckrailThickness
                                End If
                            Catch
                            End Try
                        End If
                    End If

                    nBarWidth = 0.0!
                    nBarWidth = TotalBarWidths(aryVerticalBars, True, Me.JoineryI)
                    If bDrawVerticalThroughPerimeterBars Then
                        ' 3 IF THROUGH, SET VERTICAL LEVELS
                        For i = 0 To NumVerticals - 2
                            ' Positions come from DrawStartX of the previous bars, or of the
                            ' points returned for Custom Aligned.
                            aryVerticalXValues(i) = PreviousVerticalGrilleBars(i).DrawStartX
                        Next

                    ElseIf (InStr(tempGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or _
                        Me.JoineryI.AlwaysUseCustomSpecify) And Not htXLocations Is Nothing Then
                        ' 3 IF MANUAL, SET VERTICAL LEVELS
                        aryVerticalXValues = htXLocations
                    Else
                        bDrawVerticalsThroughHorizontals = False
                        If Window.WindowType = WindowTypes.Octagon And _
                            ((NumVerticals = 3 And Me.JoineryI.OctagonDivision = OctagonDivisionType.ThreeDivsionToCorners) _
                            Or (NumVerticals > 2 And Me.JoineryI.OctagonDivision = OctagonDivisionType.DivisionFromCorners)) Then
                            Dim SegWidth As Double
                            If Window.Width > Window.Height Then
                                SegWidth = CSng(Math.Tan(22.5 * 2 * Math.PI / 360) * tempGlass.DOHeight)
                                SegWidth = (tempGlass.DOHeight - SegWidth) / 2
                            Else
                                SegWidth = CSng(Math.Tan(22.5 * 2 * Math.PI / 360) * tempGlass.DOWidth)
                                SegWidth = (tempGlass.DOWidth - SegWidth) / 2
                            End If
                            ' The octagon inset is computed exactly as for horizontals, from
                            ' DOHeight when the window is wider than high and from DOWidth
                            ' otherwise, and is applied from DOStartX.
                            aryVerticalXValues(0) = tempGlass.DOStartX + SegWidth + Me.JoineryI.OctagonOffsetFromCorner + barwidth / 2
                            aryVerticalXValues(1) = tempGlass.DOStartX + tempGlass.DOWidth - SegWidth - Me.JoineryI.OctagonOffsetFromCorner - barwidth / 2
                            bDrawVerticalsThroughHorizontals = True
                            If NumVerticals > 3 And _
                                Me.JoineryI.OctagonDivision = OctagonDivisionType.DivisionFromCorners Then
                                SegWidth = (aryVerticalXValues(1) - aryVerticalXValues(0) - barwidth - barwidth * (NumVerticals - 3)) / (NumVerticals - 2)
                                aryVerticalXValues(2) = aryVerticalXValues(0) + SegWidth + barwidth
                                For i = 3 To UBound(aryVerticalXValues)
                                    aryVerticalXValues(i) = _
                                        aryVerticalXValues(i - 1) + SegWidth + barwidth
                                Next
                            End If
                        End If
                        If Not bDrawVerticalsThroughHorizontals Then
                            If Me.JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                                ' calculate the width of the divisions
                                SpaceBetweenLines = (nWidth - nBarWidth) / NumVerticals
                                HeadValue = aryVerticalBars(0)
                                'checking to see if the rail
                                If Me.JoineryI.CheckRailThickness_ForDivision > 0 AndAlso Me.JoineryI.CheckRailThickness_ForDivision <> Me.JoineryI.CheckrailThickness Then
                                    ' we'll likely use the checkrail value for the side that sets the length
                                    If Me.JoineryI.CheckrailThickness = HeadValue Then
                                        HeadValue = Me.JoineryI.CheckRailThickness_ForDivision
                                    End If
                                End If
                                aryVerticalXValues(0) = nOALeft + SpaceBetweenLines + HeadValue / 2
                                ' Now, set the X values for vertical divisions 2 through n
                                For i = 1 To NumVerticals - 2
                                    ' Potentially different left and right
                                    HeadValue = aryVerticalBars(i)
                                    ' we'll likely use the checkrail value for the side that sets the length
                                    If Me.JoineryI.CheckRailThickness_ForDivision > 0 AndAlso Me.JoineryI.CheckRailThickness_ForDivision <> Me.JoineryI.CheckrailThickness Then
                                        If Me.JoineryI.CheckrailThickness = HeadValue Then
                                            HeadValue = Me.JoineryI.CheckRailThickness_ForDivision
                                        End If
                                    End If
                                    LeftValue = aryVerticalBars(i - 1)
                                    If Me.JoineryI.CheckRailThickness_ForDivision > 0 AndAlso Me.JoineryI.CheckRailThickness_ForDivision <> Me.JoineryI.CheckrailThickness Then
                                        If Me.JoineryI.CheckrailThickness = LeftValue Then
                                            LeftValue = Me.JoineryI.CheckRailThickness_ForDivision
                                        End If
                                    End If
                                    ' HeadValue here is the current bar and LeftValue the one
                                    ' before it. Each step adds one opening plus half of each,
                                    ' after the checkrail substitution.
                                    aryVerticalXValues(i) = aryVerticalXValues(i - 1) + SpaceBetweenLines + HeadValue / 2 + LeftValue / 2
                                Next
                            ElseIf Me.JoineryI.DivisionType = DivisionType.Equal_CenterLines Then
                                'calculate the Width of the divisions
                                SpaceBetweenLines = (nWidth) / NumVerticals
                                ' Now, set the X values for vertical divisions ONE through n
                                aryVerticalXValues(0) = nOALeft + SpaceBetweenLines
                                ' Equal centrelines: width 36 with three lites puts bars at left +
                                ' 12 and left + 24.
                                For i = 1 To NumVerticals - 2
                                    aryVerticalXValues(i) = aryVerticalXValues(i - 1) + SpaceBetweenLines
                                Next
                            End If
                        End If
                    End If

                    If Me.JoineryI.PatternType = PatternTypes.Rectangle Or _
                        Me.JoineryI.PatternType = PatternTypes.Cross Or _
                        Me.JoineryI.PatternType = PatternTypes.PrairieSDH Or _
                        Me.JoineryI.PatternType = PatternTypes.PerimeterSDH Then
                        ' 4.5  Adjust the bars so they lie half a top and half a bottom on round bars(indenting)
                        If Me.JoineryI.RoundBarXLocationsfromGlass And htXLocations Is Nothing Then
                            ' We want to move the vertical bar a bit.
                            ' Find out what the tolerance is for sticking to the glass.
                            tempFloat = Me.JoineryI.RoundBarLocationsTolerance
                            ' Same snapping as for horizontals, measured from the glass StartX
                            ' across its Width.
                            If CInt(tempFloat) = 0 AndAlso tempFloat <> 0 Then
                                'Resize the array to hold proper size
                                ReDim aryVerticalGaps(UBound(aryVerticalXValues) + 1)
                                'Loop through and find the distance between all the grillebars
                                For i = 0 To UBound(aryVerticalXValues)
                                    'Setup the left bar
                                    If i = 0 Then
                                        aryVerticalGaps(i) = aryVerticalXValues(i) - tempGlass.StartX
                                    Else
                                        aryVerticalGaps(i) = aryVerticalXValues(i) - aryVerticalXValues(i - 1)
                                    End If
                                    'setup the right bar.
                                    If i = UBound(aryVerticalXValues) Then
                                        aryVerticalGaps(i + 1) = tempGlass.StartX + tempGlass.Width - aryVerticalXValues(i)
                                    End If
                                Next

                                Indent = 0
                                ' Cycle through the middle widths and round down
                                ' We can't round the left and right right now
                                For i = 1 To UBound(aryVerticalGaps) - 1
                                    Indent = Indent + aryVerticalGaps(i) - CLng(aryVerticalGaps(i) / tempFloat) * tempFloat
                                    aryVerticalGaps(i) = CLng(aryVerticalGaps(i) / tempFloat) * tempFloat
                                Next

                                ' add the leftover indent to the left and right glasses
                                aryVerticalGaps(0) = aryVerticalGaps(0) + Indent / 2
                                aryVerticalGaps(UBound(aryVerticalGaps)) = aryVerticalGaps(UBound(aryVerticalGaps)) + Indent / 2

                                ' Get the locations for the actual bars
                                For i = 0 To UBound(aryVerticalXValues)
                                    If i = 0 Then
                                        aryVerticalXValues(i) = tempGlass.StartX + aryVerticalGaps(i)
                                    Else
                                        aryVerticalXValues(i) = aryVerticalXValues(i - 1) + aryVerticalGaps(i)
                                    End If
                                Next
                            End If
                        End If

                        Select Case Window.WindowType
                            Case WindowTypes.Sardinian, WindowTypes.TriCircle
                                ' Y is the reference point for vertical bars. Sardinian and
                                ' TriCircle use the DO's vertical centre; all others use the
                                ' window's StartY.
                                Y = tempGlass.DOStartY + tempGlass.DOHeight / 2
                            Case Else
                                Y = Window.StartY
                        End Select

                        ' Sorted for the same reasons as the horizontal positions, before pairing
                        ' with aryVerticalBars(i).
                        Array.Sort(aryVerticalXValues)

                        For i = 0 To NumVerticals - 2 ' aryHorizontalYValues is Xarray
                            X = aryVerticalXValues(i)
                            retGrilleBar = Nothing
                            TempString = ""
                            Dim VerticalBarQuestion As Question = tempGlass.Questions("Vertical Bar Type")
                            If Not IsNothing(VerticalBarQuestion) AndAlso _
                                    Not IsNothing(VerticalBarQuestion.CurrentAnswer) Then
                                TempString = VerticalBarQuestion.CurrentAnswer.BackendName
                            End If
                            Select Case TempString
                                Case "Match Side"
                                    CompList = Nothing
                                    tempComp = New CompSegment
                                    CompList2 = Nothing
                                    LineSegment = Nothing
                                    ' Match Side uses the first left or right segment whose X span
                                    ' exceeds 1/32, so the bar takes the slope of a sloped side.
                                    CompList = Me.GetCompSegments(tempGlass.DOSegments, tempGlass.GlassShape, tempGlass.GlassFacing)
                                    If Not IsNothing(tempDOGlass2) Then
                                        CompList = Me.GetCompSegments(tempDOGlass2.GlassSegments, tempGlass.GlassShape, tempGlass.GlassFacing)
                                    End If
                                    If CompList IsNot Nothing Then
                                        CompList2 = CalcCompLengths(CompList, SideCompSettings)
                                    End If
                                    If Not IsNothing(CompList2) Then
                                        For Each tempComp In CompList2
                                            Select Case tempComp.Orientation
                                                Case CSOrientation.LeftSide, CSOrientation.RightSide
                                                    If Not IsNothing(tempComp.LineSeg) Then
                                                        If Math.Abs(tempComp.LineSeg.EndX - tempComp.LineSeg.StartX) > _
                                                        0.03125 Then ' For some reason Windows are recreating wrong segments on the edge of the window.
                                                            LineSegment = tempComp.LineSeg
                                                            Exit For
                                                        End If
                                                    End If
                                            End Select
                                        Next
                                        If Not IsNothing(LineSegment) Then
                                            ' The sloped bar is anchored at the computed X and the
                                            ' opening top.
                                            retGrilleBar = GetLineGrilleBar(X, nOATop, LineSegment.CalculateAngle(), aryVerticalBars(i), tempGlass, tempDOGlass2, tempInternalGlass, JoineryI)
                                        End If
                                    End If
                            End Select

                            If retGrilleBar Is Nothing Then
                                ' The fallback is a straight bar at angle pi/2. It is marked
                                ' Vertical after it is added, by reading back the last list entry.
                                tempBarList.Add(GetLineGrilleBar(X, CSng(Y), CSng(Math.PI / 2), aryVerticalBars(i), tempGlass, tempDOGlass2, tempInternalGlass, JoineryI))
                                tempBarList.Item(tempBarList.Count - 1).GrilleBarType = GrilleBarTypes.Vertical
                            Else
                                tempBarList.Add(retGrilleBar)
                            End If
                        Next i

                    Else
                        ' diamond donn't have any lines
                        ReDim aryDiamondNumWide(0)
                        ' Diamond widths are the left edge, each vertical position, then the right
                        ' edge. Left 0, width 36 and bars at 12 and 24 give 0, 12, 24, 36.
                        aryDiamondNumWide(0) = nOALeft

                        For i = 0 To NumVerticals - 2 ' aryHorizontalYValues is Xarray
                            ReDim Preserve aryDiamondNumWide(i + 1)
                            aryDiamondNumWide(i + 1) = aryVerticalXValues(i)
                        Next

                        ReDim Preserve aryDiamondNumWide(UBound(aryDiamondNumWide) + 1)
                        aryDiamondNumWide(UBound(aryDiamondNumWide)) = nOALeft + nWidth

                    End If
                Else ' no lites on verticals
                    ' Need to add the left glass and the right glass.
                    If Me.JoineryI.PatternType = PatternTypes.Diamond Then
                        ' With one lite wide the diamond still needs its left and right edges.
                        ReDim aryDiamondNumWide(1)
                        aryDiamondNumWide(0) = nOALeft
                        aryDiamondNumWide(1) = nOALeft + nWidth
                    End If
                End If

                ' said say the pattern is diamond and have to do dome diamond glass.
                If Me.JoineryI.PatternType = PatternTypes.Diamond And tempGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
                    ' We know that the array for both the high and wide are set.
                    Dim celly As Integer = UBound(aryDiamondNumWide)
                    ' celly is the number of diagonals drawn in each direction. With 3 lites wide
                    ' and 2 high (upper bounds 3 and 2) there are 3 + 2 - 1 = 4.
                    celly = celly + UBound(aryDiamondNumHigh) - 1
                    Dim endX As Double
                    Dim endY As Double
                    Dim startX As Double
                    Dim startY As Double
                    Dim TempAngle As Single
                    Dim redowidth As Double
                    Dim redoy As Double
                    ' In the first direction, diagonal i starts on the top edge at width point i
                    ' while i is within the width list, then on the right edge. It ends on the
                    ' left edge at height point i, then on the bottom edge. For i = 4 above, it
                    ' runs from the right edge at height point 1 to the bottom at width point 2.
                    For i = 1 To celly
                        If i <= UBound(aryDiamondNumWide) Then
                            startX = aryDiamondNumWide(i)
                            startY = nOATop
                        Else
                            startX = nOALeft + nWidth
                            startY = aryDiamondNumHigh(i - UBound(aryDiamondNumWide))
                        End If
                        If i <= UBound(aryDiamondNumHigh) Then
                            endX = nOALeft
                            endY = aryDiamondNumHigh(i)
                        Else
                            endX = aryDiamondNumWide(i - UBound(aryDiamondNumHigh))
                            endY = nOATop + nHeight
                        End If

                        TempAngle = CSng(GetAngle(startX, startY, endX, endY)) ' calc angle of glass
                        ' 4.1.2 Move the positions of single verticals so that they stay on the diamond
                        ' and don't end at a daylight opening.  The angle, not the coordinates
                        ' should remain unchanged so the correct glass is picked up in OverlayGlass
                        If Me.JoineryI.UseSingleVerticalCut Then
                            tempFloat = CalculateBarCutLength(TempAngle, True)
                            If tempFloat > 0 Then
                                If i <= UBound(aryDiamondNumWide) Then
                                    If startX = nOALeft + nWidth Then
                                        startY = startY + tempFloat
                                    End If
                                End If
                                If i <= UBound(aryDiamondNumHigh) Then
                                    If endY = nOATop + nHeight Then
                                        endY = endY - tempFloat
                                    End If
                                End If
                                TempAngle = CSng(GetAngle(startX, startY, endX, endY))
                            End If
                        End If

                        If tempGlass.GlassShape = WindowTypes.Diamond Then
                            ' A diagonal is passed as its midpoint and angle: start (0,0) and end
                            ' (12,24) give midpoint (6,12). Both branches compute it the same way.
                            redowidth = Math.Abs(startX + (endX - startX) / 2)
                            redoy = Math.Abs(startY + (endY - startY) / 2)
                        Else
                            redowidth = Math.Abs(startX + (endX - startX) / 2)
                            redoy = Math.Abs(startY + (endY - startY) / 2)
                        End If
                        'need to get the diamond glass back to the proper cut length
                        Select Case True
                            Case tempGlass.GlassShape = WindowTypes.Diamond
                                ' For diamond glass, a diagonal starting within 1/16 of the DO's
                                ' right edge has its midpoint X pulled in by half a bar plus 0.01,
                                ' divided by the sine of pi minus the angle.
                                If Math.Abs(startX - (tempGlass.DOStartX + tempGlass.DOWidth)) < 0.0625 Then
                                    redowidth = redowidth - CSng(((barwidth / 2) + 0.01) / Math.Sin(Math.PI - TempAngle))
                                End If
                        End Select
                        ' With SkipDiamondCornerBars, a diagonal whose squared length exactly
                        ' equals the squared opening diagonal, a corner-to-corner run, is not
                        ' drawn. The comparison has no tolerance.
                        If Me.JoineryI.SkipDiamondCornerBars And _
                            (Math.Pow(Math.Abs(startX - endX), 2) + Math.Pow(Math.Abs(startY - endY), 2)) = _
                            (Math.Pow(CDbl(nWidth), 2) + Math.Pow(CDbl(nHeight), 2)) Then
                            Continue For
                        End If
                        tempBarList.Add(GetLineGrilleBar(CSng(redowidth), CSng(redoy), TempAngle, barwidth, tempGlass, tempDOGlass2, tempInternalGlass, JoineryI))
                    Next

                    ' The second direction crosses the first. It starts on the left edge at height
                    ' points taken from the end of the list backwards, then on the top edge. It
                    ' ends on the bottom edge at width point i, then on the right edge.
                    For i = 1 To celly
                        If i <= UBound(aryDiamondNumHigh) Then
                            startX = nOALeft
                            startY = aryDiamondNumHigh(UBound(aryDiamondNumHigh) - i)
                        Else
                            startX = aryDiamondNumWide(i - UBound(aryDiamondNumHigh))
                            startY = nOATop
                        End If

                        If i <= UBound(aryDiamondNumWide) Then
                            endX = aryDiamondNumWide(i)
                            endY = nOATop + nHeight
                        Else
                            endX = nOALeft + nWidth
                            endY = aryDiamondNumHigh(UBound(aryDiamondNumHigh) - (i - UBound(aryDiamondNumWide)))
                        End If
                        TempAngle = CSng(GetAngle(startX, startY, endX, endY)) ' calc angle of glass

                        ' if using a single vertical move with the diamond.  Decide which part of the
                        ' diagonal you are on from the angle
                        If Me.JoineryI.UseSingleVerticalCut Then
                            ' Here the cut length applies to a start on the opening top and to an
                            ' end whose X lies on the right edge. CalculateBarCutLength is called
                            ' with False for this direction.
                            tempFloat = CalculateBarCutLength(TempAngle, False)
                            If tempFloat > 0 Then
                                If i <= UBound(aryDiamondNumHigh) Then
                                    If startY = nOATop Then
                                        startY = startY + tempFloat
                                    End If
                                End If
                                If i <= UBound(aryDiamondNumWide) Then
                                    If endX = nOALeft + nWidth Then
                                        endY = endY - tempFloat
                                    End If
                                End If
                                TempAngle = CSng(GetAngle(startX, startY, endX, endY))
                            End If
                        End If

                        If tempGlass.GlassShape = WindowTypes.Diamond Then
                            redowidth = Math.Abs(startX + (endX - startX) / 2)
                            redoy = Math.Abs(startY + (endY - startY) / 2)
                        Else
                            redowidth = Math.Abs(startX + (endX - startX) / 2)
                            redoy = Math.Abs(startY + (endY - startY) / 2)
                        End If

                        'need to get the diamond glass back to the proper cut length
                        Select Case True
                            Case tempGlass.GlassShape = WindowTypes.Diamond
                                ' Mirror of the first direction: a diagonal starting within 1/16
                                ' of the DO's left edge has its midpoint pushed right by the same
                                ' amount.
                                If Math.Abs(startX - tempGlass.DOStartX) < 0.0625 Then
                                    redowidth = redowidth + CSng(((barwidth / 2) + 0.01) / Math.Sin(Math.PI - TempAngle))
                                End If
                        End Select

                        If Me.JoineryI.SkipDiamondCornerBars And _
                            (Math.Pow(Math.Abs(startX - endX), 2) + Math.Pow(Math.Abs(startY - endY), 2)) = _
                            (Math.Pow(CDbl(nWidth), 2) + Math.Pow(CDbl(nHeight), 2)) Then
                            Continue For
                        End If
                        tempBarList.Add(GetLineGrilleBar(CSng(redowidth), CSng(redoy), TempAngle, barwidth, tempGlass, tempDOGlass2, tempInternalGlass, JoineryI))
                    Next

                    ' For a diamond with a horizontal checkrail, one level bar is added at the
                    ' last diamond height point, using the X midpoint left over from the last
                    ' diagonal. Any exception inside is ignored and no bar is added.
                    If Me.JoineryI.HasCheckrail Then
                        Try
                            TempString = tempGlass.Questions("Checkrail Orientation").CurrentStringValue

                            ' 6.0 Add a transom bar if we are having one.
                            Select Case TempString
                                Case "Horizontal"
                                    tempDouble2 = aryDiamondNumHigh(UBound(aryDiamondNumHigh))
                                    tempBarList.Add(GetLineGrilleBar(CSng(redowidth), CSng(tempDouble2), 0, barwidth, tempGlass, tempDOGlass2, tempInternalGlass, JoineryI))
                            End Select
                        Catch
                        End Try
                    End If
                End If ' is diamond or not.

                ' TDL glass is built from this glass's bars, using the configured offsets from the
                ' glass and from the grille centreline. It must run after every bar for this glass
                ' is in tempBarList.
                If Me.JoineryI.TDLSettings.HasTDLGlass Then
                    tempGlass.GenerateTDLGlass(tempBarList, _
                                            Me.JoineryI.TDLSettings.TDLGlassOffsetfromGlass, _
                                            Me.JoineryI.TDLSettings.TDLGlassOffsetfromCLGrille)
                End If
                ' A second TDL pass with 0.1 offsets runs for lite counting, only when WorkingPath
                ' contains :\test compared without case.
                If Me.JoineryI.LiteCounterSettings.CountTDLLites And _
                    InStr(ZALDETIA.Framework.DataAccessInterface.DataAccess.WorkingPath, ":\test", CompareMethod.Text) > 0 Then
                    ' Here we want to calculate the number of lites for the job based off of the glasss
                    ' We will use the same number values for the interior and exterior but remove it off the insides.
                    tempGlass.GenerateTDLGlass(tempBarList, 0.1, 0.1)
                End If

                ' This glass's bars join the shared list before RemoveInvalidGrilleBars runs, so
                ' that call sees the bars of every glass laid out so far. SetSpecifyValues follows
                ' once the bars exist.
                GrilleBars.AddRange(tempBarList)
                Me.RemoveInvalidGrilleBars(GrilleBars)
                Me.SetSpecifyValues(tempGlass)

                ' The surround bars are added at most once, and only if one of this glass's bars
                ' has its midpoint inside the DO rectangle. SurroundGrillebars is the interior
                ' list into which the exterior and internal segments were merged.
                ApplySegmentSurround = UnitHasSurround(Me.JoineryI)
                If ApplySegmentSurround Then
                    For Each retGrilleBar In tempBarList
                        sidevalue = retGrilleBar.DrawStartX + (retGrilleBar.DrawEndX - retGrilleBar.DrawStartX) / 2
                        HeadValue = retGrilleBar.DrawStartY + (retGrilleBar.DrawEndY - retGrilleBar.DrawStartY) / 2
                        ' The normal vertical bars now in the grillebars list as well as the surround ones.
                        If sidevalue >= tempGlass.DOStartX And _
                                sidevalue <= tempGlass.DOStartX + tempGlass.DOWidth And _
                                HeadValue >= tempGlass.DOStartY And _
                                HeadValue <= tempGlass.DOStartY + tempGlass.DOHeight Then
                            GrilleBars.AddRange(SurroundGrillebars)
                            Exit For
                        End If
                    Next
                End If

                ' set stdnum
                aryStandardNumWide = New Integer(1) {}
                aryStandardNumHigh = New Integer(1) {}
                bvalidNumWide = False
                bvalidNumHigh = False
                bStandard = True

                bFound = GetStandardNum(nWorkingWindowIndex, aryStandardNumWide, aryStandardNumHigh)

                ' FIND OUT IF WE ARE ON STANDARD ARRAY
                For i = 0 To UBound(aryStandardNumWide)
                    If aryStandardNumWide(i) = tempGlass.Questions("Number Wide").CurrentFloatValue Then
                        bvalidNumWide = True
                        Exit For
                    End If
                Next

                For i = 0 To UBound(aryStandardNumHigh)
                    If aryStandardNumHigh(i) = tempGlass.Questions("Number High").CurrentFloatValue Then
                        bvalidNumHigh = True
                        Exit For
                    End If
                Next

                Select Case Me.JoineryI.PatternType
                    Case PatternTypes.Cross
                        ' Find out if the the cross size is equal to the std size
                        tempQuestion = tempGlass.Questions("Grille Bar Spacing")
                        ' A Cross becomes non-standard when its bar spacing differs from
                        ' Standard_Cross_Size by more than 1/128. A missing spacing question
                        ' leaves it standard.
                        If Not tempQuestion Is Nothing AndAlso _
                            Math.Abs(Me.JoineryI.Standard_Cross_Size - tempQuestion.CurrentFloatValue) > 0.0078125 Then
                            bStandard = False
                        End If
                End Select

                ' All three conditions must hold for the Standard question to be answered Yes.
                bStandard = bStandard And bvalidNumWide And bvalidNumHigh

                If bStandard Then
                    ' STANDARD, SET ANSWER
                    tempGlass.Questions("Standard").CurrentAnswer = tempGlass.Questions("Standard").Answers("Yes")
                Else
                    tempGlass.Questions("Standard").CurrentAnswer = tempGlass.Questions("Standard").Answers("No")
                End If

                ' Tolerance for matching the previous bars.
                If (Me.JoineryI.RoundBarXLocationsfromGlass Or Me.JoineryI.RoundBarYLocationsfromGlass) And _
                        CInt(Me.JoineryI.RoundBarLocationsTolerance) = 0 Then
                    tempFloat = 2 * Me.JoineryI.RoundBarLocationsTolerance
                Else
                    tempFloat = barwidth * 0.05
                End If

                bStandard = True
                Dim GlassHeadValue As Double
                Dim GlassSideValue As Double
                If bDrawHorizontalThroughPerimeterBars Then
                    If Me.JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                        ' Equal Spacing is checked against ideal positions computed with the plain
                        ' bar width for every bar. Height 30, three lites and width 1 give
                        ' openings of 28/3 and ideal centres at 9.833 and 20.167. Each ideal
                        ' centre needs a previous bar whose DrawStartY lies strictly within the
                        ' tolerance of it.
                        SpaceBetweenLines = (nHeight - barwidth * (NumHorizontals - 1)) / NumHorizontals ' need to subtract out bar widths.
                    Else
                        SpaceBetweenLines = nHeight / NumHorizontals
                    End If
                    ' cycle through between lines between bars
                    For i = 0 To NumHorizontals - 2
                        If Me.JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                            If i = 0 Then
                                GlassHeadValue = nOATop + SpaceBetweenLines + barwidth / 2
                            Else
                                GlassHeadValue = GlassHeadValue + SpaceBetweenLines + barwidth
                            End If
                        Else
                            If i = 0 Then
                                GlassHeadValue = nOATop + SpaceBetweenLines
                            Else
                                GlassHeadValue = GlassHeadValue + SpaceBetweenLines
                            End If
                        End If

                        bBarFound = False
                        For Each retGrilleBar In PreviousHorizontalGrilleBars
                            If GlassHeadValue + tempFloat > retGrilleBar.DrawStartY And GlassHeadValue - tempFloat < retGrilleBar.DrawStartY Then
                                bBarFound = True
                                Exit For
                            End If
                        Next retGrilleBar

                        ' One ideal position with no nearby previous bar makes the spacing unequal
                        ' and stops the search.
                        If bBarFound = False Then
                            bStandard = bBarFound
                            Exit For
                        End If
                    Next
                End If

                ' Verticals are checked only while the horizontals still passed, with the same
                ' rules applied across the width.
                If bDrawVerticalThroughPerimeterBars And bStandard Then
                    If Me.JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                        SpaceBetweenLines = (nWidth - barwidth * (NumVerticals - 1)) / NumVerticals ' need to subtract out bar widths.
                    Else
                        SpaceBetweenLines = nWidth / NumVerticals
                    End If
                    ' cycle through between lines between bars
                    For i = 0 To NumVerticals - 2
                        If Me.JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                            If i = 0 Then
                                GlassSideValue = nOALeft + SpaceBetweenLines + barwidth / 2
                            Else
                                GlassSideValue = GlassSideValue + SpaceBetweenLines + barwidth
                            End If
                        Else
                            If i = 0 Then
                                GlassSideValue = nOALeft + SpaceBetweenLines
                            Else
                                GlassSideValue = GlassSideValue + SpaceBetweenLines
                            End If
                        End If

                        bBarFound = False
                        For Each retGrilleBar In PreviousVerticalGrilleBars
                            If GlassSideValue + tempFloat > retGrilleBar.DrawStartX And GlassSideValue - tempFloat < retGrilleBar.DrawStartX Then
                                bBarFound = True
                                Exit For
                            End If
                        Next retGrilleBar

                        If bBarFound = False Then
                            bStandard = bBarFound
                            Exit For
                        End If
                    Next
                End If

                ' CStr(bStandard) gives True or False, which selects the answer of that name. The
                ' result stays True when nothing is brought through.
                tempGlass.Questions("Equal Spacing").CurrentAnswer = tempGlass.Questions("Equal Spacing").Answers(CStr(bStandard))
                Me.CalcNumLites(tempGlass)


                'update high, wide, and lites
                If bFound Then
                    ' With Daylight_Opening the standard counts are lites, so lites = wide x high.
                    ' Otherwise they are bar counts and each gains one: 2 by 3 gives 6 in the
                    ' first case and 12 in the second. Each pass of the loop writes the same three
                    ' questions.
                    If Me.JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
                        For i = 0 To UBound(aryStandardNumWide)
                            tempGlass.Questions("Standard Number Wide").CurrentFloatValue = aryStandardNumWide(i)
                            tempGlass.Questions("Standard Number High").CurrentFloatValue = aryStandardNumHigh(i)
                            tempGlass.Questions("Standard Number of Lites").CurrentFloatValue = aryStandardNumWide(i) * aryStandardNumHigh(i)
                        Next
                    Else
                        For i = 0 To UBound(aryStandardNumWide)
                            tempGlass.Questions("Standard Number Wide").CurrentFloatValue = aryStandardNumWide(i)
                            tempGlass.Questions("Standard Number High").CurrentFloatValue = aryStandardNumHigh(i)
                            tempGlass.Questions("Standard Number of Lites").CurrentFloatValue = (aryStandardNumWide(i) + 1) * (aryStandardNumHigh(i) + 1)
                        Next
                    End If
                Else
                    ' With no standard entry for this index, all three standard questions are set
                    ' to 0.
                    tempGlass.Questions("Standard Number Wide").CurrentFloatValue = 0
                    tempGlass.Questions("Standard Number High").CurrentFloatValue = 0
                    tempGlass.Questions("Standard Number of Lites").CurrentFloatValue = 0
                End If

                ' The index advances once per glass, keeping it in step with the pre-pass.
                nWorkingWindowIndex = nWorkingWindowIndex + 1
                Me.ValidateCurrentAnswers(tempGlass)
            Next
        End If

        ' After all glass is laid out, every bar in GrilleBars gets the joinery fill type unless
        ' it is NA. This reads the JoineryI left by the last glass.
        If Me.JoineryI.Filltype <> GrilleBarFillType.NA Then
            For Each retGrilleBar In Me.GrilleBars
                retGrilleBar.FillType = Me.JoineryI.Filltype
            Next
        End If

        ' Visibility is refreshed for every glass, since the answers above may have changed.
        For Each tempGlass In Me.glass
            Me.SetVisibility(tempGlass)
        Next

        ' Restores the glass order changed at the start; both calls read the ReorderGlass flag,
        ' here from the JoineryI left by the last glass.
        If Me.JoineryI.ReorderGlass Then ' Need to put the glass back to its regular order.
            Me.ReorderGlass(True)
        End If


    End Sub 'ApplyLayout
#End Region
End Class

Imports System.Math

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Main Routines"

    Private Sub ApplySunburstPattern(ByRef oGlass As Glass)

        Dim bApplyEL, bSpokesApplied As Boolean 'This is used to denote if Elliptical bars are applicable for a particular shape.
        Dim oRadBar As GrilleBar = Nothing 'temp variable to hold each radius bar here
        Dim oDivSegment As ISegment = Nothing 'Temporary variable. Used to hold the vertical Segment which form the single division
        Dim oQuestion As Question
        Dim oRadSegment As RadiusSegment = Nothing 'This helps hold the Ladder Bars in case a Prairie design was chosen

        'Obtain the values that will be applied to certain properties in the Calculated Values class
        'This particular process may have already been done in other methods but this in no way should affect duplicate chunks of code.
        Dim oCalcVals As ApplyLayoutPropertiesSunburst = Nothing
        oCalcVals = CalculateApplyLayoutProperties(oGlass)

        'Set the horizontal Bars value shared across PatternTypes.
        If Not oGlass.Questions("Horizontal Bars") Is Nothing Then
            oCalcVals.Horizontalbars = oGlass.Questions("Horizontal Bars").CurrentStringValue
        End If
        'Since every sunburst has almost the same calculations we have reverted to default behavior NOT to
        'look at the Bring Vertical Bars Through Question for every sunburst.
        'The default should handle the Cathedral and Radial shapes.
        oCalcVals.VerticalBars = "Left & Right"

        'Apply the correct value of vertical bars that are going to be checked against particular shapes.
        If oCalcVals.GlassShape = WindowTypes.halfround Then
            ' A half round facing left or right keeps vertical bars on that side only. Other
            ' facings keep "Left & Right".
            If oCalcVals.GlassFacing = FacingTypes.Left Then
                oCalcVals.VerticalBars = "Left Only"
            ElseIf oCalcVals.GlassFacing = FacingTypes.Right Then
                oCalcVals.VerticalBars = "Right Only"
            End If
        End If

        Dim intIndex As Integer
        Dim oGB As GrilleBar = Nothing
        '*************************************'
        'START
        'This code checks for the General Surround routine
        'If a surround is present, then the DO changes and therefore all the
        'calculations change.
        'We have to get this done before any calculations for horizontal or vertical bar
        'placement is done since we have to modify the initial glass Dimensions
        '*************************************
        ' defect # 26069
        Dim oJoineryInfo As JoineryInfoSunburst = GetJoineryTypeForPatternSunburst(oGlass)

        'We initialize the GrilleBarList here so everything adds fine in the end and then we clear it as soon as the iteration is flat.
        'We dont do the nothing check because from this point on in the method, grillbar list is initialized here.
        'Not initializing the list here results in nothing reference error in repeated calls since the initialized list
        'still persists if the methood is called more than once.
        oCalcVals.oGBList = New GrilleBarList

        ' Without a surround, the glass DO segments are used. With a surround, this becomes a new
        ' list handed to each DrawSurround call. If it is still empty afterward, no surround glass
        ' is built.
        Dim TotalSegments As SegmentList = oGlass.DOSegments
        Dim CasingList As GrilleBarList = New GrilleBarList

        Dim HasExt As Boolean
        HasExt = UnitHasSurround(oJoineryInfo)
        If HasExt Then '1
            TotalSegments = New SegmentList
            Dim HorzExt As GrilleBarList = Nothing
            Dim HorzInt As GrilleBarList = Nothing
            'Defect 102646
            Dim extSurround As SurroundSettings = oJoineryInfo.ExteriorGrilles.SurroundSettings
            If extSurround.HasSurround Then '2
                ' We are now calculating a DO surrounding the glass by same amount as the Grille_app settings.
                extSurround.SurroundHeadOffsetfromDLO = oJoineryInfo.ExteriorGrilles.CopingOffsetHead
                extSurround.SurroundSideOffsetfromDLO = oJoineryInfo.ExteriorGrilles.CopingOffsetSide
                extSurround.SurroundSillOffsetfromDLO = oJoineryInfo.ExteriorGrilles.CopingOffsetSill
                'Change the copingoffsets to zero since we have already incorporated them into the glass segments.
                oJoineryInfo.ExteriorGrilles.CopingOffsetSill = 0
                oJoineryInfo.ExteriorGrilles.CopingOffsetSide = 0
                oJoineryInfo.ExteriorGrilles.CopingOffsetHead = 0
                Select Case oJoineryInfo.ExteriorGrilles.CopingStartPoint
                    Case DivisionStartPointEnum.Casing_Width
                        'We do not change the DO glass and the rest of the algorithm
                        'will take care to draw Grilles at the casing width point.
                    Case DivisionStartPointEnum.End_of_Coping
                        'Offset the DO segments by the surround width amount so that everything else is relative to this new DO.
                        extSurround.SurroundHeadOffsetfromDLO = extSurround.SurroundHeadOffsetfromDLO + extSurround.SurroundHeadWidth
                        ' End of coping pushes each offset out by its surround width. For example,
                        ' an offset of 0.5 with a width of 1 becomes 1.5.
                        extSurround.SurroundSideOffsetfromDLO = extSurround.SurroundSideOffsetfromDLO + extSurround.SurroundSideWidth
                        extSurround.SurroundSillOffsetfromDLO = extSurround.SurroundSillOffsetfromDLO + extSurround.SurroundSillWidth
                End Select
                HorzExt = DrawSurroundRoutines.DrawSurround(oGlass, _
                    extSurround.SurroundSillOffsetfromDLO, extSurround.SurroundSideOffsetfromDLO, _
                    extSurround.SurroundHeadOffsetfromDLO, _
                    extSurround.SurroundSillWidth, extSurround.SurroundSideWidth, _
                    extSurround.SurroundHeadWidth, _
                    TotalSegments, oJoineryInfo.ExteriorGrilles.CopingStartPoint)
            End If '2
            extSurround = Nothing

            Dim IntSurround As SurroundSettings = oJoineryInfo.InternalGrilles.SurroundSettings
            If IntSurround.HasSurround Then '2
                ' We are now calculating a DO surrounding the glass by same amount as the Grille_app settings.
                IntSurround.SurroundHeadOffsetfromDLO = oJoineryInfo.InternalGrilles.CopingOffsetHead
                IntSurround.SurroundSideOffsetfromDLO = oJoineryInfo.InternalGrilles.CopingOffsetSide
                IntSurround.SurroundSillOffsetfromDLO = oJoineryInfo.InternalGrilles.CopingOffsetSill

                'Also, at this point, for the inside surround it doesnt matter whether we set the casingststpt question
                oJoineryInfo.InternalGrilles.CopingOffsetSill = 0
                oJoineryInfo.InternalGrilles.CopingOffsetSide = 0
                oJoineryInfo.InternalGrilles.CopingOffsetHead = 0

                Select Case oJoineryInfo.InternalGrilles.CopingStartPoint
                    Case DivisionStartPointEnum.Casing_Width
                        ' We do not change the DO glass and the rest of the algorithm
                    Case DivisionStartPointEnum.End_of_Coping
                        ' Offset the DO segments by the surround width amount so that everything else is relative to this new DO.
                        IntSurround.SurroundHeadOffsetfromDLO = IntSurround.SurroundHeadOffsetfromDLO + IntSurround.SurroundHeadWidth
                        IntSurround.SurroundSideOffsetfromDLO = IntSurround.SurroundSideOffsetfromDLO + IntSurround.SurroundSideWidth
                        IntSurround.SurroundSillOffsetfromDLO = IntSurround.SurroundSillOffsetfromDLO + IntSurround.SurroundSillWidth
                End Select

                HorzInt = DrawSurroundRoutines.DrawSurround(oGlass, _
                    IntSurround.SurroundSillOffsetfromDLO, IntSurround.SurroundSideOffsetfromDLO, _
                    IntSurround.SurroundHeadOffsetfromDLO, _
                    IntSurround.SurroundSillWidth, IntSurround.SurroundSideWidth, _
                    IntSurround.SurroundHeadWidth, _
                    TotalSegments, oJoineryInfo.InternalGrilles.CopingStartPoint)

            End If

            IntSurround = Nothing
            'The following code pertains to handling the New Specification Question joinery for Internal grilles
            'Since we are running the surround for the inner surround with casing start pt = endofcoping for the
            'entire inside surround thickness, we need to change the DO for the rest of the algorithms by again
            'sizing the DO segments for the specified amount.
            Dim InteriorGrilleSurroundSettings As SurroundSettings = oJoineryInfo.InteriorGrilles.SurroundSettings
            With InteriorGrilleSurroundSettings
                ' Interior coping offsets are added to the offsets the settings already hold,
                ' while the exterior and internal ones overwrite theirs.
                .SurroundHeadOffsetfromDLO = .SurroundHeadOffsetfromDLO + oJoineryInfo.InteriorGrilles.CopingOffsetHead
                .SurroundSideOffsetfromDLO = .SurroundSideOffsetfromDLO + oJoineryInfo.InteriorGrilles.CopingOffsetSide
                .SurroundSillOffsetfromDLO = .SurroundSillOffsetfromDLO + oJoineryInfo.InteriorGrilles.CopingOffsetSill
            End With
            oJoineryInfo.InteriorGrilles.CopingOffsetSill = 0
            oJoineryInfo.InteriorGrilles.CopingOffsetSide = 0
            oJoineryInfo.InteriorGrilles.CopingOffsetHead = 0

            Select Case oJoineryInfo.InteriorGrilles.CopingStartPoint
                Case DivisionStartPointEnum.Casing_Width
                Case DivisionStartPointEnum.End_of_Coping
                    ' Offset the DO segments by the surround width amount
                    ' So that everything else is relative to this new DO.
                    ' Since we want the entire interior grille to extend to the end of the surround plus the necessary
                    ' specified amount if inside surround exists in sunburst situations, we offset the Do glass at this point
                    ' for the entire surround thickness first so that everything else in the circle pattern gets drawn with the
                    ' adjusted Specified amount.
                    InteriorGrilleSurroundSettings.SurroundHeadOffsetfromDLO = InteriorGrilleSurroundSettings.SurroundHeadOffsetfromDLO + InteriorGrilleSurroundSettings.SurroundHeadWidth
                    InteriorGrilleSurroundSettings.SurroundSideOffsetfromDLO = InteriorGrilleSurroundSettings.SurroundSideOffsetfromDLO + InteriorGrilleSurroundSettings.SurroundSideWidth
                    InteriorGrilleSurroundSettings.SurroundSillOffsetfromDLO = InteriorGrilleSurroundSettings.SurroundSillOffsetfromDLO + InteriorGrilleSurroundSettings.SurroundSillWidth
            End Select
            ' The casing is always drawn at the casing width first. For cut-length interior
            ' grilles it is drawn again with the actual start point, and that result replaces the
            ' first.
            CasingList = DrawSurroundRoutines.DrawSurround(oGlass, InteriorGrilleSurroundSettings.SurroundSillOffsetfromDLO, InteriorGrilleSurroundSettings.SurroundSideOffsetfromDLO, InteriorGrilleSurroundSettings.SurroundHeadOffsetfromDLO, InteriorGrilleSurroundSettings.SurroundSillWidth, InteriorGrilleSurroundSettings.SurroundSideWidth, InteriorGrilleSurroundSettings.SurroundHeadWidth, TotalSegments, DivisionStartPointEnum.Casing_Width)
            '*************************************************************
            If oJoineryInfo.InteriorGrilles.DrawGrilleBars And oJoineryInfo.InteriorGrilles.DrawToCutLength Then
                ' This code is supposed to be implemented when we want to find the cut length glass
                ' so we can get the accurate surround and grilleapp- Specially when there are branches attached.
                CasingList = DrawSurroundRoutines.DrawSurround(oGlass, InteriorGrilleSurroundSettings.SurroundSillOffsetfromDLO, InteriorGrilleSurroundSettings.SurroundSideOffsetfromDLO, InteriorGrilleSurroundSettings.SurroundHeadOffsetfromDLO, InteriorGrilleSurroundSettings.SurroundSillWidth, InteriorGrilleSurroundSettings.SurroundSideWidth, InteriorGrilleSurroundSettings.SurroundHeadWidth, TotalSegments, oJoineryInfo.InteriorGrilles.CopingStartPoint)
            End If

            ' The casing bars are kept but emptied, so CasingList keeps its count and its index
            ' pairing with the surround lists below.
            If Not InteriorGrilleSurroundSettings.HasSurround Then '2
                'Set the surround to nothing
                For Each oCB As GrilleBar In CasingList
                    ' This is a temporary solution for code written below dim code for drawing surround
                    ' needs to be used as such later
                    oCB.GrilleBarSegments.Clear()
                Next
            End If
            InteriorGrilleSurroundSettings = Nothing

            'Add To Surround
            '*************************
            'this works as expected for Sunburst tests , need to implement this for circle as well

            If Not IsNothing(CasingList) Then '2
                ' Segments are copied by matching index, and only when both lists have the same
                ' count. A mismatch silently skips the whole merge.
                If Not IsNothing(HorzExt) AndAlso HorzExt.Count = CasingList.Count Then '3
                    For I As Integer = 0 To HorzExt.Count - 1 '4
                        Dim frmCasingList As GrilleBar = CasingList.Item(I)
                        Dim frmSurround As GrilleBar = HorzExt.Item(I)
                        If Not IsNothing(frmCasingList) AndAlso Not IsNothing(frmSurround) Then '5
                            ' Exterior surround segments are stored as airspace segments, and
                            ' internal surround segments as internal segments.
                            frmCasingList.GrilleBarSegmentsAirSpace.AddRange(frmSurround.GrilleBarSegments)
                        End If '5
                    Next '4
                End If '3

                If Not IsNothing(HorzInt) AndAlso HorzInt.Count = CasingList.Count Then '3
                    For I As Integer = 0 To HorzInt.Count - 1 '4
                        Dim frmCasingList As GrilleBar = CasingList.Item(I)
                        Dim frmSurround As GrilleBar = HorzInt.Item(I)
                        If Not IsNothing(frmCasingList) AndAlso Not IsNothing(frmSurround) Then '5
                            frmCasingList.GrilleBarSegmentsInternal.AddRange(frmSurround.GrilleBarSegments)
                        End If '5
                    Next '4
                End If '3

            End If '2
            If TotalSegments.Count > 0 Then '2
                oCalcVals.oSurroundGlass = New Glass
                ' The overall bounds of the surround segments become the DO of the surround glass.
                ' The other properties are taken from the source glass.
                DrawSurroundRoutines.GetOAValues(TotalSegments, oCalcVals.oSurroundGlass.DOStartX, oCalcVals.oSurroundGlass.DOStartY, oCalcVals.oSurroundGlass.DOWidth, oCalcVals.oSurroundGlass.DOHeight)
                oCalcVals.oSurroundGlass.GlassFacing = oGlass.GlassFacing
                oCalcVals.oSurroundGlass.GlassSegments = oGlass.GlassSegments
                oCalcVals.oSurroundGlass.GlassShape = oGlass.GlassShape
                oCalcVals.oSurroundGlass.Height = oGlass.Height
                oCalcVals.oSurroundGlass.StartX = oGlass.StartX
                oCalcVals.oSurroundGlass.StartY = oGlass.StartY
                oCalcVals.oSurroundGlass.Width = oGlass.Width
                oCalcVals.oSurroundGlass.DOSegments = TotalSegments
            End If '2
        ElseIf oJoineryInfo.InteriorGrilles.DrawToCutLength Then
            ' With no surround, the cut-length interior glass takes the place of the surround
            ' glass.
            GetCutLengthGlass(oGlass, oJoineryInfo.InteriorGrilles)
            oCalcVals.oSurroundGlass = oJoineryInfo.InteriorGrilles.Glass
        End If '1
        '*************************************************************
        If oJoineryInfo.InternalGrilles.BarThickness > 0 And oJoineryInfo.InternalGrilles.DrawToCutLength Then
            GetCutLengthGlass(oGlass, oJoineryInfo.InternalGrilles)
            oCalcVals.oSpacerGlass = oJoineryInfo.InternalGrilles.Glass
        End If

        GetCutLengthGlass(oGlass, oJoineryInfo.ExteriorGrilles)
        GetCutLengthGlass(oGlass, oJoineryInfo.ScallopJoinery.ScallopStruct)
        ' defect 12961 (2 lines)
        If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then 'the inside grilles extends to house bar in such case.
            ' This keeps a hub division count from overriding the NumWide division count used for
            ' the lower rectangle pattern.
            oJoineryInfo.NumberOfHubDivisions = 0
        End If
        '*************************************************************
        '* End
        '*A glass should still be recognized as sunburst if even 1 radius is present AND if it is an opening , as against an outright rectangle.
        oCalcVals.RadCount = 1
        ' A glass with no radius still counts as an opening when it is more than one division
        ' wide.
        If oCalcVals.NumRadius >= 1 Or oCalcVals.NumWide > 1 Then 'so that only openings are drawn with Sunburst.

            ' NumRadius is lowered here so the division counts below are based on one fewer ring.
            ' This step must stay paired with the matching increase further down, or the ladder
            ' indices and the later Apply steps will see a wrong count.
            If oCalcVals.HubType = HubTypes.SmallOpenHub Then oCalcVals.NumRadius -= 1

            If Not oGlass.Questions("Additional Rectangle Options") Is Nothing Then
                If oGlass.Questions("Additional Rectangle Options").Visible AndAlso _
                    InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 _
                    Then
                    ' A visible "Perim" option also lowers the count for the division maths. The
                    ' count is raised back after the bar locations are built.
                    oCalcVals.NumRadius -= 1
                End If
            End If

            Select Case oCalcVals.GlassShape
                Case WindowTypes.sunburst_Straight_Top
                    'This should handle the top half of the circle only
                    'This is now a bit different from the Cathedral Commitee in the sense that there are even division of bars found
                    'in the Sunburst pattern whereas the the cathedral Top Half pattern has Even number of hubs and a greater
                    'number of divisions larger than that number.
                    'Number of Hub Divisions: the number of divisions within the hub .
                    '       An example would be a TransitionCirculartop glass of 5 divisions. So, you will have 4 hub bars.
                    'Number of Divisions: total number of divisions. It includes hubs/vertical bars at the junction between curve and rectangle.
                    'The Number of hub divisions is used for cathedral.
                    If Not oCalcVals.HubType = HubTypes.OpenHub Or oJoineryInfo.TreatOpenHubAsSplit Then
                        ' With a split or non-open hub, a NumRadius of 3 gives 8 divisions, and an
                        ' open hub gives 7. The bar count is one less than the division count.
                        oCalcVals.NumDivs = (oCalcVals.NumRadius * 2) + 2
                    Else
                        oCalcVals.NumDivs = (oCalcVals.NumRadius * 2) + 1
                    End If

                Case WindowTypes.sunburst_Full_Circle, _
                     WindowTypes.sunburst_Full_Circle_Partial, _
                     WindowTypes.sunburst_Full_Circle_Split
                    ' Full circles use one division per ring plus one, with no doubling.
                    oCalcVals.NumDivs = oCalcVals.NumRadius + 1
                Case WindowTypes.sunburst_Straight_Top_Partial, _
                     WindowTypes.sunburst_Straight_Top_Split
                    If Not oCalcVals.HubType = HubTypes.OpenHub Or oJoineryInfo.TreatOpenHubAsSplit Then
                        oCalcVals.NumDivs = oCalcVals.NumRadius * 2 + 2
                    Else
                        oCalcVals.NumDivs = oCalcVals.NumRadius * 2 + 1
                    End If
                Case WindowTypes.sunburst_Rectangle, WindowTypes.sunburst_Rectangle_R_90_
                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        ' CInt rounds halves to the even number, so a NumWide of 2.5 gives 2
                        ' divisions.
                        oCalcVals.NumDivs = CInt(oCalcVals.NumWide)
                    Else
                        If Not oCalcVals.HubType = HubTypes.OpenHub Or oJoineryInfo.TreatOpenHubAsSplit Then
                            oCalcVals.NumDivs = (oCalcVals.NumRadius * 2) + 2
                        Else
                            oCalcVals.NumDivs = (oCalcVals.NumRadius * 2) + 1
                        End If
                    End If
                Case WindowTypes.sunburst_Quarter_Round, WindowTypes.sunburst_Quarter_Round_Partial, WindowTypes.sunburst_Quarter_Round_Split
                    If oCalcVals.HubType = HubTypes.OpenHub Or oJoineryInfo.TreatOpenHubAsSplit Then
                        oCalcVals.NumDivs = oCalcVals.NumRadius * 2 + 1
                    Else
                        oCalcVals.NumDivs = oCalcVals.NumRadius * 2 + 2
                    End If
                    If Not oCalcVals.HubType = HubTypes.OpenHub Or oJoineryInfo.TreatOpenHubAsSplit Then
                        oCalcVals.NumDivs = oCalcVals.NumRadius * 2 + 2
                    Else
                        oCalcVals.NumDivs = oCalcVals.NumRadius * 2 + 1
                    End If
                Case WindowTypes.sunburst_Octagon
                    ' defect 29656, move appropriate settings from JI to CV so we can act on them.
                    ' Moved code from defect 16944 which was here before into SunburstGothic.vb
                Case WindowTypes.sunburst_Elliptical_Rectangle
                    oCalcVals.NumDivs = CInt(oCalcVals.NumWide)
                Case WindowTypes.sunburst_Lower_Rectangle, WindowTypes.sunburst_Full_Circle_B
                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        oCalcVals.NumDivs = CInt(oCalcVals.NumWide)
                    Else
                        oCalcVals.NumDivs = oCalcVals.NumRadius + 1
                    End If
                Case Else
                    oCalcVals.NumDivs = CInt(oCalcVals.NumWide)
            End Select

            ' A positive hub division count replaces every shape-based count above. It was set to
            ' 0 when the lower rectangle pattern is "Yes", so the shape count stands in that case.
            If oJoineryInfo.NumberOfHubDivisions > 0 Then 'We say that if this pattern has number of hub divisions specified , go ahead and respect that value in general. we currently use this for transition circle tops.
                oCalcVals.NumDivs = oJoineryInfo.NumberOfHubDivisions
            End If
            '*************************************************************************************************
            'THE FOLLOWING CODE PERTAINS TO BARXLOC FOR VERTICAL/RADIUS Bars
            '*******************VERTICAL BARS*****************************************************************
            '
            'Vertical bars are set to all radius as opposed to left and right only in certain circumstances.
            'The point to note here is that for a glass with radius facing left and right , it is denoted as
            'vertical bars are across all radius. At this point if a user wants to have such a design but
            'wants spokes on only left or right only then they can do so depending on the radius facing
            'or if they want both left and right radius but only vertical bars on left/right only then they can
            'do so with their selection of vertical bars (left/right) only with the radius left. and right.
            '*************************************************************************************************
            If Not oCalcVals.BVertThrough Then
                ' Specified locations are used only when they exist; otherwise the locations are
                ' calculated.
                If (InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or oJoineryInfo.AlwaysUseCustomSpecify) And Not oCalcVals.SpecifyXLocs Is Nothing Then
                    '*If a glass is set to specify locations or always uses custom specify, then go ahead and use them.
                    oCalcVals.BarXLoc = oCalcVals.SpecifyXLocs
                Else
                    If Not IsNothing(oGlass.Questions("Radius Bar Type")) AndAlso oGlass.Questions("Radius Bar Type").CurrentStringValue = "Elliptical" Then
                        Select Case oCalcVals.GlassShape
                            Case WindowTypes.sunburst_Straight_Top_Split, _
                                 WindowTypes.sunburst_Rectangle_R_90_, _
                                 WindowTypes.sunburst_Quarter_Round_Split
                                bApplyEL = True
                        End Select
                    End If
                    ' And binds tighter than Or here, so this branch runs in three cases: a
                    ' quarter round (split or not) that is narrower than the window is tall; a
                    ' quarter-round split with elliptical radius bars; or any shape that is not a
                    ' quarter round. Every other quarter round goes to the Else branch.
                    If (oCalcVals.GlassShape = WindowTypes.sunburst_Quarter_Round_Split Or oCalcVals.GlassShape = WindowTypes.sunburst_Quarter_Round) And oCalcVals.WindowWidth < window.Height Or _
                        oCalcVals.GlassShape = WindowTypes.sunburst_Quarter_Round_Split And bApplyEL = True Or _
                        oCalcVals.GlassShape <> WindowTypes.sunburst_Quarter_Round_Split And oCalcVals.GlassShape <> WindowTypes.sunburst_Quarter_Round Then
                        Dim dblX As Single
                        Dim dblWidth As Single
                        GetDOWidth(oGlass, window, dblX, dblWidth, oJoineryInfo)
                        ' The span is converted to window-relative X, the same basis as every
                        ' other BarXLoc value.
                        dblX -= window.StartX
                        Dim dblMaxX As Single = dblX + dblWidth
                        ResetArray(oCalcVals.BarXLoc, 0)
                        If oCalcVals.NumDivs > 1 Then
                            Dim dblDivWidth As Double
                            'Vertical bars at the moment are same for both generic as well as radial. In essence radial should not be handled any differently for
                            'the most part until over which the divisions a vertical bar should be applied which is left/right only to as it exists currently.
                            If oCalcVals.HubType = HubTypes.SmallOpenHub And (oCalcVals.GlassShape = WindowTypes.sunburst_Straight_Top Or oCalcVals.GlassShape = WindowTypes.sunburst_Straight_Top_Split) Then
                                Dim ptCenterSmallOpenHub As Point = GetSmallOpenHubBrabeRen(oJoineryInfo, oGlass)
                                Dim ptSmallOpenHubTopQuad As Point = GetSmallOpenHubTopQuadPoint(oJoineryInfo, oGlass)
                                ' NumRadius was already lowered by one for the small open hub, so
                                ' this count is the original ring count.
                                Dim intTotalDivisions As Integer = oCalcVals.NumRadius + 1
                                Dim dblDivHeight As Double
                                ' Only the height below the top quadrant point of the small open
                                ' hub is divided into rings.
                                Dim dblHeightAvailable As Double = oCalcVals.DivHeight - (ptSmallOpenHubTopQuad.Y - window.StartY - oCalcVals.DivStartY)
                                Select Case oJoineryInfo.DivisionType
                                    Case DivisionType.Equal_Divisions : dblDivHeight = dblHeightAvailable / intTotalDivisions
                                    Case DivisionType.Equal_Spaces
                                        dblHeightAvailable -= oCalcVals.BarThickness / 2
                                        ' A span of 20 with 4 divisions and a bar of 1 becomes
                                        ' 19.5 after half a bar is removed. That gives (19.5 - 3)
                                        ' / 4 = 4.125, plus 1, so each ring step is 5.125.
                                        dblDivHeight = (dblHeightAvailable - (intTotalDivisions - 1) * oCalcVals.BarThickness) / intTotalDivisions
                                        dblDivHeight += oCalcVals.BarThickness
                                End Select
                                intIndex = 0
                                Dim dblPrevHeight As Single = ptSmallOpenHubTopQuad.Y
                                For c As Integer = 0 To oCalcVals.NumRadius - 1
                                    Dim dblNextHeight As Single = dblPrevHeight + dblDivHeight
                                    ' Each ring radius is measured from the hub centre to the next
                                    ' ring height, and the X locations come from where that radius
                                    ' meets the glass.
                                    Dim dblRequiredRadius As Single = dblNextHeight - ptCenterSmallOpenHub.Y
                                    Dim sngArrX() As Single = GetRadiusXLocs(oGlass, oJoineryInfo, dblRequiredRadius)

                                    If Not IsNothing(sngArrX) AndAlso sngArrX.Length > 0 Then
                                        For j As Integer = 0 To sngArrX.Length - 1
                                            If oCalcVals.BarXLoc.Length <= intIndex Then ResetArray(oCalcVals.BarXLoc, intIndex)
                                            oCalcVals.BarXLoc(intIndex) = sngArrX(j)
                                            intIndex += 1
                                        Next
                                    End If
                                    dblPrevHeight = dblNextHeight
                                Next
                            Else
                                Select Case oJoineryInfo.DivisionType
                                    Case DivisionType.Equal_Spaces
                                        ' Equal spaces make every glass gap the same size after
                                        ' the bar widths are removed. A span of 40 with 4
                                        ' divisions and a bar of 1 gives gaps of (40 - 3) / 4 =
                                        ' 9.25 and bar centres at 9.75, 20 and 30.25.
                                        dblDivWidth = (dblMaxX - dblX - _
                                        (oCalcVals.NumDivs - 1) * (oCalcVals.BarThickness)) / oCalcVals.NumDivs
                                        If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                        ElseIf (oCalcVals.HubType = HubTypes.SolidHub Or oCalcVals.HubType = HubTypes.SplitHubWithSolidHub) And oJoineryInfo.SolidhubSettings.SolidHubEqualDO = True Then
                                            Dim dbl_EffectiveWidth As Single

                                            Select Case oCalcVals.GlassShape
                                                Case WindowTypes.sunburst_Full_Circle, WindowTypes.halfround, WindowTypes.sunburst_Lower_Rectangle, WindowTypes.sunburst_Full_Circle_Partial, WindowTypes.sunburst_Full_Circle_Split, WindowTypes.sunburst_Full_Circle_B
                                                    ' This is half the chord of the solid hub circle at
                                                    ' the given offset below its center: Sqrt(r² - d²).
                                                    ' With a radius of 5 and an offset plus HeightO of
                                                    ' 3, it gives 4. Non-full-circle shapes use the full
                                                    ' chord, 8. If the offset is larger than the radius,
                                                    ' Sqrt returns NaN, and every location computed from
                                                    ' it becomes NaN.
                                                    dbl_EffectiveWidth = Sqrt(oJoineryInfo.SolidhubSettings.SolidHubRadius ^ 2 - (oJoineryInfo.SolidhubSettings.SolidHubOffsetFromDO + oCalcVals.HeightO) ^ 2)
                                                Case Else
                                                    dbl_EffectiveWidth = Sqrt(oJoineryInfo.SolidhubSettings.SolidHubRadius ^ 2 - (oJoineryInfo.SolidhubSettings.SolidHubOffsetFromDO + oCalcVals.HeightO) ^ 2) * 2
                                            End Select

                                            ' The hub chord and only NumDivs - 2 bar widths are
                                            ' taken from the span. With a span of 40, a chord of
                                            ' 8, 4 divisions and a bar thickness of 1, each gap is
                                            ' (40 - 8 - 2) / 4 = 7.5.
                                            dblDivWidth = ((dblMaxX - dblX) - dbl_EffectiveWidth - (oCalcVals.NumDivs - 2) * (oCalcVals.BarThickness)) / oCalcVals.NumDivs
                                            'Logic for the radial apply.
                                            Select Case oCalcVals.GlassFacing
                                                Case FacingTypes.Left

                                                Case FacingTypes.Right
                                                    ' When the glass faces right, the hub sits at the
                                                    ' left start of the span, so the divisions begin
                                                    ' after the chord width. When it faces left, the
                                                    ' start point stays where it is.
                                                    dblX = dblX + dbl_EffectiveWidth
                                                Case Else

                                            End Select
                                        End If

                                        ' The first bar centre is one gap plus half a bar in from
                                        ' the start. Each later bar is one gap plus a full bar
                                        ' thickness further on, which gives NumDivs - 1 bars in
                                        ' total.
                                        oCalcVals.BarXLoc(0) = dblX + dblDivWidth + oCalcVals.BarThickness / 2
                                        For intIndex = 1 To oCalcVals.NumDivs - 2
                                            ResetArray(oCalcVals.BarXLoc, intIndex)
                                            oCalcVals.BarXLoc(intIndex) = oCalcVals.BarXLoc(intIndex - 1) + _
                                            dblDivWidth + oCalcVals.BarThickness
                                        Next

                                        'Equal division is middle bar so handling the center of glass here.
                                        'Added the solid hub DO width condition if DO is true then donot bring
                                        'the mid bar "Solid Hub Height" up since already has solid hub
                                        If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue <> "Yes" Then
                                            If (oCalcVals.HubType = HubTypes.SolidHub Or oCalcVals.HubType = HubTypes.SplitHubWithSolidHub) And oJoineryInfo.SolidhubSettings.SolidHubEqualDO = True Then
                                                Select Case oCalcVals.GlassShape
                                                    Case WindowTypes.sunburst_Full_Circle, _
                                                         WindowTypes.halfround, _
                                                         WindowTypes.sunburst_Lower_Rectangle, _
                                                         WindowTypes.sunburst_Full_Circle_Partial, _
                                                         WindowTypes.sunburst_Full_Circle_Split, _
                                                         WindowTypes.sunburst_Full_Circle_B

                                                    Case WindowTypes.sunburst_Quarter_Round_Partial
                                                        ' Every bar whose centre falls within the hub radius
                                                        ' plus one bar thickness of the glass centre line is
                                                        ' moved onto that centre line. With the centre at
                                                        ' 20, a radius of 5 and a bar of 1, bars strictly
                                                        ' between 14 and 26 collapse to 20.
                                                        Dim dblXLoc As Single = oGlass.DOStartX + oGlass.DOWidth / 2 - window.StartX
                                                        Dim dblXLeft As Single = dblXLoc - oJoineryInfo.SolidhubSettings.SolidHubRadius - oCalcVals.BarThickness
                                                        Dim dblXRight As Single = dblXLoc + oJoineryInfo.SolidhubSettings.SolidHubRadius + oCalcVals.BarThickness
                                                        For I As Integer = 0 To UBound(oCalcVals.BarXLoc)
                                                            If oCalcVals.BarXLoc(I) > dblXLeft And oCalcVals.BarXLoc(I) < dblXRight Then
                                                                oCalcVals.BarXLoc(I) = dblXLoc
                                                            End If
                                                        Next
                                                    Case Else
                                                        ' Only the middle entry is moved, to the centre of
                                                        ' the window width. CInt rounds halves to the even
                                                        ' number: a UBound of 5 picks index 2, and a UBound
                                                        ' of 7 picks index 4.
                                                        oCalcVals.BarXLoc(CInt(UBound(oCalcVals.BarXLoc) / 2)) = oCalcVals.WindowWidth / 2
                                                End Select
                                            End If
                                        End If
                                    Case DivisionType.Equal_Divisions
                                        ' Equal divisions split the span between bar centrelines
                                        ' and ignore bar thickness. A span of 40 with 4 divisions
                                        ' gives bars at 10, 20 and 30.
                                        dblDivWidth = (dblMaxX - dblX) / oCalcVals.NumDivs
                                        oCalcVals.BarXLoc(0) = dblX + dblDivWidth
                                        For intIndex = 1 To oCalcVals.NumDivs - 2
                                            ResetArray(oCalcVals.BarXLoc, intIndex)
                                            oCalcVals.BarXLoc(intIndex) = oCalcVals.BarXLoc(intIndex - 1) + _
                                                                          dblDivWidth
                                        Next

                                End Select
                            End If

                        End If
                    Else
                        ' In this branch BarXLoc holds vertical positions measured from DivStartY,
                        ' not X positions. Height takes the place of width in the same
                        ' equal-spaces and equal-divisions formulas.
                        ResetArray(oCalcVals.BarXLoc, 0)
                        If oCalcVals.NumDivs > 1 Then
                            Dim dblDivHeight As Double
                            Select Case oJoineryInfo.DivisionType
                                Case DivisionType.Equal_Spaces
                                    dblDivHeight = (oCalcVals.DivHeight - (oCalcVals.NumDivs - 1) * (oCalcVals.BarThickness)) / oCalcVals.NumDivs
                                    oCalcVals.BarXLoc(0) = oCalcVals.DivStartY + dblDivHeight + oCalcVals.BarThickness / 2
                                    For intIndex = 1 To oCalcVals.NumDivs - 2
                                        ResetArray(oCalcVals.BarXLoc, intIndex)
                                        oCalcVals.BarXLoc(intIndex) = oCalcVals.BarXLoc(intIndex - 1) + _
                                                            dblDivHeight + oCalcVals.BarThickness
                                    Next
                                Case DivisionType.Equal_Divisions
                                    dblDivHeight = oCalcVals.DivHeight / oCalcVals.NumDivs
                                    oCalcVals.BarXLoc(0) = oCalcVals.DivStartY + dblDivHeight
                                    For intIndex = 1 To oCalcVals.NumDivs - 2
                                        ResetArray(oCalcVals.BarXLoc, intIndex)
                                        oCalcVals.BarXLoc(intIndex) = oCalcVals.BarXLoc(intIndex - 1) + _
                                                            dblDivHeight
                                    Next
                            End Select

                        End If
                    End If

                    'This code forces an open hub at the top (where the stacked glasses are).
                    'It only check the left arch (small open hub).This code applies to arch and arch_r.
                    If oCalcVals.HubType = HubTypes.SmallOpenHub Then
                        ' The small open hub locations are appended after the computed ones, and
                        ' they are not in order until the sort below.
                        Dim sngOutsideArcOffset_at_Side1() As Single = GetSmallOpenHubXLocs(oJoineryInfo, oGlass)
                        If Not sngOutsideArcOffset_at_Side1 Is Nothing Then
                            For intIndex = 0 To UBound(sngOutsideArcOffset_at_Side1)
                                ReDim Preserve oCalcVals.BarXLoc(UBound(oCalcVals.BarXLoc) + 1)
                                oCalcVals.BarXLoc(UBound(oCalcVals.BarXLoc)) = sngOutsideArcOffset_at_Side1(intIndex)
                            Next
                        End If
                    End If
                    ' Prairie, and the Always setting below, replace every computed location with
                    ' the specified ones, including the small open hub locations just appended.
                    ' This happens only when specified locations exist.
                    If oJoineryInfo.PatternTypeInfo = PatternType.Prairie Then
                        'If a prairie design is chosen, make it always use custom specify which generally exist in the XML.
                        'If there are no custom specifies, it should default by using algorithms which is what takes place earlier in the code.
                        If Not oCalcVals.SpecifyXLocs Is Nothing Then oCalcVals.BarXLoc = oCalcVals.SpecifyXLocs
                    End If
                    If oJoineryInfo.SpecifyHubWidth = SpecifyHubOptions.Always Then
                        If Not oCalcVals.SpecifyXLocs Is Nothing Then oCalcVals.BarXLoc = oCalcVals.SpecifyXLocs
                    End If
                    '**************************************** vertical bars end****************************************************
                End If
            ElseIf oCalcVals.CheckHorz And oCalcVals.BHorzThrough Then 'CheckHorz checks appropriate source question for horizontal bars through.
                Dim oPrevGB As GrilleBarList
                ' "Custom Aligned" takes its positions from earlier points rather than from
                ' earlier grille bars.
                If oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned" Then
                    oPrevGB = GetPreviousPoints(oGlass)
                Else
                    oPrevGB = GetPreviousHorizontalGrilleBars(oGlass, oJoineryInfo)
                End If
                ResetArray(oCalcVals.BarXLoc, 0)
                intIndex = 0
                For Each oGB In oPrevGB
                    If oGB.GrilleBarType = GrilleBarTypes.Radius_bar Then
                        oCalcVals.PrevRadiusBars.Add(oGB)
                    Else
                        ' Only full-circle and full-circle-partial shapes take positions from
                        ' earlier horizontal bars. Radius bars are still collected for every
                        ' shape.
                        Select Case oCalcVals.GlassShape
                            Case WindowTypes.sunburst_Full_Circle
                            Case WindowTypes.sunburst_Full_Circle_Partial
                            Case Else
                                Continue For
                        End Select
                        ResetArray(oCalcVals.BarXLoc, intIndex)
                        If oCalcVals.GlassFacing = FacingTypes.Left Then
                            ' For glass facing left, the position is mirrored across the window
                            ' height. With a height of 48, a bar 12 below the window top gives 36.
                            oCalcVals.BarXLoc(intIndex) = window.Height - _
                                                   (oGB.DrawStartY - window.StartY)
                        Else
                            oCalcVals.BarXLoc(intIndex) = oGB.DrawStartY - window.StartY
                        End If

                        intIndex += 1
                    End If
                Next
                ' For a lower rectangle, the positions come from the start X of the earlier radius
                ' bars, replacing any set above.
                Select Case oCalcVals.GlassShape
                    Case WindowTypes.sunburst_Lower_Rectangle
                        intIndex = 0
                        For Each oRadBar In oCalcVals.PrevRadiusBars
                            ResetArray(oCalcVals.BarXLoc, intIndex)
                            oCalcVals.BarXLoc(intIndex) = oRadBar.DrawStartX - window.StartX
                            intIndex += 1
                        Next
                End Select
            Else
                Dim oPrevGB As GrilleBarList
                If oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned" Then
                    oPrevGB = GetPreviousPoints(oGlass)
                Else
                    oPrevGB = GetPreviousVerticalGrilleBars(oGlass, oJoineryInfo)
                End If

                ResetArray(oCalcVals.BarXLoc, 0)
                Dim intIndexNoDivs As Integer = 0
                For Each oGB In oPrevGB
                    ResetArray(oCalcVals.BarXLoc, intIndexNoDivs)
                    oCalcVals.BarXLoc(intIndexNoDivs) = oGB.DrawStartX - window.StartX
                    intIndexNoDivs += 1
                Next

            End If

            ' This restores the count lowered before the division maths. The ladder index
            ' calculation below depends on the full count.
            If oCalcVals.HubType = HubTypes.SmallOpenHub Then oCalcVals.NumRadius += 1
            If Not oGlass.Questions("Additional Rectangle Options") Is Nothing Then
                If oGlass.Questions("Additional Rectangle Options").Visible AndAlso _
                    InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 _
                    Then
                    oCalcVals.NumRadius += 1
                End If
            End If
            '*NOTE: DO NOT Alter this code pertaining to BarXLoc from above piece of code / if u do, qa tests will fail.
            If UBound(oCalcVals.BarXLoc) >= 0 Then '1

                If oJoineryInfo.RoundBarXLocationsfromGlass AndAlso oJoineryInfo.RoundBarLocationsTolerance <> 0 Then
                    Dim sngTolerance As Single = oJoineryInfo.RoundBarLocationsTolerance
                    Dim sngDivisions() As Single
                    Dim I As Integer
                    ' n bar positions make n + 1 gaps: from the glass start to the first bar,
                    ' between each pair of bars, and from the last bar to the glass end. Bars at
                    ' 10 and 20 on a glass running from 0 to 30 give gaps of 10, 10 and 10.
                    ReDim sngDivisions(UBound(oCalcVals.BarXLoc) + 1)
                    For I = 0 To UBound(oCalcVals.BarXLoc)
                        If I = 0 Then
                            sngDivisions(I) = oCalcVals.BarXLoc(I) - oGlass.StartX
                        Else
                            sngDivisions(I) = oCalcVals.BarXLoc(I) - oCalcVals.BarXLoc(I - 1)
                        End If
                        If I = UBound(oCalcVals.BarXLoc) Then
                            sngDivisions(I + 1) = (oGlass.StartX + oGlass.Width) - oCalcVals.BarXLoc(I)
                        End If
                    Next
                    'sngTemp keeps a running tab to add to the last division
                    Dim sngTemp As Single = 0
                    For I = 1 To UBound(sngDivisions) - 1
                        ' Each inner gap is rounded to a whole multiple of the tolerance, and the
                        ' part removed is added to sngTemp. With a tolerance of 0.125, a gap of
                        ' 3.30 gives 3.30 / 0.125 = 26.4, which CLng rounds to 26, so the gap
                        ' becomes 3.25 and 0.05 goes into sngTemp. CLng rounds halves to the even
                        ' number, so the amount added can be negative. The tolerance must be
                        ' non-zero, because a zero divisor gives an infinite value that CLng
                        ' cannot convert.
                        sngTemp += (sngDivisions(I) - CLng(sngDivisions(I) / sngTolerance) * sngTolerance)
                        sngDivisions(I) = CLng(sngDivisions(I) / sngTolerance) * sngTolerance
                    Next
                    ' The first and last gaps are skipped by the rounding loop. They each take
                    ' half of the amount removed, so the total still spans the glass width and
                    ' every inner bar lands on the tolerance grid. For example, a total of 0.1
                    ' adds 0.05 to each edge gap.
                    sngDivisions(0) += sngTemp / 2
                    sngDivisions(UBound(sngDivisions)) += sngTemp / 2
                    'Now all divisions to a common tolerance level
                    For I = 0 To UBound(oCalcVals.BarXLoc)
                        If I = 0 Then
                            oCalcVals.BarXLoc(I) = oGlass.StartX + sngDivisions(I)
                        Else
                            oCalcVals.BarXLoc(I) = oCalcVals.BarXLoc(I - 1) + sngDivisions(I)
                        End If
                    Next
                End If
                'Add the rectangle bars at the edge ONLY in one instance. This instance is shown below. Windowtype is the general division type.
                If window.WindowType = WindowTypes.Rectangle And oCalcVals.GlassShape <> WindowTypes.Rectangle Then
                    '*If any bars are being used at the custom specified location then the edge one will automatically be 0 since the algorithm kicks in here accordingly. Dont add those bars
                    If ((InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0) Or (oJoineryInfo.AlwaysUseCustomSpecify = True)) And Not oCalcVals.SpecifyXLocs Is Nothing Then
                    Else
                        If Not oGlass.Questions("Additional Rectangle Options") Is Nothing Then
                            If InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 Then

                                ' The two perimeter bars are inset from both edges of the division
                                ' area by the outside radius offset.
                                ReDim Preserve oCalcVals.BarXLoc(UBound(oCalcVals.BarXLoc) + 2)
                                oCalcVals.BarXLoc(UBound(oCalcVals.BarXLoc) - 1) = oCalcVals.DivStartX + oJoineryInfo.RectangleAppliedasSunburst_OutsideRadiusOffset_at_Side
                                oCalcVals.BarXLoc(UBound(oCalcVals.BarXLoc)) = oCalcVals.DivStartX + oCalcVals.DivWidth - oJoineryInfo.RectangleAppliedasSunburst_OutsideRadiusOffset_at_Side
                            End If
                        End If
                    End If
                End If
                ' Hub locations and perimeter bars are appended to the end of the array, so it is
                ' sorted before the ladder indices pick positions by rank.
                Array.Sort(oCalcVals.BarXLoc)
                ' The ladders sit NumRadius - 1 positions in from each end. With NumRadius 3 and 8
                ' locations (UBound 7), the left ladder uses index 2 and the right ladder uses
                ' index 5. An index outside the array falls back to 0.
                oCalcVals.iLeftLadderBar = oCalcVals.NumRadius - 1
                oCalcVals.iRightLadderBar = UBound(oCalcVals.BarXLoc) - (oCalcVals.NumRadius - 1) ' defect #12966
                If oCalcVals.iLeftLadderBar < 0 Or _
                    oCalcVals.iLeftLadderBar > UBound(oCalcVals.BarXLoc) Then
                    oCalcVals.iLeftLadderBar = 0
                End If
                If oCalcVals.iRightLadderBar < 0 Or _
                    oCalcVals.iRightLadderBar > UBound(oCalcVals.BarXLoc) Then
                    oCalcVals.iRightLadderBar = 0
                End If
                If oJoineryInfo.PatternTypeInfo = PatternType.Prairie Or _
                    oJoineryInfo.PatternTypeInfo = PatternType.Ladder Then
                    ' The left ladder runs along the left edge of its bar and the right ladder
                    ' along the right edge of its bar, each spanning the full window height.
                    oCalcVals.LeftLadder = New LineSegment( _
                                window.StartX + oCalcVals.BarXLoc(oCalcVals.iLeftLadderBar) - (Grilleapp.BarThickness / 2), _
                                window.StartY, _
                                window.StartX + oCalcVals.BarXLoc(oCalcVals.iLeftLadderBar) - (Grilleapp.BarThickness / 2), _
                                window.StartY + window.Height)
                    ' A half round facing right has no left ladder, and one facing left has no
                    ' right ladder.
                    If oCalcVals.GlassShape = WindowTypes.halfround And _
                    oCalcVals.GlassFacing = FacingTypes.Right Then
                        oCalcVals.LeftLadder = Nothing
                    End If
                    oCalcVals.RightLadder = New LineSegment( _
                                window.StartX + oCalcVals.BarXLoc(oCalcVals.iRightLadderBar) + (Grilleapp.BarThickness / 2), _
                                window.StartY, _
                                window.StartX + oCalcVals.BarXLoc(oCalcVals.iRightLadderBar) + (Grilleapp.BarThickness / 2), _
                                window.StartY + window.Height)
                    If oCalcVals.GlassShape = WindowTypes.halfround And _
                        oCalcVals.GlassFacing = FacingTypes.Left Then
                        oCalcVals.RightLadder = Nothing
                    End If
                End If
            End If '1
        End If

        'The above if affectively takes care of handling all vertical bars on the glass . Nothing else should change.
        '**************************************************************************************************************************
        ApplyHorizontalBars(oGlass, oCalcVals)
        ApplyVerticalRadiusBars(oGlass, oCalcVals)
        'Must be called after applying Radius Bars
        ApplyHubType(oGlass, oCalcVals)
        ApplySpokeBars(oGlass, oCalcVals)
        ApplyScallopBars(oGlass, oCalcVals)
        'Now check the spoke configuration question, if the question says "no spokes", dont apply any spokes.
        bSpokesApplied = True
        ' When the question is missing, spokes are included.
        oQuestion = oGlass.Questions("Spoke Configuration")
        If Not IsNothing(oQuestion) Then
            If oQuestion.CurrentStringValue = "No Spokes" Then
                bSpokesApplied = False
            End If
        End If
        ' The list is rebuilt in a fixed order: vertical, horizontal, radius, then scallops and
        ' spokes in the configured order, and hubs last. If the order matches neither case, no
        ' scallops or spokes are added.
        oCalcVals.oGBList.Clear()
        oCalcVals.oGBList.AddRange(oCalcVals.VerticalBarList)
        oCalcVals.oGBList.AddRange(oCalcVals.HorizontalBarList)
        oCalcVals.oGBList.AddRange(oCalcVals.RadiusBarList)
        'The order of scallop vs spoke should only mean a change in the order of the list if there are multiple scallops and spokes.
        'Right now the design is , if there are spokes AND scallops, then the scallop goes over the spoke. If there are no spokes, or no scallops, the
        'order doesnt matter.
        Select Case oJoineryInfo.ScallopJoinery.order
            Case BarOrder.ScallopThenSpoke
                oCalcVals.oGBList.AddRange(oCalcVals.ScallopBarList)
                If bSpokesApplied Then oCalcVals.oGBList.AddRange(oCalcVals.SpokeBarList)

            Case BarOrder.SpokeThenScallop
                If bSpokesApplied Then oCalcVals.oGBList.AddRange(oCalcVals.SpokeBarList)
                oCalcVals.oGBList.AddRange(oCalcVals.ScallopBarList)
        End Select

        oCalcVals.oGBList.AddRange(oCalcVals.HubBarList)
        ApplySpringlineBars(oGlass, oCalcVals)
        If oJoineryInfo.TDLSettings.HasTDLGlass Then
            ' defect 13560
            ' defect #27232
            Dim oGlasses As ArrayList = oGlass.GenerateTDLGlass(oCalcVals.oGBList, oJoineryInfo.TDLSettings.TDLGlassOffsetfromGlass, oJoineryInfo.TDLSettings.TDLGlassOffsetfromCLGrille)

        End If
        GrilleBars.AddRange(oCalcVals.oGBList)

        'Make sure that all the 'out of bounds' grillebars have been removed.
        RemoveInvalidGrilleBars(GrilleBars)

        SetSpecifyValues(oGlass)

        HasExt = UnitHasSurround(oJoineryInfo)
        ' The casing bars are added once, and only if some bar has its midpoint inside the DO
        ' rectangle. A bar from (0,0) to (10,4) has its midpoint at (5,2). If no bar qualifies,
        ' the casing bars are never added.
        If HasExt Then
            For Each oGB In GrilleBars
                Dim xval As Single = oGB.DrawStartX + (oGB.DrawEndX - oGB.DrawStartX) / 2
                Dim yval As Single = oGB.DrawStartY + (oGB.DrawEndY - oGB.DrawStartY) / 2
                If xval >= oGlass.DOStartX And xval <= oGlass.DOStartX + oGlass.DOWidth _
                    AndAlso _
                    yval >= oGlass.DOStartY And yval <= oGlass.DOStartY + oGlass.DOHeight _
                    Then
                    GrilleBars.AddRange(CasingList)
                    Exit Sub
                End If
            Next
        End If
    End Sub

#End Region

End Class

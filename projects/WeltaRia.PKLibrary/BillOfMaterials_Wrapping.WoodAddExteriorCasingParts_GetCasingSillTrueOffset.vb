' Computes the vertical "true offset" of a window or door's exterior casing sill as a Single, for
' use when exterior casing parts are added to a bill of materials. The result comes from the
' window's type flags, the unit answers read from the window, and the Casing-Jambs-Trim answers
' read from its parent wrapping. One of two series branches supplies a base value from fixed
' constant tables keyed by sill type, operation, jamb depth, model or product line. In the second
' branch, a bevel correction taken from the casing sill bevel and projection helpers is then added
' on top. Any other series returns 0.
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports [Interface]
Imports ZALDETIA.BusinessLogic
Imports WeltaRia.PKLibrary.SharedLibrary
Imports ClassLibrary
Imports DataAccess
Imports WeltaRia.Interface
Imports WeltaRia
Imports WeltaRia.Infrastructure.Logging
Imports WeltaRia.Interface.DataGrid
Imports TormeVex

Partial Public Class BillOfMaterials_Wrapping
    Inherits WeltaRia.VSAPKLibrary
    ''' <summary>
    ''' Fixed offsets are assigned and then adjusted by small additions, so the order of steps
    ''' inside each branch matters. strCasingProfile is used directly only in the first branch's
    ''' profile filter. All five string inputs are passed on to the bevel and projection helpers in
    ''' the second branch.
    ''' </summary>
    Private Function WoodAddExteriorCasingParts_GetCasingSillTrueOffset(ByVal strCasingProfile As String, ByVal strBackBandProfile As String, ByVal strWhichCasingPart As String, ByVal strOrientation As String, ByRef oWindow As AWindow) As Single
        ' Starts at zero, so any path that assigns nothing (an unknown series, an unlisted sill or
        ' an unlisted depth) returns 0.
        Dim sngTrueOffset As Single = 0.0
        Dim bolIsDoubleHung As Boolean
        ' All type flags are computed up front whether or not the chosen branch uses them, so each
        ' CC_ helper runs on every call.
        bolIsDoubleHung = CC_IsDoubleHung(oWindow)
        Dim bolIsSingleHung As Boolean
        bolIsSingleHung = CC_IsSingleHung(oWindow)
        Dim bolIsDoubleSingleHungStudio As Boolean
        bolIsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oWindow)
        Dim bolIsDoubleHungBay As Boolean
        bolIsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        Dim bolIsSingleHungBay As Boolean
        bolIsSingleHungBay = CC_IsSingleHungBay(oWindow)
        Dim bolIsDoubleSlider As Boolean
        bolIsDoubleSlider = CC_IsDoubleSlider(oWindow)
        Dim bolIsTripleSlider As Boolean
        bolIsTripleSlider = CC_IsTripleSlider(oWindow)
        Dim bolIsSingleSliding As Boolean
        bolIsSingleSliding = CC_IsSingleSliding(oWindow)
        Dim bolIsDoubleSliding As Boolean
        bolIsDoubleSliding = CC_IsDoubleSliding(oWindow)
        Dim bolIsTripleSliding As Boolean
        bolIsTripleSliding = CC_IsTripleSliding(oWindow)
        Dim bolIsQuadSliding As Boolean
        bolIsQuadSliding = CC_IsQuadSliding(oWindow)
        Dim bolIsDoubleSingleHungTransom As Boolean
        bolIsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oWindow)
        Dim bolIsSwingingDoorTransom As Boolean
        bolIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
        Dim bolIsSlidingDoorTransom As Boolean
        bolIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
        Dim bolIsInswingFrenchCasement As Boolean
        bolIsInswingFrenchCasement = CC_IsInswingFrenchCasement(oWindow)
        Dim bolIsInswingCasement As Boolean
        bolIsInswingCasement = CC_IsInswingCasement(oWindow)
        Dim bolIsExteriorDoor As Boolean
        bolIsExteriorDoor = CC_IsExteriorDoor(oWindow)
        Dim bolIsDirectSet As Boolean
        bolIsDirectSet = CC_IsDirectSet(oWindow)
        Dim bolIsRadiusHead As Boolean
        bolIsRadiusHead = CC_IsRadiusHead(oWindow)
        Dim bolIsComplementaryProducts As Boolean
        bolIsComplementaryProducts = CC_IsComplementaryProducts(oWindow)

        Dim strFrameType As String
        ' Unit-level answers come from the window itself, while the sill, jamb and nosing answers
        ' further down come from oWindow.ParentWrapping's Casing-Jambs-Trim group.
        strFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type")
        Dim strFrameStyle As String
        strFrameStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style")

        Dim strSideliteOperation As String
        strSideliteOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation")
        Dim strModel As String
        strModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim strOperation As String
        strOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")

        Dim strFrameThickness As String
        strFrameThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness")
        Dim strProductLine As String
        ' The product tree name selects the Select Case in the second series branch, and a name
        ' not listed there leaves the base offset at 0.
        strProductLine = CustomString("ReturnProductTreeName", Nothing, oWindow)
        Dim strProfile As String
        ' The prefixed unit profile is only tested with StartsWith when choosing the 0.078 nosing
        ' increment.
        strProfile = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oWindow)

        Dim strWoodSillNosing As String

        strWoodSillNosing = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing")
        Dim strDoorSill As String
        strDoorSill = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
        Dim strJambDepth As String
        strJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")

        Dim sngDepth, sngFrameThickness As Single
        ' Jamb depth is held both as the raw string (matched exactly in the wood sill tables) and
        ' as a number (compared against thresholds in the first branch).
        sngDepth = CommonConstants.Frac2Num(strJambDepth)
        ' Begins equal to the jamb depth, not to the Frame Thickness answer, and may be reduced by
        ' 0.3125 below for the flush interior look.
        sngFrameThickness = sngDepth

        Dim bolIsWindowWithFloorSill As Boolean
        bolIsWindowWithFloorSill = CC_IsWindowWithFloorSill(oWindow)

        Dim strFloorSillOnBottommostWindows As String
        ' This answer replaces the door sill, operation and frame thickness when the window
        ' carries a floor sill.
        strFloorSillOnBottommostWindows = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)")

        ' The first series takes this branch for non-complementary units, and for exterior doors
        ' and swinging door transoms even when complementary; complementary units of that series
        ' that are neither fall to the ElseIf instead.
        If oWindow.SeriesName = "VistaLuxe Collection" And (Not (bolIsComplementaryProducts) Or bolIsExteriorDoor Or bolIsSwingingDoorTransom) Then

            ' Within the first series, only doors and windows with a floor sill get an offset;
            ' every other unit returns 0, and no bevel correction is added in this branch.
            If bolIsExteriorDoor Or bolIsWindowWithFloorSill Then

                If bolIsWindowWithFloorSill Then

                    ' The floor sill answer stands in for the door sill, so it must match the sill
                    ' strings tested below, and any answer beginning "Match Aluminum" is collapsed
                    ' to plain "Aluminum".
                    strDoorSill = strFloorSillOnBottommostWindows
                    If strFloorSillOnBottommostWindows.StartsWith("Match Aluminum") Then
                        strDoorSill = "Aluminum"
                    End If

                    ' Operation and frame thickness are taken from substrings of the floor sill
                    ' answer; if neither substring is present, the unit's own answers stay in
                    ' place.
                    If strFloorSillOnBottommostWindows.Contains("Inswing") Then
                        strOperation = "Inswing"
                    ElseIf (strFloorSillOnBottommostWindows.Contains("Outswing")) Then
                        strOperation = "Outswing"
                    End If

                    If strFloorSillOnBottommostWindows.Contains("1 3/4""") Then
                        strFrameThickness = "1 3/4"""
                    ElseIf (strFloorSillOnBottommostWindows.Contains("2 1/4""")) Then
                        strFrameThickness = "2 1/4"""
                    End If

                    ' A floor sill matched to complementary products switches the lookup to the
                    ' complementary thresholds and offsets below.
                    If CC_IsVistaLuxeFloorSillToMatchComplementary(CType(oWindow, Window)) Then
                        bolIsComplementaryProducts = True
                    End If
                End If


                ' An inswing unit whose sidelite is a fixed direct set is priced as outswing, so
                ' it skips the dimension banding and takes the outswing aluminum constant.
                If strOperation = "Inswing" And strSideliteOperation = "Fixed - Direct Set" Then
                    strOperation = "Outswing"
                End If

                Dim strDoorSillFlushInterior As String
                strDoorSillFlushInterior = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Flush Interior Look")
                'if door, sill continues to the inside of the unit .3125 is . so we will subtract this value from the true offset value
                If (strDoorSillFlushInterior = "Yes") Then
                    sngFrameThickness = sngFrameThickness - 0.3125
                End If


                ' Exactly one of these three flags is set, and only for inswing units; for
                ' outswing or other operations all three stay False and only the outswing
                ' constants can apply.
                Dim strDimension1 As Boolean = False
                Dim strDimension2 As Boolean = False
                Dim strDimension3 As Boolean = False
                If strOperation = "Inswing" Then
                    If bolIsComplementaryProducts Then
                        If strFrameThickness = "2 1/8""" Or strFrameThickness = "2 1/4""" Then
                            ' Complementary units band on the unflushed jamb depth, so the flush
                            ' interior reduction has no effect on them; for example, a depth of
                            ' 6.5 with a "2 1/4" thickness is not < 6.3125 but is < 7.3125, so it
                            ' takes dimension 2.
                            Select Case sngDepth
                                Case Is < 6.3125
                                    strDimension1 = True
                                Case Is < 7.3125
                                    strDimension2 = True
                                Case Else
                                    strDimension3 = True
                            End Select
                        Else
                            Select Case sngDepth
                                Case Is < 5.8125
                                    strDimension1 = True
                                Case Is < 6.8125
                                    strDimension2 = True
                                Case Else
                                    strDimension3 = True
                            End Select
                        End If
                    Else
                        If strFrameThickness = "2 1/8""" Or strFrameThickness = "2 1/4""" Then
                            ' Non-complementary units band on the flush-adjusted value; for
                            ' example, a numeric jamb depth of 6.5625 with flush interior gives
                            ' 6.25, which is not < 5.9375 but is < 6.9375 for a "2 1/4" frame, so
                            ' it falls in dimension 2 (-0.414 for a non-Accent aluminum sill).
                            Select Case sngFrameThickness
                                Case Is < 5.9375
                                    strDimension1 = True
                                Case Is < 6.9375
                                    strDimension2 = True
                                Case Else
                                    strDimension3 = True
                            End Select
                        Else
                            Select Case sngFrameThickness
                                Case Is < 5.5625
                                    strDimension1 = True
                                Case Is < 6.5625
                                    strDimension2 = True
                                Case Else
                                    strDimension3 = True
                            End Select
                        End If
                    End If
                End If

                ' The ADA sills and No Sill take fixed values regardless of operation; any
                ' unlisted sill leaves the offset at 0.
                If strDoorSill = "No Sill" Then
                    sngTrueOffset = 0
                ElseIf strDoorSill = "ADA-compliant w/ Thermal Break" Then
                    sngTrueOffset = -0.5
                ElseIf strDoorSill = "ADA-compliant w/o Thermal Break" Then
                    sngTrueOffset = -0.25
                ElseIf strDoorSill = "Aluminum" Then
                    ' Aluminum offsets differ by complementary status, operation, band and frame
                    ' style; a complementary unit with an operation that is neither inswing nor
                    ' outswing keeps 0.
                    If bolIsComplementaryProducts Then
                        If strOperation = "Inswing" Then
                            If strDimension1 Then
                                sngTrueOffset = -0.649
                            ElseIf strDimension2 Then
                                sngTrueOffset = -0.563
                            ElseIf strDimension3 Then
                                sngTrueOffset = -0.476
                            End If
                        ElseIf strOperation = "Outswing" Then
                            sngTrueOffset = -0.447
                        End If
                    Else
                        If strOperation = "Inswing" Then
                            ' Frame styles containing either Accent substring use their own
                            ' slightly smaller offsets than the default style for both inswing and
                            ' outswing.
                            If strFrameStyle.Contains("Accent Plus") Or strFrameStyle.Contains("Accent 2.0") Then
                                If strDimension1 Then
                                    sngTrueOffset = -0.468
                                ElseIf strDimension2 Then
                                    sngTrueOffset = -0.381
                                ElseIf strDimension3 Then
                                    sngTrueOffset = -0.294
                                End If
                            Else
                                If strDimension1 Then
                                    sngTrueOffset = -0.5
                                ElseIf strDimension2 Then
                                    sngTrueOffset = -0.414
                                ElseIf strDimension3 Then
                                    sngTrueOffset = -0.326
                                End If
                            End If
                        ElseIf strOperation = "Outswing" Then
                            If strFrameStyle.Contains("Accent Plus") Or strFrameStyle.Contains("Accent 2.0") Then
                                sngTrueOffset = -0.495
                            Else
                                sngTrueOffset = -0.528
                            End If
                        End If
                    End If
                End If


                ' Only the three listed casing profiles keep the computed offset; every other
                ' profile resets it to 0, which discards all the sill work above.
                Select Case strCasingProfile
                    Case "BU825", "BU940", "BU941"

                    Case Else
                        sngTrueOffset = 0
                End Select

            End If

        ElseIf oWindow.SeriesName = "Ultra Series" Or
            (oWindow.SeriesName = "VistaLuxe Collection" And
             bolIsComplementaryProducts) Or oWindow.SeriesName = "Heritage Series" Then
            ' The second branch covers the other two series and complementary units of the first
            ' series; the base comes from the product line, and the bevel correction below is
            ' added whatever the line.
            Select Case strProductLine

                Case "Folding Door", "Folding Window"
                    ' The first value stands only for the Heritage Series, since the other two
                    ' cases overwrite it with -1.297.
                    sngTrueOffset = -1.28125
                    If oWindow.SeriesName = "Ultra Series" Or
                        (oWindow.SeriesName = "VistaLuxe Collection" And
                         bolIsComplementaryProducts) Then
                        sngTrueOffset = -1.297
                    End If
                    ' A recessed sill cancels the folding base entirely, but the bevel correction
                    ' is still added afterwards.
                    If strDoorSill.Contains("Recessed") Then sngTrueOffset = 0

                Case "Sliding Door"
                    sngTrueOffset = -0.1875

                Case "Pivot Door"
                    ' Pivot doors list no aluminum or wood sill, so those keep the initial 0.
                    Select Case strDoorSill
                        Case "ADA-compliant w/ Thermal Break"
                            sngTrueOffset = -0.5
                        Case "ADA-compliant w/o Thermal Break"
                            sngTrueOffset = -0.25
                        Case "No Sill", ""
                            sngTrueOffset = 0
                    End Select

                Case "Exterior Swinging Door", "Commercial Swinging Door"
                    ' ADA sills and No Sill are checked before operation, so they give the same
                    ' value for inswing and outswing doors.
                    If strDoorSill = "No Sill" Then
                        sngTrueOffset = 0
                    ElseIf strDoorSill = "ADA-compliant w/ Thermal Break" Then
                        sngTrueOffset = -0.5
                    ElseIf strDoorSill = "ADA-compliant w/o Thermal Break" Then
                        sngTrueOffset = -0.25
                    ElseIf strOperation = "Inswing" Then
                        If strDoorSill = "Aluminum" Then
                            sngTrueOffset = -1.28125
                            If oWindow.SeriesName = "Ultra Series" Or
                                (oWindow.SeriesName = "VistaLuxe Collection" And
                                 bolIsComplementaryProducts) Then
                                sngTrueOffset = -1.297
                            End If
                        ElseIf strDoorSill = "Adjustable Wood Cap" Then
                            ' The jamb depth string must match one of these exact fraction texts,
                            ' including the inch mark, or the offset stays 0; the magnitude
                            ' shrinks as the jamb deepens, from -0.583 at the shallowest listed
                            ' depth to -0.37 at the deepest.
                            Select Case strJambDepth
                                Case "4 9/16"""
                                    sngTrueOffset = -0.583
                                Case "5 9/16"""
                                    sngTrueOffset = -0.495
                                Case "6 9/16"""
                                    sngTrueOffset = -0.408
                                Case "6 11/16"""
                                    sngTrueOffset = -0.397
                                Case "6 13/16"""
                                    sngTrueOffset = -0.386
                                Case "7"""
                                    sngTrueOffset = -0.37
                            End Select
                        ElseIf strDoorSill.StartsWith("Mahogany") Or strDoorSill.StartsWith("Oak") _
                            Or strDoorSill = "Custom Species Wood Sill" Then
                            ' Solid wood sills use the same depth keys as the wood cap, but each
                            ' value is roughly 0.62 more negative.
                            Select Case strJambDepth
                                Case "4 9/16"""
                                    sngTrueOffset = -1.205
                                Case "5 9/16"""
                                    sngTrueOffset = -1.119
                                Case "6 9/16"""
                                    sngTrueOffset = -1.033
                                Case "6 11/16"""
                                    sngTrueOffset = -1.023
                                Case "6 13/16"""
                                    sngTrueOffset = -1.012
                                Case "7"""
                                    sngTrueOffset = -0.996
                            End Select
                        End If
                        'Outswing
                    ElseIf strOperation = "Outswing" Then
                        ' Any sill name beginning with "Aluminum", "Mahogany" or "Oak", or the
                        ' custom species sill, shares one outswing base; other sills keep 0.
                        If strDoorSill.StartsWith("Aluminum") Or strDoorSill.StartsWith("Mahogany") _
                            Or strDoorSill.StartsWith("Oak") Or strDoorSill = "Custom Species Wood Sill" Then
                            sngTrueOffset = -0.65
                            ' Low profile aluminum raises the base, so -0.65 + 0.21875 gives
                            ' -0.43125.
                            If strDoorSill = "Aluminum Low Profile" Then
                                sngTrueOffset += 0.21875
                            End If
                        End If
                    End If

                Case "Sliding Door Transom", "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "French Casement", "Casement Bow", "Casement Bay", "Double Hung", _
                    "Single Hung", "Double/Single Hung Studio", "Double/Single Hung Transom", _
                    "Double Hung Studio", "Single Hung Studio", _
                    "Double Hung Bay", "Single Hung Bay", "Single Sliding Window", _
                    "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window", "Swinging Door Transom"
                    ' In this path the offset is built from zero by additions, so the
                    ' Traditional/Sterling deduction and the nosing increments stack; Heritage
                    ' instead picks one absolute value.
                    If oWindow.SeriesName = "Ultra Series" Or
                        (oWindow.SeriesName = "VistaLuxe Collection" And
                         bolIsComplementaryProducts) Then

                        sngTrueOffset = 0
                        ' For example, a Traditional double hung with a standard nosing gets 0 -
                        ' 0.015625 + 0.109 = 0.093375.
                        If (strModel.Contains("Traditional") Or strModel.Contains("Sterling")) And (bolIsDoubleHung Or
                                                                                                    bolIsSingleHung Or
                                                                                                    bolIsDoubleSingleHungStudio Or
                                                                                                    bolIsDoubleHungBay Or
                                                                                                    bolIsSingleHungBay) Then
                            sngTrueOffset -= 0.015625
                        End If

                        ' VB And binds tighter than Or here, so the four sliding window types
                        ' qualify regardless of model, while the hung and slider types qualify
                        ' only for Traditional or Sterling models.
                        If strWoodSillNosing = "3 1/2"" Sill Nosing (BU893/BU894)" Then
                            If ((strModel.Contains("Traditional") Or strModel.Contains("Sterling")) And (bolIsDoubleHung Or bolIsSingleHung Or bolIsDoubleSlider Or bolIsTripleSlider Or bolIsDoubleSingleHungStudio Or bolIsDoubleHungBay Or bolIsSingleHungBay) Or bolIsSingleSliding Or bolIsDoubleSliding Or bolIsTripleSliding Or bolIsQuadSliding) Then
                                sngTrueOffset += 0.03125
                            End If
                        ElseIf strWoodSillNosing = "Custom Sill Nosing" Then

                            ' The custom nosing correction is applied only when the group and
                            ' questions exist, the profile question is visible with a non-empty
                            ' answer, the width is positive and the UD offset is not negative;
                            ' otherwise the offset is left unchanged.
                            Dim cgSillNosing As QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                            If cgSillNosing IsNot Nothing Then
                                Dim questionCustomSillNosingProfile As Question = cgSillNosing.Questions("Custom Sill Nosing Profile#")
                                If (questionCustomSillNosingProfile IsNot Nothing AndAlso questionCustomSillNosingProfile.Visible _
                                    AndAlso questionCustomSillNosingProfile.CurrentStringValue.Length > 0) Then
                                    Dim questionSillNosingWidthAt0 As Question = cgSillNosing.Questions("Custom Sill Nosing Profile Width at 0"" Projection")
                                    Dim questionSillNosingUDOffset As Question = cgSillNosing.Questions("Custom Sill Nosing Profile UD Offset")
                                    If (questionSillNosingWidthAt0 IsNot Nothing AndAlso questionSillNosingUDOffset IsNot Nothing AndAlso questionSillNosingWidthAt0.CurrentFloatValue > 0 AndAlso questionSillNosingUDOffset.CurrentFloatValue >= 0) Then
                                        ' Adds the UD offset minus the width at zero projection;
                                        ' for example, a UD offset of 0.25 and a width of 0.75
                                        ' subtract 0.5.
                                        sngTrueOffset += (questionSillNosingUDOffset.CurrentFloatValue - questionSillNosingWidthAt0.CurrentFloatValue)
                                    End If
                                End If
                            End If
                        Else
                            ' Same grouping as the standard nosing test above, but the default
                            ' nosing adds a larger 0.109 for those units.
                            If ((strModel.Contains("Traditional") Or strModel.Contains("Sterling")) And (bolIsDoubleHung Or bolIsSingleHung Or bolIsDoubleSlider Or bolIsTripleSlider Or bolIsDoubleSingleHungStudio Or bolIsDoubleHungBay Or bolIsSingleHungBay) Or bolIsSingleSliding Or bolIsDoubleSliding Or bolIsTripleSliding Or bolIsQuadSliding) Then
                                sngTrueOffset += 0.109
                            ElseIf (strModel.Contains("Magnum") And (bolIsDoubleHung Or bolIsSingleHung Or bolIsDoubleSingleHungStudio) Or strProfile.StartsWith("UCDS") Or strProfile.StartsWith("UMDSS") Or strProfile.StartsWith("URMDSS") Or strProfile.StartsWith("USPSS") Or strProfile.StartsWith("URSPSS")) Then
                                sngTrueOffset += 0.078
                            Else
                                sngTrueOffset += 0.062
                            End If
                        End If

                    ElseIf oWindow.SeriesName = "Heritage Series" Then
                        ' The first matching test wins, so inswing casements override every model
                        ' check, and the Majesta direct set transom test must stay ahead of the
                        ' general Magnum/Majesta transom test, which must stay ahead of the plain
                        ' model tests.
                        If (bolIsInswingFrenchCasement Or bolIsInswingCasement) Then
                            sngTrueOffset = -0.773
                        ElseIf (bolIsDoubleSingleHungTransom And (strModel.Contains("Majesta") And strFrameType = "Direct Set")) Then
                            sngTrueOffset = -0.90625
                        ElseIf (bolIsDoubleSingleHungTransom And (strModel.Contains("Magnum") Or strModel.Contains("Majesta"))) Then
                            sngTrueOffset = -0.625
                        ElseIf (strModel.Contains("Magnum")) Then
                            sngTrueOffset = -0.951
                        ElseIf (strModel.Contains("Majesta")) Then
                            sngTrueOffset = -0.68
                        ElseIf ((bolIsSwingingDoorTransom And strOperation.Contains("Outswing")) Or bolIsSlidingDoorTransom) Then
                            sngTrueOffset = -0.65625
                        ElseIf ((bolIsSwingingDoorTransom And strOperation.Contains("Inswing")) Or bolIsDoubleSingleHungTransom) And (bolIsRadiusHead Or bolIsDirectSet) Then
                            sngTrueOffset = -0.875
                        ElseIf (bolIsSwingingDoorTransom And strOperation.Contains("Inswing")) Or bolIsDoubleSingleHungTransom Then
                            sngTrueOffset = -0.76
                        ElseIf (strModel.Contains("Old World")) Then
                            sngTrueOffset = -0.943
                        ElseIf (bolIsDoubleHung Or bolIsSingleHung Or bolIsDoubleSingleHungStudio Or bolIsDoubleSlider Or bolIsTripleSlider Or bolIsDoubleHungBay Or bolIsSingleHungBay) Then
                            sngTrueOffset = -0.875
                        Else
                            sngTrueOffset = -0.65625
                        End If
                    End If

            End Select

            ' Both helpers get the same casing inputs; a non-positive bevel or projection leaves
            ' the base offset untouched.
            Dim sngCasingBevel As Single = WoodAddExteriorCasingParts_GetCasingSillBevel(strCasingProfile, strBackBandProfile, strWhichCasingPart, oWindow)
            Dim sngCasingProjection As Single = WoodAddExteriorCasingParts_GetCasingProjection(strCasingProfile, strBackBandProfile, strWhichCasingPart, strOrientation, oWindow)
            If sngCasingProjection > 0.0 And sngCasingBevel > 0.0 Then
                ' sin(b) / sin(90 - b) equals tan(b), so this adds projection × tan(bevel),
                ' rounded away from zero to 0.001; for example, a 15 degree bevel with a
                ' projection of 1 adds 0.268.
                sngTrueOffset += MathHelpers.Round(Math.Sin(MathHelpers.ConvertDegreesToRadians(sngCasingBevel)) * sngCasingProjection / Math.Sin(MathHelpers.ConvertDegreesToRadians(90 - sngCasingBevel)), 0.001, GeneralMath.RoundDirection.AwayFromZero)
            End If
        End If

        ' A Single sum of decimal constants, so values such as 0.093375 carry binary rounding of
        ' single precision.
        Return sngTrueOffset
    End Function
End Class

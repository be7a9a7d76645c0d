' Decides whether four casing and jamb questions are shown for a group of mulled units, each in
' its own private Sub. Each validator reads answers from the group's units through
' CSSharedFunctions, and most also read wrapping-level Casing-Jambs-Trim answers from SourceWrap.
' It then sets the question's Visible flag or hides one of its answers, and ends by passing the
' question to ValidateCurrentQuestion. The validators only turn visibility on or hide answers;
' they never switch a question back off. Validate_ModernTrimExtensionJamb reads the Stool Prep
' answer on the wrapping, and Validate_MatchAllJambDepths reads the JambDepth question's current
' visibility, so each sees whatever those hold when it is called.
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Makes StoolPrep visible when the group's unit type qualifies, the series is not the one
    ''' excluded at the outer check, and the units' kinds, shapes, jamb settings and hardware pass
    ''' the per-series rules below; otherwise Visible is left untouched. oSMG.WIDs must hold at
    ''' least one unit, because index 0 is read without a guard.
    ''' </summary>
    Private Sub Validate_StoolPrepQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef StoolPrep As Question)

        ' A missing question returns before ValidateCurrentQuestion, so nothing is validated for
        ' it.
        If StoolPrep Is Nothing Then Exit Sub
        Const ParadigmCategory As String = "Performance"
        Const ParadigmQuestion As String = "Performance"

        Dim strPerformance As String
        ' Performance, unit type, model and piece are taken from the first unit only and stand for
        ' the whole group.
        strPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), ParadigmCategory, ParadigmQuestion, True, "")

        Dim strUnitType As String
        strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type", True, "")
        Dim strModel As String
        strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Model", True, "")
        Dim strPiece As String
        strPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Which Piece", True, "")

        Dim blnMainVisible As Boolean = False

        Dim bJambsOnly As Boolean = False

        ' Extension-jamb component parts ordered as a complete set pass the unit-type gate below,
        ' even though their unit type is none of the four listed values.
        If CSSharedFunctions.CC_IsComponentPartsExtensionJambs(oSMG.WIDs(0)) And strPiece = "Complete Set" Then bJambsOnly = True

        If strUnitType = "Complete Unit" OrElse strUnitType = "Mull Kit" OrElse strUnitType = "Frame Only" OrElse strUnitType = "Parts Only" OrElse bJambsOnly Then

            ' For the series tested here every rule is skipped, and the question keeps whatever
            ' visibility it arrived with.
            If Not strSeries = "Advantage Series" Then
                'STOOL PREP QUESTION:
                'SDC Wrapping only, must have Barrel Casing, Contemporary Interior Flush Look, OR Contemporary/Craftsman 
                'Interior Perimeter Trim not set to None.  Else frame the opening.
                'AND it must be casements, awnings, french, c/a pic, c/a transom, hungs, d/s hung studio, d/s hung transom,
                'doubles, triples, single sliders, doubles, triples or quad sliders, swinging door transom, sliding door transom, 
                'fullcircles, ovals, bows, bays or tilt and turns or venting picture windows, framed from the front
                '(inside measure).

                Dim isAwning As Boolean
                Dim isCasement As Boolean
                Dim isFrench As Boolean
                Dim isCAPicture As Boolean
                Dim isCATrans As Boolean
                Dim isDoubleHung As Boolean
                Dim isDoubleHungSingleStudio As Boolean
                Dim isDoubleHungSingleTransom As Boolean
                Dim isDoubleSlider As Boolean
                Dim isTripleSlider As Boolean
                Dim isSingleSlider As Boolean
                Dim isDoubleSliding As Boolean
                Dim isTripleSliding As Boolean
                Dim isQuadSliding As Boolean
                Dim isExtDoor As Boolean
                Dim isSwingingTrans As Boolean
                Dim isSlidingTrans As Boolean
                Dim isFolding As Boolean
                Dim isSlidingDoor As Boolean
                Dim isCircleOval As Boolean
                Dim isBow As Boolean
                Dim isTiltTurn As Boolean
                Dim isSingleHung As Boolean
                Dim isSpecialityPart As Boolean
                Dim isFrontInstall As Boolean
                Dim isVistaLuxe As Boolean

                Dim isCorner As Boolean

                Dim fracvJambDepth As Double
                Dim fracvJambBase As Double

                ' Every kind flag starts False and is only ever set True in the loop, so each one
                ' means at least one unit in the group is of that kind; isFrontInstall works the
                ' other way, starting True and only ever being cleared.
                isAwning = False
                isCasement = False
                isFrench = False
                isCAPicture = False
                isCATrans = False
                isDoubleHung = False
                isDoubleHungSingleStudio = False
                isDoubleHungSingleTransom = False
                isDoubleSlider = False
                isTripleSlider = False
                isSingleSlider = False
                isDoubleSliding = False
                isTripleSliding = False
                isQuadSliding = False
                isExtDoor = False
                isSwingingTrans = False
                isSlidingTrans = False
                isFolding = False
                isSlidingDoor = False
                isCircleOval = False
                isSpecialityPart = False
                isBow = False
                isCorner = False
                isTiltTurn = False
                isSingleHung = False
                fracvJambDepth = 0
                fracvJambBase = 0
                isFrontInstall = True
                isVistaLuxe = False

                Dim strTiltTurnConstruction As String = ""

                ' The kind checks are independent Ifs rather than a chain, so a single unit can
                ' set several flags at once.
                For i As Integer = 0 To oSMG.WIDs.Count - 1
                    If CSSharedFunctions.CC_IsCasement(oSMG.WIDs(i)) Then
                        isCasement = True
                    End If
                    If CSSharedFunctions.CC_IsAwning(oSMG.WIDs(i)) Then
                        isAwning = True
                    End If
                    If CSSharedFunctions.CC_IsFrenchCasement(oSMG.WIDs(i)) Then
                        isFrench = True
                    End If
                    If CSSharedFunctions.CC_IsCasementAwningPicture(oSMG.WIDs(i)) Then
                        isCAPicture = True
                    End If
                    If CSSharedFunctions.CC_IsCasementAwningTransom(oSMG.WIDs(i)) Then
                        isCATrans = True
                    End If
                    If CSSharedFunctions.CC_IsDoubleHung(oSMG.WIDs(i)) Then
                        isDoubleHung = True
                    End If
                    If CSSharedFunctions.CC_IsSingleHung(oSMG.WIDs(i)) Then
                        isSingleHung = True
                    End If
                    If CSSharedFunctions.CC_IsDoubleSingleHungStudio(oSMG.WIDs(i)) Then
                        isDoubleHungSingleStudio = True
                    End If
                    If CSSharedFunctions.CC_IsDoubleSingleHungTransom(oSMG.WIDs(i)) Then
                        isDoubleHungSingleTransom = True
                    End If
                    If CSSharedFunctions.CC_IsDoubleSlider(oSMG.WIDs(i)) Then
                        isDoubleSlider = True
                    End If
                    If CSSharedFunctions.CC_IsTripleSlider(oSMG.WIDs(i)) Then
                        isTripleSlider = True
                    End If
                    If CSSharedFunctions.CC_IsSingleSliding(oSMG.WIDs(i)) Then
                        isSingleSlider = True
                    End If
                    If CSSharedFunctions.CC_IsDoubleSliding(oSMG.WIDs(i)) Then
                        isDoubleSliding = True
                    End If
                    If CSSharedFunctions.CC_IsTripleSliding(oSMG.WIDs(i)) Then
                        isTripleSliding = True
                    End If
                    If CSSharedFunctions.CC_IsQuadSliding(oSMG.WIDs(i)) Then
                        isQuadSliding = True
                    End If
                    If CSSharedFunctions.CC_IsExteriorDoor(oSMG.WIDs(i)) Then
                        isExtDoor = True
                    End If
                    If CSSharedFunctions.CC_IsFoldingDoorOrWindow(oSMG.WIDs(i)) Then
                        isFolding = True
                    End If
                    If CSSharedFunctions.CC_IsSwingingDoorTransom(oSMG.WIDs(i)) Then
                        isSwingingTrans = True
                    End If
                    If CSSharedFunctions.CC_IsSlidingDoor(oSMG.WIDs(i)) Then
                        isSlidingDoor = True
                    End If
                    If CSSharedFunctions.CC_IsSlidingDoorTransom(oSMG.WIDs(i)) Then
                        isSlidingTrans = True
                    End If
                    If CSSharedFunctions.CC_IsFullCircleOval(oSMG.WIDs(i)) Then
                        isCircleOval = True
                    End If
                    If CSSharedFunctions.CC_IsBowBay(oSMG.WIDs(i)) Then
                        isBow = True
                    End If
                    If CSSharedFunctions.CC_IsVistaLuxe(oSMG.WIDs(i)) Then
                        isVistaLuxe = True
                    End If
                    If CSSharedFunctions.CC_IsTiltTurn(oSMG.WIDs(i)) Then
                        isTiltTurn = True
                        ' With several tilt-turn units, strTiltTurnConstruction keeps the last
                        ' one's value, while isSpecialityPart stays True if any of them is a
                        ' finished frame; the tilt-turn branch after the loop uses both.
                        strTiltTurnConstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Construction Type", True, "")
                        If strTiltTurnConstruction = "Finished Frame" Then isSpecialityPart = True
                    End If
                    If oSMG.WIDs(i).Shape = WindowTypes.Corner Or oSMG.WIDs(i).Shape = WindowTypes.Octagon Or oSMG.WIDs(i).Shape = WindowTypes.Triangle Then
                        isCorner = True
                    End If

                    Dim strJambDepth As String
                    ' These two wrapping-level answers do not depend on i, so every pass reads the
                    ' same jamb depth and base; a blank answer leaves the value at 0.
                    strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")

                    Dim strJambBase As String
                    strJambBase = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False, "")

                    If strJambDepth <> "" Then fracvJambDepth = Frac2Num(strJambDepth)

                    If strJambBase <> "" Then fracvJambBase = Frac2Num(strJambBase)

                    Dim bRect As Boolean = CSSharedFunctions.CC_IsRectangle(oSMG.WIDs(i))

                    Dim strCF_Operation As String
                    strCF_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Operation", False, "")

                    ' Because the flags are cumulative, this fires when any unit seen so far is a
                    ' hung transom, or is a swinging-door transom while the current unit's
                    ' operation is Inswing, and the current unit is not rectangular.
                    If (isDoubleHungSingleTransom Or (isSwingingTrans And strCF_Operation = "Inswing")) And bRect = False Then isFrontInstall = False
                    ' Casement-type units whose jamb depth equals the jamb base are not framed
                    ' from the front; for example, depth and base both parsing to 4.5 clear the
                    ' flag, while depth 6 against base 4.5 keeps it.
                    If (isCasement Or isCAPicture Or isCATrans) And fracvJambDepth = fracvJambBase Then isFrontInstall = False
                    If isVistaLuxe Then isFrontInstall = False

                    Dim strHardware As String

                    strHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Hardware-Accessories", "Window Hardware", True, "")

                    ' Any unit whose window hardware contains the matched text clears front
                    ' install for the whole group, since the flag is never set back to True.
                    If strHardware.Contains("Marvel") Then
                        isFrontInstall = False
                    End If
                Next

                ' Two exclusive branches: the ordinary series use unit-kind rules, while the three
                ' series named here rely only on jamb depth differing from jamb base. The ElseIf
                ' condition is the exact complement, so every series reaching this point takes one
                ' branch.
                If Not strSeries = "Latitude Series" And Not strSeries = "Windquest Series" And Not strSeries = "Forgent Series" Then
                    ' Corner, octagon or triangle shapes, exterior doors, folding units and
                    ' sliding doors anywhere in the group rule the question out for the ordinary
                    ' series.
                    If Not isCorner And Not isExtDoor And Not isFolding And Not isSlidingDoor Then
                        ' And binds tighter than Or, so isFrontInstall qualifies only the five
                        ' casement-family flags taken together, the hung transom and the
                        ' swinging-door transom. Hung, slider and sliding units qualify on their
                        ' own, and a sliding-door transom qualifies unless the series is the one
                        ' named.
                        If (isAwning Or isCasement Or isFrench Or isCAPicture Or isCATrans) And isFrontInstall Or isDoubleHung _
                                Or isSingleHung Or isDoubleHungSingleStudio Or (isDoubleHungSingleTransom And isFrontInstall) _
                                Or isDoubleSlider Or isTripleSlider Or isSingleSlider Or isDoubleSliding Or isTripleSliding Or isQuadSliding Or (isSwingingTrans _
                                And isFrontInstall) Or (isSlidingTrans And strSeries <> "Teutonic Series") Then
                            blnMainVisible = True
                        ElseIf isTiltTurn And strSeries <> "Ultra Series" And (isSpecialityPart Or strTiltTurnConstruction = "Flush Unit") Then
                            blnMainVisible = True
                        End If
                    End If
                ElseIf strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or strSeries = "Forgent Series" Then
                    ' For these three series, exterior doors, sliding doors, circles, ovals, bows
                    ' and bays block the question; otherwise it shows when depth and base differ,
                    ' such as 6 against 4.5, but not when both are 4.5.
                    If Not (isExtDoor Or isSlidingDoor Or isCircleOval Or isBow) Then
                        If fracvJambDepth <> fracvJambBase Then blnMainVisible = True
                    End If
                End If

                If blnMainVisible = True Then
                    StoolPrep.Visible = True
                    ' For the model tested here, a performance answer containing the matched text
                    ' keeps the question visible but hides its Yes answer.
                    If strModel = "#916" Then
                        If strPerformance.Contains("High Performance") Then StoolPrep.Answers.SetVisible(False, "Yes")
                    End If
                End If
            End If
        End If
        ' Runs on every path past the Nothing check, whether or not the question was made visible.
        ValidateCurrentQuestion(StoolPrep, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shows WideBlindStop from the first unit's unit type and model and the series passed in;
    ''' oSMG.WIDs must hold at least one unit.
    ''' </summary>
    Private Sub Validate_WideBlindStopQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef WideBlindStop As Question)

        If WideBlindStop Is Nothing Then Exit Sub
        Dim strUnitType As String
        strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type", True, "")

        Dim strModel As String
        strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Model", True, "")

        If strUnitType = "Complete Unit" OrElse strUnitType = "Mull Kit" OrElse strUnitType = "Frame Only" OrElse strUnitType = "Parts Only" AndAlso strModel = "Majesta" AndAlso strSeries = "Heritage" Then
            WideBlindStop.Visible = True
        End If
        ' ValidateCurrentQuestion runs whether or not the question was shown.
        ValidateCurrentQuestion(WideBlindStop, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shows ModernTrimExtensionJamb only when every unit in the group falls into one of ten
    ''' counted kinds and the jamb settings leave room for an extension. The loop sorts units into
    ''' counters, the total is compared against the unit count, and a series of checks after that
    ''' can only clear bOk.
    ''' </summary>
    Private Sub Validate_ModernTrimExtensionJamb(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef ModernTrimExtensionJamb As Question)
        Dim nCasementCountExterior As Integer = 0
        Dim nCasementCountInterior As Integer = 0
        Dim nSlidingCountExterior As Integer = 0
        Dim nExteriorCastCount As Integer = 0
        Dim nExteriorReverseMillCount As Integer = 0
        Dim nTransomReverseMillCount As Integer = 0
        Dim nFoldingCountExterior As Integer = 0
        Dim nGardenAireCount As Integer = 0
        Dim nMultiSlideCount As Integer = 0
        Dim nLiftandSlide As Integer = 0
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type", True, "")
        Dim isMVJ As Boolean
        isMVJ = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(oSMG.WIDs(0))
        Dim Rmvnosing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Interior Frame Nosing Cover", True, "")
        Dim strKerf As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Kerf Jambs", True, "")
        Dim strOffset As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Offset Jambs", True, "")
        Dim strStoolPrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Stool Prep", True, "")
        Dim strJambs As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Jamb All Units Individually to Full Jamb Depth", True, "")
        ' singExtWidth ends as the largest per-series casement width seen, which is the minimum
        ' extension the casement-only check after the loop demands.
        Dim singExtWidth As Single = 0
        ' Counting happens only for the listed unit types or extension-jamb parts, and only while
        ' kerf jambs, full-depth individual jambs and stool prep are blank or declined; otherwise
        ' every counter stays 0 and the count comparison below fails for any non-empty group.
        If (strUnitType = "Complete Unit" OrElse strUnitType = "Mull Kit" OrElse strUnitType = "Frame Only" OrElse isMVJ) AndAlso (strKerf = "" OrElse strKerf = "No") AndAlso (strJambs = "" OrElse strJambs = "No (Standard)") AndAlso (strStoolPrep = "" OrElse strStoolPrep = "No") Then
            For i As Integer = 0 To oSMG.WIDs.Count - 1
                Dim strCladProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Clad Profile", True, "")
                Dim strRetractableScreen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True, "")

                Dim rslULOk As Integer
                ' rslULOk is 1 only for the series named on the right, or for the other named
                ' series when the clad profile answer is not Yes. Units that get 0, or that have a
                ' retractable screen answered Yes, are not counted, and that alone keeps the
                ' question hidden.
                If strSeries <> "Ultra Series" AndAlso (strSeries <> "Heritage Series" OrElse strCladProfile = "Yes") Then rslULOk = 0 Else rslULOk = 1
                If rslULOk <> 0 AndAlso strRetractableScreen <> "Yes" Then
                    Dim sModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Model", True, "")
                    Dim sOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Operation", True, "")
                    Dim sStileMtl As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Sash Material", True, "")
                    Dim sPocket As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Pocket", True, "")
                    Dim sScreenMountingLoc As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Hardware-Accessories", "Screen Mounting Location", True, "")
                    Dim sHeadandSeat As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Head and Seat Board", True, "")

                    ' The ElseIf chain puts each unit into at most one counter, tested in this
                    ' order, so a casement-family unit is counted as exterior even if a later test
                    ' would also match. Bows and bays count only with a walk-out head and seat
                    ' board, and door transoms here count only when their model contains crank-out
                    ' or push-out text.
                    If CSSharedFunctions.CC_IsCasement(oSMG.WIDs(i)) Or CSSharedFunctions.CC_IsAwning(oSMG.WIDs(i)) Or CSSharedFunctions.CC_IsCasementAwningPicture(oSMG.WIDs(i)) Or CSSharedFunctions.CC_IsCasementAwningTransom(oSMG.WIDs(i)) Or ((CSSharedFunctions.CC_IsCasementBow(oSMG.WIDs(i)) Or CSSharedFunctions.CC_IsCasementBay(oSMG.WIDs(i))) And sHeadandSeat = "Walk Out") Or ((CSSharedFunctions.CC_IsSwingingDoorTransom(oSMG.WIDs(i)) Or CSSharedFunctions.CC_IsSlidingDoorTransom(oSMG.WIDs(i))) And (sModel.Contains("Crank Out") Or sModel.Contains("Push Out"))) Then
                        nCasementCountExterior += 1
                        Dim singCasementWidth As Single = 0
                        ' One series needs a 0.25 extension and another needs 0.5; other series
                        ' give 0, which never raises singExtWidth.
                        If strSeries = "Heritage Series" Then singCasementWidth = 0.25 Else If strSeries = "Ultra Series" Then singCasementWidth = 0.5
                        If singCasementWidth > singExtWidth Then singExtWidth = singCasementWidth

                    ElseIf CSSharedFunctions.CC_IsSwingingDoorTransom(oSMG.WIDs(i)) AndAlso sModel = "Match Inswing Door Profile" Then
                        nExteriorCastCount += 1

                    ElseIf CSSharedFunctions.CC_IsSwingingDoorTransom(oSMG.WIDs(i)) AndAlso sModel = "Match Outswing Door Profile" Then
                        nTransomReverseMillCount += 1

                    ElseIf CSSharedFunctions.CC_IsSlidingDoorTransom(oSMG.WIDs(i)) AndAlso sModel = "Match Sliding Door Profile" Then
                        nSlidingCountExterior += 1

                    ElseIf CSSharedFunctions.CC_IsInswingCasement(oSMG.WIDs(i)) Then
                        nCasementCountInterior += 1

                    ElseIf CSSharedFunctions.CC_IsExteriorDoor(oSMG.WIDs(i)) AndAlso sOperation = "Inswing" AndAlso Not (sStileMtl.Contains("Steel")) Then
                        nExteriorCastCount += 1

                    ElseIf CSSharedFunctions.CC_IsExteriorDoor(oSMG.WIDs(i)) AndAlso sOperation = "Outswing" AndAlso Not (sStileMtl.Contains("Steel")) Then
                        nExteriorReverseMillCount += 1

                    ElseIf CSSharedFunctions.CC_IsSlidingDoor(oSMG.WIDs(i)) AndAlso sModel = "Garden-Aire" Then
                        nGardenAireCount += 1

                    ElseIf CSSharedFunctions.CC_IsFoldingDoorOrWindow(oSMG.WIDs(i)) AndAlso Not (sScreenMountingLoc = "Extension Jamb with Pocket") Then
                        nFoldingCountExterior += 1

                    ElseIf CSSharedFunctions.CC_IsMultiSlide(oSMG.WIDs(i)) AndAlso (sPocket = "" Or sPocket = "No Pocket(s)") Then
                        nMultiSlideCount += 1

                    ElseIf CSSharedFunctions.CC_IsLiftandSlide(oSMG.WIDs(i)) AndAlso Rmvnosing = "Yes" AndAlso (sPocket = "" Or sPocket = "No Pocket(s)") Then
                        nLiftandSlide += 1

                    End If
                End If
            Next
        End If
        ' bOk starts False, only the full-count match below sets it True, and every later check
        ' can only clear it.
        Dim bOk As Boolean = False

        ' Every unit must land in some counter: for a group of three with two casements and one
        ' unmatched unit, 2 does not equal 3 and bOk stays False.
        If oSMG.WIDs.Count = nCasementCountExterior + nCasementCountInterior + nSlidingCountExterior + nExteriorCastCount + nExteriorReverseMillCount + nTransomReverseMillCount + nGardenAireCount + nFoldingCountExterior + nMultiSlideCount + nLiftandSlide Then
            'Check to see if all units are affected by extension jamb setting.
            bOk = True

            Dim fracvJambDepth As Single
            Dim fracvJambBase As Single
            Dim fracvDifference As Single

            'Check to see if there is a casing setting problem.
            Dim strJambBase As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False, "")
            Dim strJambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")

            ' Frac2Num turns the fractional answers into numbers; jamb base is read with False and
            ' jamb depth with True as the fourth argument, as in the stool prep validator.
            fracvJambBase = Frac2Num(strJambBase)
            fracvJambDepth = Frac2Num(strJambDepth)

            'TFS 18189 if HER and has zero offset not all jambs are zeroed to wall so display

            If strSeries = "Heritage Series" And nGardenAireCount > 0 And fracvJambBase > 0 And fracvJambDepth > 0 Then
                ' For the named series with an nGardenAireCount unit and both values positive,
                ' base is pinned to 5 and depth is raised to at least 5. Base 3 and depth 4 become
                ' 5 and 5, a difference of 0, which the equal-values check below turns into hidden
                ' for multi-unit groups; depth 6 stays 6, giving a difference of 1.
                fracvJambBase = 5
                If (fracvJambDepth < 5) Then fracvJambDepth = 5
            End If

            'Make sure that all the jambs will be extended by checking jamb depth and jamb base.
            fracvDifference = fracvJambDepth - fracvJambBase

            'We need one mull unit, unieth this rule doesn't apply.
            If bOk AndAlso (Not oSMG.WIDs.Count = 1) Then
                'Does the jamb depth rule even apply?
                If nExteriorCastCount > 0 OrElse nCasementCountInterior > 0 OrElse nFoldingCountExterior > 0 OrElse nMultiSlideCount > 0 OrElse nLiftandSlide > 0 Then bOk = False
            End If

            ' An offset jamb answer other than blank or No Offset hides the question, unless the
            ' group contains an outswing door or an nGardenAireCount unit.
            If bOk AndAlso nExteriorReverseMillCount = 0 AndAlso nGardenAireCount = 0 AndAlso strOffset <> "" AndAlso strOffset <> "No Offset" Then
                bOk = False
            End If

            ' When any multi-slide unit is present, the jamb-value checks are skipped entirely, so
            ' zero or equal jamb values do not hide the question.
            If bOk Then
                'Multis can have us overwrite existing settings. Bypass this check if multi slide should be displayed.
                If nMultiSlideCount = 0 Then
                    'Are there any profiles with a setting? Check for main unit.
                    If fracvJambBase > 0 AndAlso fracvJambDepth > 0 Then
                        'Is the jamb depth and jamb base rule violated?
                        If SinglesAreEqual(fracvJambBase, fracvJambDepth) AndAlso oSMG.WIDs.Count > 1 Then
                            bOk = False
                        ElseIf (nCasementCountExterior > 0) AndAlso oSMG.WIDs.Count = nCasementCountExterior Then
                            If fracvDifference < singExtWidth Then bOk = False
                        End If
                    Else
                        ' Either value at zero or below hides the question.
                        bOk = False
                    End If
                End If
            End If

            If bOk AndAlso oSMG.WIDs.Count > 1 Then
                ' Any interior mull casing whose text contains Full hides the question; a Nothing
                ' result skips this check and leaves bOk as it was.
                Dim dMullCasings As Dictionary(Of Mull, MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(oSMG)
                If Not (dMullCasings Is Nothing) Then
                    For Each mullCasing As KeyValuePair(Of Mull, MilenixInteriorMullCasingInfo) In dMullCasings
                        If mullCasing.Value.ToString.Contains("Full") Then bOk = False
                    Next
                End If
            End If


        End If

        ' bOk is False unless the count comparison succeeded, so a group with unmatched units
        ' never reaches this with True.
        If bOk Then ModernTrimExtensionJamb.Visible = True
        ValidateCurrentQuestion(ModernTrimExtensionJamb, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Shows MatchAllJambDepths for groups containing an AW mull unit when the JambDepth question
    ''' is visible with answers, and separately hides the No answer. The two decisions are
    ''' independent, so No can be hidden on a question that is not made visible here.
    ''' </summary>
    Private Sub Validate_MatchAllJambDepths(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef JambDepth As Question, ByRef MatchAllJambDepths As Question)

        If MatchAllJambDepths Is Nothing Then Exit Sub
        Dim bDisplayMatchJamb As Boolean = False
        Dim bHideMatchJamb As Boolean = False

        Dim strFlushInteriorLook As String
        strFlushInteriorLook = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Flush Interior Look", True, "")

        Dim bAWMull As Boolean = False
        Dim bProcess As Boolean = False

        ' Both flags become True if any unit matches; bProcess depends on CC_IsUserOnDevServer for
        ' each unit.
        For i As Integer = 0 To oSMG.WIDs.Count - 1
            If oSMG.WIDs(i).ProductConfiguration = ProductConfigurations.AWMull Then
                bAWMull = True
            End If

            If CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(i)) Then bProcess = True
        Next

        Dim nJambDepthCount As Integer = 0
        ' AndAlso keeps a Nothing JambDepth from being read; a hidden or missing JambDepth leaves
        ' the count at 0, which blocks display.
        If Not JambDepth Is Nothing AndAlso JambDepth.Visible Then nJambDepthCount = JambDepth.VisibleAnswerCount

        If bAWMull AndAlso nJambDepthCount > 0 Then bDisplayMatchJamb = True
        ' No is hidden when JambDepth offers exactly one visible answer, when the flush interior
        ' look is Yes, or when no unit passed the server check; a count of 0 alone does not hide
        ' it.
        If nJambDepthCount = 1 OrElse strFlushInteriorLook = "Yes" Then bHideMatchJamb = True
        If bProcess = False Then bHideMatchJamb = True

        If bDisplayMatchJamb Then MatchAllJambDepths.Visible = True
        If bHideMatchJamb Then MatchAllJambDepths.Answers.SetVisible(False, "No")

        ' Called even when the question stays hidden.
        ValidateCurrentQuestion(MatchAllJambDepths, Nothing, Nothing)
    End Sub

End Class

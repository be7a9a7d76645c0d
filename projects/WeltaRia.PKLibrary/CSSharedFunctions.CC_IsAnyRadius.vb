' Answers yes/no pricing and product-rule questions about a configured window or door. Each shared
' function takes a Window and returns False when it is Nothing. Otherwise it reads the unit's
' question answers, dimensions, glass segments, grille data or user object, or combines the
' results of other CC_ classification helpers. The functions share no state and need no particular
' call order. Question answers are read through GetQuestionCurrentBackEndValue with a section
' name, a question name and an empty-string default, so an unanswered question reads as an empty
' string.
Imports WeltaRia.VSAPKLibrary
Imports System.Security.Permissions
Imports WeltaRia
Imports WeltaRia.Plugin

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' True only for a custom unit (per CC_IsCustomUnit) in which at least one sub-unit has a
    ''' non-empty Glass Shape answer outside the listed straight-edged shapes. A non-custom unit or
    ''' a unit without sub-units returns False.
    ''' </summary>
    Public Shared Function CC_IsAnyRadius(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False

        Dim bIsCustomUnit As Boolean = CC_IsCustomUnit(oWindow)
        If bIsCustomUnit Then
            ' The count is implicitly converted to Boolean, so zero sub-units skips the loop and
            ' the function falls through to False.
            If oWindow.SubUnits.Count Then
                For Each oSubUnit As Window In oWindow.SubUnits
                    Dim sGlassShape As String = GetQuestionCurrentBackEndValue(oSubUnit, "Glass", "Glass Shape", True, "")
                    ' A sub-unit with no Glass Shape answer is skipped, so a missing answer can
                    ' never make the unit count as radius.
                    If sGlassShape <> "" Then
                        ' The comparisons are exact and case-sensitive against ten names. The
                        ' first sub-unit whose shape is any other non-empty name ends the loop
                        ' with True, and later sub-units are not examined.
                        If Not sGlassShape = "Rectangle" And _
                           Not sGlassShape = "Pentoid" And _
                           Not sGlassShape = "Trapezoid" And _
                           Not sGlassShape = "Right Triangle" And _
                           Not sGlassShape = "Isosceles Triangle" And _
                           Not sGlassShape = "Octagon" And _
                           Not sGlassShape = "Clipped Corner" And _
                           Not sGlassShape = "Double Clipped Corner" And _
                           Not sGlassShape = "Parallelogram" And _
                           Not sGlassShape = "Pitched Parallelogram" Then
                            Return True

                        End If

                    End If

                Next


            End If

        End If


        Return False

    End Function

    ''' <summary>
    ''' True for a window whose grille pattern display name contains "Colonial", unless the visible
    ''' production month and year both place it before the cutoff. A missing or non-Colonial pattern
    ''' returns False.
    ''' </summary>
    Public Shared Function CC_RunTypical1GrilleDivisionType(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.Grillepattern Is Nothing Then Return False
        ' String.Contains is case-sensitive here, so a name holding the word only in another
        ' casing takes the False path.
        If oWindow.Grillepattern.DisplayName.Contains("Colonial") Then

            ' Both values stay 0 unless the Unit group, the question and its current answer all
            ' exist and are visible, so any hidden or missing answer leaves its value at 0.
            Dim dMo As Single = 0
            Dim dYr As Single = 0
            Dim oUnitQG As QuestionGroup
            oUnitQG = oWindow.QuestionGroups.Item("Unit")
            If Not oUnitQG Is Nothing Then
                Dim oMoProdQ As Question = oUnitQG.Questions.Item("Month Produced")
                If Not oMoProdQ Is Nothing Then
                    If oMoProdQ.Visible Then
                        If Not oMoProdQ.CurrentAnswer Is Nothing Then
                            If oMoProdQ.CurrentAnswer.Visible Then
                                dMo = oMoProdQ.CurrentAnswer.FloatValue
                            End If
                        End If

                    End If

                End If
                Dim oYrProdQ As Question = oUnitQG.Questions.Item("Year Produced")
                If Not oYrProdQ Is Nothing Then
                    If oYrProdQ.Visible Then
                        If Not oYrProdQ.CurrentAnswer Is Nothing Then
                            If oYrProdQ.CurrentAnswer.Visible Then
                                dYr = oYrProdQ.CurrentAnswer.FloatValue
                            End If
                        End If

                    End If

                End If

            End If
            ' The date test is applied only when both values are positive. For example, month 2
            ' with year 2021, or any year below 2021, returns False, while month 3 of 2021 or any
            ' later year returns True.
            If dMo > 0 And dYr > 0 Then
                If (dMo < 3 And dYr = 2021) Or dYr < 2021 Then
                    Return False
                Else
                    Return True
                End If
            End If
            ' A Colonial pattern whose month or year could not be read (value 0) is treated as
            ' current and returns True.
            Return True


        End If

        Return False

    End Function

    ''' <summary>
    ''' For a self-sub-unit window whose arched glass is Double_Marginal or DoubleSidelite_Double,
    ''' tests whether the largest arc radius, minus the bar, SDL, grille and edge allowances, falls
    ''' below the widest daylight-opening width of that glass.
    ''' </summary>
    Public Shared Function CC_DoubleMarginalWindowTooCurved(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False


        If Not oWindow Is Nothing Then
            If oWindow.SubUnitType = SubUnitTypes.self_subunits Then
                Dim dDoWidth As Single = 0
                ' Both radius and width start at Single.MinValue, so Math.Max keeps the largest
                ' value seen over all glass. A radius still at MinValue later means no arc segment
                ' was found.
                Dim dRadius As Single = Single.MinValue
                Dim oGlassShape As WindowTypes
                Dim dGrilleThk As Single = 0
                Dim dBarThk As Single = 0
                Dim dSdlThickness As Single = 4.0
                Dim dDistSdlEdgeToGlass As Single = 4.0
                Dim dEffectiveRadius As Single = 0.0

                dDoWidth = Single.MinValue
                oGlassShape = Nothing
                Dim oGlass As Glass
                Dim oSeg As ISegment
                Dim oRadSeg As RadiusSegment

                For Each oGlass In oWindow.glass
                    ' Each glass contributes only its first arc segment, because both paths out of
                    ' the arc test exit the inner loop. The glass shape is overwritten by every
                    ' later glass that has an arc.
                    For Each oSeg In oGlass.DOSegments

                        If oSeg.SegmentType = SegmentTypes.Arc Then
                            oRadSeg = oSeg
                            dRadius = Math.Max(oRadSeg.Radius, dRadius)
                            dDoWidth = Math.Max(oGlass.DOWidth, dDoWidth)

                            ' Once DoubleSidelite_Double has been recorded it is kept, even if a
                            ' later glass with an arc has another shape.
                            If oGlassShape = WindowTypes.DoubleSidelite_Double Then
                                Exit For
                            End If
                            oGlassShape = oGlass.GlassShape
                            Exit For
                        End If

                    Next


                Next

                Select Case oGlassShape

                    Case WindowTypes.DoubleSidelite_Double, WindowTypes.Double_Marginal
                        ' For the double-sidelite shape, half of the recorded opening width is
                        ' compared against the radius.
                        If oGlassShape = WindowTypes.DoubleSidelite_Double Then dDoWidth = dDoWidth / 2

                        If Not oWindow.Grilleapp Is Nothing Then
                            dGrilleThk = oWindow.Grilleapp.BarThickness
                            Select Case oWindow.Grilleapp.GAI
                                ' Only grille application GAI 5 adds a bar deduction. Every other
                                ' value leaves the bar thickness at 0.
                                Case 5

                                    dBarThk = 0.34375
                                Case Else
                            End Select
                        End If

                        ' Without a grille application the grille thickness stays 0 and the result
                        ' is False. The two 4.0 allowances are fixed positive values, so that part
                        ' of the test always passes.
                        If dRadius > Single.MinValue And dGrilleThk > 0 And dSdlThickness > 0 And dDistSdlEdgeToGlass > 0 Then
                            ' Grille thickness is subtracted twice. For example, radius 30, grille
                            ' 1 and GAI 5 give 30 − 0.34375 − 4 − 1 − 4 − 1 = 19.65625, so a
                            ' daylight-opening width of 20 returns True.
                            dEffectiveRadius = dRadius - dBarThk - dSdlThickness - dGrilleThk - dDistSdlEdgeToGlass - dGrilleThk


                            If dEffectiveRadius < dDoWidth Then
                                Return True
                            End If
                        End If
                    Case Else
                End Select

            End If
            Return False
        End If


        Return False
    End Function

    ''' <summary>
    ''' Returns True for every window that is not Nothing.
    ''' </summary>
    Public Shared Function CC_UseFormulaBasedPricing(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False

        Dim bReturn As Boolean = False
        bReturn = True

        Return bReturn

    End Function

    ''' <summary>
    ''' True only when the window has a user object, IsUserAuthorized_InternalOptions accepts it,
    ''' and the user name contains either of the two listed substrings.
    ''' </summary>
    Public Shared Function CC_IsRobbi(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False

        Dim bReturn As Boolean = False

        ' AndAlso stops at a missing user object. The inner And evaluates both the authorization
        ' call and the name tests.
        If Not oWindow.UserObject Is Nothing _
                  AndAlso _
                  (IsUserAuthorized_InternalOptions(oWindow.UserObject) _
                  And (oWindow.UserObject.UserName.Contains("pjones") Or oWindow.UserObject.UserName.Contains("tbrooks"))) Then
            bReturn = True
        End If

        Return bReturn

    End Function

    ''' <summary>
    ''' Returns True for every window that is not Nothing.
    ''' </summary>
    Public Shared Function CC_UseComponentPricingFromCost(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False

        Dim bReturn As Boolean = False
        bReturn = True

        Return bReturn

    End Function

    ''' <summary>
    ''' Returns True for every window that is not Nothing.
    ''' </summary>
    Public Shared Function CC_UseRevised2017VistaLuxePricing(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False

        Dim bReturn As Boolean = False
        bReturn = True

        Return bReturn

    End Function

    ''' <summary>
    ''' The result is True when CC_Is2017Catalog reports True for the window.
    ''' </summary>
    Public Shared Function CC_Use2015FormulaBasedPricing(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False

        Dim bReturn As Boolean = False
        Dim bIs2016Cat As Boolean = CC_Is2017Catalog(oWindow)
        If bIs2016Cat Then
            bReturn = True
        End If
        If Not oWindow.UserObject Is Nothing _
          AndAlso _
          (IsUserAuthorized_InternalOptions(oWindow.UserObject) _
          And (oWindow.UserObject.UserName = "pjones" Or oWindow.UserObject.UserName.Contains("kmiller")) And bIs2016Cat) Then
            bReturn = True
        End If


        Return bReturn

    End Function

    ''' <summary>
    ''' Needs a parent windowset. The Boolean answer comes from
    ''' Pricing_GetMultWideCasementPricingByFormula, called with the windowset, the window and the
    ''' chosen price book.
    ''' </summary>
    Public Shared Function CC_MultiWideCasementPricingByFormula(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing Then
                ' Price book 8 is kept when there is no quote or the quote's book is 8. Any other
                ' quote book, for example 5, is passed as 7.
                Dim iPriceBook As Integer = 8
                If Not oWindow.LibraryObject.Quote Is Nothing Then
                    If oWindow.LibraryObject.Quote.PriceBook <> 8 Then
                        iPriceBook = 7
                    End If
                End If
                Dim bMultiWideCasementPriceByFormula As Boolean

                ' The flag starts as False, and whatever value it holds after the helper call is
                ' returned.
                Pricing_GetMultWideCasementPricingByFormula(oWindow.ParentWindowset, oWindow, iPriceBook, bMultiWideCasementPriceByFormula)

                Return bMultiWideCasementPriceByFormula
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the window is, by reference, the first entry of the multi-wide list that
    ''' CreateMultiWideWindowList builds for its parent windowset. A window without a parent
    ''' windowset returns False.
    ''' </summary>
    Public Shared Function CC_IsFirstOfMultiWideCSByFormula(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing Then

                Dim oMultiWindowList As WindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
                If oMultiWindowList(0) Is oWindow Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function


    Public Shared Function CC_NeedStdRadiusAdd(ByVal oWindow As Window) As Boolean
        '============================================================================/
        '  Function:			CC_NeedStdRadiusAdd
        '
        '  Inputs:		        Window
        '
        '  Outputs:             Boolean 
        '
        '  Comments:            get standard width charge 
        '============================================================================/
        If Not oWindow Is Nothing Then

            ' The variable names do not match the helpers they hold: bCustomWidth holds
            ' CC_IsDoubleHung and bIsDoubleHung holds CC_IsSingleHung. Every helper runs once, up
            ' front, whichever branch is later taken.
            Dim bCustomWidth As Boolean = CC_IsDoubleHung(oWindow)

            Dim bIsDoubleHung As Boolean = CC_IsSingleHung(oWindow)

            Dim bIsDoubleHungStudio As Boolean = CC_IsDoubleSingleHungStudio(oWindow)
            Dim bIsDoubleSlider As Boolean = CC_IsDoubleSlider(oWindow)
            Dim bIsTripleSlider As Boolean = CC_IsTripleSlider(oWindow)
            Dim bIsSashKit As Boolean = CC_IsSashKit(oWindow)
            Dim bIsCasementProduct As Boolean = CC_IsCasementProduct(oWindow)
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim bIsOversized As Boolean = CC_IsOversized(oWindow)
            Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
            Dim bIsHalfRound As Boolean = CC_IsHalfRound(oWindow)
            Dim bIsEyeBrow As Boolean = CC_IsEyebrow(oWindow)


            Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
            Dim bIsSpecialRadius As Boolean = CC_IsSpecialRadius(oWindow)
            Dim bIsTiltTurn As Boolean = CC_IsTiltTurn(oWindow)
            Dim bIsCustomMasonryUnit As Boolean = CC_CsmtProfileDoorTransom(oWindow)
            Dim bIsOnePieces As Boolean = CC_IsCompleteUnit(oWindow)
            Dim bIsLoseSash As Boolean = CC_IsLooseSash(oWindow)
            Dim bIsLooseFrame As Boolean = CC_IsLooseFrame(oWindow)
            Dim bIsEllipse As Boolean = CC_IsEllipse(oWindow)

            Dim sBrand As String = oWindow.SeriesName
            Dim sProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", False, "")

            '18813 - Disabling pricing exceptions for custom sizes on Radius units so they stay in plan.
            If Not bIsSpecialRadius And (bIsOnePieces Or bIsLoseSash Or bIsLooseFrame) And Not bIsVinyl And bIsRadiusHead Then


                ' Any double-hung, single-hung, double-slider, triple-slider or sash-kit unit
                ' inside the gate needs the charge outright.
                If bCustomWidth Or bIsDoubleHung Or bIsDoubleSlider Or bIsTripleSlider Or bIsSashKit Then
                    Return True
                End If

                'Double Single Hung Studio condition per CR 25543
                If bIsDoubleHungStudio And (bIsHalfRound Or bIsEyeBrow) And (sProfile = "Match Magnum Profile" Or sProfile = "Match Majesta Profile") Then
                    Return True

                End If
                ' A non-oversized studio qualifies unless it is half round or its model is exactly
                ' one of the two excluded profile values.
                If bIsDoubleHungStudio And (Not bIsOversized) And Not bIsHalfRound And Not (sProfile = "Magnum") And Not (sProfile = "Majesta") Then
                    Return True

                End If

                'bug 56224
                '==========================================================================/
                If bIsDoubleHungStudio And (bIsOversized) And sBrand = "Ultra Series" And (Not bIsHalfRound) And Not (sProfile = "Magnum") And Not (sProfile = "Majesta") Then
                    Return True

                End If
                '==========================================================================/

                'Exterior door: CR13976 Add std rad width
                If bIsExteriorDoor Then
                    Return True

                End If

                'Bug 52351: do not affect ultras
                If bIsCasementProduct Or (bIsCustomMasonryUnit And Not bIsEllipse) Then
                    Return True
                End If
                If bIsTiltTurn Then
                    Return True
                End If


            End If


            ' Exterior doors return True even outside the gate, for example a vinyl exterior door.
            If bIsExteriorDoor Then
                Return True

            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' True only for a casement product that CC_IsAnyCSAWVenting reports as venting and whose own
    ''' Shape is Octagon.
    ''' </summary>
    Public Shared Function CC_IsApprovedOctagonVent(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oTopWindow As Window = oWindow
            While Not oTopWindow.ParentWindow Is Nothing
                oTopWindow = oTopWindow.ParentWindow
            End While
            Dim bIsCasement As Boolean = CC_IsCasementProduct(oWindow)
            Dim bIsAnyVent As Boolean = CC_IsAnyCSAWVenting(oWindow)
            If bIsCasement Then
                If bIsAnyVent Then
                    If oWindow.Shape = WindowTypes.Octagon Then
                        Return True
                    End If


                End If


            End If

        End If
        Return False

    End Function

    ''' <summary>
    ''' True only for an eyebrow unit whose Drop dimension is visible and whose current answer text
    ''' contains "Standard". Any other shape returns False without reading the dimension.
    ''' </summary>
    Public Shared Function CC_IsStandardDrop(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            'only Eyebrow
            Dim bCondition As Boolean = CC_IsEyebrow(oWindow)
            If bCondition Then

                Dim oDropDim As Dimension = oWindow.Dimensions("Drop")
                ' The answer is turned into text with ToString, and Contains is case-sensitive.
                If Not oDropDim.CurrentAnswer Is Nothing AndAlso oWindow.Dimensions("Drop").Visible Then
                    Dim sDropAnswer As String = oDropDim.CurrentAnswer.ToString
                    If sDropAnswer.Contains("Standard") Then Return True

                End If

            End If

        End If


        Return False

    End Function

    ''' <summary>
    ''' Vinyl units use the standard base price unless a pocket-replacement, special-radius,
    ''' geo-price or standard-round-top exception applies. Non-vinyl units always return False.
    ''' </summary>
    Public Shared Function CC_UseStandardVinylBasePrice(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim bKvwException As Boolean = CC_KVWPocketReplacement(oWindow)
            Dim bIsSpecialRadius As Boolean = CC_IsSpecialRadius(oWindow)
            Dim bGeoPriceException As Boolean = CC_GeoPrice(oWindow)
            Dim bRoundTopVinylException As Boolean = CC_IsStandardRoundTop(oWindow)

            Dim bIsSegHead As Boolean = False
            Dim bVinylSegHeadException As Object = CC_IsStandardVinylSegHead(oWindow)
            If bIsVinyl Then

                If Not bKvwException And
                    Not bIsSpecialRadius And
                    Not bGeoPriceException And
                    Not bRoundTopVinylException And
                    Not bIsSegHead Then
                    Return True
                Else
                    ' With an exception present, the price is still standard when there is no
                    ' pocket-replacement exception and CC_IsStandardVinylSegHead returns True, for
                    ' example a standard round-top vinyl segment head.
                    If Not bKvwException And bVinylSegHeadException = True Then Return True
                End If

            End If

        End If

        Return False

    End Function


    '----------------------------------------------------------------------/
    ' 
    ' Comments:           need question 30525 and 30526 for deduction

    '----------------------------------------------------------------------/
    Public Shared Function CC_RadiusStdWidthDeduct(ByVal oWindow As Window) As Boolean
        ' Only non-vinyl special-radius units can qualify. Each branch matches a product family
        ' and an exact width list, then needs a height above the arch rise: half the width for
        ' half rounds, the full width for quarter rounds.
        If Not oWindow Is Nothing Then
            Dim bIsSpecialRadius As Boolean = CC_IsSpecialRadius(oWindow)
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim bIsDoubleSingleHungTransom As Boolean = CC_IsDoubleSingleHungTransom(oWindow)
            Dim bIsAwningTransom As Boolean = CC_IsCasementAwningTransom(oWindow)
            Dim bIsCasementAwningPictureTransom As Boolean = CC_IsCasementAwningPicture(oWindow)
            Dim bIsDoorTransomTwoOrMoreLites As Boolean = CC_IsSlidingDoorTransom(oWindow)
            Dim bIsHalfRound As Boolean = CC_IsHalfRound(oWindow)
            Dim bIsQuarterRound As Boolean = CC_IsQuarterRound(oWindow)
            Dim sBrand As String = oWindow.SeriesName
            Dim sFrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "FrameType", False, "")

            If Not bIsVinyl And bIsSpecialRadius Then

                If bIsDoubleSingleHungTransom And (bIsHalfRound Or bIsQuarterRound) Then

                    ' Widths are compared exactly as Single values, so 29.5 matches but 29.49 does
                    ' not. For example, a half round 29.5 wide and 16 high passes because 16 >
                    ' 14.75.
                    If oWindow.Width = 21.5 Or
                        oWindow.Width = 25.5 Or
                        oWindow.Width = 29.5 Or
                        oWindow.Width = 33.5 Or
                        oWindow.Width = 37.5 Or
                        oWindow.Width = 41.5 Or
                        oWindow.Width = 43 Or
                        oWindow.Width = 45.5 Or
                        oWindow.Width = 51 Or
                        oWindow.Width = 59 Then
                        If oWindow.Height > oWindow.Width / 2 Then
                            Return True
                        End If
                    ElseIf sBrand = "Ultra Series" Then
                        If oWindow.Width = 59.1875 Or
                            oWindow.Width = 60 Or
                            oWindow.Width = 65.5 Then
                            If oWindow.Height > oWindow.Width / 2 Then
                                Return True
                            End If
                        End If
                    ElseIf sBrand <> "Ultra Series" Then
                        If oWindow.Width = 67 Or
                            oWindow.Width = 75 Or
                            oWindow.Width = 83 Or
                            oWindow.Width = 91 Or
                            oWindow.Width = 71 Or
                            oWindow.Width = 71.1875 Or
                            oWindow.Width = 72 Or
                            oWindow.Width = 77.5 Or
                            oWindow.Width = 95 Or
                            oWindow.Width = 96 Then
                            If oWindow.Height > oWindow.Width / 2 Then
                                Return True
                            End If
                        End If
                    End If

                ElseIf Not bIsVinyl And bIsSpecialRadius And (bIsAwningTransom Or bIsCasementAwningPictureTransom) And Not sFrameType = "OGEE Direct Set" And Not sFrameType = "Beveled Direct Set" And bIsHalfRound Then

                    If oWindow.Width = 16 Or
                         oWindow.Width = 20 Or
                         oWindow.Width = 24 Or
                         oWindow.Width = 30 Or
                         oWindow.Width = 32 Or
                         oWindow.Width = 36 Or
                         oWindow.Width = 40 Or
                         oWindow.Width = 42 Or
                         oWindow.Width = 48 Or
                         oWindow.Width = 60 Or
                         oWindow.Width = 72 Or
                         oWindow.Width = 90 Or
                         oWindow.Width = 96 Then
                        If oWindow.Height > oWindow.Width / 2 Then
                            Return True
                        End If

                    End If

                ElseIf Not bIsVinyl And bIsSpecialRadius And (bIsAwningTransom Or bIsCasementAwningPictureTransom) And Not sFrameType = "OGEE Direct Set" And Not sFrameType = "Beveled Direct Set" And bIsQuarterRound Then

                    If oWindow.Width = 16 Or
                         oWindow.Width = 20 Or
                         oWindow.Width = 24 Or
                         oWindow.Width = 30 Or
                         oWindow.Width = 32 Or
                         oWindow.Width = 36 Or
                         oWindow.Width = 40 Or
                         oWindow.Width = 42 Or
                         oWindow.Width = 48 Or
                         oWindow.Width = 60 Or
                         oWindow.Width = 72 Or
                         oWindow.Width = 90 Or
                         oWindow.Width = 96 Then
                        ' A quarter round is compared with its full width. For example, width 24
                        ' with height 25 returns True, but height 24 returns False.
                        If oWindow.Height > oWindow.Width Then
                            Return True
                        End If

                    End If

                ElseIf Not bIsVinyl And bIsSpecialRadius And bIsDoorTransomTwoOrMoreLites And bIsHalfRound Then

                    If oWindow.Width = 59 Or
                        oWindow.Width = 71 Or
                        oWindow.Width = 95 Or
                        oWindow.Width = 60 Or
                        oWindow.Width = 72 Or
                        oWindow.Width = 78 Or
                        oWindow.Width = 96 Then
                        If oWindow.Height > oWindow.Width / 2 Then
                            Return True
                        End If

                    End If

                ElseIf Not bIsVinyl And bIsSpecialRadius And bIsDoorTransomTwoOrMoreLites And bIsQuarterRound Then

                    If oWindow.Width = 59 Or
                        oWindow.Width = 71 Or
                        oWindow.Width = 95 Or
                        oWindow.Width = 60 Or
                        oWindow.Width = 72 Or
                        oWindow.Width = 78 Or
                        oWindow.Width = 96 Then
                        If oWindow.Height > oWindow.Width Then
                            Return True
                        End If

                    End If

                End If

            End If

        End If


        Return False

    End Function

    ''' <summary>
    ''' Decides whether a door, folding unit or multi-slide unit that is not "Full Lite" counts as a
    ''' special raised-panel door. The rules differ for Wood and Extruded sash material, and any
    ''' other material returns False.
    ''' </summary>
    Public Shared Function CC_IsSpecialRaisedPanelDoor(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sSashMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
            Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            Dim sPanelStyleF As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
            Dim sNominalSizeNS As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
            Dim bIsRemodbyStandardSize As Boolean = CC_IsRemodSize(oWindow)
            Dim bIsCustomUnit As Boolean = CC_IsCustomSizeUnit(oWindow)
            Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
            Dim bIsFoldingDoor As Boolean = CC_IsFoldingDoorOrWindow(oWindow)
            Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(oWindow)
            Dim bIsInPricingException As Boolean = CC_IsRemodbyCustomSizeForPricingException(oWindow)

            ' Comparison operators group left to right, so this reads (sPanelStyleF = "Full Lite")
            ' = False, which excludes only an exact "Full Lite" answer.
            If (bIsExteriorDoor Or bIsFoldingDoor Or bIsMultiSlide) And sPanelStyleF = "Full Lite" = False Then
                If sSashMaterial = "Wood" Then
                    ' The ElseIf branches are tried in order and the first match returns True. A
                    ' remodel-standard or custom-size unit wins unless
                    ' CC_IsRemodbyCustomSizeForPricingException applies.
                    If (bIsRemodbyStandardSize Or bIsCustomUnit) And Not bIsInPricingException Then
                        Return True
                    ElseIf sPanelStyleF = "1 Lite Over Cross Buck Panels" = False And Not sPanelStyleF.Contains("1 Lite Over 1 Panel") And Not sPanelStyleF.Contains("1 Lite Over 2 Panels") And sPanelStyleF.Contains("1 Lite Over Pet Portal") = False And Not sModel = "Craftsman" Then
                        Return True
                    ElseIf sNominalSizeNS.Contains("x9-0") Or sNominalSizeNS.Contains("x10-0") Then
                        Return True
                    ElseIf sNominalSizeNS.Contains("3-6x") And Not sModel = "Craftsman" Then
                        Return True
                    ElseIf sNominalSizeNS.Contains("7-0x") And Not sModel = "Craftsman" Then
                        Return True
                    ElseIf (sPanelStyleF.Contains("1 Lite Over 1 Panel") Or sPanelStyleF.Contains("1 Lite Over 2 Panels") Or sPanelStyleF.Contains("1 Lite Over Pet Portal")) And (sNominalSizeNS = "2-6x7-0" Or sNominalSizeNS = "2-6x8-0" Or sNominalSizeNS = "5-0x7-0" Or sNominalSizeNS = "5-0x8-0") Then
                        Return True
                    ElseIf sNominalSizeNS.Contains("2-0x") Or sNominalSizeNS.Contains("4-0x") Then
                        Return True
                    End If

                ElseIf sSashMaterial = "Extruded" Then
                    ' Extruded units qualify when custom-sized without a pricing exception, when
                    ' 9-0 or 10-0 high, or when 3-6 or 7-0 wide.
                    If bIsCustomUnit And Not bIsInPricingException Then
                        Return True
                    ElseIf sNominalSizeNS.Contains("x9-0") Or sNominalSizeNS.Contains("x10-0") Then
                        Return True
                    ElseIf sNominalSizeNS.Contains("3-6x") Or sNominalSizeNS.Contains("7-0x") Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' True only when the Panel Style back-end value exactly matches one of the listed two-panel
    ''' styles. An empty or unlisted answer returns False.
    ''' </summary>
    Public Shared Function CC_DoorWithTwoRaisedPanels(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
            Select Case sPanelStyle
                Case "PR 4662", "PA 4662", "1 Lite Over 2 Panels", "1 Lite Over 2 Panels", "2 Lites Over 2 Panels", _
                "2 Panels Over 2 Panels", "6 Panels", "8 Panels", "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 30""", "1 Lite Over 2 Panels - 8"" Cross Rail at 40""", _
                "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 24"""
                    Return True
                Case Else
                    Return False
            End Select

        End If
        Return False

    End Function

End Class

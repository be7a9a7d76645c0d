' Computes optional add-on prices for vinyl window units in three private functions of the partial
' Pricing_MM_2021 class: film coating for exterior, interior, screen and screen track, frame
' extensions, and Euro hinge colours. Each function gets the price book ID from GetPriceBookID and
' climbs ParentWindow links to the top window, whose answers and wrapping hold shared settings
' such as the door sill and frame extension. Each reads configuration answers as back-end strings
' through CSSharedFunctions.GetQuestionCurrentBackEndValue. It then multiplies lengths in feet
' (inches divided by 12) or tier counts by rates looked up by category and code. Charges pass
' through SharedLibrary.MathHelpers.Round with a 0.05 step and the Up direction, and no function
' here keeps state between calls.
Imports WeltaRia.VSACommon
Imports WeltaRia.VSACommon.Variables
Imports WeltaRia.VSAEvents
Imports WeltaRia.VSACommon.AttributeNames

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

#Region "Vinyl"
    ''' <summary>
    ''' Returns one charge chosen by strReturn, which is one of "Exterior Feature Coating",
    ''' "Interior Finish", "Screen Feature Coating" or "Screen Track Feature Coating". All four are
    ''' worked out from the same lengths and rates, but each If block runs only for its own
    ''' selector, and any other string returns 0.
    ''' </summary>
    Private Function VinylExteriorFeaturePrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single
        ' Declaration
        Dim HasPanel4500Bead As Boolean
        Dim HasPanel4500Glass As Boolean
        Dim HasLowSill As Boolean
        Dim HasExteriorDoorSill As Boolean
        Dim ProdSeries As Integer
        Dim CBoxFilmC5 As Single
        Dim price59407 As Single
        Dim oParentWrapping As AVSAWrapping
        Dim ExtFrmPrice, ExtSashPrice, ExtFilmFrmPrice As Single
        Dim MatchAllExtFeatureColorCoatingPrice As Single
        Dim IntFinishPrice As Single = 0
        Dim IntSashPrice As Single = 0
        Dim screenprice As Single = 0
        Dim screentrackprice As Single = 0

        ' The function-name variable holds the exterior result and doubles as the default return,
        ' so the early Exit Function below and an unmatched selector both yield 0.
        VinylExteriorFeaturePrice = 0
        price59407 = 0
        ' The price book ID keys every rate lookup, so the same answers can price differently
        ' across price books.
        ProdSeries = GetPriceBookID(oWindow.LibraryObject)

        ' The top window owns the wrapping, and the Door Sill answer read below comes from that
        ' wrapping rather than from this window.
        Dim oParentWin As Window = oWindow
        Do Until oParentWin.ParentWindow Is Nothing
            oParentWin = oParentWin.ParentWindow
        Loop
        oParentWrapping = oParentWin.ParentWrapping

        ' These shape flags pick the length formula and the branch used in each charge below.
        HasPanel4500Bead = CSSharedFunctions.CC_Is4500(oWindow)
        HasPanel4500Glass = CSSharedFunctions.CC_Is4500Fixed(oWindow)
        HasLowSill = CSSharedFunctions.CC_IsTiltSlideDoor(oWindow)
        HasExteriorDoorSill = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        Dim HasTiltTurn As Boolean = CSSharedFunctions.CC_IsTiltTurn(oWindow)

        Dim HasSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(oWindow)
        Dim IsSlideDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        Dim IsFSCSlidingDoor As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(oWindow)
        Dim IsFSCSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oWindow)
        ' A bead-glazed panel on an FSC sliding door or its transom returns 0 for every selector,
        ' screens included, before any answer is read.
        If HasPanel4500Bead = True And ((IsFSCSlidingDoor = True) Or (IsFSCSlidingDoorTransom = True)) Then
            ' No cost for fsc doors with beads
            Exit Function
        End If

        ' The branches below compare these answers as exact strings, so a label that differs in
        ' spelling or case falls through to the default branch.
        Dim PrdFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        Dim UnitFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "12"" Bottom Rail", True, "")
        Dim Hinging As String = "Yes"
        Dim ExtFeatureColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Feature", True, "")
        Dim ExtFeatureFrmColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Feature Frame Color", True, "")
        Dim ExtFeatureSashColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Feature Sash Color", True, "")
        Dim ExtFilmFrmColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Film Frame Color", True, "")
        Dim ExtFilmSashColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Film Sash Color", True, "")
        Dim MatchAllExtFeatureColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Match All Exterior Feature Colors", True, "")
        Dim Screen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        Dim ScreenTrack As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Track", True, "")
        Dim ScreenProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True, "")

        Dim IntFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, "")
        Dim IntFilmFrameColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Film Frame Color", True, "")
        Dim IntFilmSashColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Film Sash Color", True, "")
        Dim Sill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")

        Dim w As Single = oWindow.Width
        Dim h As Single = oWindow.Height
        Dim perim As Single = 0
        Dim bottomperim As Single = 0
        ' boxsize comes from the "CalculateBoxSizePerFt" custom value. It is used as a ready-made
        ' length for blast-mitigation film on glass panels and for both screen charges.
        Dim boxsize As Single = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)
        ' Two heights plus one width, in feet, is the frame length without the sill. For a 36 x 80
        ' door this is (160 + 36) / 12 = 16.33 ft, charged in place of the full frame length when
        ' an aluminium door sill is fitted.
        Dim boxsizecounter As Single = ((2 * h) + w) / 12
        Dim panelnum As Single
        ' panelnum stays 0 when there is no window set or no "Number of Panels Wide" question, so
        ' the test panelnum = 1 below is then false.
        If Not (oWindow.ParentWindowset Is Nothing) Then
            If Not (oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing) Then
                panelnum = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        ' Full perimeter in feet. A 36 x 60 unit gives (36 + 60) * 2 / 12 = 16 ft.
        perim = ((w + h) * 2) / 12
        If HasLowSill = True Or (HasExteriorDoorSill = True And panelnum > 1) Then
            ' For multi-panel doors, each panel is taken as half the width plus the height, and
            ' bottomperim adds one height per extra panel. With w = 72, h = 80 and 2 panels: perim
            ' = (36 + 80) * 2 / 12 * 2 = 38.67 ft and bottomperim = 80 / 12 * 1 = 6.67 ft.
            perim = ((w / 2) + h) * 2 / 12 * panelnum
            bottomperim = (h / 12) * (panelnum - 1)
        End If
        ' A 12-inch bottom rail adds two more widths to perim, e.g. 2 * 36 / 12 = 6 ft.
        If UnitFinish = "Yes" Then
            perim = perim + (w * 2) / 12
        End If

        'get material
        ExtFrmPrice = DataAccess.LookupPricingAttr("Frame-Sash", "594", "-", "-", ProdSeries)
        ExtSashPrice = DataAccess.LookupPricingAttr("Frame-Sash", "594", "-", "-", ProdSeries)
        CBoxFilmC5 = DataAccess.LookupPricingAttr("Bead", "594", "-", "-", ProdSeries)
        ExtFilmFrmPrice = DataAccess.LookupPricingAttr("Frame-Sash", "594", "-", "-", ProdSeries)
        ' The Hinging string is just the category key "Yes" for the code "595" rate, which prices
        ' both screen coatings.
        MatchAllExtFeatureColorCoatingPrice = DataAccess.LookupPricingAttr(Hinging, "595", "-", "-", ProdSeries)

        If strReturn = "Exterior Feature Coating" Then
            ' Exterior coating is charged only for an EXOFOL exterior feature or when either
            ' exterior film colour is set to something other than "None".
            If ExtFeatureColor = "EXOFOL - Standard Colors" Or ExtFeatureColor = "EXOFOL - Other Colors" Or
              ExtFilmFrmColor <> "None" Or ExtFilmSashColor <> "None" Then
                Dim AreaNumerator As Single = 0.0
                Dim AreaDenominator As Single = 0.0
                Dim TopMJR As Boolean = False
                Dim BottomMJR As Boolean = False
                Dim LeftMJR As Boolean = False
                Dim RightMJR As Boolean = False
                ' A side counts as jamb-mulled only if it has a mull of type jamb whose answer is
                ' exactly one of the two listed jamb sizes. The AndAlso chain stops before reading
                ' a missing mull or answer.
                If Not oWindow.TopMulls.Count = 0 AndAlso
                    oWindow.TopMull IsNot Nothing AndAlso
                    oWindow.TopMull.MullType = MullTypes.jamb AndAlso
                    oWindow.TopMull.CurrentAnswer IsNot Nothing AndAlso
                (oWindow.TopMull.CurrentAnswer.ToString() = "3 3/8"" (86mm)" Or oWindow.TopMull.CurrentAnswer.ToString() = "4 5/8"" (118mm)") Then
                    TopMJR = True
                End If

                If Not oWindow.BottomMulls.Count = 0 AndAlso
                    oWindow.BottomMull IsNot Nothing AndAlso
                    oWindow.BottomMull.MullType = MullTypes.jamb AndAlso
                    oWindow.BottomMull.CurrentAnswer IsNot Nothing AndAlso
                (oWindow.BottomMull.CurrentAnswer.ToString() = "3 3/8"" (86mm)" Or oWindow.BottomMull.CurrentAnswer.ToString() = "4 5/8"" (118mm)") Then
                    BottomMJR = True
                End If

                If Not oWindow.LeftMulls.Count = 0 AndAlso
                    oWindow.LeftMull IsNot Nothing AndAlso
                    oWindow.LeftMull.MullType = MullTypes.jamb AndAlso
                    oWindow.LeftMull.CurrentAnswer IsNot Nothing AndAlso
                (oWindow.LeftMull.CurrentAnswer.ToString() = "3 3/8"" (86mm)" Or oWindow.LeftMull.CurrentAnswer.ToString() = "4 5/8"" (118mm)") Then
                    LeftMJR = True
                End If

                If Not oWindow.RightMulls.Count = 0 AndAlso
                    oWindow.RightMull IsNot Nothing AndAlso
                    oWindow.RightMull.MullType = MullTypes.jamb AndAlso
                    oWindow.RightMull.CurrentAnswer IsNot Nothing AndAlso
                (oWindow.RightMull.CurrentAnswer.ToString() = "3 3/8"" (86mm)" Or oWindow.RightMull.CurrentAnswer.ToString() = "4 5/8"" (118mm)") Then
                    RightMJR = True
                End If

                ' Each side's length goes either to the full-rate total (AreaNumerator) or to the
                ' jamb-mulled total (AreaDenominator), which is later charged at half rate. Widths
                ' go with top and bottom, heights with left and right.
                If TopMJR = True Then
                    AreaDenominator = AreaDenominator + oWindow.Width
                Else
                    AreaNumerator = AreaNumerator + oWindow.Width
                End If
                If BottomMJR = True Then
                    AreaDenominator = AreaDenominator + oWindow.Width
                Else
                    AreaNumerator = AreaNumerator + oWindow.Width
                End If
                If LeftMJR = True Then
                    AreaDenominator = AreaDenominator + oWindow.Height
                Else
                    AreaNumerator = AreaNumerator + oWindow.Height
                End If
                If RightMJR = True Then
                    AreaDenominator = AreaDenominator + oWindow.Height
                Else
                    AreaNumerator = AreaNumerator + oWindow.Height
                End If

                ' Both totals become feet. A 36 x 60 window with only a left jamb mull has
                ' numerator (36 + 36 + 60) / 12 = 11 ft and denominator 60 / 12 = 5 ft, so the
                ' frame charge is 11 * rate + 5 * rate / 2.
                AreaDenominator = AreaDenominator / 12
                AreaNumerator = AreaNumerator / 12

                ' Fixed 4500 glass, sliding door transoms and single-panel sliding doors pay only
                ' the frame sides. They add boxsize of film under Blast Mitigation, and the
                ' match-all answer is not consulted.
                If HasPanel4500Glass = True Or HasSlidingDoorTransom = True Or (IsSlideDoor = True And panelnum = 1) Then
                    VinylExteriorFeaturePrice = (AreaNumerator * ExtFrmPrice)
                    VinylExteriorFeaturePrice += AreaDenominator * (ExtFrmPrice / 2)
                    If PrdFinish = "Blast Mitigation" Then
                        VinylExteriorFeaturePrice += (boxsize * CBoxFilmC5)
                    End If
                ElseIf MatchAllExtFeatureColor = "Yes" Then
                    VinylExteriorFeaturePrice = perim * ExtSashPrice
                    VinylExteriorFeaturePrice += bottomperim * ExtFilmFrmPrice
                    ' With an exterior door and an aluminium sill, the frame charge uses
                    ' boxsizecounter instead of the mull-weighted length. The jamb-mulled
                    ' half-rate part is still added after it.
                    If HasExteriorDoorSill = True And Sill.Contains("Aluminum") Then
                        VinylExteriorFeaturePrice += boxsizecounter * ExtFrmPrice
                    Else
                        VinylExteriorFeaturePrice += AreaNumerator * ExtFrmPrice
                    End If
                    VinylExteriorFeaturePrice += AreaDenominator * (ExtFrmPrice / 2)
                    If PrdFinish = "Blast Mitigation" Then
                        VinylExteriorFeaturePrice += (perim * CBoxFilmC5)
                    End If
                ElseIf MatchAllExtFeatureColor = "No" Then
                    If ExtFeatureFrmColor <> "None" Then
                        If HasExteriorDoorSill = True And Sill.Contains("Aluminum") Then
                            VinylExteriorFeaturePrice += (boxsizecounter * ExtFrmPrice)
                        Else
                            VinylExteriorFeaturePrice += AreaNumerator * ExtFrmPrice
                        End If
                        VinylExteriorFeaturePrice += AreaDenominator * (ExtFrmPrice / 2)
                        VinylExteriorFeaturePrice += (bottomperim * ExtFilmFrmPrice)
                    End If
                    If ExtFeatureSashColor <> "None" Then
                        price59407 = (perim * ExtSashPrice)
                        If PrdFinish = "Blast Mitigation" Then
                            price59407 += (perim * CBoxFilmC5)
                        End If
                    End If
                Else 'match all colors is null
                    ' When the match-all answer is neither "Yes" nor "No", the film frame and sash
                    ' colours decide instead, using the same formulas as the "No" branch.
                    If ExtFilmFrmColor <> "None" Then
                        If HasExteriorDoorSill = True And Sill.Contains("Aluminum") Then
                            VinylExteriorFeaturePrice += (boxsizecounter * ExtFrmPrice)
                        Else
                            VinylExteriorFeaturePrice += AreaNumerator * ExtFrmPrice
                        End If
                        VinylExteriorFeaturePrice += AreaDenominator * (ExtFrmPrice / 2)
                        VinylExteriorFeaturePrice += (bottomperim * ExtFilmFrmPrice)
                    End If
                    If ExtFilmSashColor <> "None" Then
                        price59407 = (perim * ExtSashPrice)
                        If PrdFinish = "Blast Mitigation" Then
                            price59407 += (perim * CBoxFilmC5)
                        End If
                    End If
                End If
                ' Frame and sash charges are summed before one rounding. For example, 11 * 2.00 +
                ' 5 * 1.00 + 16 * 1.50 = 51 goes into Round with step 0.05 and direction Up.
                VinylExteriorFeaturePrice = SharedLibrary.MathHelpers.Round(VinylExteriorFeaturePrice + price59407, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            End If
        End If

        If strReturn = "Interior Finish" Then
            ' Any interior finish other than "No Interior Laminate" is charged. The mull tests are
            ' repeated with their own flags and give the same sides as the exterior block.
            If Not IntFinish = "No Interior Laminate" Then
                Dim AreaNumeratorInt As Single = 0.0
                Dim AreaDenominatorInt As Single = 0.0
                Dim TopMJRInt As Boolean = False
                Dim BottomMJRInt As Boolean = False
                Dim LeftMJRInt As Boolean = False
                Dim RightMJRInt As Boolean = False
                If Not oWindow.TopMulls.Count = 0 AndAlso
                    oWindow.TopMull IsNot Nothing AndAlso
                    oWindow.TopMull.MullType = MullTypes.jamb AndAlso
                    oWindow.TopMull.CurrentAnswer IsNot Nothing AndAlso
                (oWindow.TopMull.CurrentAnswer.ToString() = "3 3/8"" (86mm)" Or oWindow.TopMull.CurrentAnswer.ToString() = "4 5/8"" (118mm)") Then
                    TopMJRInt = True
                End If

                If Not oWindow.BottomMulls.Count = 0 AndAlso
                    oWindow.BottomMull IsNot Nothing AndAlso
                    oWindow.BottomMull.MullType = MullTypes.jamb AndAlso
                    oWindow.BottomMull.CurrentAnswer IsNot Nothing AndAlso
                (oWindow.BottomMull.CurrentAnswer.ToString() = "3 3/8"" (86mm)" Or oWindow.BottomMull.CurrentAnswer.ToString() = "4 5/8"" (118mm)") Then
                    BottomMJRInt = True
                End If

                If Not oWindow.LeftMulls.Count = 0 AndAlso
                    oWindow.LeftMull IsNot Nothing AndAlso
                    oWindow.LeftMull.MullType = MullTypes.jamb AndAlso
                    oWindow.LeftMull.CurrentAnswer IsNot Nothing AndAlso
                (oWindow.LeftMull.CurrentAnswer.ToString() = "3 3/8"" (86mm)" Or oWindow.LeftMull.CurrentAnswer.ToString() = "4 5/8"" (118mm)") Then
                    LeftMJRInt = True
                End If

                If Not oWindow.RightMulls.Count = 0 AndAlso
                    oWindow.RightMull IsNot Nothing AndAlso
                    oWindow.RightMull.MullType = MullTypes.jamb AndAlso
                    oWindow.RightMull.CurrentAnswer IsNot Nothing AndAlso
                (oWindow.RightMull.CurrentAnswer.ToString() = "3 3/8"" (86mm)" Or oWindow.RightMull.CurrentAnswer.ToString() = "4 5/8"" (118mm)") Then
                    RightMJRInt = True
                End If

                If TopMJRInt = True Then
                    AreaDenominatorInt = AreaDenominatorInt + oWindow.Width
                Else
                    AreaNumeratorInt = AreaNumeratorInt + oWindow.Width
                End If
                If BottomMJRInt = True Then
                    AreaDenominatorInt = AreaDenominatorInt + oWindow.Width
                Else
                    AreaNumeratorInt = AreaNumeratorInt + oWindow.Width
                End If
                If LeftMJRInt = True Then
                    AreaDenominatorInt = AreaDenominatorInt + oWindow.Height
                Else
                    AreaNumeratorInt = AreaNumeratorInt + oWindow.Height
                End If
                If RightMJRInt = True Then
                    AreaDenominatorInt = AreaDenominatorInt + oWindow.Height
                Else
                    AreaNumeratorInt = AreaNumeratorInt + oWindow.Height
                End If

                AreaDenominatorInt = AreaDenominatorInt / 12
                AreaNumeratorInt = AreaNumeratorInt / 12

                ' The interior charge uses the exterior "594" rates. As outside, box-size film is
                ' added only under Blast Mitigation.
                If HasPanel4500Glass = True Or HasSlidingDoorTransom = True Or (IsSlideDoor = True And panelnum = 1) Then
                    IntFinishPrice = AreaNumeratorInt * ExtFrmPrice
                    IntFinishPrice += AreaDenominatorInt * (ExtFrmPrice / 2)
                    If PrdFinish = "Blast Mitigation" Then
                        IntFinishPrice += (boxsize * CBoxFilmC5)
                    End If
                Else
                    ' Outside the glass and transom cases, interior film frame and sash colours
                    ' are priced independently, with no match-all branch. The sash part is kept in
                    ' IntSashPrice until the shared rounding.
                    If IntFilmFrameColor <> "None" Then
                        If HasExteriorDoorSill = True And Sill.Contains("Aluminum") Then
                            IntFinishPrice += (boxsizecounter * ExtFrmPrice)
                        Else
                            IntFinishPrice += (AreaNumeratorInt * ExtFrmPrice)
                        End If
                        IntFinishPrice += AreaDenominatorInt * (ExtFrmPrice / 2)
                        IntFinishPrice += (bottomperim * ExtFilmFrmPrice)
                    End If
                    If Not IntFilmSashColor = "None" Then
                        IntSashPrice = (perim * ExtSashPrice)
                        If PrdFinish = "Blast Mitigation" Then
                            IntSashPrice += (perim * CBoxFilmC5)
                        End If
                    End If
                End If
                IntFinishPrice = SharedLibrary.MathHelpers.Round(IntFinishPrice + IntSashPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            End If
        End If

        If strReturn = "Screen Feature Coating" Then
            ' The screen coating is charged only for the four listed screen colours, as boxsize
            ' feet at the "595" rate, rounded up at 0.05.
            If Not (HasPanel4500Bead = True And IsFSCSlidingDoor = True) Then
                If ScreenProfile = "Bronze NA" Or ScreenProfile = "Silver D" Or ScreenProfile = "Bronze" Or ScreenProfile = "Silver" Then
                    screenprice = SharedLibrary.MathHelpers.Round((boxsize * MatchAllExtFeatureColorCoatingPrice), 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                End If
            End If
        End If

        If strReturn = "Screen Track Feature Coating" Then
            ' The screen track coating needs a screen track and an EXOFOL feature or an exterior
            ' film frame colour other than "None". It uses the same boxsize-times-"595" formula as
            ' the screen.
            If ScreenTrack = "Yes" Then
                If ExtFeatureColor = "EXOFOL - Standard Colors" Or ExtFeatureColor = "EXOFOL - Other Colors" _
                Or ExtFilmFrmColor <> "None" Then
                    screentrackprice = SharedLibrary.MathHelpers.Round((boxsize * MatchAllExtFeatureColorCoatingPrice), 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                End If
            End If
        End If


        ' Each selector returns only its own variable. An unknown selector matches no Case, so the
        ' default return value of 0 set at the start is returned.
        Select Case strReturn
            Case "Exterior Feature Coating"
                Return VinylExteriorFeaturePrice
            Case "Interior Finish"
                Return IntFinishPrice
            Case "Screen Feature Coating"
                Return screenprice
            Case "Screen Track Feature Coating"
                Return screentrackprice
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Prices frame extensions for the whole unit from the top window's width and the wrapping's
    ''' extension answers. It adds a sill extension charge, a coating charge for each coloured face,
    ''' and a flat charge when the extension is applied, and returns 0 when the extension is "None".
    ''' </summary>
    Private Function VinylFrameExtensionPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As Window) As Single
        Dim PriceBookID As Integer
        Dim strReturn As String
        Dim panelframeextprice As Single
        Dim sillframextprice As Single = 0
        Dim sillframeprice As Single
        Dim frameextension As Single
        Dim featureframextprice As Single = 0
        Dim applyframextprice As Single = 0

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        Dim oParentWin As Window = oWindow
        Do Until oParentWin.ParentWindow Is Nothing
            oParentWin = oParentWin.ParentWindow
        Loop
        Dim oParentWrapping As AVSAWrapping = oParentWin.ParentWrapping

        ' The extension answers come from the wrapping of the top window and the colour answers
        ' from the top window itself, so every child window gets the same result.
        Dim framextension As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWrapping, "Casing-Jambs-Trim", "Frame Extension", True, "")
        Dim applyframeextension As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWrapping, "Casing-Jambs-Trim", "Apply Frame Extension", True, "")
        Dim ExtFeatureColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWin, "Species-Finish-Color", "Exterior Feature", True, "")
        Dim IntFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWin, "Species-Finish-Color", "Interior Finish", True, "")
        ' "Yes" is only the category key for the "598" and "595" rate lookups.
        strReturn = "Yes"
        ' Extension length is the top window's width in feet, doubled for "Head and Sill". A
        ' 48-inch unit gives 4 ft, or 8 ft for head and sill.
        frameextension = oParentWin.Width / 12
        If framextension = "Head and Sill" Then
            frameextension = frameextension * 2
        End If

        If Not framextension = "None" Then
            sillframeprice = oWindow.LookupPricingAttr(strReturn, "598", "-", "-", PriceBookID)
            ' With 8 ft and a "598" rate of 3.00, the sill extension charge is 24.00, rounded up
            ' at 0.05.
            sillframextprice = SharedLibrary.MathHelpers.Round(frameextension * sillframeprice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            panelframeextprice = oWindow.LookupPricingAttr(strReturn, "595", "-", "-", PriceBookID)
            ' Each coloured face adds its own rounded extension-times-"595" charge. An exterior
            ' feature colour and an interior laminate together give twice the amount.
            If Not ExtFeatureColor = "None" Then
                featureframextprice = SharedLibrary.MathHelpers.Round(frameextension * panelframeextprice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            End If
            If Not IntFinish = "No Interior Laminate" Then
                featureframextprice = featureframextprice + (SharedLibrary.MathHelpers.Round(frameextension * panelframeextprice, 0.05, TormeVex.GeneralMath.RoundDirection.Up))
            End If
            If applyframeextension = "Yes" Then
                ' The applied-extension charge is a flat lookup keyed by the extension answer
                ' under code "599", not multiplied by length.
                applyframextprice = oWindow.LookupPricingAttr(framextension, "599", "-", "-", PriceBookID)
            End If
        End If
        Return sillframextprice + featureframextprice + applyframextprice
    End Function

    ''' <summary>
    ''' Prices a custom or non-standard Euro hinge colour. It counts hinges in tiers from the unit's
    ''' size and shape, multiplies that count by the code "558" rate, and doubles the total for
    ''' French casements. It returns 0 when the colour question is missing or hidden, when pricing
    ''' does not apply, or when the colour is one of the standard ones.
    ''' </summary>
    Private Function EuroHingeCustomColorPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As Window) As Single

        ' Assigning Nothing to a Single gives 0, so the early exits below return 0.
        EuroHingeCustomColorPrice = Nothing
        Dim PriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim HasGeometric As Boolean
        Dim HasOctagon As Boolean
        Dim HasRectangle As Boolean
        Dim HasRadius As Boolean
        Dim HasCasement As Boolean
        Dim HasAwning As Boolean
        Dim HasFrenchCasement As Boolean
        Dim HasFSCFrenchCasement As Boolean
        Dim IsVinyl As Boolean
        Dim IsUltra As Boolean
        Dim IsAllStat As Boolean
        Dim IsLooseSash As Boolean
        Dim isComplete As Boolean
        Dim ShouldPrice As Boolean

        Dim strHinging As String = "Yes"
        Dim EuroHinge As Single = 0

        Dim EuroHingeColor As String
        Dim ExtColor As String
        Dim ExtSashColor As String

        Dim priceCustColor As Single
        Dim multiplier As String

        Dim EuroHingequest As Question

        Dim oParentWindow As Window = oWindow
        Do Until oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        ' Question visibility is checked on this window, while the answers and shape flags below
        ' are read from the top window.
        Dim ogroup As QuestionGroup = oWindow.QuestionGroups("Species-Finish-Color")
        EuroHingequest = ogroup.Questions("Euro Hinge Color")
        If EuroHingequest Is Nothing Then
            Exit Function
        End If

        If EuroHingequest.Visible = False Then
            Exit Function
        End If

        ' if yes, calc price
        EuroHingeColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Euro Hinge Color", True, "")
        Dim Gridtype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Hinging", True, "")
        ExtColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Color", True, "")
        ExtSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Sash Color", True, "")
        Dim Hinges As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Hardware-Accessories", "Window Hardware", True, "")
        HasGeometric = CSSharedFunctions.CC_IsGeometric(oParentWindow)
        HasOctagon = CSSharedFunctions.CC_IsOctagon(oParentWindow)
        HasRectangle = CSSharedFunctions.CC_IsRectangle(oParentWindow)
        HasRadius = CSSharedFunctions.CC_IsRadiusHead(oParentWindow)
        HasCasement = CSSharedFunctions.CC_IsCasement(oParentWindow)
        HasAwning = CSSharedFunctions.CC_IsAwning(oParentWindow)
        HasFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oParentWindow)
        HasFSCFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oParentWindow)
        IsVinyl = CSSharedFunctions.CC_IsVinyl(oParentWindow)
        IsUltra = CSSharedFunctions.CC_IsUltra(oParentWindow)
        IsAllStat = CSSharedFunctions.CC_IsAllStat(oParentWindow)
        isComplete = CSSharedFunctions.CC_IsCompleteUnit(oParentWindow)
        IsLooseSash = CSSharedFunctions.CC_IsLooseSash(oParentWindow)
        Dim height As Single = oWindow.Height
        Dim width As Single = oWindow.Width
        multiplier = ""
        ' For non-awning units the tier comes from height: up to 36 gives 2, up to 54 gives 3, up
        ' to 72 gives 4, and anything taller gives 5. A 60-inch casement gives "4".
        If HasAwning = False Then
            If height <= 36 Then
                multiplier = "2"
            ElseIf height <= 54 Then
                multiplier = "3"
            ElseIf height <= 72 Then
                multiplier = "4"
            ElseIf height > 72 Then
                multiplier = "5"
            End If
        End If
        ' Awnings use width instead: up to 36 gives 2, up to 54 gives 3, and wider gives 4. The
        ' integers are stored as strings because multiplier is a String.
        If HasAwning = True Then
            If width <= 36 Then
                multiplier = 2
            ElseIf width <= 54 Then
                multiplier = 3
            ElseIf width > 54 Then
                multiplier = 4
            End If
        End If
        ' Octagons override both tables with 1, or 2 when taller than 36.
        If HasOctagon = True Then
            multiplier = 1
            If height > 36 Then
                multiplier = 2
            End If
        End If
        ShouldPrice = False
        ' Complete units and loose sashes that are not vinyl, all-stationary or radius head are
        ' priced when the Window Hardware answer contains "Euro Hinges". Awnings qualify only when
        ' they are not Ultra.
        If (isComplete Or IsLooseSash) And IsVinyl = False And IsAllStat = False And HasRadius = False Then ' included in base
            If HasAwning = False And Hinges.Contains("Euro Hinges") Then
                ShouldPrice = True
            End If
            If HasAwning = True And IsUltra = False And Hinges.Contains("Euro Hinges") Then
                ShouldPrice = True
            End If
            If HasAwning = False And IsUltra = False And Hinges.Contains("Euro Hinges") Then
                ShouldPrice = True
            End If
        End If
        ' Radius head only, charge for all colors
        If HasRadius = True And (Not EuroHingeColor = "White" And Not EuroHingeColor = "Rustic" And Not EuroHingeColor = "Beige" And Not EuroHingeColor = "Hartford Green" And Not EuroHingeColor = "Undecided" And Not EuroHingeColor = "") Then
            ShouldPrice = True

        End If
        ' Any colour whose name contains "Custom" is priced regardless of the unit checks above.
        If EuroHingeColor.Contains("Custom") Then
            ShouldPrice = True
        End If
        If ShouldPrice = True Then
            ' Even when pricing applies, the standard colours, "Undecided" and an empty answer add
            ' nothing. The string multiplier is converted to a number in the multiplication, e.g.
            ' a rate of 10 times "4" gives 40.
            If Not (EuroHingeColor = "White" Or EuroHingeColor = "Rustic" Or EuroHingeColor = "Beige" Or EuroHingeColor = "Hartford Green" Or EuroHingeColor = "Undecided" Or EuroHingeColor = "") Then
                priceCustColor = oWindow.LookupPricingAttr(strHinging, "558", "-", "-", PriceBookID)
                EuroHinge = priceCustColor * multiplier
            End If
            ' French and inswing French casements double the hinge charge, so the 40 above becomes
            ' 80.
            If (HasFrenchCasement = True Or HasFSCFrenchCasement = True) Then
                EuroHinge = EuroHinge * 2
            End If
        End If
        Return EuroHinge

    End Function

End Class

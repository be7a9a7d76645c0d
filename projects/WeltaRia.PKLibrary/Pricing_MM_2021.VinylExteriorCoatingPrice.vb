' Computes vinyl exterior coating charges for a window or door. VinylExteriorCoatingPrice reads
' the coating and screen answers and the unit-type flags for one window. It then looks up a
' price-book charge for whichever category strReturn names and scales it by sash or panel counts.
' VinylExteriorCoatingPriceWrapping prices casing coating once per sub-mull group by multiplying a
' per-foot rate by rough-opening footage. Both functions resolve the price book from the window's
' library object and pass "Yes" as the linking argument to every lookup.
Imports WeltaRia.PKLibrary.CSSharedFunctions
Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Returns one of three per-piece charges selected by strReturn ("Unit Coating", "SashFrame
    ''' Coating" or "Screen Coating"). Only the block matching strReturn looks up a price, and any
    ''' category whose conditions fail stays 0.
    ''' </summary>
    Private Function VinylExteriorCoatingPrice(oCommon As VSACommon, oWindow As Window, strReturn As String) As Single
        Dim bBasement, bBow, bComplete, bDoor, bDoubleHung, bDoubleHungBay, bLooseFrame, bLooseSash, bLooseScreen, bPictureSlider, bSingleHung, bSingleSlider As Boolean
        Dim bDoubleSlider, bSlidingDoor, bSUAll, bSULeftandRight, bTripleSlider, bVinyl, bWindow As Boolean
        Dim nValue As Single = 0
        Dim strCenterPicture, strExteriorCoatingSashColor, strExteriorCoatingFrameColor, strExteriorCoatingCasingAccColor, strExteriorCoatingColor, strFrameColor, strANSIExists As String
        Dim strLinking As String = "Yes"
        Dim nPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim nSashTotal, nScreenRate As Single
        Dim bUnitAllReturn As Boolean = False
        nSashTotal = 0.0
        nScreenRate = 0.0
        Dim nPanelWideQty As Single


        ' Empty answers are not equal to "None", so they count as coated in the comparisons below.
        strExteriorCoatingColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating", True)
        strExteriorCoatingFrameColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Frame Color", True)
        strExteriorCoatingSashColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Sash Color", True)
        strANSIExists = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Match All Exterior Coating Colors", True)
        ' strFrameColor holds the Screen answer from Hardware-Accessories, and it is only compared
        ' against "No Screen".
        strFrameColor = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
        strExteriorCoatingCasingAccColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Casing/Accessories Color", True)

        bVinyl = CC_IsVinyl(oWindow)
        bWindow = CC_IsWindow(oWindow)
        bDoor = CC_IsDoor(oWindow)
        bBow = CC_IsBowBay(oWindow)
        bSlidingDoor = CC_IsSlidingDoor(oWindow)
        bDoubleSlider = CC_IsDoubleSlider(oWindow)
        bTripleSlider = CC_IsTripleSlider(oWindow)
        bPictureSlider = CC_IsPictureSlider(oWindow)
        bDoubleHung = CC_IsDoubleHung(oWindow)
        bSingleHung = CC_IsSingleHung(oWindow)
        bSingleSlider = CC_IsSingleSlider(oWindow)
        bBasement = CC_IsBasement(oWindow)
        bDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        bComplete = CC_IsCompleteUnit(oWindow)
        bLooseFrame = CC_IsLooseFrame(oWindow)
        bLooseSash = CC_IsLooseSash(oWindow)
        bLooseScreen = CC_IsLooseScreen(oWindow)
        bSUAll = CC_IsSUAll(oWindow)
        bSULeftandRight = CC_IsSULeftandRight(oWindow)

        strCenterPicture = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True)

        ' nPanelWideQty stays 0 without a parent windowset or the panels question, so no
        ' panel-count branch below matches.
        If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then nPanelWideQty = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        bUnitAllReturn = False
        ' Set only for the first window of a center-picture set in product configuration 1 that is
        ' a double-hung bay. It gates only the double-hung-bay term of the screen condition.
        If oWindow.ProductConfiguration = 1 AndAlso strCenterPicture = "Yes" AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Windows(1) Is oWindow Then
            If bDoubleHungBay Then
                bUnitAllReturn = True
            End If
        End If


        ' Whole-unit charge applies only to complete units where both frame and sash colors differ
        ' from "None".
        If bComplete And (strExteriorCoatingFrameColor <> "None" And strExteriorCoatingSashColor <> "None") Then
            If strReturn = "Unit Coating" Then
                If bWindow Then
                    nValue = DataAccess.LookupPricingAttr("Exterior Coating Charge - Vinyl Window", "0", strLinking, "", nPriceBookID)
                Else
                    ' The Single is compared with numeric strings. A 3-wide sliding door, or any
                    ' other door, matches no branch and gets 0.
                    If bSlidingDoor And nPanelWideQty = "1" Then
                        nValue = DataAccess.LookupPricingAttr("Exterior Coating Charge - Vinyl 1 Wide Door", "0", strLinking, "", nPriceBookID)
                    ElseIf bSlidingDoor And nPanelWideQty = "2" Then
                        nValue = DataAccess.LookupPricingAttr("Exterior Coating Charge - Vinyl 2 Wide Door", "0", strLinking, "", nPriceBookID)
                    ElseIf bSlidingDoor And nPanelWideQty = "4" Then
                        nValue = DataAccess.LookupPricingAttr("Exterior Coating Charge - Vinyl 4 Wide Door", "0", strLinking, "", nPriceBookID)
                    End If
                End If
            End If
        End If

        'SashFrame
        If bLooseFrame Or bLooseSash Or bComplete And (strExteriorCoatingFrameColor = "None" And Not (strExteriorCoatingSashColor = "None" Or strExteriorCoatingSashColor = "")) _
            Or (bComplete And (strExteriorCoatingSashColor = "None" And strExteriorCoatingFrameColor <> "None")) Then
            ' Because And binds tighter than Or, the condition above admits any loose frame or
            ' loose sash regardless of color. It also admits a complete unit where exactly one of
            ' frame or sash is coated: frame "None" with a non-empty, non-"None" sash, or sash
            ' "None" with frame not "None".
            If strReturn = "SashFrame Coating" Then
                nSashTotal = DataAccess.LookupPricingAttr("Exterior Coating Charge - Vinyl Sash\Frame", "0", strLinking, "", nPriceBookID)
                If bLooseSash Then
                    ' Multipliers for loose sash: double hung or double slider with SU All is
                    ' doubled, and a triple slider with SU left and right is also doubled. A
                    ' triple slider with SU All (and not left and right) is tripled, and a sliding
                    ' door with SU All uses its panel count, so a 4-wide door pays 4 times the
                    ' base.
                    If (bDoubleHung Or bDoubleSlider) And bSUAll Or (bPictureSlider Or bTripleSlider) And bSULeftandRight Then
                        nSashTotal = nSashTotal * 2
                    ElseIf bTripleSlider And bSUAll Then
                        nSashTotal = nSashTotal * 3
                    ElseIf bSlidingDoor And bSUAll Then
                        nSashTotal = nSashTotal * nPanelWideQty
                    End If
                End If
            End If
        End If


        'Screen 
        If bLooseScreen Or (bComplete And strFrameColor <> "No Screen") Then
            If strReturn = "Screen Coating" Then
                ' And binds tighter than Or, so only the double-hung-bay term checks
                ' bUnitAllReturn; the other window types always qualify.
                If bDoubleHung Or bSingleHung Or bDoubleSlider Or bSingleSlider Or bTripleSlider Or bPictureSlider Or bBasement Or bDoubleHungBay And Not bUnitAllReturn Then
                    nScreenRate = DataAccess.LookupPricingAttr("Exterior Coating Charge - Vinyl Window Screen", "0", strLinking, "", nPriceBookID)
                    ' The condition reduces to any triple or picture slider, which doubles the
                    ' rate whether or not SU left and right is set.
                    If (bTripleSlider Or bPictureSlider) And bSULeftandRight _
                        Or (bTripleSlider Or bPictureSlider) Then
                        nScreenRate = nScreenRate * 2
                    End If


                ElseIf bSlidingDoor And nPanelWideQty = "2" Then
                    ' A 2-wide sliding door pays one door screen rate, a 4-wide door pays two, and
                    ' a 1-wide door pays none.
                    nScreenRate = DataAccess.LookupPricingAttr("Exterior Coating Charge - Vinyl Door Screen", "0", strLinking, "", nPriceBookID)
                ElseIf bSlidingDoor And nPanelWideQty = "4" Then
                    nScreenRate = DataAccess.LookupPricingAttr("Exterior Coating Charge - Vinyl Door Screen", "0", strLinking, "", nPriceBookID)
                    nScreenRate = nScreenRate * 2
                End If
            End If
        End If

        'Response PerPiece Values
        Select Case strReturn
            ' Each case returns the total built by its own block. Any other strReturn reaches End
            ' Function and yields the Single default of 0.
            Case "Unit Coating"
                Return nValue
            Case "SashFrame Coating"
                Return nSashTotal
            Case "Screen Coating"
                Return nScreenRate
        End Select

    End Function

    ''' <summary>
    ''' Returns the casing coating charge for the sub-mull group containing oWindow, charged on the
    ''' group's first window only.
    ''' </summary>
    Private Function VinylExteriorCoatingPriceWrapping(oCommon As VSACommon, oWindow As Window, strReturn As String) As Single
        Dim nMasterWidths As Single
        Dim bDoor, bWindow As Boolean
        Dim bComplete As Boolean
        Dim bLooseFrame As Boolean
        Dim bKit As Boolean
        Dim wrapping As AVSAWrapping
        Dim nCornerTotal As Single
        Dim strCasingInterior, strParentWrapWhichPiece As String
        Dim thisWindow As AWindow
        Dim strLinking As String = "Yes"
        Dim nPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
        ' The wrapping hangs off the topmost window, so the parent chain is walked up to it.
        Dim rootWin As Window = oWindow
        Do While rootWin.ParentWindow IsNot Nothing
            rootWin = rootWin.ParentWindow
        Loop
        wrapping = rootWin.ParentWrapping
        Dim parentSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        ' Other group members return 0 so the casing is charged once per group. A window with no
        ' group, or an empty group, returns 999998 before any pricing.
        If parentSMG IsNot Nothing AndAlso parentSMG.WIDs.Count > 0 Then
            If oWindow IsNot parentSMG.WIDs(0) Then
                Return 0
            End If
        Else
            Return 999998
        End If

        ' Casing is read from the wrapping. "No Casing" suppresses the charge entirely.
        strCasingInterior = GetQuestionCurrentBackEndValue(CType(wrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        strParentWrapWhichPiece = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True)
        nMasterWidths = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
        Dim nMasterHeight As Single = CSSharedFunctions.CustomValue("GetSMGOverallROHeight", oCommon, oWindow)

        ' Footage rates for three sides and for four sides of the group's overall rough opening.
        Dim nFramingFeetRate As Single = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt3Sides", oCommon, oWindow)
        Dim n4SidesRate As Single = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt4Sides", oCommon, oWindow)
        bDoor = False
        bWindow = False
        ' A group containing any door is priced as a door, even if it also contains windows.
        For Each thisWindow In parentSMG.WIDs
            If CC_IsDoor(CType(thisWindow, Window)) Then
                bDoor = True
            End If
            If CC_IsWindow(CType(thisWindow, Window)) Then
                bWindow = True
            End If
        Next

        bComplete = CC_IsCompleteUnit(oWindow)
        bLooseFrame = CC_IsLooseFrame(oWindow)
        bKit = CC_IsComponentPartKit(oWindow)

        If (bComplete Or bLooseFrame Or bKit) And strCasingInterior <> "No Casing" Then
            If strReturn = "Casing Coating" Then
                Dim nCoatingPerLF As Single
                nCoatingPerLF = DataAccess.LookupPricingAttr("Exterior Coating Charge - Vinyl Accessories", "0", strLinking, "", nPriceBookID)
                ' Doors use three-sided footage and windows use four-sided. For example, 20 ft at
                ' 1.5 per foot gives 30.
                If bDoor Then
                    nCornerTotal = nFramingFeetRate * nCoatingPerLF
                ElseIf bWindow Then
                    nCornerTotal = n4SidesRate * nCoatingPerLF
                End If
                'Kits need Overall Width/Height
                If bKit And (strParentWrapWhichPiece = "Head" Or strParentWrapWhichPiece = "Sill") Then
                    nCornerTotal = (nMasterWidths / 12) * nCoatingPerLF
                ElseIf strParentWrapWhichPiece = "Left" Or strParentWrapWhichPiece = "Right" Then
                    nCornerTotal = (nMasterHeight / 12) * nCoatingPerLF
                End If
            End If
        End If
        ' Only "Casing Coating" returns a value. Case Else falls through to the Single default of
        ' 0.
        Select Case strReturn
            Case "Casing Coating"
                Return nCornerTotal
            Case Else

        End Select

    End Function

End Class

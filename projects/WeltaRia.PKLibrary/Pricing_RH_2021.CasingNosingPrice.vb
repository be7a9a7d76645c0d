' Computes one price-book charge for a window's casing, sill nosing, sill horns, back band, back
' bevel or interior casing, chosen by the strReturn key and returned as a Single.
' CasingNosingPrice works only for the first window of the window's sub mull group. It collects
' the group's distinct windowsets, reads casing answers from the outermost unit's wrapping, and
' gathers shape, color and size flags across every window in the group. From the group's leg
' dimensions and rough openings it derives casing lengths in feet, then prices the requested
' charge, mostly with LookupPricingAttr and LookupPricingDim calls keyed by the vendor price-book
' id. A closing Select Case returns that charge; other group windows get 0, and a missing or empty
' group gets 999998.
Imports WeltaRia
Imports WeltaRia.Data
Imports TormeVex
Imports ZALDETIA.DataAccess
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class Pricing_RH_2021
    Inherits VSAPKLibrary

#Region "PriceBook Attributes"
    ''' <summary>
    ''' strReturn names the charge wanted. A key that the closing Select Case does not list, or an
    ''' Exit Function in one of the guarded branches, ends the function with Single's default of 0.
    ''' The window priced must be the first member of its sub mull group.
    ''' </summary>
    Private Function CasingNosingPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single

#Region "------------------------------------Check to see if the product is in a Submullgroup------------------------------"
        'Create SMG Object (Sub Mull Group)
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)

        'Validate object
        If Not oSMG Is Nothing AndAlso oSMG.WIDs.Count > 0 Then
            ' Windows are compared by reference, so only the group's first window goes on. In a
            ' group of three windows, the first call returns the group's charge and the other two
            ' return 0, so the charge is not counted once per window.
            If Not oWindow Is oSMG.WIDs.Item(0) Then
                Return 0
            End If
        Else
            ' A missing or empty group returns the sentinel 999998 rather than a price of 0,
            ' before any answers are read.
            Return 999998
        End If

        'Create a list of WindowsetsInvolved, rather than processing per window
        Dim alWindowsetsInvolved As New List(Of Windowset)

        'Iterate through windows 
        For Each oSMGWindow As AWindow In oSMG.WIDs
            'First assume we will add it
            Dim bAddWindowset As Boolean = True

            'Iterate through WindowsetList
            For Each oSMGWindowset As Windowset In alWindowsetsInvolved
                'If we already added the windowset, then we do not need to add it for this window, as it's already been added
                If oSMGWindowset Is oSMGWindow.ParentWindowset Then
                    ' Reference equality on ParentWindowset keeps each windowset once, in
                    ' first-seen order. smList is later built from this list in the same order,
                    ' and the interior shape loop indexes back into it, so the two must stay
                    ' aligned.
                    bAddWindowset = False
                    Exit For
                End If
            Next

            'Only append (for this window)
            If bAddWindowset = True Then alWindowsetsInvolved.Add(oSMGWindow.ParentWindowset)
        Next

#End Region

#Region "Initialize Variables"
        ' Each accumulator starts at 0 and is set only in the branch for its strReturn key, so a
        ' key whose conditions all fail returns 0. The early exits below return extFlatUpsell,
        ' which is never assigned and so also returns 0.
        Dim extFlatUpsell As Single = 0.0
        Dim extAccessory As Single = 0.0
        Dim extMiteredRadius As Single = 0.0
        Dim extLoloColorsNoCasing As Single = 0.0
        Dim extMiteredCasing As Single = 0.0
        Dim extFlatCasHeadPrice As Single = 0.0
        Dim extFlatCasLSPrice As Single = 0.0
        Dim extFlatCasRSPrice As Single = 0.0
        Dim extFlatCasSillPrice As Single = 0.0
        Dim extNewKDoorHead As Single = 0.0
        Dim extTotalBaseCharge As Single = 0.0
        Dim extMiteredBackBand As Single = 0.0
        Dim extRadiusBackBandDXO As Single = 0.0
        Dim exCasingColor As Single = 0.0
        Dim extMiteredSillNosing As Single = 0.0
        Dim extNewKDoorSill As Single = 0.0
        Dim extMiteredBackBevel As Single = 0.0
        Dim extAppliedAccessory As Single = 0.0
        Dim extStdIntArch As Single = 0.0
        Dim extRadiusIntAccessory As Single = 0.0
        Dim extIntAccessory As Single = 0.0
        Dim extAppliedIntAccessory As Single = 0.0
        Dim extIntCasing As Single = 0.0
        Dim extIntCasingFinish As Single = 0.0
#End Region

#Region "------------------------------------PriceBook Variables and Core Code--------------------------------------------"

        'Set the Window Object at the Unit Level
        Dim oUnit As Window = oWindow
        ' Walks ParentWindow links up to the outermost window. Its wrapping holds the unit-level
        ' question groups, and its ProductConfiguration and Shape are tested later. A window with
        ' no parent is its own unit.
        While Not oUnit.ParentWindow Is Nothing
            oUnit = oUnit.ParentWindow
        End While
        ' lVendorID selects the price book for every lookup below, so all rates, factors and fixed
        ' charges come from the book tied to this window's library object.
        Dim lVendorID As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim oWrapping As AVSAWrapping = oUnit.ParentWrapping
        Dim exQG As QuestionGroup
        Dim ovQG As QuestionGroup

        ' Both groups come from the outermost unit's wrapping, so every window in the assembly
        ' reads the same casing answers. If either group is missing, the next line returns 0.
        exQG = oWrapping.QuestionGroups("Casing-Jambs-Trim")
        ovQG = oWrapping.QuestionGroups("Overall Dimensions")

        Dim bIsUnit As Boolean = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        Dim bIsLooseFrame As Boolean = CSSharedFunctions.CC_IsLooseFrame(oWindow)
        Dim bIsComponentPart As Boolean = CSSharedFunctions.CC_IsComponentPartKit(oWindow)

        If exQG Is Nothing Or ovQG Is Nothing Then Return extFlatUpsell
        ' Pricing continues only when both groups show at least one visible question and the
        ' window is a complete unit, a loose frame or a component part kit. Otherwise 0 is
        ' returned.
        If exQG.HasVisibleQuestions And ovQG.HasVisibleQuestions Then
            If bIsUnit = False And bIsLooseFrame = False And bIsComponentPart = False Then Return extFlatUpsell
        Else
            Return extFlatUpsell
        End If

        Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)
        'Get Questions From the PriceBook
        Dim extExtOSFCas As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")
        ' The component part type and the piece answer come from the window's own Unit group. The
        ' piece answer later limits vinyl exterior casing and interior casing lengths to a single
        ' radius, head, sill or leg piece.
        Dim extExtOSFCasUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece")

        ' A blank part type passes. The exterior casing part type passes only for vinyl, and the
        ' interior casing part type always passes. Any other nonblank part type returns 0.
        If (extExtOSFCas = "Exterior Casing/Accessories" And bIsVinyl = False) Or (extExtOSFCas <> "" And Not (extExtOSFCas = "Exterior Casing/Accessories" Or extExtOSFCas = "Interior Casing/Accessories")) Then Return extFlatUpsell

        ' These answers are shared by the whole assembly. The comparisons below treat an empty
        ' answer as no selection; for example, an empty casing answer fails every series test that
        ' opens casing pricing.
        Dim extCase As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        Dim extCaseAll4 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides")
        Dim extBackBev As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Back Bevel")
        Dim extBackBand As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Back Band")
        Dim extSillNose As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Sill Nosing")
        Dim extDoorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Door Sill")
        Dim extExtendedHorns As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Extended Horns")
        Dim extCustExtHornSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size")


        ' The apply answer becomes bApplyCase, and its text is used as a lookup column. The
        ' placement answer can force casing on all four sides or remove head casing.
        Dim extApplyCase As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
        Dim extCasingPlacement As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Casing Placement")

        ' Widths and thicknesses arrive as text. The general answers serve the special-width flat
        ' casing option, and the per-side answers serve the option that sets a width for each
        ' side.
        Dim extFlatCasWdth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Width")
        Dim extFlatCasWdthHead As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Width for Head")
        Dim extFlatCasWdthLS As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Width for Left Side")
        Dim extFlatCasWdthRS As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Width for Right Side")
        Dim extFlatCasWdthSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Width for Sill")
        Dim extFlatCasThk As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Thickness")
        Dim extFlatCasThkHead As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Thickness for Head")
        Dim extFlatCasThkLS As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Thickness for Left Side") ' Left Side
        Dim extFlatCasThkRS As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Thickness for Right Side") ' Right Side
        Dim extFlatCasThkSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Flat Casing Thickness for Sill")

        'Convert Questions
        Dim extFlatCasWdthNum As Single = 0.0
        Dim extFlatCasWdthHeadNum As Single = 0.0
        Dim extFlatCasWdthLSNum As Single = 0.0
        Dim extFlatCasWdthRSNum As Single = 0.0
        Dim extFlatCasWdthSillNum As Single = 0.0
        Dim extFlatCasThkNum As Single = 0.0
        Dim extFlatCasThkHeadNum As Single = 0.0
        Dim extFlatCasThkLSNum As Single = 0.0
        Dim extFlatCasThkRSNum As Single = 0.0
        Dim extFlatCasThkSillNum As Single = 0.0
        ' Blank answers are skipped, so their numbers stay 0. Frac2Num converts each remaining
        ' answer to a number for the width lookups and the 1.0625 thickness test.
        If Not extFlatCasWdth = "" Then extFlatCasWdthNum = CommonConstants.Frac2Num(extFlatCasWdth)
        If Not extFlatCasWdthHead = "" Then extFlatCasWdthHeadNum = CommonConstants.Frac2Num(extFlatCasWdthHead)
        If Not extFlatCasWdthLS = "" Then extFlatCasWdthLSNum = CommonConstants.Frac2Num(extFlatCasWdthLS)
        If Not extFlatCasWdthRS = "" Then extFlatCasWdthRSNum = CommonConstants.Frac2Num(extFlatCasWdthRS)
        If Not extFlatCasWdthSill = "" Then extFlatCasWdthSillNum = CommonConstants.Frac2Num(extFlatCasWdthSill)
        If Not extFlatCasThk = "" Then extFlatCasThkNum = CommonConstants.Frac2Num(extFlatCasThk)
        If Not extFlatCasThkHead = "" Then extFlatCasThkHeadNum = CommonConstants.Frac2Num(extFlatCasThkHead)
        If Not extFlatCasThkLS = "" Then extFlatCasThkLSNum = CommonConstants.Frac2Num(extFlatCasThkLS)
        If Not extFlatCasThkRS = "" Then extFlatCasThkRSNum = CommonConstants.Frac2Num(extFlatCasThkRS)
        If Not extFlatCasThkSill = "" Then extFlatCasThkSillNum = CommonConstants.Frac2Num(extFlatCasThkSill)

        ' Thickness part codes used for the flat casing thickness upcharge
        Dim sExtFlatCasThkPart As String = ""
        ' Buckets the thickness into a part code for LookupPricingDim. A thickness of 1.5 gives B
        ' and 2.0 gives C. Anything up to 1.25, including an unanswered 0, gives A, and a value
        ' above 2.0 leaves the code empty.
        If extFlatCasThkNum <= 1.25 Then
            sExtFlatCasThkPart = "A"
        ElseIf extFlatCasThkNum <= 1.75 Then
            sExtFlatCasThkPart = "B"
        ElseIf extFlatCasThkNum <= 2.0 Then
            sExtFlatCasThkPart = "C"
        End If

        ' The same A, B and C buckets are applied separately to the head, left side, right side
        ' and sill thicknesses, so each side of the per-side option can carry its own thickness
        ' upcharge.
        Dim sExtFlatCasThkHeadPart As String = ""
        If extFlatCasThkHeadNum <= 1.25 Then
            sExtFlatCasThkHeadPart = "A"
        ElseIf extFlatCasThkHeadNum <= 1.75 Then
            sExtFlatCasThkHeadPart = "B"
        ElseIf extFlatCasThkHeadNum <= 2.0 Then
            sExtFlatCasThkHeadPart = "C"
        End If

        Dim sExtFlatCasThkLSPart As String = ""
        If extFlatCasThkLSNum <= 1.25 Then
            sExtFlatCasThkLSPart = "A"
        ElseIf extFlatCasThkLSNum <= 1.75 Then
            sExtFlatCasThkLSPart = "B"
        ElseIf extFlatCasThkLSNum <= 2.0 Then
            sExtFlatCasThkLSPart = "C"
        End If

        Dim sExtFlatCasThkRSPart As String = ""
        If extFlatCasThkRSNum <= 1.25 Then
            sExtFlatCasThkRSPart = "A"
        ElseIf extFlatCasThkRSNum <= 1.75 Then
            sExtFlatCasThkRSPart = "B"
        ElseIf extFlatCasThkRSNum <= 2.0 Then
            sExtFlatCasThkRSPart = "C"
        End If

        Dim sExtFlatCasThkSillPart As String = ""
        If extFlatCasThkSillNum <= 1.25 Then
            sExtFlatCasThkSillPart = "A"
        ElseIf extFlatCasThkSillNum <= 1.75 Then
            sExtFlatCasThkSillPart = "B"
        ElseIf extFlatCasThkSillNum <= 2.0 Then
            sExtFlatCasThkSillPart = "C"
        End If

        ' Initial calcs complete


        Dim extSashMat As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
        ' The model text is tested with Contains for one model family. That family switches
        ' several casing and sill nosing lengths to the standard-size figures computed below.
        Dim exModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")

        Dim extNomSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)

        ' These product-type flags describe only the window being priced, not the whole group. The
        ' group-wide equivalents are accumulated in the loop over the group further down.
        Dim extSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(oWindow)
        Dim extIsTiltTurn As Boolean = CSSharedFunctions.CC_IsTiltTurn(oWindow)
        Dim extIsSliding As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oWindow)

        ' bIsExt together with bIsCorner marks a corner exterior door. For it, casing is replaced
        ' by a fixed corner price, and the back band, sill horns, back bevel and applied accessory
        ' keys return 0.
        Dim bIsExt As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        Dim bIsCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(oWindow)
        Dim bIsCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(oWindow)
        Dim bIsDHBay As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(oWindow)

        Dim bIsSHBay As Boolean = CSSharedFunctions.CC_IsSingleHungBay(oWindow)
        Dim bIsCorner As Boolean = CSSharedFunctions.CC_IsCornerSection(oWindow)
        Dim bIsNewKDoorPanels As Boolean = CSSharedFunctions.CC_IsNewKDoorPanels(oWindow)
        Dim bIsFSCSliding As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(oWindow)
        Dim bFSCHasSwingingTransom As Boolean = CSSharedFunctions.CC_IsFSCSwingingDoorTransom(oWindow)
        Dim bIsForgent As Boolean = CSSharedFunctions.CC_IsForgent(oWindow)
        Dim intNumPW As Single = 0.0
        ' The panels-wide count stays 0 when the window has no windowset or the layout question is
        ' missing. It only changes the sliding-door sill length adjustments below.
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then intNumPW = CSng(oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue)
        Dim sCallWidth As String = ""
        ' Call width and height are kept as display text because the sliding-door adjustment
        ' compares them with exact size labels. Either stays empty when the dimension or its
        ' answer is missing.
        If Not oWindow.Dimensions.Item("Call Width") Is Nothing AndAlso Not oWindow.Dimensions.Item("Call Width").CurrentAnswer Is Nothing Then sCallWidth = oWindow.Dimensions.Item("Call Width").CurrentAnswer.DisplayName
        Dim sCallHeight As String = ""
        If Not oWindow.Dimensions.Item("Call Height") Is Nothing AndAlso Not oWindow.Dimensions.Item("Call Height").CurrentAnswer Is Nothing Then sCallHeight = oWindow.Dimensions.Item("Call Height").CurrentAnswer.DisplayName
        '-------------------------------------------Declare New Year Codes-------------------------------------

        Dim strOrderYear As String = oWindow.SeriesName
        ' The series flags come from exact SeriesName matches, and bUltra accepts either of two
        ' names. A series matching none leaves all three False, which leaves only the vinyl and
        ' tilt-turn routes into exterior casing pricing.
        Dim bHeritage As Boolean = strOrderYear = "Heritage Series"
        Dim bUltra As Boolean = strOrderYear = "Ultra Series" Or strOrderYear = "VistaLuxe Collection"
        Dim bWQ As Boolean = strOrderYear = "Windquest Series"
        '------------------------------------------------------------------------------------------------------

#Region "Mull Check"
        ' mullUp marks a mulled assembly. More than one distinct windowset always counts;
        ' otherwise the group's mulls are checked for a nonzero extension.
        Dim mullUp As Boolean = False
        If alWindowsetsInvolved.Count > 1 Then
            mullUp = True
        Else
            For Each m As Mull In oSMG.Mulls
                'If the mull extension is not 0 then there is a mullup
                If bIsVinyl And Not m.Value = 0.5 Then
                    mullUp = True
                ElseIf Not bIsVinyl And Not m.Value = 0.0 Then
                    mullUp = True
                End If
            Next
        End If

#End Region

#Region "New Print Header Info"
        ' These four flags record whether some window beside a typed mull lacks a typed mull on a
        ' perpendicular side. They only change accessory groove filler pricing on mulled units,
        ' where they reduce the head, sill and leg counts or skip the radius charge.
        Dim bColClosedMullLeft As Boolean = False
        Dim bRowClosedMullTop As Boolean = False
        Dim bColClosedMullRight As Boolean = False
        Dim bRowClosedMullBottom As Boolean = False
        Dim smCheck As WindowList
        For Each m As Mull In oSMG.Mulls
            ' Mulls with MullType 0 are ignored. smCheck is rebuilt for each typed mull, so only
            ' that mull's neighbouring windows are examined.
            If Not m.MullType = 0 Then
                smCheck = New WindowList
                If m.MullOrientation = MullOrientations.Horizontal Then
                    ' For a horizontal mull taller than 0, each window above or below it is
                    ' checked. A window with no typed left mull sets bRowClosedMullTop, and one
                    ' with no typed right mull sets bRowClosedMullBottom.
                    If m.Height > 0 Then
                        smCheck.AddRange(m.TopWindows)
                        smCheck.AddRange(m.BottomWindows)
                        For Each w As AWindow In smCheck
                            Dim bHasLeftMulls As Boolean = False
                            For Each l As Mull In w.LeftMulls
                                If Not l.MullType = 0 Then
                                    bHasLeftMulls = True
                                End If
                            Next
                            If bHasLeftMulls = False Then
                                bRowClosedMullTop = True
                            End If
                            Dim bHasRightMulls As Boolean = False
                            For Each l As Mull In w.RightMulls
                                If Not l.MullType = 0 Then
                                    bHasRightMulls = True
                                End If
                            Next
                            If bHasRightMulls = False Then
                                bRowClosedMullBottom = True
                            End If
                        Next

                    End If

                ElseIf m.MullOrientation = MullOrientations.Vertical Then
                    ' For a vertical mull wider than 0, each window to its left or right is
                    ' checked. A window with no typed bottom mull sets bColClosedMullLeft, and one
                    ' with no typed top mull sets bColClosedMullRight.
                    If m.Width > 0 Then
                        smCheck.AddRange(m.LeftWindows)
                        smCheck.AddRange(m.RightWindows)
                        For Each w As AWindow In smCheck
                            Dim bHasBottomMulls As Boolean = False
                            For Each l As Mull In w.BottomMulls
                                If Not l.MullType = 0 Then
                                    bHasBottomMulls = True
                                End If
                            Next
                            If bHasBottomMulls = False Then
                                bColClosedMullLeft = True
                            End If
                            Dim bHasTopMulls As Boolean = False
                            For Each l As Mull In w.TopMulls
                                If Not l.MullType = 0 Then
                                    bHasTopMulls = True
                                End If
                            Next
                            If bHasTopMulls = False Then
                                bColClosedMullRight = True
                            End If
                        Next
                    End If

                End If
            End If
        Next
#End Region

        ' Flags that start False become True if any group window qualifies. bIsGeometric, bFree
        ' and bRefabMatch start True and turn False as soon as one window fails, so after the loop
        ' every flag describes the whole group.
        Dim bDoor As Boolean = False
        Dim bKnockout As Boolean = False
        Dim bRadHead As Boolean = False
        Dim bOmitSill As Boolean = False
        Dim bStdVinylGeo As Boolean = False
        Dim bRadiusBack As Boolean = False
        Dim bIsGeometric As Boolean = True
        Dim bAnodize As Boolean = False
        Dim bHasMix As Boolean = False
        Dim bAnodizeChampagne As Boolean = False
        Dim strExtColor As String = ""
        ' strPLE records custom sizing across the group: N while none is found, W after a custom
        ' width, H after a custom height, and B once both appear. It becomes the back band lookup
        ' key.
        Dim strPLE As String = "N"
        Dim bRefabMatch = True
        Dim bSlider = False
        Dim bDH = False
        Dim bFree = True
        Dim bCloud As Boolean = False
        Dim bSahara As Boolean = False
        Dim bFilm As Boolean = False
        Dim bIsCACS As Boolean = False
        Dim bIsDHCS As Boolean = False
        Dim strDefCol As String = ""

        ' Every window in the group is visited, not only the one being priced. So door, casement,
        ' sliding, double-hung and radius features of any member change the group's pricing.
        For Each owindow1 As Window In oSMG.WIDs
            If CSSharedFunctions.CC_IsExteriorDoor(owindow1) = True _
                Or CSSharedFunctions.CC_IsSlidingDoor(owindow1) = True _
                Or CSSharedFunctions.CC_IsFoldingDoorOrWindow(owindow1) _
                Or CSSharedFunctions.CC_IsWindowWithFloorSill(owindow1) = True Then bDoor = True
            If CSSharedFunctions.CC_IsCasementProduct(owindow1) = True Then bKnockout = True
            If CSSharedFunctions.CC_IsSlidingDoor(owindow1) = True Then bSlider = True
            If CSSharedFunctions.CC_IsDoubleHung(owindow1) = True Then bDH = True
            ' Radius heads, full circles and ovals set bRadHead. bRadiusBack is set only for such
            ' windows whose Shape is neither 26 nor 27, and it alone allows the single-unit radius
            ' casing charge.
            If CSSharedFunctions.CC_IsRadiusHead(owindow1) = True OrElse CSSharedFunctions.CC_IsFullCircleOval(owindow1) = True Then
                bRadHead = True
                If Not owindow1.Shape = 26 And Not owindow1.Shape = 27 Then
                    bRadiusBack = True
                End If
            End If
            If CSSharedFunctions.CC_IsStandardRoundTop(owindow1) = True Then bOmitSill = True
            If CSSharedFunctions.CC_StdVinylGeo(owindow1) = True Then bStdVinylGeo = True
            If CSSharedFunctions.CC_IsGeometric(owindow1) = False Then bIsGeometric = False

            ' bFree stays True only if every window is rectangular. It chooses lookup code 53
            ' rather than 54 for applied exterior and interior accessories.
            If Not owindow1.Shape = WindowTypes.Rectangle Then bFree = False
            ' Both direct-set checks set bIsDHCS. On radius heads, that flag adds the bend labor
            ' charge to exterior casing.
            If CSSharedFunctions.CC_IsForgentDoubleHungDirectSet(owindow1) Then bIsDHCS = True
            If CSSharedFunctions.CC_IsForgentCasementAwningDirectSet(owindow1) Then bIsDHCS = True

            ' Color and finish answers are read per window, so one window with a different finish
            ' can change the anodize, mix or color flags for the whole group.
            Dim strExtCasingFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(owindow1, "Species-Finish-Color", "Exterior Casing Finish")
            Dim strExtFrameFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(owindow1, "Species-Finish-Color", "Exterior Frame Finish")
            Dim strExtFinType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(owindow1, "Species-Finish-Color", "Exterior Finish Type")
            Dim strExtCasingCol As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(owindow1, "Species-Finish-Color", "Exterior Casing/Accessories Color")
            Dim strExtFrameCol As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(owindow1, "Species-Finish-Color", "Exterior Frame Color")
            Dim strExtCol As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(owindow1, "Species-Finish-Color", "Exterior Color")
            Dim strExtFiCCol As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(owindow1, "Species-Finish-Color", "Exterior Film Casing/Accessories Color")
            Dim strBaseCol As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(owindow1, "Species-Finish-Color", "Base Color")

            ' The exterior finish falls back from casing finish to frame finish to finish type,
            ' taking the first nonblank one. The color falls back the same way, from casing color
            ' to frame color to exterior color.
            Dim strExtCas As String = strExtCasingFin
            If strExtCas = "" Then strExtCas = strExtFrameFin
            If strExtCas = "" Then strExtCas = strExtFinType

            Dim strExtFiCas As String = strExtCasingCol
            If strExtFiCas = "" Then strExtFiCas = strExtFrameCol
            If strExtFiCas = "" Then strExtFiCas = strExtCol

            ' Anodized windows set bAnodize, and Champagne or Auburn also sets bAnodizeChampagne.
            ' Once any window sets Auburn, a later Champagne window cannot replace it. strExtColor
            ' then picks the color multiplier row.
            Select Case strExtCas
                Case "Anodized"
                    bAnodize = True
                    If strExtFiCas = "Champagne" Then
                        bAnodizeChampagne = True
                        If Not strExtColor = "Auburn" Then
                            strExtColor = "Champagne"
                        End If
                    ElseIf strExtFiCas = "Auburn" Then
                        bAnodizeChampagne = True
                        strExtColor = "Auburn"
                    End If
                ' A custom fluoropolymer color, or the mica fluoropolymer finish, sets bHasMix.
                ' That adds the same surcharge lookup as anodizing but never the color multiplier.
                Case "70% Fluoropolymer", "Mica 70% Fluoropolymer"
                    If strExtFiCas.Contains("Custom") Or strExtCas = "Mica 70% Fluoropolymer" Then
                        bHasMix = True
                    End If
            End Select
            ' bRefabMatch turns False when any window has both frame and casing colors answered
            ' and they differ. A window missing either answer does not affect it.
            If Not strExtFrameCol = "" And Not strExtCasingCol = "" Then
                If Not strExtFrameCol = strExtCasingCol Then
                    bRefabMatch = False
                End If
            End If
            ' With the frame extrusion casing, strDefCol takes the film casing color when it is
            ' set, is not None and differs from the base color; otherwise it takes the base color.
            ' The last window visited decides it, and it becomes the color key only for bIsForgent
            ' units.
            If extCase = "Exterior Frame Extrusion" Then
                If Not strBaseCol = strExtFiCCol And Not strExtFiCCol = "None" And Not strExtFiCCol = "" Then
                    strDefCol = strExtFiCCol
                Else
                    strDefCol = strBaseCol
                End If
            Else
                ' Otherwise, the base and film colors set the Cloud, Sahara or film flags. Several
                ' can be True across windows, and the color key below tests Cloud first, then
                ' Sahara, then film.
                If strBaseCol = "Cloud" And strExtFiCCol = "None" Then
                    bCloud = True
                ElseIf strBaseCol = "Sahara" And strExtFiCCol = "None" Then
                    bSahara = True
                ElseIf strExtFiCCol = "Cloud" Then
                    bCloud = True
                ElseIf strExtFiCCol = "Sahara" Then
                    bSahara = True
                ElseIf strBaseCol = "Cloud" And Not strExtFiCCol = "None" Then
                    bFilm = True
                ElseIf strBaseCol = "Sahara" And Not strExtFiCCol = "None" Then
                    bFilm = True
                End If
            End If
            Dim bCustomWidth As Boolean = CSSharedFunctions.CC_CustomWidth(owindow1)
            Dim bCustomHeight As Boolean = CSSharedFunctions.CC_CustomHeight(owindow1)

            ' Custom width and height fold into strPLE. A window with both gives B. A window with
            ' a custom width followed by another with a custom height moves N to W and then to B.
            If bCustomWidth = True And bCustomHeight = True Then
                strPLE = "B"
            ElseIf bCustomWidth = True And strPLE = "N" Then
                strPLE = "W"
            ElseIf bCustomWidth = True And strPLE = "H" Then
                strPLE = "B"
            ElseIf bCustomHeight = True And strPLE = "N" Then
                strPLE = "H"
            ElseIf bCustomHeight = True And strPLE = "W" Then
                strPLE = "B"
            End If
        Next

        Dim bStraightHead As Boolean = bRadHead

        ' Inswing and outswing come from the outermost unit and only matter for the casing base
        ' charge.
        Dim bInswing As Boolean = (oUnit.ProductConfiguration = ProductConfigurations.Inswing)
        Dim bOutswing As Boolean = (oUnit.ProductConfiguration = ProductConfigurations.Outswing)

        'Angle & Mull Checks
        Dim strWindowset As String = "RECT"
        ' strWindowset keeps the highest-ranked shape across windowsets, in the order OV, EH, GT,
        ' FC, HC, QTR, SEG, then RECT. Each test excludes the codes ranked above it, so windowsets
        ' HC then EH end at EH, and EH then HC stays EH.
        For Each oWindowset As Windowset In alWindowsetsInvolved
            If oWindowset.Shape = WindowTypes.OvalRound Then
                strWindowset = "OV"
            ElseIf (oWindowset.Shape = WindowTypes.Angle2 Or oWindowset.Shape = WindowTypes.Angle3 Or oWindowset.Shape = WindowTypes.Angle4 Or oWindowset.Shape = WindowTypes.Angle5) And Not strWindowset = "OV" Then
                strWindowset = "EH"
            ElseIf (oWindowset.Shape = 26 Or oWindowset.Shape = 27) And (Not strWindowset = "OV" And Not strWindowset = "EH") Then
                strWindowset = "GT"
            ElseIf oWindowset.Shape = WindowTypes.Any4Angle And (Not strWindowset = "OV" And Not strWindowset = "EH" And Not strWindowset = "GT") Then
                strWindowset = "FC"
            ElseIf (oWindowset.Shape = WindowTypes.HalfCircleX Or oWindowset.Shape = WindowTypes.HalfCircleY) And (Not strWindowset = "OV" And Not strWindowset = "EH" And Not strWindowset = "GT" And Not strWindowset = "FC") Then
                strWindowset = "HC"
            ElseIf (oWindowset.Shape = WindowTypes.QuarterCircleX Or oWindowset.Shape = WindowTypes.QuarterCircleY) And (Not strWindowset = "OV" And Not strWindowset = "EH" And Not strWindowset = "GT" And Not strWindowset = "FC" And Not strWindowset = "HC") Then
                strWindowset = "QTR"
            ElseIf (oWindowset.Shape = WindowTypes.Trap5 Or oWindowset.Shape = WindowTypes.Trap2 Or oWindowset.Shape = WindowTypes.Trap6 Or oWindowset.Shape = WindowTypes.Trap3) And (Not strWindowset = "OV" And Not strWindowset = "EH" And Not strWindowset = "GT" And Not strWindowset = "FC" And Not strWindowset = "HC" And Not strWindowset = "QTR") Then
                strWindowset = "SEG"
            End If
        Next

        Dim strLooseTyp As String = ""
        Dim strRoughTyp As String = ""
        For Each oWindowset As Windowset In alWindowsetsInvolved
            If oWindowset.Shape = WindowTypes.Any4Angle Then
                strLooseTyp = "FC"
                strRoughTyp = "FC"
            ElseIf oWindowset.Shape = WindowTypes.HalfCircleX Then
                strLooseTyp = "HCNoLeg"
                strRoughTyp = "HCNoLeg"
            ElseIf oWindowset.Shape = WindowTypes.HalfCircleY Then
                strLooseTyp = "HCLeg"
                strRoughTyp = "HCLeg"
            ElseIf oWindowset.Shape = WindowTypes.QuarterCircleX Then
                strLooseTyp = "QCNoLeg"
                strRoughTyp = "QCNoLeg"
            ElseIf oWindowset.Shape = WindowTypes.QuarterCircleY Then
                strLooseTyp = "QCLeg"
                strRoughTyp = "QCLeg"
            ElseIf oWindowset.Shape = WindowTypes.Trap5 Then
                strLooseTyp = "SegNoLeg"
                strRoughTyp = "SegNoLeg"
            ElseIf oWindowset.Shape = WindowTypes.Trap2 Then
                strLooseTyp = "SegLeg"
                strRoughTyp = "SegLeg"
            ElseIf oWindowset.Shape = WindowTypes.Trap6 Then
                strLooseTyp = "QtrSegNoLeg"
                strRoughTyp = "QtrSegNoLeg"
            ElseIf oWindowset.Shape = WindowTypes.Trap3 Then
                strLooseTyp = "QtrSegLeg"
                strRoughTyp = "QtrSegLeg"
            ElseIf oWindowset.Shape = WindowTypes.Pentagon Then
                strLooseTyp = "Pent"
                strRoughTyp = "Pent"
            ElseIf oWindowset.Shape = WindowTypes.Trapazoid Then
                strLooseTyp = "Trap"
                strRoughTyp = "Trap"
            ElseIf oWindowset.Shape = WindowTypes.RightTriangle Then
                strLooseTyp = "RTri"
                strRoughTyp = "RTri"
            ElseIf oWindowset.Shape = WindowTypes.InverseRightTriangle Then
                strLooseTyp = "ITri"
                strRoughTyp = "ITri"
            ElseIf oWindowset.Shape = WindowTypes.CrossCorner Then
                strLooseTyp = "CC"
                strRoughTyp = "CC"
            ElseIf oWindowset.Shape = WindowTypes.DoubleCircle Then
                strLooseTyp = "DCC"
                strRoughTyp = "DCC"
            ElseIf oWindowset.Shape = WindowTypes.Octogon Then
                strLooseTyp = "Oct"
                strRoughTyp = "Oct"
            End If
        Next

        'pack transom at the bottom forgent
        If bIsForgent = True And mullUp = True And bRadHead = True Then
            strRoughTyp = "QCLeg" 'only selection with qty 2 in slope HC tranny
        End If

        'Define the window types for the new miters
        Dim smList As New List(Of String)
        ' smList holds one unranked shape code per windowset, with RECT for any other shape. The
        ' loops that add a shape charge skip RECT, so a group of one half circle and one rectangle
        ' is charged for one shape.
        For Each oWindowset As Windowset In alWindowsetsInvolved
            If oWindowset.Shape = WindowTypes.OvalRound Then
                smList.Add("OV")
            ElseIf (oWindowset.Shape = WindowTypes.Angle2 Or oWindowset.Shape = WindowTypes.Angle3 Or oWindowset.Shape = WindowTypes.Angle4 Or oWindowset.Shape = WindowTypes.Angle5) Then
                smList.Add("EH")
            ElseIf (oWindowset.Shape = 26 Or oWindowset.Shape = 27) Then
                smList.Add("GT")
            ElseIf oWindowset.Shape = WindowTypes.Any4Angle Then
                smList.Add("FC")
            ElseIf (oWindowset.Shape = WindowTypes.HalfCircleX Or oWindowset.Shape = WindowTypes.HalfCircleY) Then
                smList.Add("HC")
            ElseIf (oWindowset.Shape = WindowTypes.QuarterCircleX Or oWindowset.Shape = WindowTypes.QuarterCircleY) Then
                smList.Add("QTR")
            ElseIf (oWindowset.Shape = WindowTypes.Trap5 Or oWindowset.Shape = WindowTypes.Trap2 Or oWindowset.Shape = WindowTypes.Trap6 Or oWindowset.Shape = WindowTypes.Trap3) Then
                smList.Add("SEG")
            Else
                smList.Add("RECT")
            End If
        Next

        ' These three lengths, in feet, feed the casing, sill nosing and radius casing prices.
        ' Each stays 0 on paths that do not set it.
        Dim extCasingLen As Single = 0.0
        Dim extSillNoseLen As Single = 0.0
        Dim extRadiusCasingLen As Single = 0.0

        ' extLegACas pairs with the rough opening width and extLegBCas with the height, as the
        ' fallback below shows. Both come from the named custom calculations and cover the whole
        ' group.
        Dim extLegACas As Single = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, oWindow)
        Dim extLegBCas As Single = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", oCommon, oWindow)

        ' The head legs are crossed over: extLegAHead holds the height value and extLegBHead the
        ' width value. So the head formulas below count two sides of height plus one width.
        Dim extLegAHead As Single = extLegBCas
        Dim extLegBHead As Single = extLegACas

        ' adding half inch increments to all casing
        Dim rRO As Single = 0.0
        Dim rORO As Single = 0.0
        ' The overall rough opening answers win when present and nonzero. A missing question or a
        ' zero answer falls back to the group legs plus half an inch, so a 36 by 48 group gives
        ' 36.5 by 48.5.
        If Not ovQG Is Nothing Then
            If Not ovQG.Questions("Overall Rough Opening Width") Is Nothing Then rRO = ovQG.Questions("Overall Rough Opening Width").CurrentFloatValue
            If Not ovQG.Questions("Overall Rough Opening Height") Is Nothing Then rORO = ovQG.Questions("Overall Rough Opening Height").CurrentFloatValue
        End If
        If rRO = 0 Then rRO = extLegACas + 0.5
        If rORO = 0 Then rORO = extLegBCas + 0.5

        'Legacy Casing
        Dim extLegCas As Single = (MathHelpers.Round(extLegBHead / 12, 0.01, GeneralMath.RoundDirection.Down) + MathHelpers.Round(extLegAHead / 12, 0.01, GeneralMath.RoundDirection.Down)) * 2
        extLegCas = MathHelpers.Round(extLegCas, 0.01, GeneralMath.RoundDirection.Nearest)
        ' Two heights plus one width, in feet. A group 36 wide and 48 high gives (96 + 36) / 12 =
        ' 11.00 feet for head and sides without the sill.
        Dim extLegHead As Single = (extLegAHead * 2 + extLegBHead) / 12
        extLegHead = MathHelpers.Round(extLegHead, 0.01, GeneralMath.RoundDirection.Nearest)
        ' The rough opening perimeter in feet. Openings of 36.5 and 48.5 give (85 × 2) / 12 ≈
        ' 14.17 after rounding to 0.01.
        Dim extLegCasing As Single = ((rRO + rORO) * 2) / 12

        If bIsForgent = True Then
            ' For bIsForgent units, the length is multiplied by the factor looked up under
            ' ScrapFactor before rounding. The same multiplier recurs below for casing, sill
            ' nosing and radius lengths.
            extLegCasing = extLegCasing * oCommon.LookupPricingAttr("ScrapFactor", "1676", "-", "-", lVendorID)
        End If

        extLegCasing = MathHelpers.Round(extLegCasing, 0.01, GeneralMath.RoundDirection.Nearest)

        ' One width plus two heights, in feet. Openings of 36.5 and 48.5 give (36.5 + 97) / 12 ≈
        ' 11.13, which several branches use for head and sides without a sill.
        Dim extLegCasingAll4 As Single = (rRO + rORO * 2) / 12

        If bIsForgent = True Then
            extLegCasingAll4 = extLegCasingAll4 * oCommon.LookupPricingAttr("ScrapFactor", "1676", "-", "-", lVendorID)
        End If
        extLegCasingAll4 = MathHelpers.Round(extLegCasingAll4, 0.01, GeneralMath.RoundDirection.Nearest)

        'SG Sill
        Dim extSGDSill As Single = 0.0
        If bIsGeometric = True Then
            If rRO >= rORO Then
                extSGDSill = rRO
            End If
            If rORO > rRO Then
                extSGDSill = rORO
            End If
        End If

        '-----------------------------------------This is the Vinyl Geo part of the code--------------------------------------------------
        Dim extStandardSill As Single = 0.0
        Dim extStandardHeight As Single = 0.0

        ' The widths returned for each group window are summed, while the height comes from the
        ' first window that returns a nonzero height. Windows of 24 and 30 give a 54 inch standard
        ' sill.
        For Each w As Window In oSMG.WIDs
            extStandardSill += CSSharedFunctions.CustomValue("GetNextLargestBSWidth", oCommon, w)
            If extStandardHeight = 0.0 Then
                extStandardHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, w)
            End If
        Next

        ' The summed standard width becomes the sill nosing length for the special model family on
        ' unmulled units.
        Dim extWPTHVinylLen As Single = extStandardSill
        ' Standard-size head plus two sides, in feet. A standard size 54 wide and 60 high gives
        ' (120 + 54) / 12 = 14.50.
        Dim extLenPerSideSill As Single = (extStandardHeight * 2 + extStandardSill) / 12

        ' Only unmulled, non-vinyl sliding doors with no custom sizing get these adjustments. With
        ' a 72 standard width, 2 panels and an 80 standard height, the remodel call height gives
        ' (72 + 1 + 82.5 × 2) / 12 ≈ 19.83. The other call width instead subtracts 3 inches per
        ' panel from the width.
        If Not mullUp And extIsSliding And Not bIsVinyl And strPLE = "N" Then
            If sCallHeight = "6-6 (Remod)" Then
                extLenPerSideSill = (extStandardSill + intNumPW * 0.5 + (extStandardHeight + 2.5) * 2) / 12
            ElseIf sCallWidth = "6-6" Then
                extLenPerSideSill = (extStandardSill - intNumPW * 3 + extStandardHeight * 2) / 12
            End If
        End If

        extLenPerSideSill = MathHelpers.Round(extLenPerSideSill, 0.01, GeneralMath.RoundDirection.Nearest)

        ' The full perimeter of the standard size, in feet. A 54 by 60 standard size gives 228 /
        ' 12 = 19.00.
        Dim extLPSCasingSill As Single = (extStandardSill + extStandardHeight) * 2 / 12

        extLPSCasingSill = MathHelpers.Round(extLPSCasingSill, 0.01, GeneralMath.RoundDirection.Nearest)

        'Bay and bow casing
        Dim extCasingLenSides As Single = 0.0

        ' For non-vinyl bay and bow groups, the member widths are summed and replace the head
        ' width. The rough openings, head length and casing length are then recomputed from that
        ' sum. Three 30 inch units with a 48 inch height give a head length of (96 + 90) / 12 =
        ' 15.50.
        If (bIsCasementBay Or bIsCasementBow Or bIsDHBay Or bIsSHBay) And Not bIsVinyl Then
            For Each w As Window In oSMG.WIDs
                extCasingLenSides += w.Width
            Next
            extLegBHead = extCasingLenSides
            rRO = extCasingLenSides
            rORO = extLegAHead
            extLegHead = (extLegAHead * 2 + extCasingLenSides) / 12
            extLegCas = (extLegAHead + extCasingLenSides) * 2 / 12
        End If

        ' An unmulled octagon, four-angle or oval window is cased on all four sides whatever the
        ' answer says.
        If Not mullUp AndAlso (oWindow.Shape = WindowTypes.Octogon Or oWindow.Shape = WindowTypes.Any4Angle Or oWindow.Shape = WindowTypes.OvalRound) Then
            extCaseAll4 = "Yes"
        End If

        Dim bCasingAll4 As Boolean = False
        ' Casing on all four sides comes either from that answer or from a placement answer
        ' listing head, sides and sill.
        If extCaseAll4 = "Yes" Or extCasingPlacement = "Head, Sides, and Sill" Then
            bCasingAll4 = True
        End If

        ' CStr of a Boolean yields True or False, and that text is the lookup column that
        ' separates applied from unapplied casing rates.
        Dim bApplyCase As Boolean = extApplyCase = "Yes"
        Dim bRadiusCharged As Boolean = False

        Dim eReturnCode As PricingReturnCodes

#End Region

#Region "Get Price"

        ' Custom casing skips all exterior casing, back band and four-sides pricing. The later
        ' keys, such as sill nosing and interior casing, still run.
        If extCase <> "Custom Casing" Then
            ' And binds tighter than Or, so this is four alternatives. They are: bHeritage with a
            ' nonblank casing other than standard brickmould; a tilt-turn with standard
            ' brickmould; bUltra with a casing other than none, prep only or blank; or vinyl with
            ' a casing other than none or blank.
            If bHeritage And Not extCase = "" And Not extCase = "Standard Brickmould" Or extIsTiltTurn And extCase = "Standard Brickmould" Or bUltra And Not (extCase = "No Casing" Or extCase = "Casing Prep Only" Or extCase = "") Or bIsVinyl And Not (extCase = "No Casing" Or extCase = "") Then
                ' Unmulled units take lengths from the legacy legs and rough openings. Mulled
                ' units take them in the Else branch below, which also adds radius charges.
                If Not mullUp Then
                    If Not bIsVinyl Then
                        ' Non-vinyl lengths depend on series, all-four casing, sliding and the
                        ' model-family test. An all-four sliding unit under bHeritage matches one
                        ' of the all-four branches before it reaches the sliding branch at the
                        ' end.
                        If Not bCasingAll4 And bHeritage And Not extIsSliding And Not exModel.Contains("Magnum") Then
                            extCasingLen = extLegHead
                        ElseIf Not bCasingAll4 And bHeritage And Not extIsSliding And exModel.Contains("Magnum") Then
                            extCasingLen = extLenPerSideSill
                        ElseIf bCasingAll4 And bHeritage And Not exModel.Contains("Magnum") Then
                            extCasingLen = extLegCas
                        ElseIf bCasingAll4 And bHeritage And exModel.Contains("Magnum") Then
                            extCasingLen = extLPSCasingSill
                        ElseIf bUltra And extCasingPlacement = "No Head Casing - Sides Only" Then
                            ' bUltra lengths round up to whole feet. Sides only at a 48 inch
                            ' height give 96 / 12 = 8, while a 50 inch height gives 8.33, which
                            ' rounds up to 9.
                            extCasingLen = MathHelpers.Round(extLegAHead * 2 / 12, 1, GeneralMath.RoundDirection.Up)
                        ElseIf bUltra And Not bCasingAll4 Then
                            extCasingLen = MathHelpers.Round((extLegAHead * 2 + extLegBHead) / 12, 1, GeneralMath.RoundDirection.Up)
                        ElseIf bUltra And bCasingAll4 Then
                            extCasingLen = MathHelpers.Round((extLegBHead + extLegAHead) * 2 / 12, 1, GeneralMath.RoundDirection.Up)
                        ElseIf bHeritage And extIsSliding Then
                            extCasingLen = extLenPerSideSill
                        End If
                    ElseIf (Not extSillNose = "Standard Sill Nosing" And Not extCase = "Head Expander" And (Not extSillNose = "Exterior Frame Extrusion Sill Nosing" And Not extCase = "Exterior Frame Extrusion") Or extCase = """J"" Channel") And Not bDoor And Not bStraightHead Then
                        extCasingLen = extLegCasing
                    ElseIf extCase = "Head Expander" Then
                        ' A head expander covers only the head, priced on the rough opening width
                        ' in feet.
                        extCasingLen = rRO / 12
                    ElseIf extSillNose = "Standard Sill Nosing" And Not bDoor And Not bStraightHead Then
                        extCasingLen = extLegCasingAll4
                        If extSillNose = "Standard Sill Nosing" Then
                            extSillNoseLen = rRO / 12
                            If bIsForgent Then
                                extSillNoseLen *= oCommon.LookupPricingAttr("ScrapFactor", "1676", "-", "-", lVendorID)
                            End If
                        End If
                    ElseIf extSillNose = "Standard Sill Nosing" Then
                        ' With standard sill nosing on a door or a bStraightHead unit, the
                        ' head-and-sides length moves to radius casing and the casing length
                        ' becomes 0. The sill scrap factor applies only when bIsForgent and
                        ' bStraightHead both hold.
                        extRadiusCasingLen = extLegCasingAll4
                        extSillNoseLen = rRO / 12
                        If bIsForgent And bStraightHead Then
                            extSillNoseLen *= oCommon.LookupPricingAttr("ScrapFactor", "1676", "-", "-", lVendorID)
                        End If
                        extCasingLen = 0
                    ElseIf ((extCase = "2"" Brickmould" Or extCase = "3 1/2"" Brickmould" Or extCase = "3 1/2"" Flat Casing" Or extCase = "Baltimore Brickmould") And Not extCase = "Standard Brickmould" Or (extCase = """J"" Channel" Or extCase = "Frame Expander" Or extCase = "Stucco Fin" Or extCase = "Nailing Fin")) And Not bDoor And bStraightHead Then
                        extCasingLen = 0
                        extRadiusCasingLen = extLegCasing
                    ElseIf bDoor Then
                        ' Doors get head and two sides but no sill.
                        extCasingLen = extLegCasingAll4
                    ElseIf extSillNose = "Exterior Frame Extrusion Sill Nosing" And extCase = "Exterior Frame Extrusion" Then
                        extCasingLen = extLegCasingAll4
                        extSillNoseLen = rRO / 12
                    End If
                Else
                    ' Mulled groups with a radius head first add a per-shape radius charge, whose
                    ' row depends on the series flags. Their lengths are then taken from the group
                    ' legs.
                    If bRadHead Then
                        If bHeritage And Not (extCase = "Standard Brickmould" Or extCase = "1 15/16"" Flat Casing" Or extCase = "No Casing") And Not bRadiusCharged Then
                            ' bHeritage rows are keyed by each shape code in smList, so a half
                            ' circle and a quarter circle add the HC and QTR rows under code 12.
                            For Each strShape As String In smList
                                If strShape <> "RECT" Then
                                    extMiteredRadius += oCommon.LookupPricingAttr(strShape, "12", "-", "-", lVendorID)
                                End If
                            Next
                            If extMiteredRadius <> 0 Then
                                bRadiusCharged = True
                            End If
                        ElseIf bUltra And Not extCase = "No Casing" And Not extCase = "Casing Prep Only" And Not bRadiusCharged Then
                            ' bUltra adds the same code 13 row for every shaped windowset. The
                            ' exception is accessory groove filler with bColClosedMullRight set,
                            ' which adds nothing.
                            If Not ((extCase = "Accessory Groove Filler (BU825)" Or extCase = "Accessory Groove Filler (BU940/BU941)") And bColClosedMullRight) Then
                                For Each strShape As String In smList
                                    If strShape <> "RECT" Then
                                        extMiteredRadius += oCommon.LookupPricingAttr("Yes", "13", "-", "-", lVendorID)
                                    End If
                                Next
                                If extMiteredRadius <> 0 Then
                                    bRadiusCharged = True
                                End If
                            End If
                        ElseIf bIsVinyl And Not bIsForgent And Not extCase = "No Casing" And Not bRadiusCharged Then
                            For Each strShape As String In smList
                                If strShape <> "RECT" Then
                                    ' Vinyl units that are not bIsForgent add the strWindowset row
                                    ' once per shaped windowset, so two shaped windowsets add that
                                    ' ranked row twice. J channel, stucco fin and nailing fin
                                    ' restart the sum using code 15 instead of 14.
                                    extMiteredRadius += oCommon.LookupPricingAttr(strWindowset, "14", "-", "-", lVendorID)
                                End If
                            Next
                            If bIsVinyl And (extCase = """J"" Channel" Or extCase = "Stucco Fin" Or extCase = "Nailing Fin") And Not bRadiusCharged Then
                                extMiteredRadius = 0
                                For Each strShape As String In smList
                                    If strShape <> "RECT" Then
                                        extMiteredRadius += oCommon.LookupPricingAttr(strWindowset, "15", "-", "-", lVendorID)
                                    End If
                                Next
                            End If
                            If extMiteredRadius <> 0 Then
                                bRadiusCharged = True
                            End If
                        End If
                    End If
                    ' Mulled non-vinyl lengths come straight from the group legs, converted to
                    ' feet. bHeritage without all-four casing uses one width and two heights.
                    If Not bIsVinyl Then
                        If Not bCasingAll4 And bHeritage Then
                            extCasingLen = (extLegACas + extLegBCas * 2) / 12
                        ElseIf bCasingAll4 And bHeritage Then
                            extCasingLen = (extLegACas * 2 + extLegBCas * 2) / 12
                        ElseIf bUltra Then
                            ' bUltra starts from two heads or sills and two legs. Head-and-sides
                            ' casing drops to one head or sill, and sides only drops to none. For
                            ' accessory groove filler, pieces are then removed against closed
                            ' mulls.
                            Dim iHeadSillCount As Integer = 2
                            Dim iLegCount As Integer = 2
                            If extCasingPlacement = "No Head Casing - Sides Only" Then
                                iHeadSillCount = 0
                            ElseIf Not bCasingAll4 Then
                                iHeadSillCount = 1
                            End If
                            If extCase = "Accessory Groove Filler (BU825)" Or extCase = "Accessory Groove Filler (BU940/BU941)" Then
                                If bColClosedMullLeft And bCasingAll4 Then
                                    iHeadSillCount -= 1
                                End If
                                If bRowClosedMullTop Then
                                    iLegCount -= 1
                                End If
                                If bColClosedMullRight And Not extCasingPlacement = "No Head Casing - Sides Only" Then
                                    iHeadSillCount -= 1
                                End If
                                If bRowClosedMullBottom Then
                                    iLegCount -= 1
                                End If
                            End If
                            ' Lengths round up to whole feet. A 40 by 48 group with one head and
                            ' two legs gives (40 + 96) / 12 ≈ 11.33, charged as 12.
                            extCasingLen = MathHelpers.Round((extLegACas * iHeadSillCount + extLegBCas * iLegCount) / 12, 1, GeneralMath.RoundDirection.Up)
                        End If
                    End If
                    ' Vinyl mulled lengths add half an inch to each piece. The first matching
                    ' branch sets the casing length, and the radius branch below may add a radius
                    ' length.
                    If bIsVinyl Then
                        If bWQ And bRadHead Then
                            extCasingLen = 0
                        ElseIf (extCase = "2"" Brickmould" Or extCase = "3 1/2"" Brickmould" Or extCase = "3 1/2"" Flat Casing" Or extCase = """J"" Channel" Or extCase = "Nailing Fin" Or extCase = "Stucco Fin" Or extCase = "Frame Expander" Or extCase = "Baltimore Brickmould" Or extCase = "2 1/8"" Brickmould") And Not extSillNose = "Standard Sill Nosing" And Not bDoor And Not bRadHead Then
                            ' Full perimeter with half-inch allowances: 36 by 48 legs give (36.5 ×
                            ' 2 + 48.5 × 2) / 12 ≈ 14.17 feet, scaled for bIsForgent.
                            extCasingLen = ((extLegACas + 0.5) * 2 + (extLegBCas + 0.5) * 2) / 12
                            If bIsForgent Then
                                extCasingLen *= oCommon.LookupPricingAttr("ScrapFactor", "1676", "-", "-", lVendorID)
                            End If
                        ElseIf extCase = "Head Expander" Then
                            ' A head expander takes the width piece only, so a 36 inch width gives
                            ' 36.5 / 12 ≈ 3.04.
                            extCasingLen = (extLegACas + 0.5) / 12
                        ElseIf (extCase = "2"" Brickmould" Or extCase = "3 1/2"" Brickmould" Or extCase = """J"" Channel" Or extCase = "Frame Expander" Or extCase = "Baltimore Brickmould") And Not extSillNose = "Standard Sill Nosing" And Not bDoor And bRadHead Then
                            extCasingLen = (extLegACas + 0.5 + (extLegBCas + 0.5) * 2) / 12
                        ElseIf bRadHead Then
                            ' Other radius heads price only the two sides as casing; the head arc
                            ' is priced as radius casing below.
                            extCasingLen = (extLegBCas + 0.5) * 2 / 12
                        Else
                            extCasingLen = (extLegACas + 0.5 + (extLegBCas + 0.5) * 2) / 12
                            If bIsForgent Then
                                extCasingLen *= oCommon.LookupPricingAttr("ScrapFactor", "1676", "-", "-", lVendorID)
                            End If
                        End If
                        ' Standard sill nosing takes the width piece, scaled for bIsForgent. It is
                        ' set independently of the casing branch chosen above.
                        If extSillNose = "Standard Sill Nosing" Then
                            extSillNoseLen = (extLegACas + 0.5) / 12
                            If bIsForgent Then
                                extSillNoseLen *= oCommon.LookupPricingAttr("ScrapFactor", "1676", "-", "-", lVendorID)
                            End If
                        End If
                        ' Radius casing covers the head arc alone, or, for bIsForgent, head and
                        ' both sides times the scrap factor. Under bWQ, the whole perimeter moves
                        ' to radius casing, matching the zero casing set above.
                        If bRadHead And Not bWQ Then
                            extRadiusCasingLen = (extLegACas + 0.5) / 12
                            If bIsForgent Then
                                extRadiusCasingLen = (extLegACas + 0.5 + (extLegBCas + 0.5) * 2) / 12 * oCommon.LookupPricingAttr("ScrapFactor", "1676", "-", "-", lVendorID)
                            End If
                        ElseIf bRadHead And bWQ Then
                            extRadiusCasingLen = ((extLegACas + 0.5) * 2 + (extLegBCas + 0.5) * 2) / 12
                        End If
                    End If
                End If
                ' A vinyl exterior casing part order replaces the lengths with those of the chosen
                ' piece, each with a half-inch allowance.
                If bIsVinyl And extExtOSFCas = "Exterior Casing/Accessories" Then
                    Dim extPieceAdd As Single = 0.5
                    If extExtOSFCasUnit = "Radius Piece Only" Then
                        extRadiusCasingLen = 0
                        For Each oRadWindow As Window In oSMG.WIDs
                            If CSSharedFunctions.CC_IsFullCircleOval(oRadWindow) Then
                                ' An oval piece is priced on its bounding perimeter, so a 30 by 30
                                ' oval gives (30.5 × 2 + 30.5 × 2) / 12 ≈ 10.17 feet.
                                Dim extOvalPieceLen As Single = ((oRadWindow.Width + extPieceAdd) * 2 + (oRadWindow.Height + extPieceAdd) * 2) / 12
                                extRadiusCasingLen += extOvalPieceLen
                            ElseIf CSSharedFunctions.CC_IsRadiusHead(oRadWindow) Then
                                ' A radius head piece is its width plus each leg, less the frame
                                ' short side when that dimension is visible and positive. Quarter
                                ' shapes have one leg. A 36 by 18 half round with no short side
                                ' gives (36.5 + 18.5 + 18.5) / 12 = 6.125.
                                Dim extRadPieceLen As Single = oRadWindow.Width + extPieceAdd
                                Dim extRadShortSide As Single = 0
                                Dim oRadShortSide As Dimension = oRadWindow.Dimensions("Frame Short Side")
                                If Not oRadShortSide Is Nothing AndAlso oRadShortSide.Visible AndAlso oRadShortSide.Value > 0 Then
                                    extRadShortSide = oRadShortSide.Value
                                End If
                                extRadPieceLen += oRadWindow.Height + extPieceAdd - extRadShortSide
                                If Not oRadWindow.Shape.ToString().Contains("Quarter") Then
                                    extRadPieceLen += oRadWindow.Height + extPieceAdd - extRadShortSide
                                End If
                                extRadPieceLen /= 12
                                extRadiusCasingLen += extRadPieceLen
                            End If
                        Next
                    ElseIf extExtOSFCasUnit = "Top" Or extExtOSFCasUnit = "Head" Or extExtOSFCasUnit = "Bottom" Or extExtOSFCasUnit = "Sill" Then
                        Dim extHeadPieceLen As Single = (extLegACas + extPieceAdd) / 12
                        ' A bottom or sill piece with standard sill nosing is priced as sill
                        ' nosing with no casing. Every other head or sill piece is priced as
                        ' casing.
                        If (extExtOSFCasUnit = "Bottom" Or extExtOSFCasUnit = "Sill") And extSillNose = "Standard Sill Nosing" Then
                            extCasingLen = 0
                            extSillNoseLen = extHeadPieceLen
                        Else
                            extCasingLen = extHeadPieceLen
                            extSillNoseLen = 0
                        End If
                    ElseIf extExtOSFCasUnit = "Left" Or extExtOSFCasUnit = "Right" Then
                        ' A left or right piece uses the height leg. Sill nosing and radius
                        ' lengths keep their earlier values.
                        Dim extLegPieceLen As Single = (extLegBCas + extPieceAdd) / 12
                        extCasingLen = extLegPieceLen
                    End If
                End If
                ' For an unmulled unit with bRadiusBack, the radius charge is one lookup by series
                ' flag: the strWindowset row for bHeritage and vinyl, or the Yes row for bUltra.
                ' Mulled units return the per-shape sum built above.
                If strReturn = "Radius Casing" AndAlso (bRadiusBack And Not mullUp) Then
                    If bHeritage And Not bOmitSill And Not (extCase = "Standard Brickmould" Or extCase = "1 15/16"" Flat Casing" Or extCase = "No Casing") Then
                        extMiteredRadius = oCommon.LookupPricingAttr(strWindowset, "12", "-", "-", lVendorID)
                    ElseIf bHeritage And bOmitSill And Not (extCase = "Standard Brickmould" Or extCase = "1 15/16"" Flat Casing" Or extCase = "No Casing") Then
                        extMiteredRadius = oCommon.LookupPricingAttr(strWindowset, "12", "-", "-", lVendorID)
                    ElseIf bUltra And Not extCase = "No Casing" And Not extCase = "Casing Prep Only" Then
                        extMiteredRadius = oCommon.LookupPricingAttr("Yes", "13", "-", "-", lVendorID)
                    ElseIf bIsVinyl And Not bIsForgent And Not (extCase = "No Casing" Or extCase = """J"" Channel" Or extCase = "Stucco Fin" Or extCase = "Nailing Fin") Then
                        extMiteredRadius = oCommon.LookupPricingAttr(strWindowset, "14", "-", "-", lVendorID)
                    ElseIf bIsVinyl And Not bIsForgent And Not extCase = "No Casing" Then
                        extMiteredRadius = oCommon.LookupPricingAttr(strWindowset, "15", "-", "-", lVendorID)
                    End If
                End If
                ' Runs for both the exterior casing and no-casing keys, because the no-casing
                ' credit is computed inside the same pricing path.
                If strReturn = "Exterior Casing" Or strReturn = "No Casing" Then
                    Dim strCasingKey As String = extCase
                    ' A mitered flat casing with back band on a shaped, non-geometric group is
                    ' priced under the one-piece casing-plus-back-band row. The back band branch
                    ' below excludes the same case.
                    If Not bStraightHead And Not bIsGeometric And extCase = "3 1/2"" Mitered Flat Casing (Profile Varies)" And extBackBand = "Yes" Then
                        strCasingKey = "1-Piece 3 1/2"" Flat Casing + Backband (B843)"
                    End If
                    ' The offset frame adapter is priced on the sum of both legs, using a base and
                    ' a factor. Legs of 36 and 48, with a factor of 0.5 and a base of 10, give 84
                    ' × 0.5 + 10 = 52.00 after rounding up to 0.05.
                    If extCase = "2"" Offset Frame Adapter (BU374)" Then
                        Dim extAdapterLen As Single = extLegACas + extLegBCas
                        Dim extAdapterBase As Single = oCommon.LookupPricingAttr("Base", "1687", "-", "-", lVendorID)
                        Dim extAdapterFactor As Single = oCommon.LookupPricingAttr("Factor", "1687", "-", "-", lVendorID)
                        extMiteredCasing = MathHelpers.Round(extAdapterLen * extAdapterFactor + extAdapterBase, 0.05, GeneralMath.RoundDirection.Up)
                    ElseIf extCase <> "1 15/16"" Flat Casing" Then
                        ' And binds tighter than Or, giving two alternatives. One is bUltra with
                        ' any real casing; the other is bHeritage with a casing outside the
                        ' standard, special-width, per-side and none options that is not WP180
                        ' brickmould. Everything else, including vinyl units outside both series
                        ' flags, goes to the Else branch.
                        If Not extCase = "No Casing" And Not extCase = "Casing Prep Only" And bUltra Or Not (extCase = "Standard Brickmould" Or extCase = "Special Width Flat Casing" Or extCase = "Specify Flat Casing Width per Side" Or extCase = "No Casing") And bHeritage And Not extCase = "WP180 Brickmould" Then
                            Dim strSashKey As String = "-"
                            ' The fiberglass column applies only to an unmulled exterior door with
                            ' fiberglass sash, outside the bIsNewKDoorPanels case, and with one of
                            ' the listed casing rows.
                            If bIsExt And extSashMat = "Fiberglass" And Not mullUp And Not bIsNewKDoorPanels AndAlso (strCasingKey = "2"" Standard Brickmould (B820/BU919)" Or strCasingKey = "3 1/2"" Flat Casing (B822/BU921)" Or strCasingKey = "3 1/2"" Brickmould (B821/BU920)" Or strCasingKey = "3 1/2"" Beaded Casing (BU917)" Or strCasingKey = "Pavilion Casing (BU864)" Or strCasingKey = "1-Piece 3 1/2"" Flat Casing + Backband (B843)") Then
                                strSashKey = "Fiberglass"
                            End If
                            ' The price is length times rate, rounded up to 0.1. For example, 11
                            ' feet at a rate of 4.37 gives 48.07, charged as 48.1.
                            extMiteredCasing = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(strCasingKey, "20", CStr(bApplyCase), strSashKey, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                            ' Anodized or mixed colors add a per-foot surcharge. For Champagne or
                            ' Auburn, the combined casing price is then multiplied by the color
                            ' factor, so the factor also scales the base charge.
                            If bAnodize Or bHasMix Then
                                extMiteredCasing += MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(strCasingKey, "21", "-", "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                If bAnodize Then
                                    If bAnodizeChampagne Then
                                        extMiteredCasing *= oCommon.LookupPricingAttr(strExtColor, "22", "-", "-", lVendorID)
                                    End If
                                End If
                            End If
                        Else
                            ' Special-width casing looks up a rate by the width dimension. A
                            ' thickness above 1.0625 then multiplies the rounded price by the
                            ' thickness factor for its A, B or C bucket.
                            If extCase = "Special Width Flat Casing" And bHeritage Then
                                extMiteredCasing = MathHelpers.Round(extCasingLen * oCommon.LookupPricingDim("Yes", "2", extFlatCasWdthNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                If extFlatCasThkNum > 1.0625 Then
                                    extMiteredCasing = MathHelpers.Round(extMiteredCasing * oCommon.LookupPricingDim(sExtFlatCasThkPart, "2", extFlatCasThkNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                End If
                            ElseIf extCase = "Specify Flat Casing Width per Side" And bHeritage Then
                                ' Each side is priced only if its width is above 0. Head and sill
                                ' use the width leg, left and right use the height leg, each with
                                ' its own thickness factor, and the four results are summed.
                                If extFlatCasWdthHeadNum > 0 Then
                                    extFlatCasHeadPrice = MathHelpers.Round(extLegACas / 12 * oCommon.LookupPricingDim("Yes", "2", extFlatCasWdthHeadNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                    If extFlatCasThkHeadNum > 1.0625 Then
                                        extFlatCasHeadPrice = MathHelpers.Round(extFlatCasHeadPrice * oCommon.LookupPricingDim(sExtFlatCasThkHeadPart, "2", extFlatCasThkHeadNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                    End If
                                End If
                                If extFlatCasWdthLSNum > 0 Then
                                    extFlatCasLSPrice = MathHelpers.Round(extLegBCas / 12 * oCommon.LookupPricingDim("Yes", "2", extFlatCasWdthLSNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                    If extFlatCasThkLSNum > 1.0625 Then
                                        extFlatCasLSPrice = MathHelpers.Round(extFlatCasLSPrice * oCommon.LookupPricingDim(sExtFlatCasThkLSPart, "2", extFlatCasThkLSNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                    End If
                                End If
                                If extFlatCasWdthRSNum > 0 Then
                                    extFlatCasRSPrice = MathHelpers.Round(extLegBCas / 12 * oCommon.LookupPricingDim("Yes", "2", extFlatCasWdthRSNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                    If extFlatCasThkRSNum > 1.0625 Then
                                        extFlatCasRSPrice = MathHelpers.Round(extFlatCasRSPrice * oCommon.LookupPricingDim(sExtFlatCasThkRSPart, "2", extFlatCasThkRSNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                    End If
                                End If
                                If extFlatCasWdthSillNum > 0 Then
                                    extFlatCasSillPrice = MathHelpers.Round(extLegACas / 12 * oCommon.LookupPricingDim("Yes", "2", extFlatCasWdthSillNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                    If extFlatCasThkSillNum > 1.0625 Then
                                        extFlatCasSillPrice = MathHelpers.Round(extFlatCasSillPrice * oCommon.LookupPricingDim(sExtFlatCasThkSillPart, "2", extFlatCasThkSillNum, 0, eReturnCode, lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                    End If
                                End If
                                extMiteredCasing = extFlatCasHeadPrice + extFlatCasLSPrice + extFlatCasRSPrice + extFlatCasSillPrice
                            End If
                            ' For tilt-turns, standard brickmould and the 1 15/16 flat casing
                            ' replace the price with a code 34 rate. That rate is applied to the
                            ' head-and-sides length when unmulled, or to the group length when
                            ' mulled. The flat casing then adds its fixed code 20 charge.
                            If extIsTiltTurn Then
                                If (extCase = "Standard Brickmould" Or extCase = "1 15/16"" Flat Casing") And Not mullUp Then
                                    extMiteredCasing = MathHelpers.Round(extLegCasingAll4 * oCommon.LookupPricingAttr("Yes", "34", "-", "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                ElseIf extCase = "Standard Brickmould" Or extCase = "1 15/16"" Flat Casing" Then
                                    extMiteredCasing = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr("Yes", "34", "-", "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                                End If
                                If extCase = "1 15/16"" Flat Casing" Then
                                    extMiteredCasing += oCommon.LookupPricingAttr(strCasingKey, "20", CStr(bApplyCase), "-", lVendorID)
                                End If
                            End If
                            ' Choosing no casing under bHeritage gives a negative credit of the
                            ' length times the no-casing row rate, except on tilt-turns or steel
                            ' sash. A fiberglass exterior door takes a fixed code 19 credit
                            ' instead.
                            If strReturn = "No Casing" AndAlso (extCase = "No Casing" And bHeritage And Not extIsTiltTurn And Not extSashMat.Contains("Steel")) Then
                                extLoloColorsNoCasing = -MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(strCasingKey, "20", CStr(bApplyCase), "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                If bIsExt And extSashMat = "Fiberglass" Then
                                    extLoloColorsNoCasing = -oCommon.LookupPricingAttr("Yes", "19", "-", "-", lVendorID)
                                End If
                            End If
                            ' The color key column applies only to bIsForgent units. Frame
                            ' extrusion casing uses strDefCol; otherwise the key is Cloud, Sahara
                            ' or the film key, and it stays a dash when none applies.
                            Dim strColorKey As String = "-"
                            If bIsForgent Then
                                If extCase = "Exterior Frame Extrusion" Then
                                    strColorKey = strDefCol
                                ElseIf bCloud Then
                                    strColorKey = "Cloud"
                                ElseIf bSahara Then
                                    strColorKey = "Sahara"
                                ElseIf bFilm Then
                                    strColorKey = "SaharaFilm"
                                End If
                            End If
                            ' Vinyl pricing overwrites any price set above. Non-radius,
                            ' non-geometric groups use the code 27 casing rate keyed by series and
                            ' color, plus sill nosing at code 28 or extrusion sill nosing at code
                            ' 27.
                            If bIsVinyl And Not bRadHead And Not bIsGeometric Then
                                extMiteredCasing = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(extCase, "27", strOrderYear, strColorKey, lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                If extSillNose = "Standard Sill Nosing" Then
                                    extMiteredCasing += MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(strOrderYear, "28", "-", strColorKey, lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                End If
                                If extSillNose = "Exterior Frame Extrusion Sill Nosing" Then
                                    extMiteredCasing += MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(extSillNose, "27", strOrderYear, strColorKey, lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                End If
                                ' For a bIsFSCSliding unit of one specific model, the FSC column
                                ' replaces the whole price, sill nosing additions included.
                                If bIsFSCSliding And exModel = "Complementary Forgent - Glastra" Then
                                    extMiteredCasing = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(extCase, "27", "FSC", "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                End If
                            ElseIf bIsVinyl And Not bIsGeometric Then
                                ' Radius, non-geometric groups add the radius length at the code
                                ' 32 rate. bIsForgent units instead use only the radius length at
                                ' code 27 with the color key, and the color key also applies to
                                ' their sill nosing rate.
                                extMiteredCasing = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(extCase, "27", strOrderYear, strColorKey, lVendorID) + extRadiusCasingLen * oCommon.LookupPricingAttr(extCase, "32", strOrderYear, "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                If bIsForgent Then
                                    extMiteredCasing = MathHelpers.Round(extRadiusCasingLen * oCommon.LookupPricingAttr(extCase, "27", strOrderYear, strColorKey, lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                End If
                                If bIsForgent Then
                                    If extSillNose = "Standard Sill Nosing" Then
                                        extMiteredCasing += MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(strOrderYear, "28", "-", strColorKey, lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                    End If
                                ElseIf extSillNose = "Standard Sill Nosing" Then
                                    extMiteredCasing += MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(strOrderYear, "28", "-", "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                End If
                            ElseIf bIsVinyl And bIsGeometric Then
                                ' Geometric vinyl groups use the code 32 rate over the casing
                                ' length, or code 27 with the color key for bIsForgent, with the
                                ' same sill nosing rule as above.
                                extMiteredCasing = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(extCase, "32", strOrderYear, "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                If bIsForgent Then
                                    extMiteredCasing = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(extCase, "27", strOrderYear, strColorKey, lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                End If
                                If bIsForgent Then
                                    If extSillNose = "Standard Sill Nosing" Then
                                        extMiteredCasing += MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(strOrderYear, "28", "-", strColorKey, lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                    End If
                                ElseIf extSillNose = "Standard Sill Nosing" Then
                                    extMiteredCasing += MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(strOrderYear, "28", "-", "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                End If
                            End If
                            ' bIsDHCS or bIsCACS on a radius head adds a fixed bend labor charge,
                            ' then rounds the total up to 0.05.
                            If (bIsDHCS Or bIsCACS) And bRadHead Then
                                extMiteredCasing += oCommon.LookupPricingAttr("Bend Labor", "27", strOrderYear, "-", lVendorID)
                                extMiteredCasing = MathHelpers.Round(extMiteredCasing, 0.05, GeneralMath.RoundDirection.Up)
                            End If
                        End If
                    ElseIf extCase = "1 15/16"" Flat Casing" Then
                        ' The 1 15/16 flat casing is a fixed code 20 charge with no length factor.
                        extMiteredCasing = oCommon.LookupPricingAttr(strCasingKey, "20", CStr(bApplyCase), "-", lVendorID)
                    End If
                    ' Any placement that omits head casing adds a fixed code 566 charge on top of
                    ' the casing price.
                    If extCasingPlacement.Contains("No Head Casing") Then
                        extMiteredCasing += oCommon.LookupPricingAttr("Yes", "566", "-", "-", lVendorID)
                    End If
                    ' A corner exterior door discards all casing pricing above, along with the
                    ' no-casing credit. It uses a fixed code 636 row chosen by series flag, looked
                    ' up through the window itself rather than through oCommon.
                    If bIsExt And bIsCorner Then
                        extLoloColorsNoCasing = 0
                        If bHeritage Then
                            extMiteredCasing = oWindow.LookupPricingAttr("Wood Casing", "636", "-", "-", lVendorID)
                        ElseIf bUltra Then
                            extMiteredCasing = oWindow.LookupPricingAttr("Ultra Casing", "636", "-", "-", lVendorID)
                        End If
                    End If
                End If
                If strReturn = "Back Band" Or strReturn = "Radius Back Band" Then
                    If bIsExt And bIsCorner Then
                        ' Exit Function returns Single's default of 0, so corner exterior doors
                        ' carry no back band.
                        Exit Function
                    End If
                    ' Back band needs a Yes answer under bHeritage or bUltra. It excludes the
                    ' mitered flat casing case already priced under the one-piece
                    ' casing-plus-back-band row.
                    If (bHeritage Or bUltra) AndAlso (extBackBand.Contains("Yes") And Not (extCase = "3 1/2"" Mitered Flat Casing (Profile Varies)" And Not bStraightHead And Not bIsGeometric)) Then
                        Dim strBackBandKey As String = strPLE
                        ' strPLE is the default key, but an unsized group maps to B unless its
                        ' casing is one of the two 3 1/2 options. With those options it still maps
                        ' to B when the group has a double-hung, casement or sliding door, and
                        ' otherwise stays N.
                        If strPLE = "N" And Not (extCase = "3 1/2"" Brickmould" Or extCase = "3 1/2"" Flat Casing") Then
                            strBackBandKey = "B"
                        ElseIf strPLE = "N" And (bDH Or bKnockout Or bSlider) Then
                            strBackBandKey = "B"
                        End If
                        ' bHeritage prices rectangles by the strPLE row, and shaped groups by the
                        ' code 59 rate plus each shape's code 12 charge. Other units use the apply
                        ' column and the same anodize, mix and color rules as casing, rounded to
                        ' 0.05.
                        If bHeritage And strWindowset = "RECT" Then
                            extMiteredBackBand = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(strBackBandKey, "57", "-", "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                        ElseIf bHeritage Then
                            extMiteredBackBand = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr("Yes", "59", "-", "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                            For Each strShape As String In smList
                                If strShape <> "RECT" Then
                                    extMiteredBackBand += oCommon.LookupPricingAttr(strShape, "12", "-", "-", lVendorID)
                                End If
                            Next
                        Else
                            extMiteredBackBand = MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr(CStr(bApplyCase), "60", "-", "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                            If bAnodize Or bHasMix Then
                                extMiteredBackBand += MathHelpers.Round(extCasingLen * oCommon.LookupPricingAttr("Yes", "61", "-", "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                                If bAnodize Then
                                    If bAnodizeChampagne Then
                                        extMiteredBackBand *= oCommon.LookupPricingAttr(strExtColor, "22", "-", "-", lVendorID)
                                    End If
                                End If
                            End If
                        End If
                        ' bUltra shaped groups also add a code 13 charge per shaped windowset,
                        ' returned under the radius back band key.
                        If bUltra And Not strWindowset = "RECT" Then
                            For Each strShape As String In smList
                                If strShape <> "RECT" Then
                                    extRadiusBackBandDXO += oCommon.LookupPricingAttr("Yes", "13", "-", "-", lVendorID)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            ' Four-sides casing adds a fixed code 16 charge for bHeritage units with casing on all
            ' four sides, unless the outermost unit is oval, four-angle or octagon.
            If strReturn = "4-Sides Casing" Then
                If bHeritage And Not (oUnit.Shape = WindowTypes.OvalRound Or oUnit.Shape = WindowTypes.Any4Angle Or oUnit.Shape = WindowTypes.Octogon) Then
                    If bCasingAll4 Then
                        extNewKDoorHead = oCommon.LookupPricingAttr("Yes", "16", "-", "-", lVendorID)
                    End If
                End If
            End If
        End If
        If strReturn = "Casing Color" Then
            ' bUltra groups with a casing, and with mismatched frame and casing colors on any
            ' window, add the mix-colors finish charge. This charge is looked up through
            ' DataAccess rather than oCommon.
            If bUltra AndAlso (Not extCase = "" And Not extCase = "No Casing") AndAlso bRefabMatch = False Then
                exCasingColor = DataAccess.LookupPricingAttr("Exterior Finish Charge - Mix Colors 2017", "0", "Yes", "", lVendorID)
            End If
        End If
        ' Applies to bUltra inswing or outswing units with applied casing. Outswing uses code 17,
        ' keyed by the window count of oCommon's first windowset as text, so two windows use row
        ' 2. Inswing uses a fixed code 18 row.
        If strReturn = "Casing Base Charge" AndAlso (bUltra And (bInswing Or bOutswing) And extApplyCase = "Yes") Then
            If bOutswing Then
                extTotalBaseCharge = oCommon.LookupPricingAttr(CStr(oCommon.WindowSets(0).Windows.Count), "17", "-", "-", lVendorID)
            ElseIf bInswing Then
                extTotalBaseCharge = oCommon.LookupPricingAttr("Yes", "18", "-", "-", lVendorID)
            End If
        End If
        If strReturn = "Sill Nosing" Then
            ' Sill nosing is priced for bHeritage or bUltra non-door units, excluding custom sill
            ' nosing and the frame adapter option. Its length is set from these legs, not from the
            ' casing lengths above.
            If (bHeritage Or bUltra) And Not bDoor And Not extSillNose = "Custom Sill Nosing" And Not extSillNose = "2"" Offset Frame Adapter (BU375)" Then
                Dim extSillNosingLen As Single = 0
                ' And binds tighter than Or, giving two alternatives. bHeritage needs a sill
                ' nosing other than blank, standard or Custom. bUltra needs one other than none,
                ' Custom or blank, on a unit that is not a tilt-turn.
                If bHeritage And Not extSillNose = "" And Not (extSillNose = "Standard Sill Nosing" Or extSillNose = "Custom") Or bUltra And Not (extSillNose = "No Sill Nosing" Or extSillNose = "Custom" Or extSillNose = "") And Not extIsTiltTurn Then
                    ' The base length, in inches, is the width leg for unmulled units, the summed
                    ' standard widths for the model family, and the group width leg for mulled
                    ' units.
                    If Not mullUp And Not exModel.Contains("Magnum") Then
                        extSillNosingLen = extLegBHead
                    ElseIf Not mullUp And exModel.Contains("Magnum") Then
                        extSillNosingLen = extWPTHVinylLen
                    Else
                        extSillNosingLen = extLegACas
                    End If
                    If bHeritage Then
                        extSillNosingLen = extSillNosingLen
                    ElseIf bUltra And extCase = "1 5/8"" Brickmould (BU900)" Then
                        extSillNosingLen += 2
                    ElseIf bUltra And extCase = "Pavilion Casing (BU864)" Then
                        extSillNosingLen += 1.9375
                    ElseIf bUltra And (extCase = "2"" Standard Brickmould (B820/BU919)" Or extCase = "Bull Nose Casing (BU865/BU929)" Or extCase = "Historic Casing (BU866/BU942)" Or extCase = "2"" Mitered Flat Casing (B860/BU924)") Then
                        extSillNosingLen += 2.625
                    ElseIf bUltra And (extCase = "3 1/2"" Brickmould (B821/BU920)" Or extCase = "3 1/2"" Flat Casing (B822/BU921)" Or extCase = "3 1/2"" Mitered Flat Casing (Profile Varies)" Or extCase = "3 1/2"" Beaded Casing (BU917)") Then
                        extSillNosingLen += 5.5
                    ElseIf bUltra And extCase = "3"" Flat Trim (BU944)" Then
                        extSillNosingLen += 4.75
                    ElseIf bUltra And extCase = "Stucco Casing (B8329)" Then
                        extSillNosingLen += 0.75
                    End If
                    If bUltra And extBackBand.Contains("Yes") Then
                        extSillNosingLen += 1.5
                    End If
                    If bUltra Then
                        ' bUltra rounds up to whole feet: 36 + 2.625 + 1.5 = 40.125 inches gives
                        ' 3.34 feet, charged as 4. bHeritage keeps the exact feet.
                        extSillNoseLen = MathHelpers.Round(extSillNosingLen / 12, 1, GeneralMath.RoundDirection.Up)
                    Else
                        extSillNoseLen = extSillNosingLen / 12
                    End If
                    If bUltra Then
                        ' bUltra prices by the code 40 rate with the apply column, then applies
                        ' the same anodize, mix and color rules as casing.
                        extMiteredSillNosing = MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(extSillNose, "40", CStr(bApplyCase), "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                        If bAnodize Or bHasMix Then
                            extMiteredSillNosing += MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(extSillNose, "39", "-", "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                            If bAnodize Then
                                If bAnodizeChampagne Then
                                    extMiteredSillNosing *= oCommon.LookupPricingAttr(strExtColor, "22", "-", "-", lVendorID)
                                End If
                            End If
                        End If
                    ElseIf Not extSillNose = "No Sill Nosing" And bHeritage Then
                        ' bHeritage sill nosing is rounded up to 0.1. Choosing no sill nosing
                        ' without all-four casing gives a negative credit, rounded to 0.05.
                        extMiteredSillNosing = MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(extSillNose, "40", CStr(bApplyCase), "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                    ElseIf extSillNose = "No Sill Nosing" And Not bCasingAll4 And bHeritage Then
                        extMiteredSillNosing = -MathHelpers.Round(extSillNoseLen * oCommon.LookupPricingAttr(extSillNose, "40", CStr(bApplyCase), "-", lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If
        End If
        ' Sill horns are built in stages: door horns, then extended horns, then a fingerjoint
        ' charge. Later stages can replace or add to earlier ones.
        If strReturn = "Sill Horns" Then
            If bIsExt And bIsCorner Then
                Exit Function
            End If
            ' Door horns apply to door-type groups, except one model, and only when a door sill is
            ' chosen.
            If bDoor And Not exModel = "Viewport" AndAlso extDoorSill <> "No Sill" Then
                ' A fixed code 56 row applies when the unit is unmulled, has the 3 1/2 flat casing
                ' or brickmould, and has a non-custom remodel size or one of three stock nominal
                ' sizes. Otherwise, the listed wide casings get code 55.
                If (extNomSize.Contains("Remod") And Not extNomSize.Contains("Custom") Or extNomSize = "2-6x6-8" Or extNomSize = "2-8x6-8" Or extNomSize = "3-0x6-8") And (extCase = "3 1/2"" Flat Casing" Or extCase = "3 1/2"" Brickmould") And Not mullUp Then
                    extNewKDoorSill = oCommon.LookupPricingAttr("Yes", "56", "-", "-", lVendorID)
                ElseIf extCase <> "Stucco Casing (B8329)" Then
                    ' And binds tighter than Or. The listed casings qualify when the group has no
                    ' sliding door and the horns are not cut flush; special-width flat casing
                    ' qualifies only at a width other than 1.9375. Six-inch, cut-back or custom
                    ' horns qualify with any casing.
                    If (extCase = "3 1/2"" Flat Casing" Or extCase = "3 1/2"" Brickmould" Or extCase = "4"" Flat Casing" Or extCase = "5 1/2"" Flat Casing" Or extCase = "3 1/2"" Brickmould (B821/BU920)" Or extCase = "3 1/2"" Flat Casing (B822/BU921)" Or extCase = "3 1/2"" Mitered Flat Casing (Profile Varies)" Or extCase = "3 1/2"" Beaded Casing (BU917)" Or extCase = "Special Width Flat Casing" And Not extFlatCasWdthNum = 1.9375 Or extCase = "Specify Flat Casing Width per Side") And bSlider = False And Not extExtendedHorns = "Cut Flush with Box" Or (extExtendedHorns = "6"" on Each Side" Or extExtendedHorns = "Cut Sill Nosing Back from Box" Or extExtendedHorns = "Custom") Then
                        extNewKDoorSill = oCommon.LookupPricingAttr("Yes", "55", "-", "-", lVendorID)
                    End If
                ElseIf extCase = "Stucco Casing (B8329)" And (extExtendedHorns = "6"" on Each Side" Or extExtendedHorns = "Custom" And Not extCustExtHornSize = "29/32""") Then
                    extNewKDoorSill = oCommon.LookupPricingAttr("Yes", "55", "-", "-", lVendorID)
                End If
            End If
            ' And binds tighter than Or here too. The unit must be bHeritage, bUltra or a non-door
            ' vinyl unit, with a sill nosing chosen or as a tilt-turn with any horn answer. Then
            ' the code 52 row for the horn option and series replaces any door horn charge.
            If (bHeritage Or bUltra Or bIsVinyl And Not bDoor) AndAlso (Not extSillNose = "No Sill Nosing" And Not extSillNose = "" Or extIsTiltTurn And Not extExtendedHorns = "") Then
                If extExtendedHorns = "6"" on Each Side" Or extExtendedHorns = "Cut Sill Nosing Back from Box" Then
                    extNewKDoorSill = oCommon.LookupPricingAttr(extExtendedHorns, "52", strOrderYear, "-", lVendorID)
                ElseIf extExtendedHorns = "Custom" AndAlso Not (extSillNose = "Stucco Nosing (B8330)" And extCustExtHornSize = "29/32""") Then
                    extNewKDoorSill = oCommon.LookupPricingAttr(extExtendedHorns, "52", strOrderYear, "-", lVendorID)
                End If
            End If
            Dim bIsWindow As Boolean = CSSharedFunctions.CC_IsWindow(oUnit)
            Dim strFingerjoints As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Fingerjoints")
            Dim strFJSillNosing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Fingerjoint Sill Nosing")
            Dim strCustHornSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size")
            Dim oSFCGroup As QuestionGroup = oWindow.QuestionGroups("Species-Finish-Color")
            ' The fingerjoint sill nosing question is taken from the window's own group, and the
            ' charge below requires that question to be hidden.
            Dim oFJSillNosingQ As Question = oSFCGroup.Questions("Fingerjoint Sill Nosing")
            Dim strHCasFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Exterior Casing Finish")
            Dim strHFrameFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Exterior Frame Finish")
            Dim strHFinType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Exterior Finish Type")
            Dim strChangeSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Change Species")
            Dim strFJKey As String = "Yes"
            Dim extFJCharge As Single = 0
            Dim extCustHornSize As Single = 0
            If strCustHornSize <> "" Then
                extCustHornSize = CommonConstants.Frac2Num(strCustHornSize)
            End If
            ' The finish falls back from casing finish to frame finish to finish type, as for the
            ' group colors above.
            Dim strHExtFinish As String = strHCasFin
            If strHExtFinish = "" Then
                strHExtFinish = strHFrameFin
            End If
            If strHExtFinish = "" Then
                strHExtFinish = strHFinType
            End If
            ' A fingerjoint charge applies only to windows in the series that sets bHeritage with
            ' one specific exterior finish. They also need pine or visible-interior species, a
            ' real sill nosing and standard fingerjoints.
            If bIsWindow And oWindow.SeriesName = "Heritage Series" And strHExtFinish = "K-Kron2" And (strChangeSpecies = "Leave All Pine" Or strChangeSpecies = "Visible Interior") AndAlso (Not extSillNose = "No Sill Nosing" And Not extSillNose = "Custom Sill Nosing") AndAlso (Not oFJSillNosingQ.Visible And strFingerjoints = "Standard Fingerjoints") Then
                If extExtendedHorns = "6"" on Each Side" Then
                    ' Six-inch horns take the code 215 rate as a flat amount.
                    Dim extFJRate6 As Single = oWindow.LookupPricingAttr(strFJKey, "215", "-", "-", lVendorID)
                    extFJCharge = extFJRate6
                ElseIf extExtendedHorns = "Custom" Then
                    Dim extFJRateCustom As Single = oWindow.LookupPricingAttr(strFJKey, "215", "-", "-", lVendorID)
                    ' Custom horns are priced at both ends by their size. A 3 inch horn at a rate
                    ' of 6.00 gives 3 × 2 / 12 × 6.00 = 3.00.
                    extFJCharge = MathHelpers.Round(extCustHornSize * 2 / 12 * extFJRateCustom, 0.05, GeneralMath.RoundDirection.Up)
                End If
                ' The fingerjoint charge is added to any horn charge above, so the result is horns
                ' plus fingerjoints.
                extNewKDoorSill += extFJCharge
            End If
        End If
        If strReturn = "Back Bevel" Then
            If bIsExt And bIsCorner Then
                Exit Function
            End If
            ' Back bevel under bHeritage uses the legacy all-four or head-and-sides lengths when
            ' unmulled. When mulled, it uses the group legs for four sides, or for a head and two
            ' sides.
            If bHeritage AndAlso extBackBev = "Yes" Then
                If Not mullUp Then
                    If bCasingAll4 Then
                        extMiteredBackBevel = MathHelpers.Round(extLegCas * oCommon.LookupPricingAttr("Yes", "41", "-", "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                    Else
                        extMiteredBackBevel = MathHelpers.Round(extLegHead * oCommon.LookupPricingAttr("Yes", "41", "-", "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                    End If
                ElseIf bCasingAll4 Then
                    extMiteredBackBevel = MathHelpers.Round((extLegACas * 2 + extLegBCas * 2) / 12 * oCommon.LookupPricingAttr("Yes", "41", "-", "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                Else
                    extMiteredBackBevel = MathHelpers.Round((extLegACas + extLegBCas * 2) / 12 * oCommon.LookupPricingAttr("Yes", "41", "-", "-", lVendorID), 0.1, GeneralMath.RoundDirection.Up)
                End If
            End If
        End If
        ' Both keys share this block, but the amount goes to a different variable depending on
        ' material, so each key returns 0 for the other material.
        If strReturn = "Applied Accessory" Or strReturn = "Casing Loose" Then
            If bIsExt And bIsCorner Then
                Exit Function
            End If
            If (bIsVinyl Or bHeritage) And (Not extCase = "No Casing" Or Not extSillNose = "No Sill Nosing") Then
                extAccessory = 0
                ' Applied accessories need applied casing on vinyl and unapplied casing on other
                ' materials, and only when a casing or sill nosing is chosen.
                If extApplyCase = "Yes" And bIsVinyl Or extApplyCase = "No" And Not bIsVinyl Then
                    Dim strAccBrand As String = "Milenix"
                    If bIsVinyl Then
                        strAccBrand = "WELROTEC"
                    End If
                    ' The brand column depends on material. Code 53 is used for all-rectangular
                    ' groups and code 54 otherwise.
                    If bFree Then
                        extAccessory = oCommon.LookupPricingAttr(strAccBrand, "53", "-", "-", lVendorID)
                    Else
                        extAccessory = oCommon.LookupPricingAttr(strAccBrand, "54", "-", "-", lVendorID)
                    End If
                    If bIsVinyl Then
                        extAppliedAccessory = extAccessory
                    Else
                        extStdIntArch = extAccessory
                    End If
                End If
            End If
        End If
        ' The interior keys share this block. Interior casing answers come from the unit wrapping,
        ' and finish answers from the outermost window.
        If strReturn = "Interior Accessory" Or strReturn = "Radius Interior Accessory" Or strReturn = "Applied Interior Accessory" Or strReturn = "Interior Casing" Or strReturn = "Interior Casing Finish" Then
            Dim extIntCase As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories")
            Dim extApplyIntCase As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Apply Interior Casing/Accessories")
            Dim extIntCasingLen As Single = 0
            Dim strIntCasFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Interior Casing/Accessories Finish")
            Dim strIntFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Interior Finish")
            Dim strIntFrameFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Interior Frame Finish")
            Dim strIntExtColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Exterior Color")
            Dim strIntColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Interior Color")
            Dim strIntFrameColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Species-Finish-Color", "Interior Frame Color")
            Dim strIntSpecies As String = ""
            Dim strIntFinish As String = ""
            Dim strSeriesKey As String = "-"
            ' A single series name switches strSeriesKey, a column used only by the general
            ' interior casing rate.
            If strOrderYear = "Teutonic Series" Then
                strSeriesKey = "Teutonic"
            End If
            ' The interior finish is the casing finish. Failing that, on non-vinyl units, it is
            ' the interior finish or the frame finish; for expander and drywall types it is the
            ' exterior color. Otherwise it is N-A, which skips the finish charge.
            If Not extIntCase = "None" And Not extIntCase = "" Then
                If strIntCasFin <> "" Then
                    strIntFinish = strIntCasFin
                ElseIf strIntCasFin = "" And Not bIsVinyl And Not strIntFin = "" Then
                    strIntFinish = strIntFin
                ElseIf strIntCasFin = "" And Not bIsVinyl And Not strIntFrameFin = "" Then
                    strIntFinish = strIntFrameFin
                ElseIf strIntCasFin = "" And (extIntCase = "Frame Expander" Or extIntCase = "Drywall Receptor - 3 sides" Or extIntCase = "Drywall Receptor - 4 sides" Or extIntCase = "Head Expander") Then
                    strIntFinish = strIntExtColor
                Else
                    strIntFinish = "N-A"
                End If
            End If
            Dim strWhiteKey As String = "-"
            ' Prefinished white interiors use the white column of the finish factor table.
            If (strIntFin = "Colored Prefinish" Or strIntFrameFin = "Colored Prefinish") AndAlso (strIntColor = "Bright White" Or strIntFrameColor = "Bright White" Or strIntColor = "Ultra Pure White" Or strIntFrameColor = "Ultra Pure White") Then
                strWhiteKey = "white"
            End If
            Dim bIntCasing As Boolean = True
            ' The block runs when an interior casing is chosen, for every interior key except the
            ' radius interior accessory key.
            If bIntCasing AndAlso (Not extIntCase = "" And Not extIntCase = "None" And Not strReturn = "Radius Interior Accessory") Then
                Dim extIntAdd As Single = 0
                ' Vinyl pieces add half an inch each, as for vinyl exterior casing.
                If bIsVinyl Then
                    extIntAdd = 0.5
                End If
                Dim strIntCasSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Casing/Accessories Species")
                Dim strIntChangeSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species")
                Dim strIntRadiusOnly As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories Radius Piece Only")
                Dim bRadiusPieceOnly As Boolean = False
                ' Radius-piece-only pricing is triggered by the interior answer or by the unit's
                ' piece answer.
                If strIntRadiusOnly = "Yes" Or extExtOSFCasUnit = "Radius Piece Only" Then
                    bRadiusPieceOnly = True
                End If
                ' A standard arch needs a colonial or ranch profile and, when a species is set,
                ' pine, oak or mixed grain fir. It also needs a single window unless pricing is
                ' piece-only, and a non-vinyl unit with no swinging transom.
                Dim bStdArch As Boolean = True
                If Not (extIntCase.Contains("Colonial") Or extIntCase.Contains("Ranch")) Then
                    bStdArch = False
                End If
                If Not (strIntChangeSpecies = "Leave All Pine" Or strIntChangeSpecies = "") Or Not strIntCasSpecies = "" Then
                    strIntSpecies = strIntCasSpecies
                    If Not (strIntSpecies = "Pine" Or strIntSpecies = "Oak" Or strIntSpecies = "Mixed Grain Fir") Then
                        bStdArch = False
                    End If
                End If
                If oSMG.WIDs.Count > 1 And Not bRadiusPieceOnly Then
                    bStdArch = False
                End If
                If bIsVinyl Or bFSCHasSwingingTransom Then
                    bStdArch = False
                End If
                ' Piece-only lengths sum each window's oval perimeter or radius piece, each
                ' rounded to 0.01 before summing, by the same rules as the vinyl exterior pieces.
                If bRadiusPieceOnly Then
                    For Each oIntWindow As Window In oSMG.WIDs
                        If CSSharedFunctions.CC_IsFullCircleOval(oIntWindow) Then
                            Dim extOvalLen As Single = ((oIntWindow.Width + extIntAdd) * 2 + (oIntWindow.Height + extIntAdd) * 2) / 12
                            extIntCasingLen += MathHelpers.Round(extOvalLen, 0.01, GeneralMath.RoundDirection.Nearest)
                        ElseIf CSSharedFunctions.CC_IsRadiusHead(oIntWindow) Then
                            Dim extRadiusLen As Single = oIntWindow.Width + extIntAdd
                            Dim extShortSide As Single = 0
                            Dim oShortSide As Dimension = oIntWindow.Dimensions("Frame Short Side")
                            If Not oShortSide Is Nothing AndAlso oShortSide.Visible AndAlso oShortSide.Value > 0 Then
                                extShortSide = oShortSide.Value
                            End If
                            extRadiusLen += oIntWindow.Height + extIntAdd - extShortSide
                            If Not oIntWindow.Shape.ToString().Contains("Quarter") Then
                                extRadiusLen += oIntWindow.Height + extIntAdd - extShortSide
                            End If
                            extRadiusLen /= 12
                            extIntCasingLen += MathHelpers.Round(extRadiusLen, 0.01, GeneralMath.RoundDirection.Nearest)
                        End If
                    Next
                ElseIf extExtOSFCasUnit = "Top" Or extExtOSFCasUnit = "Head" Or extExtOSFCasUnit = "Bottom" Or extExtOSFCasUnit = "Sill" Then
                    Dim extHeadSillLen As Single = (extLegACas + extIntAdd) / 12
                    extIntCasingLen += MathHelpers.Round(extHeadSillLen, 0.01, GeneralMath.RoundDirection.Nearest)
                ElseIf extExtOSFCasUnit = "Left" Or extExtOSFCasUnit = "Right" Then
                    Dim extLegLen As Single = (extLegBCas + extIntAdd) / 12
                    extIntCasingLen += MathHelpers.Round(extLegLen, 0.01, GeneralMath.RoundDirection.Nearest)
                ElseIf extIntCase.Contains("3 sides") Or bDoor Then
                    Dim extThreeSideLen As Single = (extLegACas + extIntAdd + (extLegBCas + extIntAdd) * 2) / 12
                    extIntCasingLen += MathHelpers.Round(extThreeSideLen, 0.01, GeneralMath.RoundDirection.Nearest)
                Else
                    Dim extFourSideLen As Single = ((extLegACas + extIntAdd) * 2 + (extLegBCas + extIntAdd) * 2) / 12
                    extIntCasingLen += MathHelpers.Round(extFourSideLen, 0.01, GeneralMath.RoundDirection.Nearest)
                End If
                extAccessory = 0
                ' Custom interior casing gets no per-foot price, so extAccessory stays 0 apart
                ' from the species factor and shape charges.
                If extIntCase <> "Custom" Then
                    Dim extArchCasingLen As Single = extIntCasingLen
                    If bStdArch Then
                        For Each oArchWindowset As Windowset In alWindowsetsInvolved
                            ' Each standard-arch windowset of one window adds a fixed code 174
                            ' charge, keyed by its sash size text.
                            If oArchWindowset.Windows.Count = 1 AndAlso (CSSharedFunctions.CC_IsStandardRoundTop(oArchWindowset.Windows(0)) And Not CSSharedFunctions.CC_IsFullCircleOval(oArchWindowset.Windows(0)) And Not CSSharedFunctions.CC_IsSpecialRadius(oArchWindowset.Windows(0))) Then
                                Dim strSashSize As String = CSSharedFunctions.CustomString("ReturnSashSize", oCommon, oArchWindowset.Windows(0))
                                extAccessory += oCommon.LookupPricingAttr("CASING", "174", strSashSize, "-", lVendorID)
                                If bRadiusPieceOnly Then
                                    Dim extArchLen As Single = oArchWindowset.Windows(0).Width + extIntAdd
                                    Dim extArchShortSide As Single = 0
                                    Dim oArchShortSide As Dimension = oArchWindowset.Windows(0).Dimensions("Frame Short Side")
                                    If Not oArchShortSide Is Nothing AndAlso oArchShortSide.Visible AndAlso oArchShortSide.Value > 0 Then
                                        extArchShortSide = oArchShortSide.Value
                                    End If
                                    extArchLen += oArchWindowset.Windows(0).Height + extIntAdd - extArchShortSide
                                    If Not oArchWindowset.Windows(0).Shape.ToString().Contains("Quarter") Then
                                        extArchLen += oArchWindowset.Windows(0).Height + extIntAdd - extArchShortSide
                                    End If
                                    extArchLen /= 12
                                    extArchLen = MathHelpers.Round(extArchLen, 0.01, GeneralMath.RoundDirection.Nearest)
                                    ' With piece-only pricing, the arch's own radius length is
                                    ' subtracted so the per-foot price covers only the remaining
                                    ' pieces. A lone arch leaves 0, which the threshold below
                                    ' skips.
                                    extArchCasingLen -= extArchLen
                                Else
                                    ' Without piece-only pricing, the fixed arch charge covers the
                                    ' whole casing, so no per-foot charge follows.
                                    extArchCasingLen = 0
                                End If
                            End If
                        Next
                    End If
                    ' Remaining lengths of 0.1 feet or less are not charged.
                    If extArchCasingLen > 0.1 Then
                        ' Colonial or ranch profiles on radius heads use the brand row of code
                        ' 102, rounded up to whole units. Straight colonial, ranch or Profile 88
                        ' use code 547.
                        If bRadHead And (extIntCase.Contains("Colonial") Or extIntCase.Contains("Ranch")) Then
                            Dim strIntBrand As String = "Milenix"
                            If bIsVinyl Then
                                strIntBrand = "WELROTEC"
                            End If
                            extAccessory = MathHelpers.Round(extArchCasingLen * oCommon.LookupPricingAttr(strIntBrand, "102", "-", "-", lVendorID), 1, GeneralMath.RoundDirection.Up)
                        ElseIf extIntCase.Contains("Colonial") Or extIntCase.Contains("Ranch") Or extIntCase.StartsWith("Profile 88") Then
                            extAccessory = MathHelpers.Round(extArchCasingLen * oCommon.LookupPricingAttr(extIntCase, "547", "-", "-", lVendorID), 1, GeneralMath.RoundDirection.Up)
                        Else
                            ' Other profiles use code 106, keyed by the radius flag text and
                            ' series key, rounded up to 0.05.
                            extAccessory = MathHelpers.Round(extArchCasingLen * oCommon.LookupPricingAttr(extIntCase, "106", CStr(bRadHead), strSeriesKey, lVendorID), 0.05, GeneralMath.RoundDirection.Up)
                        End If
                    End If
                End If
                ' The finish uses the whole interior length, not the arch-reduced one. Vinyl
                ' instead marks up extAccessory as it stands here, before the species factor and
                ' shape charges below.
                If strReturn = "Interior Casing Finish" Then
                    If Not (strIntFinish = "Unfinished" Or strIntFinish = "N-A" Or strIntFinish.Contains("Custom")) Then
                        If Not bIsVinyl Then
                            Dim extFinishFactor As Single = oCommon.LookupPricingAttr(strIntFinish, "160", strWhiteKey, "-", lVendorID)
                            ' A factor above 999998 is replaced by the Default Value row.
                            If extFinishFactor > 999998 Then
                                extFinishFactor = oCommon.LookupPricingAttr("Default Value", "160", "-", "-", lVendorID)
                            End If
                            extIntCasingFinish = MathHelpers.Round(extIntCasingLen * extFinishFactor, 0.05, GeneralMath.RoundDirection.Up)
                        ElseIf Not (extIntCase = "Custom" Or strIntFinish = "Beige" Or strIntFinish = "White") Then
                            ' Vinyl finish charges only the markup. An accessory of 100 with a
                            ' factor of 1.15 gives 15.00.
                            extIntCasingFinish = MathHelpers.Round(extAccessory * oCommon.LookupPricingAttr("Yes", "159", "-", "-", lVendorID) - extAccessory, 0.05, GeneralMath.RoundDirection.Up)
                        End If
                    End If
                End If
                ' Species other than pine, oak or custom scale extAccessory by their code 157
                ' factor, with the same 999998 fallback.
                If extIntCase <> "Custom" AndAlso (Not (strIntChangeSpecies = "Leave All Pine" Or strIntChangeSpecies = "") Or Not strIntCasSpecies = "") Then
                    If Not bIsVinyl Then
                        strIntSpecies = strIntCasSpecies
                    Else
                        strIntSpecies = strIntCasSpecies
                    End If
                    If Not (strIntSpecies = "Pine" Or strIntSpecies = "Oak" Or strIntSpecies = "Custom") Then
                        Dim extSpeciesFactor As Single = oCommon.LookupPricingAttr(strIntSpecies, "157", "-", "-", lVendorID)
                        If extSpeciesFactor > 999998 Then
                            extSpeciesFactor = oCommon.LookupPricingAttr("Default Value", "157", "-", "-", lVendorID)
                        End If
                        extAccessory *= extSpeciesFactor
                    End If
                End If
                ' Shape charges are added once per non-RECT windowset, skipping standard arches
                ' already covered by their fixed charge.
                Dim extShapeCharge As Single = 0
                Dim iShapeIndex As Integer = -1
                For Each strShape As String In smList
                    iShapeIndex += 1
                    If strShape <> "RECT" Then
                        Dim bStdArchShape As Boolean = False
                        ' iShapeIndex relies on smList holding one entry per windowset, in the
                        ' same order as alWindowsetsInvolved.
                        If bStdArch AndAlso Not alWindowsetsInvolved(iShapeIndex) Is Nothing AndAlso alWindowsetsInvolved(iShapeIndex).Windows.Count = 1 AndAlso CSSharedFunctions.CC_IsStandardRoundTop(alWindowsetsInvolved(iShapeIndex).Windows(0)) And Not CSSharedFunctions.CC_IsFullCircleOval(alWindowsetsInvolved(iShapeIndex).Windows(0)) And Not CSSharedFunctions.CC_IsSpecialRadius(alWindowsetsInvolved(iShapeIndex).Windows(0)) Then
                            bStdArchShape = True
                        End If
                        If Not bStdArchShape Then
                            ' Colonial, ranch and Profile 88 use code 93 for vinyl or code 12
                            ' otherwise, and Profile 88 also adds code 548. Other vinyl profiles
                            ' use code 15, and other non-vinyl profiles add nothing.
                            If extIntCase.Contains("Colonial") Or extIntCase.Contains("Ranch") Or extIntCase.StartsWith("Profile 88") Then
                                If bIsVinyl Then
                                    extShapeCharge += oCommon.LookupPricingAttr(strShape, "93", "-", "-", lVendorID)
                                Else
                                    extShapeCharge += oCommon.LookupPricingAttr(strShape, "12", "-", "-", lVendorID)
                                End If
                                If extIntCase.StartsWith("Profile 88") Then
                                    extShapeCharge += oCommon.LookupPricingAttr("Yes", "548", "-", "-", lVendorID)
                                End If
                            ElseIf extIntCase <> "Custom" Then
                                If bIsVinyl Then
                                    extShapeCharge += oCommon.LookupPricingAttr(strShape, "15", "-", "-", lVendorID)
                                End If
                            End If
                        End If
                    End If
                Next
                extAccessory += extShapeCharge
                ' Non-vinyl units, and colonial, ranch or Profile 88 profiles, go to interior
                ' casing; other vinyl profiles go to interior accessory. So each amount is
                ' returned under one key only.
                If Not bIsVinyl Or (extIntCase.Contains("Colonial") Or extIntCase.Contains("Ranch") Or extIntCase.Contains("Profile 88")) Then
                    extIntCasing = extAccessory
                Else
                    extIntAccessory = extAccessory
                End If
                ' Applied interior accessories need applied interior casing and use the same brand
                ' and rectangle rule as applied exterior accessories.
                If strReturn = "Applied Interior Accessory" AndAlso extApplyIntCase = "Yes" Then
                    Dim strApplyIntBrand As String = "Milenix"
                    If bIsVinyl Then
                        strApplyIntBrand = "WELROTEC"
                    End If
                    If bFree Then
                        extAppliedIntAccessory = oCommon.LookupPricingAttr(strApplyIntBrand, "53", "-", "-", lVendorID)
                    Else
                        extAppliedIntAccessory = oCommon.LookupPricingAttr(strApplyIntBrand, "54", "-", "-", lVendorID)
                    End If
                End If
            End If
        End If

#End Region

        ' Only the requested variable is returned, and values computed for other keys are
        ' discarded.
        Select Case strReturn
            Case "Radius Casing"
                Return extMiteredRadius
            Case "No Casing"
                Return extLoloColorsNoCasing
            Case "Exterior Casing"
                Return extMiteredCasing
            Case "4-Sides Casing"
                Return extNewKDoorHead
            Case "Casing Base Charge"
                Return extTotalBaseCharge
            Case "Back Band"
                Return extMiteredBackBand
            Case "Radius Back Band"
                Return extRadiusBackBandDXO
            Case "Casing Color"
                Return exCasingColor
            Case "Sill Nosing"
                Return extMiteredSillNosing
            Case "Sill Horns"
                Return extNewKDoorSill
            Case "Back Bevel"
                Return extMiteredBackBevel
            Case "Applied Accessory"
                Return extAppliedAccessory
            Case "Casing Loose"
                Return extStdIntArch
            Case "Radius Interior Accessory"
                Return extRadiusIntAccessory
            Case "Interior Accessory"
                Return extIntAccessory
            Case "Applied Interior Accessory"
                Return extAppliedIntAccessory
            Case "Interior Casing"
                Return extIntCasing
            Case "Interior Casing Finish"
                Return extIntCasingFinish
        End Select

    End Function

#End Region

End Class

' Turns each window's finish, colour, trim and part answers into named price lookup fields, and
' keeps a readable record of them on the window. One method walks m_Common.Windows. For each
' window it reads the answers and product flags, then runs a long series of independent gated
' blocks. Each block calls PK_LookupAttribute and, when a code comes back, appends a clsNameValue
' to the shared m_Common.ExtraFields list and an entry to a running summary string. All windows
' add to that one list, and no field records which window it came from. The summary is stored on
' the window's Unit group at the end of each pass, so the order of the blocks fixes the order of
' the summary entries.
Option Strict Off
Option Explicit On

Imports TormeVex.clsGeneral
Imports TormeVex.NameValue
Imports ZALDETIA.DataAccessInterface.clsDAI
Imports WeltaRia

Partial Public Class Pricing
    Inherits WeltaRia.PKLibrary.GeneratedScript_Pricing

#Region "Pricing"

    ''' <summary>
    ''' Adds one price lookup field per extra base charge on each window, and appends a readable
    ''' summary of those charges to the window's Base Charge Info question. Fields are added to
    ''' m_Common.ExtraFields. No price is computed here, only the names that the pricing lookup will
    ''' match.
    ''' </summary>
    Private Sub BaseCharges()
        ' objWindow is the unit passed to every answer read, flag function and price lookup below.
        ' Only the casing and trim answers use its parent wrapping, and only the spandrel answers
        ' use its sub-units.
        Dim objWindow As Window
        ' Each window is handled on its own. Answers, flags and the summary text are rebuilt for
        ' each one, apart from the carry-over rules noted at the resets below.
        For Each objWindow In m_Common.Windows
            ' Every Boolean declared here is either assigned unconditionally before its first test
            ' or reset by hand further down. The VB carry-over of loop-body locals therefore
            ' cannot leak a previous unit's flag into this one.
            Dim blnIsByPartNumber, blnIsCasementProduct, blnIsCasementTransomPicture, BlnIsStandAloneComponentPartsAluminumExtrusion, blnIsComponentPartsExtCasing As Boolean
            Dim BlnIsStandAloneComponentPartsGlass, blnIsComponentPartsHardware, BlnIsStandAloneComponentPartsScreen, BlnIsStandAloneComponentPartsVinylExtrusion, blnIsComponentPartsWeatherstrip As Boolean
            Dim blnIsDH, blnIsDirectSet, blnIsDoorTransom, blnIsDoubleHung, blnIsExteriorPDLKit, blnIsFieldService, blnIsFoldingDoor As Boolean
            Dim blnIsFSCSlidingDoor, blnIsFSCSlidingDoorTransom, blnIsHeritage, blnIsInswingCasement, blnIsInswingFrenchCasement, blnIsLooseAnodizedDarkBronzeSillProfile As Boolean
            Dim blnMultipleWindows, blnIncludeMullKit, blnIsSlidingDoor, blnIsSlidingDoorTransom, bolIsStandAloneConfiguredHardwareParts, blnIs4500 As Boolean
            Dim blnIsTiltTurn, blnIsTransomWithoutFrame, bolIsUserOnDevServer, blnIsVistaLuxeDirectSet, BlnIsStandAloneComponentPartsWoodPart, blnUseComponentPricingFromCost As Boolean
            ' strCoatingCodeUsed holds only the most recent lookup result. Each block overwrites
            ' it with a new lookup before testing it, so its value never passes from one block to
            ' the next unless a block skips its lookup.
            Dim strCoatingCodeUsed As String = ""
            ' strBaseField and the detail variables hold the two halves of the summary entry being
            ' built. strFormattedBaseValueUsed holds the joined entry, and strBaseCharges holds
            ' the whole growing summary for this unit.
            Dim strBaseChargeGroup, strBaseCharges, strFormattedBaseValueUsed, strBaseField, strBaseValueDisabled, strBaseValueSpandrel, strBaseValueNosing As String
            Dim strExteriorCasingAll4, strBaseCatalog, strCombinationColor, strBaseValuePartStyle, strBaseValuePartType, strBaseValueNoCharge As String
            Dim strExtensionColorType, strExtensionJambColorType, strExteriorDividerColor, strExteriorFinishDivider, strExteriorFinishCasingType, strExtWindowCoatingType As String
            Dim strExteriorFilmFrameColor, strExteriorFilmSashColor, strExteriorFinishType, strExteriorFinishFrameType, strExteriorFinishHT, strExteriorFinishMarginType As String
            Dim strExteriorFinishSashType, strExteriorFinishSterellFrame, strExtrusionFinishType, strExtrusionInteriorFinishType, strGrillesFinishType, strAccessoriesStyleType As String
            Dim strInteriorFilmFrameColor, strInteriorFilmSashColor, strInteriorFinishType, strInteriorFrameFinishType, strFrameNosingCoverFinishType, strInteriorSashFinishType As String
            Dim strKerfType, strBaseModel, strOperation, strPocketFillerFinishType, strReplacementPart, strReplacementPartType, strReplacementItem, strSillNosing, strNosingLocator As String
            ' pBaseCharges holds the price book suffix. It is set once per unit, just after the No
            ' Charge test, and appended to every field name this unit adds.
            Dim pBaseCharges = ""
            Dim strCoatingCode As String = ""
            ' The mull list and the two mull questions are used only by the Mull Kit search. They
            ' are rebuilt there for each unit that needs them.
            Dim objMulls As MullList
            Dim objMullsQuestion As ExtensibleMullQuestion
            Dim objMull As Mull
            Dim objMullCasingQuestion As ExtensibleMullQuestion
            Dim strExteriorFinishCasingColor, strExteriorFinishColor, strExteriorFinishDividerColor, strExteriorFinishFrameColor, strExteriorFinishMarginColor, strExteriorFinishSashColor, strExtrusionFinishColor, strExteriorChart As String
            Dim strExteriorSashDividerColor, strExteriorSashMarginColor, strExteriorSashColor, strSashChart As String
            Dim strExteriorCasingColor, strExteriorFrameColor, strFrameChart As String
            Dim strScreensUsed, strScreenFinish, strScreenFinishColor, strSeries As String
            Dim strExteriorHeadTrackColor, strSterellFrameColor, strDividerChart, strExteriorAccessoriesColor, strAccessoriesChart As String
            Dim strPanelColor, strPanelFinishType, strPanelChart As String
            Dim strComponentPartsColor, strInteriorColor, strInteriorFrameColor, strInteriorSashColor As String
            Dim strExteriorCoatingDividerColor, strExteriorCoatingCasingColor, strExteriorCoatingColor, strExteriorCoatingFrameColor, strExteriorCoatingSashColor As String
            Dim strInteriorColorMulls, strInteriorSashColorMulls, strMatchAllInterior As String
            Dim strInteriorColorFrameMulls, strInteriorFrameColorMulls, strMatchAllInteriorFrame As String
            Dim strExtensionJambColor, strExtensionColor, strPocketFillerColor, strInteriorFrameNosingColor, strInteriorAccessoriesColor As String
            Dim objNameValue As clsNameValue
            Dim objWindowLooper As Window
            Dim strGlassType2, strSpandrelType As String
            ' The question group and question are looked up only at the very end, when the
            ' finished summary is stored on the unit.
            Dim objQuestionGroup As QuestionGroup
            Dim objQuestion As Question

            ' All answers are read once, before any branch. Blank answers are compared against ""
            ' everywhere below, so an unanswered question never opens a charge branch. Some colour
            ' questions are read again later, inside the blocks that use them.
            strExteriorFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
            ' The sash, frame, casing and margin finish types read here choose the finish type and
            ' chart for the later sash, frame and casing lookups. strExteriorFinishType drives the
            ' colour lookups of the first exterior block.
            strExteriorFinishSashType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
            strExteriorFinishFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
            strExteriorFinishCasingType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Casing Finish", True, "")
            strExteriorFinishMarginType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Margin Cover Finish", True, "")
            strExteriorFinishDivider = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Finish", True, "")
            ' The divided lite bar colour read here feeds the exterior PDL kit block. The first
            ' exterior block reads the same question again, into strExteriorFinishDividerColor.
            strExteriorDividerColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Color", True, "")
            ' The exterior coating answer is not a finish name. Only "Yes" opens the coating
            ' block, which sits inside the interior part-type gate.
            strExtWindowCoatingType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Coating", True, "")
            ' Head track and sterling frame finishes are tested only against Anodized and Mica 70%
            ' Fluoropolymer, so any other answer here produces no charge for those parts.
            strExteriorFinishHT = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Head Track Finish", True, "")
            strExteriorFinishSterellFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Finish", True, "")
            ' The four film colours are used only inside the blnIs4500 film block, where "None" is
            ' treated the same as a blank answer.
            strExteriorFilmFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Film Frame Color", True, "")
            strExteriorFilmSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Film Sash Color", True, "")
            strInteriorFilmFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Film Frame Color", True, "")
            strInteriorFilmSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Film Sash Color", True, "")
            ' Two questions share the name Finish Type. This one, from Extrusion Component Parts,
            ' can open the first exterior block. The Component Parts one read next can open the
            ' interior block and prices stand-alone wood parts.
            strExtrusionFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Extrusion Component Parts", "Finish Type", True, "")
            strExtrusionInteriorFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Component Parts", "Finish Type", True, "")
            ' The interior, interior sash and interior frame finishes each open their own pricing
            ' path further down. A unit that passes the interior part-type gate can be charged
            ' under more than one of them.
            strInteriorFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Finish", True, "")
            strInteriorSashFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")
            strInteriorFrameFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")
            strExtensionColorType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish", True, "")
            strExtensionJambColorType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Extension Jamb Finish", True, "")
            strPocketFillerFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Pocket Filler Finish", True, "")
            strFrameNosingCoverFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Frame Nosing Cover Finish", True, "")
            strAccessoriesStyleType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Casing/Accessories Finish", True, "")
            strGrillesFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Grille Finish", True, "")
            strCombinationColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Combination Color", True, "")
            ' Casing, jamb and trim answers are read from the parent wrapping, cast to
            ' VSAWrapping, not from the window itself. Units sharing a wrapping therefore see the
            ' same kerf, casing and sill nosing answers.
            strKerfType = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(objWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Kerf Jambs", True, "")
            strExteriorCasingAll4 = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(objWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Casing All 4 Sides", True, "")
            ' Each unit in a wrapping still runs its own pass. A wrapping answer such as Kerf
            ' Jambs "Yes" therefore adds one Kerf Jambs field for each of its units that reaches
            ' that block.
            strNosingLocator = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(objWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Sill Nosing Locator", True, "")
            strSillNosing = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(objWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Sill Nosing", True, "")
            ' Model and Operation take part only in choosing the sill nosing locator number near
            ' the end.
            strBaseModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Model", True, "")
            strOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Operation", True, "")
            strBaseCatalog = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Catalog", False, "")
            ' The replacement item and replacement part type take over the part type and part
            ' style only for field service units, a few lines below.
            strReplacementItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Replacement Item", True, "")
            strReplacementPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Replacement Component Part Type", True, "")
            strReplacementPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Replacement Component Part", True, "")
            ' Part type and part style are the main gates, since most charge blocks test one or
            ' both against fixed names. A value outside every list reaches only the exterior PDL
            ' kit, panel insert, non-Mull-Kit and parts handling blocks.
            strBaseValuePartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Unit Type", True, "")
            strBaseValuePartStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Component Part Type", True, "")
            strBaseValueNoCharge = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Internal Use", "No Charge", True, "")
            strBaseChargeGroup = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Base Charge Group", False, "")
            ' The summary starts from whatever Base Charge Info already holds for this unit. Every
            ' entry below is appended to that text with "||" and never replaces it. The question
            ' is written back at the end only when this text is non-empty.
            strBaseCharges = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Unit", "Base Charge Info", False, "")

            ' A VB local declared inside a loop body without an initializer keeps its value from
            ' the previous pass. These summary pieces are therefore cleared by hand for each unit,
            ' so text from the prior window cannot leak into this one. Locals whose Dim carries "=
            ' """ (strCoatingCode, strCoatingCodeUsed, pBaseCharges) are re-initialized by the
            ' declaration itself on each pass.
            strBaseField = ""
            strBaseValueDisabled = ""
            strBaseValueSpandrel = ""
            ' Without this reset, a lone window whose locator answer is "No" but which matches no
            ' locator rule would report the previous window's locator type instead of an empty
            ' one.
            strBaseValueNosing = ""
            strFormattedBaseValueUsed = ""

            ' The window count is the same on every pass, so blnMultipleWindows has the same value
            ' for all windows in the loop. The per-product locator rules run only when the
            ' collection holds a single window.
            blnMultipleWindows = False
            ' This counts every window in m_Common.Windows, not the mulls of this unit. More than
            ' one window selects the single mull-style sill nosing locator charge further down in
            ' place of the per-product charges.
            If m_Common.Windows.Count > 1 Then
                blnMultipleWindows = True
            End If

            ' The product flags are computed once per unit and reused by the screen, film and sill
            ' nosing rules below.
            blnIsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(objWindow)
            blnIsCasementTransomPicture = CSSharedFunctions.CC_IsCasementTransomPicture(objWindow)
            blnIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(objWindow)
            blnIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(objWindow)
            blnIsDoubleHung = CSSharedFunctions.CC_IsDoubleHungProduct(objWindow)
            blnIsDH = CSSharedFunctions.CC_IsDHProduct(objWindow)
            blnIsTransomWithoutFrame = CSSharedFunctions.CC_IsTransom(objWindow)
            blnIsDoorTransom = CSSharedFunctions.CC_IsDoorTransom(objWindow)
            blnIsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(objWindow)
            blnIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(objWindow)
            blnIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(objWindow)
            blnIsDirectSet = CSSharedFunctions.CC_IsDirectSet(objWindow)
            blnIsVistaLuxeDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(objWindow)
            blnIsFoldingDoor = CSSharedFunctions.CC_IsFoldingDoorOrWindow(objWindow)
            blnIsHeritage = CSSharedFunctions.CC_IsHeritage(objWindow)
            ' blnIs4500 alone decides whether any film colour is looked up. No other product flag
            ' opens the film block.
            blnIs4500 = CSSharedFunctions.CC_Is4500(objWindow)
            blnIsExteriorPDLKit = CSSharedFunctions.CC_IsExteriorPDLKit(objWindow)
            blnIsFieldService = CSSharedFunctions.CC_IsFieldService(objWindow)
            BlnIsStandAloneComponentPartsWoodPart = CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(objWindow)
            BlnIsStandAloneComponentPartsScreen = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(objWindow)
            BlnIsStandAloneComponentPartsGlass = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(objWindow)
            BlnIsStandAloneComponentPartsAluminumExtrusion = CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(objWindow)
            BlnIsStandAloneComponentPartsVinylExtrusion = CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(objWindow)
            bolIsStandAloneConfiguredHardwareParts = CSSharedFunctions.CC_IsStandAloneConfiguredHardwareParts(objWindow)
            blnIsByPartNumber = CSSharedFunctions.CC_IsByPartNumber(objWindow)
            blnIsComponentPartsHardware = CSSharedFunctions.CC_IsComponentPartsHardware(objWindow)
            blnIsComponentPartsWeatherstrip = CSSharedFunctions.CC_IsComponentPartsWeatherstrip(objWindow)
            blnIsComponentPartsExtCasing = CSSharedFunctions.CC_IsComponentPartsExtCasing(objWindow)
            ' The FSC sliding door flags take part only in the interior film exclusion. The plain
            ' sliding door flags take part in the exterior film colour exception.
            blnIsFSCSlidingDoor = CSSharedFunctions.CC_IsFSCSlidingDoor(objWindow)
            blnIsFSCSlidingDoorTransom = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(objWindow)
            blnIsLooseAnodizedDarkBronzeSillProfile = CSSharedFunctions.CC_IsLooseAnodizedDarkBronzeSillProfile(objWindow)
            bolIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(objWindow)

            ' An answer of "Yes" to the internal No Charge question skips this unit and moves on
            ' to the next one. No Base Charge Info is written for this unit; the windows after it
            ' in m_Common.Windows are still handled.
            If strBaseValueNoCharge = "Yes" Then
                ' The skip comes after every answer read and flag call, so those still run for a
                ' no-charge unit. Its stored Base Charge Info is left as it was, and it adds
                ' nothing to m_Common.ExtraFields.
                Continue For
            End If

            '*Bradedor PB7 and PB8 part number translation
            If Not DirectCast(Me, VSAPKLibrary).LibraryObject.Quote Is Nothing AndAlso DirectCast(Me, VSAPKLibrary).LibraryObject.Quote.PriceBook = 7 Then
                ' Price book 7 gets the " - PB7" suffix. Any other price book, and a missing
                ' quote, gets " - PB8". The suffix ends every field name added for this unit.
                pBaseCharges = " - PB7"
            Else
                pBaseCharges = " - PB8"
            End If

            ' Non-vinyl units use the "Bradedor - " prefix and vinyl units use "Manawa - ". Every
            ' field name below starts with this prefix except Parts Handling.
            If CSSharedFunctions.CC_IsVinyl(objWindow) = False Then
                ' The prefix is never passed to a lookup. A vinyl and a non-vinyl unit with the
                ' same answers therefore get the same looked-up code, and their field names differ
                ' only in how they start.
                strCoatingCode = "Bradedor - "
            Else
                strCoatingCode = "Manawa - "
            End If

            ' Field service units are priced by their replacement item. The part type and part
            ' style are swapped here, so every part-type and part-style gate below tests the
            ' replacement answers. This must stay ahead of the mull kit check and all the gates
            ' that follow.
            If blnIsFieldService Then
                ' After the swap, a field service unit whose replacement item is "Mull Kit" goes
                ' through the mull kit search and every Mull Kit exclusion below. It is treated
                ' the same as a mull kit order.
                strBaseValuePartType = strReplacementItem
                strBaseValuePartStyle = strReplacementPartType
            End If

            ' For stand-alone wood parts, the kerf jamb answer comes from the unit's own Component
            ' Parts group. It replaces the wrapping's Casing-Jambs-Trim answer read above, and
            ' feeds the kerf jamb charge near the end.
            If BlnIsStandAloneComponentPartsWoodPart Then
                strKerfType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Component Parts", "Kerf Jamb", True, "")
            End If

            ' A K-Kron2 sash forces the margin cover finish to 70% Fluoropolymer. This must happen
            ' before the margin colour lookup, which prices the margin against
            ' strExteriorFinishMarginType rather than the sash finish.
            If strExteriorFinishSashType = "K-Kron2" Then
                strExteriorFinishMarginType = "70% Fluoropolymer"
            End If

            ' The reset is needed because the search below only ever sets the flag to True.
            ' Without it, a True left by an earlier mull kit unit would carry into this pass.
            blnIncludeMullKit = False
            ' A Mull Kit counts for finish charges only when at least one mull asks for its kit
            ' and also asks for casing or cover. If none does, blnIncludeMullKit stays False, and
            ' the exterior and interior finish blocks skip the kit entirely.
            If strBaseValuePartType = "Mull Kit" Then
                ' A new list is built each time, with the top mulls first and then the right
                ' mulls. The search below stops at the first match in that order.
                objMulls = New MullList
                objMulls.AddRange(objWindow.TopMulls)
                objMulls.AddRange(objWindow.RightMulls)

                ' Only top and right mulls are checked. Mulls that appear only as another unit's
                ' left or bottom are not looked at from this unit.
                For Each objMull In objMulls
                    ' The returned question is checked against Nothing before any of its
                    ' properties are read.
                    objMullsQuestion = objMull.QuestionsForSelectedOption("Include Mull Kit For This Mull")
                    ' Both the question and its chosen answer must be visible. A hidden answer
                    ' counts as not chosen, even when its stored backend value is "Specify".
                    If Not objMullsQuestion Is Nothing AndAlso objMullsQuestion.Visible AndAlso Not objMullsQuestion.CurrentAnswer Is Nothing AndAlso objMullsQuestion.CurrentAnswer.Visible AndAlso objMullsQuestion.CurrentAnswerBackendName = "Specify" Then
                        ' The casing/cover question is fetched only for a mull whose kit answer is
                        ' Specify. A mull that answers Yes on casing but does not ask for its kit
                        ' still does not count.
                        objMullCasingQuestion = objMull.QuestionsForSelectedOption("Include Mull Casing/Cover")
                        If Not objMullCasingQuestion Is Nothing AndAlso objMullCasingQuestion.Visible AndAlso Not objMullCasingQuestion.CurrentAnswer Is Nothing AndAlso objMullCasingQuestion.CurrentAnswer.Visible AndAlso objMullCasingQuestion.CurrentAnswerBackendName = "Yes" Then
                            blnIncludeMullKit = True
                            ' One qualifying mull is enough, so the search stops at the first
                            ' match.
                            Exit For
                        End If
                    End If
                Next
            End If

            ' Exterior finish charges apply to complete units, frame, sash and astragal parts, and
            ' mull kits that include casing. They also apply to the exterior casing, saddle, PDL
            ' kit and frame component styles, and to stand-alone aluminium extrusion parts. Other
            ' part types get no exterior finish or colour charge from this block.
            If strBaseValuePartType = "Complete Unit" Or strBaseValuePartType = "Frame Only" Or strBaseValuePartType = "Sash Only" Or strBaseValuePartType = "Astragal Only" Or (strBaseValuePartType = "Mull Kit" And blnIncludeMullKit) Or strBaseValuePartStyle = "Exterior Casing/Accessories" Or strBaseValuePartStyle = "Saddle Only" Or strBaseValuePartStyle = "PDL Kit" Or strBaseValuePartStyle = "Frame Components" Or BlnIsStandAloneComponentPartsAluminumExtrusion Then

                ' The block runs when either the unit's exterior finish or the extrusion component
                ' finish is one of the premium finishes listed. The colour questions are read only
                ' inside this test.
                If strExteriorFinishType = "K-Kron2" Or strExteriorFinishType = "70% Fluoropolymer" Or strExteriorFinishType = "Mica 70% Fluoropolymer" Or strExteriorFinishType = "Anodized" Or strExteriorFinishType = "Painted Vinyl" Or strExtrusionFinishType = "Mica 70% Fluoropolymer" Or strExtrusionFinishType = "Anodized" Or strExtrusionFinishType = "70% Fluoropolymer" Then

                    ' Every colour lookup in this block passes strExteriorFinishType, even when
                    ' only the extrusion finish opened it. Only the extrusion colour at the end
                    ' uses strExtrusionFinishType.
                    strExteriorFinishColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Color", True, "")
                    strExteriorFinishSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Sash Color", True, "")
                    strExteriorFinishFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Frame Color", True, "")
                    strExteriorFinishCasingColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Casing/Accessories Color", True, "")
                    strExteriorFinishDividerColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Color", True, "")
                    strExtrusionFinishColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Extrusion Component Parts", "Color", True, "")
                    strExteriorFinishMarginColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Margin Cover Color", True, "")
                    ' The chart is "-" unless the finish is 70% Fluoropolymer and the catalog is
                    ' neither "2007" nor "2011"; that case uses "2012 70%". For example, catalog
                    ' "2011" with 70% Fluoropolymer gives "-", while a blank catalog with 70%
                    ' Fluoropolymer gives "2012 70%". Sash, frame, casing, divider, accessories
                    ' and panel charts follow the same rule, each based on its own finish type.
                    strExteriorChart = "-"
                    If strExteriorFinishType = "70% Fluoropolymer" And Not (strBaseCatalog = "2007" Or strBaseCatalog = "2011") Then
                        strExteriorChart = "2012 70%"
                    End If

                    ' Each colour test guards one PK_LookupAttribute call. Every such call in this
                    ' method passes the window, the same "166" key, a colour, a finish type and a
                    ' chart, and only the last three vary.
                    If strExteriorFinishColor <> "" Then
                        ' When the lookup returns "", no field is added and no summary entry is
                        ' written. The summary therefore lists only charges that produced a price
                        ' field. The same rule holds for every lookup below, except the spandrel
                        ' block and the combination colour.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorFinishColor, strExteriorFinishType, strExteriorChart)

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            ' The price lookup field name is the plant prefix, then the looked-up
                            ' code, then the price book suffix. A non-vinyl unit on price book 8
                            ' whose lookup returns "ABC" gets "Bradedor - ABC - PB8". Value is
                            ' always "1". Each matching colour question adds its own entry, and
                            ' nothing here merges equal names, so a code reached from two
                            ' questions is added twice.
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            ' m_Common.ExtraFields is shared by all windows. Two windows with the
                            ' same colour, prefix and price book each add a field with the same
                            ' name.
                            m_Common.ExtraFields.Add(objNameValue)

                            ' With K-Kron2 the summary always reads "Color:Custom", whatever
                            ' colour was chosen. The other finishes report the colour name itself,
                            ' unless that name contains "Custom".
                            If strExteriorFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                ' This is a case-sensitive substring test. Any colour name
                                ' containing "Custom", such as "2nd Custom Color", is reported as
                                ' "Color:Custom". A name with "custom" in lower case is reported
                                ' as written.
                                If Not strExteriorFinishColor.Contains("Custom") Then
                                    ' For example, colour "Bronze" on a 70% Fluoropolymer finish
                                    ' gives the entry "Base Charge Type:Ultra Color|Color:Bronze".
                                    strBaseValueDisabled = "Color:" & strExteriorFinishColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorFinishColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorFinishColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Painted Vinyl" Then
                                ' Painted Vinyl reports the Coating Color label rather than a
                                ' label named after the finish. The coating block and the
                                ' two-series screen branch use the same label.
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strExteriorFinishColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            ' Each summary entry has the form "<charge type>|<detail>", and
                            ' entries are joined with "||". For example, an Ultra Color entry
                            ' followed by a Kerf Jamb entry gives "Base Charge Type:Ultra
                            ' Color|Color:Custom||Base Charge Type:Kerf Jamb". Entries with no
                            ' detail part (casing all 4 sides, custom sill nosing, kerf jambs,
                            ' parts handling) carry no single "|". Anything that reads the stored
                            ' text depends on these two separators.
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            ' An empty summary takes the entry as it is, so the text never starts
                            ' with "||". For example, a stored "A" followed by a new entry "B"
                            ' becomes "A||B".
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' Mull kits skip the sash, casing and divider colours. They are still charged
                    ' for the overall exterior colour and the frame colour.
                    If strExteriorFinishSashColor <> "" And Not strBaseValuePartType = "Mull Kit" Then
                        ' The sash colour here uses the overall exterior finish type and chart.
                        ' When the sash finish equals the exterior finish and the catalog gives
                        ' the same chart, the sash block below repeats this lookup with identical
                        ' arguments, and it can add a second equal field.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorFinishSashColor, strExteriorFinishType, strExteriorChart)

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)

                            If strExteriorFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExteriorFinishSashColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishSashColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorFinishSashColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishSashColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorFinishSashColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishSashColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strExteriorFinishSashColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishSashColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' The frame colour here comes only from Exterior Frame Color. The fallback to
                    ' Exterior Color exists only in the frame finish block further down.
                    If strExteriorFinishFrameColor <> "" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorFinishFrameColor, strExteriorFinishType, strExteriorChart)

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strExteriorFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExteriorFinishFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorFinishFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorFinishFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strExteriorFinishFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' The casing colour here is priced with the overall exterior finish and chart.
                    ' The frame block below prices it again with the casing finish and, for
                    ' exterior casing component parts, with the frame finish.
                    If strExteriorFinishCasingColor <> "" And Not strBaseValuePartType = "Mull Kit" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorFinishCasingColor, strExteriorFinishType, strExteriorChart)

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strExteriorFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExteriorFinishCasingColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishCasingColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorFinishCasingColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishCasingColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorFinishCasingColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishCasingColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strExteriorFinishCasingColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishCasingColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' The divider colour is priced against the overall exterior finish. It is not
                    ' priced against the divided lite bar finish, which is what the PDL kit block
                    ' uses.
                    If strExteriorFinishDividerColor <> "" And Not strBaseValuePartType = "Mull Kit" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorFinishDividerColor, strExteriorFinishType, strExteriorChart)

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strExteriorFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExteriorFinishDividerColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishDividerColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorFinishDividerColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishDividerColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorFinishDividerColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishDividerColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strExteriorFinishDividerColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFinishDividerColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' A loose anodized dark bronze sill profile gets no extrusion colour charge,
                    ' even when an extrusion colour is set.
                    If strExtrusionFinishColor <> "" And Not blnIsLooseAnodizedDarkBronzeSillProfile Then

                        ' The chart is recomputed from the extrusion finish type, so a chart
                        ' raised by the exterior finish at the top of this block does not carry
                        ' over to the extrusion lookup.
                        strExteriorChart = "-"
                        If strExtrusionFinishType = "70% Fluoropolymer" And Not (strBaseCatalog = "2007" Or strBaseCatalog = "2011") Then
                            strExteriorChart = "2012 70%"
                        End If

                        ' A plain "Custom" extrusion colour is looked up as "1st Custom Color".
                        ' The new name still contains "Custom", so the summary still reads
                        ' "Color:Custom".
                        If strExtrusionFinishColor = "Custom" Then
                            strExtrusionFinishColor = "1st Custom Color"
                        End If

                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExtrusionFinishColor, strExtrusionFinishType, strExteriorChart)

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)

                            ' The extrusion summary labels cover only Mica, Anodized and 70%
                            ' Fluoropolymer. These are the three extrusion finishes that open the
                            ' block above.
                            If strExtrusionFinishType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExtrusionFinishColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExtrusionFinishColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExtrusionFinishType = "Anodized" Then
                                ' For example, an Anodized extrusion finish with colour "Custom"
                                ' is looked up as "1st Custom Color". It is reported as "Base
                                ' Charge Type:Anodized Color|Color:Custom".
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExtrusionFinishColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExtrusionFinishColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExtrusionFinishType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExtrusionFinishColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExtrusionFinishColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If

                    End If
                End If

                ' This block is independent of the one above and prices against the sash finish
                ' type instead of the exterior finish type. A sash colour already priced above can
                ' be priced again here against the other finish. A second field is added when that
                ' lookup also returns a code.
                If (strExteriorFinishSashType = "K-Kron2" Or strExteriorFinishSashType = "70% Fluoropolymer" Or strExteriorFinishSashType = "Mica 70% Fluoropolymer" Or strExteriorFinishSashType = "Anodized" Or strExteriorFinishSashType = "Painted Vinyl") And Not strBaseValuePartType = "Mull Kit" Then
                    ' This reads the same Exterior Sash Color question as the first exterior
                    ' block, but into a separate variable that can take the fallback below.
                    strExteriorSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Sash Color", True, "")
                    ' A sash with no colour of its own falls back to the overall exterior colour.
                    If strExteriorSashColor = "" Then
                        strExteriorSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Color", True, "")
                    End If
                    ' The divider and margin colours are read without a fallback. A blank one
                    ' simply skips its lookup.
                    strExteriorSashDividerColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Color", True, "")
                    strExteriorSashMarginColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Margin Cover Color", True, "")
                    strSashChart = "-"
                    If strExteriorFinishSashType = "70% Fluoropolymer" And Not (strBaseCatalog = "2007" Or strBaseCatalog = "2011") Then
                        strSashChart = "2012 70%"
                    End If

                    If strExteriorSashColor <> "" Then
                        ' For example, an Anodized sash finish with no sash colour and an Exterior
                        ' Color of "Bronze" looks up "Bronze" under Anodized with chart "-".
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorSashColor, strExteriorFinishSashType, strSashChart)
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strExteriorFinishSashType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishSashType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExteriorSashColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishSashType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorSashColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishSashType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorSashColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishSashType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strExteriorSashColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    If strExteriorSashDividerColor <> "" Then
                        ' The sash divider colour is priced here against the sash finish and sash
                        ' chart. A divider can therefore be charged both here and in the first
                        ' block, once for each finish.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorSashDividerColor, strExteriorFinishSashType, strSashChart)
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strExteriorFinishSashType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishSashType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExteriorSashDividerColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashDividerColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishSashType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorSashDividerColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashDividerColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishSashType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorSashDividerColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashDividerColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishSashType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strExteriorSashDividerColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashDividerColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' The margin colour is priced against the margin cover finish type. That type
                    ' is 70% Fluoropolymer whenever the sash is K-Kron2, because of the override
                    ' near the top.
                    If strExteriorSashMarginColor <> "" Then
                        ' The chart is still the sash chart, which comes only from the sash
                        ' finish. When the sash finish triggers the margin override near the top,
                        ' the chart stays "-", so the margin is looked up as 70% Fluoropolymer
                        ' with chart "-".
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorSashMarginColor, strExteriorFinishMarginType, strSashChart)
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strExteriorFinishMarginType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishMarginType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExteriorSashMarginColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashMarginColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishMarginType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorSashMarginColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashMarginColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishMarginType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorSashMarginColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorSashMarginColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If
                End If

                ' The frame block has no Mull Kit exclusion, so a mull kit with casing can still
                ' pick up the frame colour charge here. A frame with no colour of its own falls
                ' back to the overall exterior colour.
                If strExteriorFinishFrameType = "K-Kron2" Or strExteriorFinishFrameType = "70% Fluoropolymer" Or strExteriorFinishFrameType = "Mica 70% Fluoropolymer" Or strExteriorFinishFrameType = "Anodized" Or strExteriorFinishFrameType = "Painted Vinyl" Then
                    strExteriorFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Frame Color", True, "")
                    If strExteriorFrameColor = "" Then
                        strExteriorFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Color", True, "")
                    End If
                    ' The casing colour is read without a fallback. A blank casing colour skips
                    ' the casing lookup, even when the frame colour fell back to Exterior Color.
                    strExteriorCasingColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Casing/Accessories Color", True, "")
                    strFrameChart = "-"
                    If strExteriorFinishFrameType = "70% Fluoropolymer" And Not (strBaseCatalog = "2007" Or strBaseCatalog = "2011") Then
                        strFrameChart = "2012 70%"
                    End If

                    If strExteriorFrameColor <> "" Then
                        ' The outer gate admits Sash Only parts as well. A sash part with a
                        ' premium frame finish therefore also reaches this frame lookup.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorFrameColor, strExteriorFinishFrameType, strFrameChart)
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strExteriorFinishFrameType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishFrameType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExteriorFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishFrameType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishFrameType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishFrameType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strExteriorFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' The chart is recomputed from the casing finish type before the casing
                    ' lookup. The frame chart used above can differ when casing and frame have
                    ' different finishes.
                    strFrameChart = "-"
                    If strExteriorFinishCasingType = "70% Fluoropolymer" And Not (strBaseCatalog = "2007" Or strBaseCatalog = "2011") Then
                        strFrameChart = "2012 70%"
                    End If

                    If strExteriorCasingColor <> "" And Not strBaseValuePartType = "Mull Kit" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorCasingColor, strExteriorFinishCasingType, strFrameChart)
                        ' For exterior casing component parts, a casing colour with no code under
                        ' the casing finish is tried again under the frame finish type, using the
                        ' same chart.
                        If blnIsComponentPartsExtCasing And strCoatingCodeUsed = "" Then
                            ' The retry keeps strFrameChart, which was computed from the casing
                            ' finish. For example, an Anodized casing finish with a 70%
                            ' Fluoropolymer frame finish is retried under 70% Fluoropolymer with
                            ' chart "-".
                            strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorCasingColor, strExteriorFinishFrameType, strFrameChart)
                        End If
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            ' The labels accept either the casing or the frame finish type. The
                            ' branch order decides which label wins when they differ: casing
                            ' Anodized with a 70% Fluoropolymer frame reports Ultra Color, because
                            ' that branch is tested first.
                            If strExteriorFinishCasingType = "K-Kron2" Or strExteriorFinishFrameType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExteriorFinishCasingType = "70% Fluoropolymer" Or strExteriorFinishFrameType = "70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Ultra Color"
                                If Not strExteriorCasingColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorCasingColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishCasingType = "Mica 70% Fluoropolymer" Or strExteriorFinishFrameType = "Mica 70% Fluoropolymer" Then
                                strBaseField = "Base Charge Type:Mica Color"
                                If Not strExteriorCasingColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorCasingColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishCasingType = "Anodized" Or strExteriorFinishFrameType = "Anodized" Then
                                strBaseField = "Base Charge Type:Anodized Color"
                                If Not strExteriorCasingColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorCasingColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            ElseIf strExteriorFinishCasingType = "Painted Vinyl" Or strExteriorFinishFrameType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strExteriorCasingColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strExteriorCasingColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If
                End If

            End If

            ' Screen colour charges apply to complete units, Screen Only parts and stand-alone
            ' screen component parts.
            If strBaseValuePartType = "Complete Unit" Or strBaseValuePartType = "Screen Only" Or BlnIsStandAloneComponentPartsScreen Then
                ' Screen Color takes priority. Screen Finish Color and Screen Finish are used only
                ' when Screen Color is blank.
                strScreensUsed = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Screen Color", True, "")
                strScreenFinishColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Screen Finish Color", True, "")
                strScreenFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Screen Finish", True, "")
                If strScreensUsed <> "" Then
                    strSeries = objWindow.SeriesName.ToString()
                    ' The series name test is a case-sensitive substring match. Screens on these
                    ' series are always priced as Painted Vinyl with chart "-", whatever the frame
                    ' finish, and without the casement or folding exclusion used by the branches
                    ' below.
                    If strSeries.Contains("Latitude") Or strSeries.Contains("Windquest") Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strScreensUsed, "Painted Vinyl", "-")
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseField = "Base Charge Type:Coating Color"
                            If Not strScreensUsed.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strScreensUsed
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    ElseIf strScreensUsed.Contains("Custom") And (strExteriorFinishFrameType = "70% Fluoropolymer" Or strExteriorFinishFrameType = "") Then
                        ' For example, "1st Custom Color" with a blank frame finish is looked up
                        ' under 70% Fluoropolymer with chart "-".
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strScreensUsed, "70% Fluoropolymer", "-")
                        ' Casement products and folding doors or windows get no screen charge from
                        ' this branch or the two below, even when the lookup returns a code.
                        If strCoatingCodeUsed <> "" And blnIsCasementProduct = False And blnIsFoldingDoor = False Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseField = "Base Charge Type:Ultra Color"
                            ' The branch test already requires "Custom" in the colour name, so
                            ' this always reports "Color:Custom".
                            If Not strScreensUsed.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strScreensUsed
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    ElseIf strScreensUsed.Contains("Custom") And strExteriorFinishFrameType = "Mica 70% Fluoropolymer" Then
                        ' Mica frames price a custom screen colour under the Mica finish. A
                        ' non-custom colour on a Mica or 70% Fluoropolymer frame matches no branch
                        ' here and is not charged.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strScreensUsed, "Mica 70% Fluoropolymer", "-")
                        If strCoatingCodeUsed <> "" And blnIsCasementProduct = False And blnIsFoldingDoor = False Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseField = "Base Charge Type:Mica Color"
                            If Not strScreensUsed.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strScreensUsed
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    ElseIf strScreensUsed <> "" And strExteriorFinishFrameType = "Anodized" And CSSharedFunctions.CC_IsScreenOnExterior(objWindow) Then
                        ' Only Anodized frames price non-custom screen colours, and only when
                        ' CC_IsScreenOnExterior is true. A custom colour on an Anodized frame also
                        ' lands in this branch, because the custom branches above need a 70%,
                        ' blank or Mica frame.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strScreensUsed, "Anodized", "-")
                        If strCoatingCodeUsed <> "" And blnIsCasementProduct = False And blnIsFoldingDoor = False Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseField = "Base Charge Type:Anodized Color"
                            If Not strScreensUsed.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strScreensUsed
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If
                ElseIf strScreenFinishColor <> "" Then
                    ' This path runs only when Screen Color is blank. It prices the screen finish
                    ' colour against the Screen Finish answer with chart "-", without the casement
                    ' or folding exclusion.
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strScreenFinishColor, strScreenFinish, "-")
                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        ' K-Kron2, stain and prefinish screen finishes all report "Color:Custom".
                        If strScreenFinish = "K-Kron2" Then
                            strBaseField = "Base Charge Type:K-Kron2 Color"
                            strBaseValueDisabled = "Color:Custom"
                        ElseIf strScreenFinish = "Stain with Double Coat Sealer" Then
                            strBaseField = "Base Charge Type:Stain Color"
                            strBaseValueDisabled = "Color:Custom"
                        ElseIf strScreenFinish = "Colored Prefinish" Then
                            strBaseField = "Base Charge Type:Prefinish Color"
                            strBaseValueDisabled = "Color:Custom"
                        End If
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If
            End If

            ' Head track finish charges apply only to complete units and Frame Only parts, and
            ' only for Anodized or Mica head track finishes.
            If strBaseValuePartType = "Complete Unit" Or strBaseValuePartType = "Frame Only" Then
                If strExteriorFinishHT = "Anodized" Or strExteriorFinishHT = "Mica 70% Fluoropolymer" Then
                    ' The head track colour has no blank check. The lookup runs with whatever was
                    ' read, and only a non-empty code adds a field.
                    strExteriorHeadTrackColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Head Track Color", True, "")
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorHeadTrackColor, strExteriorFinishHT, "-")
                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        If strExteriorFinishHT = "Anodized" Then
                            strBaseField = "Base Charge Type:Anodized Color"
                            If Not strExteriorHeadTrackColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorHeadTrackColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                        ElseIf strExteriorFinishHT = "Mica 70% Fluoropolymer" Then
                            strBaseField = "Base Charge Type:Mica Color"
                            If Not strExteriorHeadTrackColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorHeadTrackColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                        End If
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If
            End If

            If strBaseValuePartType = "Complete Unit" Or strBaseValuePartType = "Frame Only" Then
                ' Sterling frame extrusion charges use the same part-type gate as the head track,
                ' and likewise cover only Anodized and Mica.
                If strExteriorFinishSterellFrame = "Anodized" Or strExteriorFinishSterellFrame = "Mica 70% Fluoropolymer" Then
                    ' As with the head track, the colour is looked up without a blank check and
                    ' always with chart "-".
                    strSterellFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Color", True, "")
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strSterellFrameColor, strExteriorFinishSterellFrame, "-")
                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        If strExteriorFinishSterellFrame = "Anodized" Then
                            strBaseField = "Base Charge Type:Anodized Color"
                            If Not strSterellFrameColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strSterellFrameColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                        ElseIf strExteriorFinishSterellFrame = "Mica 70% Fluoropolymer" Then
                            strBaseField = "Base Charge Type:Mica Color"
                            If Not strSterellFrameColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strSterellFrameColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                        End If
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If
            End If

            ' Exterior PDL kits are priced here whatever their part type. They use the divided
            ' lite bar colour read at the top. Unlike the earlier blocks, K-Kron2 here reports the
            ' colour name instead of always "Custom".
            If blnIsExteriorPDLKit And (strExteriorFinishDivider = "Anodized" Or strExteriorFinishDivider = "Mica 70% Fluoropolymer" Or strExteriorFinishDivider = "K-Kron2" Or strExteriorFinishDivider = "70% Fluoropolymer") Then
                ' The PDL chart follows strExteriorFinishDivider, not the overall exterior finish.
                strDividerChart = "-"
                If strExteriorFinishDivider = "70% Fluoropolymer" And Not (strBaseCatalog = "2007" Or strBaseCatalog = "2011") Then
                    strDividerChart = "2012 70%"
                End If
                ' strExteriorDividerColor was read at the top of the method and is not read again
                ' here. It is passed to the lookup even when blank.
                strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorDividerColor, strExteriorFinishDivider, strDividerChart)
                If strCoatingCodeUsed <> "" Then
                    objNameValue = New clsNameValue
                    objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                    objNameValue.Value = "1"
                    m_Common.ExtraFields.Add(objNameValue)
                    If strExteriorFinishDivider = "K-Kron2" Then
                        strBaseField = "Base Charge Type:K-Kron2 Color"
                        If Not strExteriorDividerColor.Contains("Custom") Then
                            strBaseValueDisabled = "Color:" & strExteriorDividerColor
                        Else
                            strBaseValueDisabled = "Color:Custom"
                        End If

                    ElseIf strExteriorFinishDivider = "70% Fluoropolymer" Then
                        strBaseField = "Base Charge Type:Ultra Color"
                        If Not strExteriorDividerColor.Contains("Custom") Then
                            strBaseValueDisabled = "Color:" & strExteriorDividerColor
                        Else
                            strBaseValueDisabled = "Color:Custom"
                        End If

                    ElseIf strExteriorFinishDivider = "Anodized" Then
                        strBaseField = "Base Charge Type:Anodized Color"
                        If Not strExteriorDividerColor.Contains("Custom") Then
                            strBaseValueDisabled = "Color:" & strExteriorDividerColor
                        Else
                            strBaseValueDisabled = "Color:Custom"
                        End If

                    ElseIf strExteriorFinishDivider = "Mica 70% Fluoropolymer" Then
                        strBaseField = "Base Charge Type:Mica Color"
                        If Not strExteriorDividerColor.Contains("Custom") Then
                            strBaseValueDisabled = "Color:" & strExteriorDividerColor
                        Else
                            strBaseValueDisabled = "Color:Custom"
                        End If

                    End If
                    strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                    If strBaseCharges = "" Then
                        strBaseCharges = strFormattedBaseValueUsed
                    Else
                        strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                    End If
                End If
            End If

            ' An Exterior Casing/Accessories part style also passes the gate of the first exterior
            ' block. Its casing colour can therefore be priced there and again here, adding one
            ' field each time a lookup returns a code.
            If strBaseValuePartStyle = "Exterior Casing/Accessories" And (strExteriorFinishCasingType = "Anodized" Or strExteriorFinishCasingType = "Mica 70% Fluoropolymer" Or strExteriorFinishCasingType = "K-Kron2" Or strExteriorFinishCasingType = "70% Fluoropolymer") Then
                strExteriorAccessoriesColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Casing/Accessories Color", True, "")
                ' The accessories chart follows the casing finish. This is the same rule the frame
                ' block applies before its casing lookup.
                strAccessoriesChart = "-"
                If strExteriorFinishCasingType = "70% Fluoropolymer" And Not (strBaseCatalog = "2007" Or strBaseCatalog = "2011") Then
                    strAccessoriesChart = "2012 70%"
                End If
                If strExteriorAccessoriesColor <> "" Then
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorAccessoriesColor, strExteriorFinishCasingType, strAccessoriesChart)
                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        ' As with the PDL kit, K-Kron2 accessories report the colour name unless
                        ' it contains "Custom".
                        If strExteriorFinishCasingType = "K-Kron2" Then
                            strBaseField = "Base Charge Type:K-Kron2 Color"
                            If Not strExteriorAccessoriesColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorAccessoriesColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        ElseIf strExteriorFinishCasingType = "70% Fluoropolymer" Then
                            strBaseField = "Base Charge Type:Ultra Color"
                            If Not strExteriorAccessoriesColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorAccessoriesColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        ElseIf strExteriorFinishCasingType = "Anodized" Then
                            strBaseField = "Base Charge Type:Anodized Color"
                            If Not strExteriorAccessoriesColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorAccessoriesColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        ElseIf strExteriorFinishCasingType = "Mica 70% Fluoropolymer" Then
                            strBaseField = "Base Charge Type:Mica Color"
                            If Not strExteriorAccessoriesColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorAccessoriesColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        End If
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If
            End If

            ' Stand-alone panel inserts re-read the exterior finish type and colour. The gate is a
            ' non-blank finish type; the colour is not checked before the lookup.
            If CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(objWindow) Then
                strPanelFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
                strPanelColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Color", True, "")
                ' The panel chart follows the panel finish read just above. That is the same
                ' Exterior Finish Type answer that sets the chart of the first exterior block.
                strPanelChart = "-"
                If strPanelFinishType = "70% Fluoropolymer" And Not (strBaseCatalog = "2007" Or strBaseCatalog = "2011") Then
                    strPanelChart = "2012 70%"
                End If
                If strPanelFinishType <> "" Then
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strPanelColor, strPanelFinishType, strPanelChart)
                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        If strPanelFinishType = "K-Kron2" Then
                            strBaseField = "Base Charge Type:K-Kron2 Color"
                            If Not strPanelColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strPanelColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        ElseIf strPanelFinishType = "70% Fluoropolymer" Then
                            strBaseField = "Base Charge Type:Ultra Color"
                            If Not strPanelColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strPanelColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        ElseIf strPanelFinishType = "Anodized" Then
                            strBaseField = "Base Charge Type:Anodized Color"
                            If Not strPanelColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strPanelColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        ElseIf strPanelFinishType = "Mica 70% Fluoropolymer" Then
                            strBaseField = "Base Charge Type:Mica Color"
                            If Not strPanelColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strPanelColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        End If
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If
            End If

            ' Interior finish charges apply to the unit types listed and to the interior part
            ' styles. Screen Only and Glass Only parts, among others, are not covered, and the
            ' coating, film and interior sash and frame blocks below sit inside this same gate.
            If strBaseValuePartType = "Complete Unit" Or strBaseValuePartType = "Sash Only" Or strBaseValuePartType = "Frame Only" Or strBaseValuePartType = "Grille Only" Or strBaseValuePartType = "Astragal Only" Or (strBaseValuePartType = "Mull Kit" And blnIncludeMullKit) Or BlnIsStandAloneComponentPartsWoodPart Or BlnIsStandAloneComponentPartsScreen Or strBaseValuePartStyle = "Interior Casing/Accessories" Or strBaseValuePartStyle = "Extension Jambs" Or strBaseValuePartStyle = "Stops/Operator Cover" Or strBaseValuePartStyle = "Glazing Bead" Or strBaseValuePartStyle = "Frame Components" Or strBaseValuePartStyle = "Sash Components" Or strBaseValuePartStyle = "Saddle Only" Or strBaseValuePartStyle = "PDL Kit" Then

                ' Any one of these opens the block: an interior finish from the list, a direct-set
                ' frame finish, a stained or prefinished grille, or a component part finish.
                If strInteriorFinishType = "K-Kron2" Or strInteriorFinishType = "Stain with Single Coat Sealer" Or strInteriorFinishType = "Stain with Double Coat Sealer" Or strInteriorFinishType = "Colored Prefinish" Or strInteriorFinishType = "Painted Vinyl" Or ((blnIsDirectSet Or blnIsVistaLuxeDirectSet) And (strInteriorFrameFinishType = "K-Kron2" Or strInteriorFrameFinishType = "Stain with Double Coat Sealer" Or strInteriorFrameFinishType = "Colored Prefinish")) Or (strGrillesFinishType = "Stain with Double Coat Sealer" Or strGrillesFinishType = "Colored Prefinish") Or (strExtrusionInteriorFinishType = "Stain with Double Coat Sealer" Or strExtrusionInteriorFinishType = "Colored Prefinish" Or strExtrusionInteriorFinishType = "K-Kron2") Then

                    ' The colour questions are read only once the finish test passes. Blank
                    ' colours are skipped below without a lookup, except where a branch says
                    ' otherwise.
                    strInteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Color", True, "")
                    strInteriorSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Sash Color", True, "")
                    strInteriorFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Frame Color", True, "")
                    ' Component Parts Color is read for every unit that passes the finish test.
                    ' Only the stand-alone wood part lookup below uses it.
                    strComponentPartsColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Component Parts", "Color", True, "")

                    If strInteriorColor <> "" Then
                        ' The interior colour is always looked up against the overall interior
                        ' finish type. This holds even when the block opened only through the
                        ' grille, direct-set frame or component part finish. If that type yields
                        ' no code, nothing is added.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorColor, strInteriorFinishType, "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)

                            ' Only Painted Vinyl reports the colour name. K-Kron2, stains and
                            ' prefinish always report "Color:Custom".
                            If strInteriorFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFinishType = "Stain with Single Coat Sealer" Or strInteriorFinishType = "Stain with Double Coat Sealer" Then
                                strBaseField = "Base Charge Type:Stain Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFinishType = "Colored Prefinish" Then
                                strBaseField = "Base Charge Type:Prefinish Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFinishType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strInteriorColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strInteriorColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' Mull kits skip the interior sash colour but keep the interior colour and
                    ' interior frame colour charges.
                    If strInteriorSashColor <> "" And Not strBaseValuePartType = "Mull Kit" Then
                        ' The sash colour is priced here against the overall interior finish. The
                        ' interior sash finish block further down can price the sash again against
                        ' its own finish.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorSashColor, strInteriorFinishType, "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strInteriorFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFinishType = "Stain with Single Coat Sealer" Or strInteriorFinishType = "Stain with Double Coat Sealer" Then
                                strBaseField = "Base Charge Type:Stain Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFinishType = "Colored Prefinish" Then
                                strBaseField = "Base Charge Type:Prefinish Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFinishType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strInteriorSashColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strInteriorSashColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' The interior frame colour is priced twice: here against the overall interior
                    ' finish, and in the next block against the interior frame finish. When both
                    ' lookups return a code, two fields and two summary entries are added.
                    If strInteriorFrameColor <> "" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorFrameColor, strInteriorFinishType, "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strInteriorFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFinishType = "Stain with Single Coat Sealer" Or strInteriorFinishType = "Stain with Double Coat Sealer" Then
                                strBaseField = "Base Charge Type:Stain Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFinishType = "Colored Prefinish" Then
                                strBaseField = "Base Charge Type:Prefinish Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFinishType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strInteriorFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strInteriorFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    If strInteriorFrameColor <> "" Then
                        ' For example, an interior finish of Stain with Double Coat Sealer and an
                        ' interior frame finish of Colored Prefinish add a Stain Color entry above
                        ' and a Prefinish Color entry here for the same frame colour, when both
                        ' lookups return codes.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorFrameColor, strInteriorFrameFinishType, "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strInteriorFrameFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFrameFinishType = "Stain with Single Coat Sealer" Or strInteriorFrameFinishType = "Stain with Double Coat Sealer" Then
                                strBaseField = "Base Charge Type:Stain Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFrameFinishType = "Colored Prefinish" Then
                                strBaseField = "Base Charge Type:Prefinish Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strInteriorFrameFinishType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strInteriorFrameColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strInteriorFrameColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' Grille Only parts price the overall interior colour against the grille
                    ' finish, not the interior finish.
                    If strBaseValuePartType = "Grille Only" AndAlso strInteriorColor <> "" Then
                        ' For example, a Grille Only part with stained grilles prices its Interior
                        ' Color twice: once against the interior finish above, and again here
                        ' against the grille finish.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorColor, strGrillesFinishType, "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strGrillesFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strGrillesFinishType = "Stain with Single Coat Sealer" Or strGrillesFinishType = "Stain with Double Coat Sealer" Then
                                strBaseField = "Base Charge Type:Stain Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strGrillesFinishType = "Colored Prefinish" Then
                                strBaseField = "Base Charge Type:Prefinish Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strGrillesFinishType = "Painted Vinyl" Then
                                strBaseField = "Base Charge Type:Coating Color"
                                If Not strInteriorColor.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strInteriorColor
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' Stand-alone wood parts price the Component Parts colour against the
                    ' Component Parts finish type.
                    If BlnIsStandAloneComponentPartsWoodPart AndAlso strComponentPartsColor <> "" Then
                        ' The wood part colour is priced against the Component Parts finish read
                        ' at the top. That is the same answer that can open this block.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strComponentPartsColor, strExtrusionInteriorFinishType, "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If strExtrusionInteriorFinishType = "K-Kron2" Then
                                strBaseField = "Base Charge Type:K-Kron2 Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExtrusionInteriorFinishType = "Stain with Single Coat Sealer" Or strExtrusionInteriorFinishType = "Stain with Double Coat Sealer" Then
                                strBaseField = "Base Charge Type:Stain Color"
                                strBaseValueDisabled = "Color:Custom"

                            ElseIf strExtrusionInteriorFinishType = "Colored Prefinish" Then
                                strBaseField = "Base Charge Type:Prefinish Color"
                                strBaseValueDisabled = "Color:Custom"

                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If
                End If

                ' An exterior coating answer of "Yes" prices every coating colour as Painted Vinyl
                ' with chart "-", and labels it Coating Color, whatever the unit's exterior
                ' finish.
                If strExtWindowCoatingType = "Yes" Then
                    strExteriorCoatingColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Coating Color", True, "")
                    strExteriorCoatingSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Coating Sash Color", True, "")
                    strExteriorCoatingDividerColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color", True, "")
                    strExteriorCoatingFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Coating Frame Color", True, "")
                    strExteriorCoatingCasingColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Exterior Coating Casing/Accessories Color", True, "")

                    If strExteriorCoatingColor <> "" Then
                        ' All five coating colours use the same finish and chart. Two coating
                        ' questions answered with the same colour therefore produce two fields
                        ' with the same name.
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorCoatingColor, "Painted Vinyl", "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)

                            strBaseField = "Base Charge Type:Coating Color"
                            If Not strExteriorCoatingColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorCoatingColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    ' Mull kits skip the coating sash, divider and casing colours but keep the
                    ' overall and frame coating colours.
                    If strExteriorCoatingSashColor <> "" And Not strBaseValuePartType = "Mull Kit" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorCoatingSashColor, "Painted Vinyl", "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)

                            strBaseField = "Base Charge Type:Coating Color"
                            If Not strExteriorCoatingSashColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorCoatingSashColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    If strExteriorCoatingDividerColor <> "" And Not strBaseValuePartType = "Mull Kit" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorCoatingDividerColor, "Painted Vinyl", "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)

                            strBaseField = "Base Charge Type:Coating Color"
                            If Not strExteriorCoatingDividerColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorCoatingDividerColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    If strExteriorCoatingFrameColor <> "" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorCoatingFrameColor, "Painted Vinyl", "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)

                            strBaseField = "Base Charge Type:Coating Color"
                            If Not strExteriorCoatingFrameColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorCoatingFrameColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                    If strExteriorCoatingCasingColor <> "" And Not strBaseValuePartType = "Mull Kit" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorCoatingCasingColor, "Painted Vinyl", "-")

                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)

                            strBaseField = "Base Charge Type:Coating Color"
                            If Not strExteriorCoatingCasingColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorCoatingCasingColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If
                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If

                End If

                ' Film charges apply only to 4500 units within the interior gate above. "None" and
                ' blank film colours are never charged.
                If blnIs4500 Then
                    ' Bronze and Midnight exterior film are not charged on sliding doors or
                    ' sliding door transoms. Other colours on those products are charged.
                    If Not strExteriorFilmFrameColor = "None" And Not strExteriorFilmFrameColor = "" And Not ((blnIsSlidingDoor Or blnIsSlidingDoorTransom) And (strExteriorFilmFrameColor = "Bronze" Or strExteriorFilmFrameColor = "Midnight")) Then
                        ' For example, a blnIs4500 sliding door with frame film "Bronze" gets no
                        ' frame film charge. Any other non-blank frame film colour other than
                        ' "None" is looked up under Film with chart "-".
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorFilmFrameColor, "Film", "-")
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseField = "Base Charge Type:Film Color"
                            If Not strExteriorFilmFrameColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorFilmFrameColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If
                    ' Mull kits skip sash film, both exterior and interior, but keep frame film.
                    If Not strExteriorFilmSashColor = "None" And Not strExteriorFilmSashColor = "" And Not ((blnIsSlidingDoor Or blnIsSlidingDoorTransom) And (strExteriorFilmSashColor = "Bronze" Or strExteriorFilmSashColor = "Midnight")) And Not strBaseValuePartType = "Mull Kit" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExteriorFilmSashColor, "Film", "-")
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseField = "Base Charge Type:Film Color"
                            If Not strExteriorFilmSashColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strExteriorFilmSashColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If
                    ' Interior film is not charged on FSC sliding doors or their transoms. The
                    ' Bronze and Midnight rule does not apply to interior film.
                    If Not strInteriorFilmFrameColor = "None" And Not strInteriorFilmFrameColor = "" And Not (blnIsFSCSlidingDoor Or blnIsFSCSlidingDoorTransom) Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorFilmFrameColor, "Film", "-")
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseField = "Base Charge Type:Film Color"
                            If Not strInteriorFilmFrameColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strInteriorFilmFrameColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If
                    If Not strInteriorFilmSashColor = "None" And Not strInteriorFilmSashColor = "" And Not (blnIsFSCSlidingDoor Or blnIsFSCSlidingDoorTransom) And Not strBaseValuePartType = "Mull Kit" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorFilmSashColor, "Film", "-")
                        If strCoatingCodeUsed <> "" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseField = "Base Charge Type:Film Color"
                            If Not strInteriorFilmSashColor.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strInteriorFilmSashColor
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                            strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                            If strBaseCharges = "" Then
                                strBaseCharges = strFormattedBaseValueUsed
                            Else
                                strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                            End If
                        End If
                    End If
                End If

                ' For the interior sash finish, "Match All Interior Colors" = "Yes" prices the
                ' overall interior colour against the sash finish type. Otherwise, only a sash
                ' colour containing "Custom" is looked up.
                If (strInteriorSashFinishType = "K-Kron2" Or strInteriorSashFinishType = "Stain with Single Coat Sealer" Or strInteriorSashFinishType = "Stain with Double Coat Sealer" Or strInteriorSashFinishType = "Colored Prefinish" Or strInteriorSashFinishType = "Painted Vinyl") And Not (strBaseValuePartType = "Mull Kit") Then
                    ' The match-all answer and both colours are read again here and kept separate
                    ' from the interior block above. This block is not inside the finish test that
                    ' read them there.
                    strMatchAllInterior = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Match All Interior Colors", True, "")
                    strInteriorSashColorMulls = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Sash Color", True, "")
                    strInteriorColorMulls = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Color", True, "")

                    ' The code is cleared first because neither branch below may run. Without
                    ' this, the previous block's code would add a field for a colour that was
                    ' never looked up.
                    strCoatingCodeUsed = ""
                    If strMatchAllInterior = "Yes" Then
                        ' For example, match all "Yes" with an Interior Color of "Bronze" and a
                        ' Painted Vinyl sash finish looks up "Bronze" and reports "Color:Bronze".
                        ' With match all "No" and a sash colour of "Bronze", no lookup runs,
                        ' because the colour does not contain "Custom".
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorColorMulls, strInteriorSashFinishType, "-")
                    ElseIf strInteriorSashColorMulls.Contains("Custom") Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorSashColorMulls, strInteriorSashFinishType, "-")
                    End If

                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        If strInteriorSashFinishType = "K-Kron2" Then
                            strBaseField = "Base Charge Type:K-Kron2 Color"
                            ' Both paths report "Color:Custom" for K-Kron2.
                            If strMatchAllInterior = "Yes" Then
                                strBaseValueDisabled = "Color:Custom"
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        ElseIf strInteriorSashFinishType = "Stain with Single Coat Sealer" Or strInteriorSashFinishType = "Stain with Double Coat Sealer" Then
                            strBaseField = "Base Charge Type:Stain Color"
                            strBaseValueDisabled = "Color:Custom"

                        ElseIf strInteriorSashFinishType = "Colored Prefinish" Then
                            strBaseField = "Base Charge Type:Prefinish Color"
                            strBaseValueDisabled = "Color:Custom"

                        ElseIf strInteriorSashFinishType = "Painted Vinyl" Then
                            ' Painted Vinyl reports whichever colour was priced: the overall
                            ' interior colour when matching all, else the sash colour.
                            strBaseField = "Base Charge Type:Coating Color"
                            If strMatchAllInterior = "Yes" Then
                                If Not strInteriorColorMulls.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strInteriorColorMulls
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If
                            ElseIf Not strInteriorSashColorMulls.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strInteriorSashColorMulls
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        End If
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If

                ' Direct-set units are left out here. Their interior frame finish enters through
                ' the direct-set condition of the interior block above, which prices the frame
                ' colour against the frame finish.
                If (strInteriorFrameFinishType = "K-Kron2" Or strInteriorFrameFinishType = "Stain with Single Coat Sealer" Or strInteriorFrameFinishType = "Stain with Double Coat Sealer" Or strInteriorFrameFinishType = "Colored Prefinish" Or strInteriorFrameFinishType = "Painted Vinyl") And Not blnIsDirectSet And Not blnIsVistaLuxeDirectSet Then
                    strMatchAllInteriorFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Match All Interior Colors", True, "")
                    strInteriorFrameColorMulls = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Frame Color", True, "")
                    strInteriorColorFrameMulls = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Color", True, "")

                    ' The same matching rule as the sash: match all prices the overall interior
                    ' colour, otherwise only a custom frame colour is looked up.
                    strCoatingCodeUsed = ""
                    ' For example, match all "No" with a frame colour of "2nd Custom Color" looks
                    ' up that colour under the frame finish. Match all "Yes" ignores the frame
                    ' colour and uses Interior Color instead.
                    If strMatchAllInteriorFrame = "Yes" Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorColorFrameMulls, strInteriorFrameFinishType, "-")
                    ElseIf strInteriorFrameColorMulls.Contains("Custom") Then
                        strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorFrameColorMulls, strInteriorFrameFinishType, "-")
                    End If

                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        ' Unlike the sash block and the interior colour blocks, K-Kron2 frame
                        ' finishes report the colour name here unless it contains "Custom".
                        If strInteriorFrameFinishType = "K-Kron2" Then
                            strBaseField = "Base Charge Type:K-Kron2 Color"
                            If strMatchAllInteriorFrame = "Yes" Then
                                If Not strInteriorColorFrameMulls.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strInteriorColorFrameMulls
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If
                            ElseIf Not strInteriorFrameColorMulls.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strInteriorFrameColorMulls
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        ElseIf strInteriorFrameFinishType = "Stain with Single Coat Sealer" Or strInteriorFrameFinishType = "Stain with Double Coat Sealer" Then
                            strBaseField = "Base Charge Type:Stain Color"
                            strBaseValueDisabled = "Color:Custom"

                        ElseIf strInteriorFrameFinishType = "Colored Prefinish" Then
                            strBaseField = "Base Charge Type:Prefinish Color"
                            strBaseValueDisabled = "Color:Custom"

                        ElseIf strInteriorFrameFinishType = "Painted Vinyl" Then
                            strBaseField = "Base Charge Type:Coating Color"
                            If strMatchAllInteriorFrame = "Yes" Then
                                If Not strInteriorColorFrameMulls.Contains("Custom") Then
                                    strBaseValueDisabled = "Color:" & strInteriorColorFrameMulls
                                Else
                                    strBaseValueDisabled = "Color:Custom"
                                End If
                            ElseIf Not strInteriorFrameColorMulls.Contains("Custom") Then
                                strBaseValueDisabled = "Color:" & strInteriorFrameColorMulls
                            Else
                                strBaseValueDisabled = "Color:Custom"
                            End If

                        End If
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If

            End If

            ' Everything from here to the spandrel block applies to every part type except Mull
            ' Kit, with no other part-type gate. This includes parts such as Screen Only or
            ' hardware.
            If strBaseValuePartType <> "Mull Kit" Then
                ' Only the "Stained" extension finish is charged. It is always labelled Stain
                ' Color with "Color:Custom".
                If strExtensionColorType = "Stained" Then
                    ' The colour is not checked for blank before the lookup. The finish argument
                    ' is the answer itself, which here is always "Stained".
                    strExtensionJambColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Color", True, "")
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExtensionJambColor, strExtensionColorType, "-")
                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)

                        strBaseField = "Base Charge Type:Stain Color"
                        strBaseValueDisabled = "Color:Custom"
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If

                ' The extension jamb finish is a separate question from the combined jamb and
                ' head/seat board finish. Both can be "Stained", and each adds its own charge.
                If strExtensionJambColorType = "Stained" Then
                    strExtensionColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Extension Jamb Color", True, "")
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strExtensionColor, strExtensionJambColorType, "-")

                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        strBaseField = "Base Charge Type:Stain Color"
                        strBaseValueDisabled = "Color:Custom"

                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If

                ' Pocket filler charges cover K-Kron2, stains and prefinish. All three report
                ' "Color:Custom".
                If strPocketFillerFinishType = "K-Kron2" Or strPocketFillerFinishType = "Stain with Single Coat Sealer" Or strPocketFillerFinishType = "Stain with Double Coat Sealer" Or strPocketFillerFinishType = "Colored Prefinish" Then
                    strPocketFillerColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Pocket Filler Color", True, "")
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strPocketFillerColor, strPocketFillerFinishType, "-")
                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)

                        If strPocketFillerFinishType = "K-Kron2" Then
                            strBaseField = "Base Charge Type:K-Kron2 Color"
                            strBaseValueDisabled = "Color:Custom"

                        ElseIf strPocketFillerFinishType = "Stain with Single Coat Sealer" Or strPocketFillerFinishType = "Stain with Double Coat Sealer" Then
                            strBaseField = "Base Charge Type:Stain Color"
                            strBaseValueDisabled = "Color:Custom"

                        ElseIf strPocketFillerFinishType = "Colored Prefinish" Then
                            strBaseField = "Base Charge Type:Prefinish Color"
                            strBaseValueDisabled = "Color:Custom"

                        End If

                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If

                ' Interior frame nosing cover charges follow the same finish list and labels as
                ' the pocket filler.
                If strFrameNosingCoverFinishType = "K-Kron2" Or strFrameNosingCoverFinishType = "Stain with Single Coat Sealer" Or strFrameNosingCoverFinishType = "Stain with Double Coat Sealer" Or strFrameNosingCoverFinishType = "Colored Prefinish" Then
                    strInteriorFrameNosingColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Frame Nosing Cover Color", True, "")
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorFrameNosingColor, strFrameNosingCoverFinishType, "-")
                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)

                        If strFrameNosingCoverFinishType = "K-Kron2" Then
                            strBaseField = "Base Charge Type:K-Kron2 Color"
                            strBaseValueDisabled = "Color:Custom"

                        ElseIf strFrameNosingCoverFinishType = "Stain with Single Coat Sealer" Or strFrameNosingCoverFinishType = "Stain with Double Coat Sealer" Then
                            strBaseField = "Base Charge Type:Stain Color"
                            strBaseValueDisabled = "Color:Custom"

                        ElseIf strFrameNosingCoverFinishType = "Colored Prefinish" Then
                            strBaseField = "Base Charge Type:Prefinish Color"
                            strBaseValueDisabled = "Color:Custom"

                        End If

                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If

                ' Interior casing and accessories are charged only when "Stained", labelled as a
                ' stain with "Color:Custom".
                If strAccessoriesStyleType = "Stained" Then
                    strInteriorAccessoriesColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindow, "Species-Finish-Color", "Interior Casing/Accessories Color", True, "")
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strInteriorAccessoriesColor, strAccessoriesStyleType, "-")

                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        strBaseField = "Base Charge Type:Stain Color"
                        strBaseValueDisabled = "Color:Custom"
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueDisabled
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                End If

                ' The combination colour adds a price field only. It writes no summary entry, so
                ' Base Charge Info does not show it.
                If strCombinationColor <> "" Then
                    strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strCombinationColor, "Combo", "-")
                    If strCoatingCodeUsed <> "" Then
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                    End If
                End If

                ' A "No" answer to the sill nosing locator always writes a No Sill Nosing Locator
                ' summary entry, whether or not a numbered field was added below.
                If strNosingLocator = "No" Then
                    ' With more than one window in the collection, only locator 1 (Mull) applies,
                    ' and the single-unit checks below are skipped.
                    If blnMultipleWindows Then
                        ' For example, two windows that both answer "No" each add a locator 1
                        ' field. When they share a prefix and price book, the shared list then
                        ' holds the same name twice.
                        objNameValue = New clsNameValue
                        objNameValue.Name = strCoatingCode & "No Sill Nosing Locator 1" & pBaseCharges
                        objNameValue.Value = "1"
                        m_Common.ExtraFields.Add(objNameValue)
                        strBaseValueNosing = "No Sill Nosing Locator Type:Mull"
                    End If
                    ' For a single window these are separate If blocks, not ElseIf. A unit
                    ' matching several adds each numbered field, while the summary keeps only the
                    ' last type set. If none matches, no field is added and the summary entry ends
                    ' in "|" with an empty type.
                    If Not blnMultipleWindows Then
                        ' Locator 2 covers casements, except direct-set casement transom or
                        ' picture units and inswing casements, which have their own numbers.
                        If blnIsCasementProduct And Not (blnIsCasementTransomPicture And blnIsDirectSet) And Not blnIsInswingCasement And Not blnIsInswingFrenchCasement Then
                            ' A casement product with none of the excluded flags gets locator 2. A
                            ' direct-set casement transom or picture unit is kept out of locator 2
                            ' and can reach locator 8 instead.
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & "No Sill Nosing Locator 2" & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseValueNosing = "No Sill Nosing Locator Type:Casement"
                        End If
                        ' Locator 3 covers inswing casements and inswing French casements.
                        If blnIsInswingCasement Or blnIsInswingFrenchCasement Then
                            ' Inswing casements are kept out of locator 2 by the test above, so
                            ' among the casement numbers they get only this one.
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & "No Sill Nosing Locator 3" & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseValueNosing = "No Sill Nosing Locator Type:Inswing Casement"
                        End If
                        ' Locator 4 covers DH products, and door transoms that are inswing or
                        ' direct set. Magnum, Majesta and Old World Classic models are excluded.
                        ' Those three models use numbers 5 to 7 when the unit is double hung.
                        ' Locator 4 tests blnIsDH, while 5 to 7 test blnIsDoubleHung; the two come
                        ' from different functions.
                        If (blnIsDH Or (blnIsDoorTransom And (strOperation = "Inswing" Or blnIsDirectSet))) And Not (strBaseModel = "Magnum" Or strBaseModel = "Majesta" Or strBaseModel = "Old World Classic") Then
                            ' For example, with blnIsDH and blnIsDoubleHung both True and one of
                            ' the three models named below, only that model's locator 5, 6 or 7 is
                            ' added, because locator 4 leaves those models out. A door transom
                            ' with Operation "Inswing" gets locator 4.
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & "No Sill Nosing Locator 4" & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseValueNosing = "No Sill Nosing Locator Type:Double Hung"
                        End If
                        If blnIsDoubleHung And strBaseModel = "Magnum" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & "No Sill Nosing Locator 5" & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseValueNosing = "No Sill Nosing Locator Type:Magnum Double Hung"
                        End If
                        If blnIsDoubleHung And strBaseModel = "Old World Classic" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & "No Sill Nosing Locator 6" & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseValueNosing = "No Sill Nosing Locator Type:Old World Classic Double Hung"
                        End If
                        If blnIsDoubleHung And strBaseModel = "Majesta" Then
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & "No Sill Nosing Locator 7" & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            strBaseValueNosing = "No Sill Nosing Locator Type:Majesta Double Hung"
                        End If
                        ' Locator 8 covers direct-set casement transom or picture units, outswing
                        ' door transoms that are not direct set, and sliding door transoms that
                        ' are not direct set. The summary distinguishes only "Casement D/S" from
                        ' "Door Transom".
                        If ((blnIsCasementTransomPicture And blnIsDirectSet) Or (blnIsDoorTransom And strOperation = "Outswing" And Not blnIsDirectSet) Or (blnIsSlidingDoorTransom And Not blnIsDirectSet)) Then
                            ' Door transoms split by Operation and direct set. Inswing or direct
                            ' set gives locator 4, while Outswing without direct set gives locator
                            ' 8, so one door transom never gets both.
                            objNameValue = New clsNameValue
                            objNameValue.Name = strCoatingCode & "No Sill Nosing Locator 8" & pBaseCharges
                            objNameValue.Value = "1"
                            m_Common.ExtraFields.Add(objNameValue)
                            If blnIsCasementTransomPicture And blnIsDirectSet Then
                                strBaseValueNosing = "No Sill Nosing Locator Type:Casement D/S"
                            Else
                                strBaseValueNosing = "No Sill Nosing Locator Type:Door Transom"
                            End If
                        End If
                    End If
                    ' For example, with several windows the entry reads "Base Charge Type:No Sill
                    ' Nosing Locator|No Sill Nosing Locator Type:Mull".
                    strBaseField = "Base Charge Type:No Sill Nosing Locator"
                    strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueNosing
                    If strBaseCharges = "" Then
                        strBaseCharges = strFormattedBaseValueUsed
                    Else
                        strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                    End If
                End If

                ' This test uses a case-sensitive substring of the series name, while the custom
                ' sill nosing test below uses the Heritage flag function. A unit can pass one test
                ' and not the other.
                If strExteriorCasingAll4 = "Yes" And objWindow.SeriesName.ToString().Contains("Heritage") Then
                    objNameValue = New clsNameValue
                    objNameValue.Name = strCoatingCode & "4-Sides Wood Casing" & pBaseCharges
                    objNameValue.Value = "1"
                    m_Common.ExtraFields.Add(objNameValue)
                    strBaseField = "Base Charge Type:Casing All 4 Sides"
                    strFormattedBaseValueUsed = strBaseField
                    If strBaseCharges = "" Then
                        strBaseCharges = strFormattedBaseValueUsed
                    Else
                        strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                    End If
                End If

                ' Custom sill nosing is charged only on Heritage units. Its summary entry has the
                ' type only.
                If strSillNosing = "Custom Sill Nosing" And blnIsHeritage Then
                    objNameValue = New clsNameValue
                    objNameValue.Name = strCoatingCode & "Custom Sill Nosing" & pBaseCharges
                    objNameValue.Value = "1"
                    m_Common.ExtraFields.Add(objNameValue)
                    strBaseField = "Base Charge Type:Custom Sill Nosing"
                    strFormattedBaseValueUsed = strBaseField
                    If strBaseCharges = "" Then
                        strBaseCharges = strFormattedBaseValueUsed
                    Else
                        strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                    End If
                End If

                ' Both "Yes" and "Custom" kerf answers add the same Kerf Jambs field. For
                ' stand-alone wood parts the answer comes from Component Parts, not the wrapping.
                If strKerfType = "Yes" Or strKerfType = "Custom" Then
                    objNameValue = New clsNameValue
                    objNameValue.Name = strCoatingCode & "Kerf Jambs" & pBaseCharges
                    objNameValue.Value = "1"
                    m_Common.ExtraFields.Add(objNameValue)
                    strBaseField = "Base Charge Type:Kerf Jamb"
                    strFormattedBaseValueUsed = strBaseField
                    If strBaseCharges = "" Then
                        strBaseCharges = strFormattedBaseValueUsed
                    Else
                        strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                    End If
                End If
            End If

            ' Spandrel glass is checked on each sub-unit of complete units, sash and glass parts,
            ' and stand-alone glass parts. Units without sub-units are skipped.
            If (strBaseValuePartType = "Complete Unit" Or strBaseValuePartType = "Sash Only" Or strBaseValuePartType = "Glass Only" Or BlnIsStandAloneComponentPartsGlass) AndAlso objWindow.SubUnits.Count <> 0 Then
                For Each objWindowLooper In objWindow.SubUnits
                    strGlassType2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindowLooper, "Glass", "Obscure / Opaque Glass", True, "")

                    ' Each spandrel sub-unit adds its own field and summary entry. Two spandrel
                    ' lites add two fields and two entries.
                    If strGlassType2 = "Spandrel (Opaque)" Then

                        ' The spandrel type read next becomes the colour argument of the lookup.
                        ' The opaque glass answer, always "Spandrel (Opaque)" at this point,
                        ' becomes its finish argument.
                        strSpandrelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(objWindowLooper, "Glass", "Spandrel Type", True, "")
                        ' A blank spandrel type adds no field, but the summary entry is still
                        ' written, ending in "Spandrel Glass Type:".
                        If strSpandrelType <> "" Then
                            ' The answers come from the sub-unit, but the lookup runs against the
                            ' parent window.
                            strCoatingCodeUsed = CommonConstants.PK_LookupAttribute(objWindow, "166", strSpandrelType, strGlassType2, "-")
                            If strCoatingCodeUsed <> "" Then
                                objNameValue = New clsNameValue
                                objNameValue.Name = strCoatingCode & strCoatingCodeUsed & pBaseCharges
                                objNameValue.Value = "1"
                                m_Common.ExtraFields.Add(objNameValue)
                            End If
                        End If
                        ' For example, a spandrel type of "Black" gives "Base Charge Type:Spandrel
                        ' Glass|Spandrel Glass Type:Black", whether or not the lookup returned a
                        ' code.
                        strBaseField = "Base Charge Type:Spandrel Glass"
                        strBaseValueSpandrel = "Spandrel Glass Type:" & strSpandrelType
                        strFormattedBaseValueUsed = strBaseField & "|" & strBaseValueSpandrel
                        If strBaseCharges = "" Then
                            strBaseCharges = strFormattedBaseValueUsed
                        Else
                            strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                        End If
                    End If
                Next objWindowLooper
            End If

            ' The cost-pricing flag is fetched only here, after every other charge. Parts Handling
            ' is therefore always the last field and the last summary entry a unit adds.
            blnUseComponentPricingFromCost = CSSharedFunctions.CC_UseComponentPricingFromCost(objWindow)
            ' Parts handling needs either cost-based component pricing or a stand-alone vinyl
            ' extrusion part. It also needs a configured hardware, by-part-number, weatherstrip or
            ' vinyl extrusion part. It is skipped when the unit carries no parts picking charge.
            If (blnUseComponentPricingFromCost Or BlnIsStandAloneComponentPartsVinylExtrusion) AndAlso (bolIsStandAloneConfiguredHardwareParts Or blnIsByPartNumber Or blnIsComponentPartsWeatherstrip Or BlnIsStandAloneComponentPartsVinylExtrusion) AndAlso Not CSSharedFunctions.CC_NoPartsPickingCharge(objWindow) Then
                objNameValue = New clsNameValue
                ' This is the only field without the Bradedor or Manawa prefix; it carries just the
                ' price book suffix, for example "Parts Handling - PB7".
                objNameValue.Name = "Parts Handling" & pBaseCharges
                objNameValue.Value = "1"
                m_Common.ExtraFields.Add(objNameValue)

                strBaseField = "Base Charge Type:Parts Handling"
                strFormattedBaseValueUsed = strBaseField
                If strBaseCharges = "" Then
                    strBaseCharges = strFormattedBaseValueUsed
                Else
                    strBaseCharges = strBaseCharges & "||" & strFormattedBaseValueUsed
                End If
            End If

            ' When the Unit group or its Base Charge Info question cannot be found, the built
            ' summary is not stored anywhere. Because the summary started from the stored value, a
            ' non-empty stored value is written back even when nothing new was added.
            If strBaseCharges <> "" Then
                ' For example, a stored "Base Charge Type:Kerf Jamb" on a unit whose kerf answer
                ' is still "Yes" becomes "Base Charge Type:Kerf Jamb||Base Charge Type:Kerf Jamb".
                ' Running this method twice on one unit repeats its entries.
                objQuestionGroup = objWindow.QuestionGroups("Unit")
                If Not objQuestionGroup Is Nothing Then
                    objQuestion = objQuestionGroup.Questions("Base Charge Info")
                    If Not objQuestion Is Nothing Then
                        ' CurrentStringValue receives the whole summary, including the part that
                        ' was read from this same question at the start.
                        objQuestion.CurrentStringValue = strBaseCharges
                    End If
                End If
            End If

        Next
    End Sub

#End Region

End Class

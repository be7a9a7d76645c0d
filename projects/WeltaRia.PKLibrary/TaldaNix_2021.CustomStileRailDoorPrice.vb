' Prices one door or sash slab sub-unit. It reads the parent unit's configuration answers, then
' prices each changed top rail, bottom rail, left and right stile, intermediate rail and stile,
' panel and glass pane through price-book lookups. The passes share local flags: what the top and
' bottom rail passes set steers the stile passes, and every pass feeds the standard-width
' decision, so they must run in the order written. Component charges are then weighed against a
' flat special-configuration price, and a ready-made sash-panel price, when one is found, replaces
' the slab-level parts. The total comes from one of many formulas chosen by folding state, panel
' thickness, sash material, standard width and special configuration, and is rounded before it is
' returned.
Imports System.Data.OleDb
Imports System.Math
Imports TormeVex
Imports ZALDETIA.ComponentLibrary
Imports ZALDETIA.DataLibrary
Imports ZALDETIA.Interface
Imports ZALDETIA.Services
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.SharedLibrary.CommonConstants

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Works only from oSlabSU and the parent window found from it. Every flag and charge is a
    ''' local that starts at False or 0, so each call builds its price from the current answers,
    ''' sub-units and price-book lookups alone. The result is a Single built by summing separately
    ''' rounded parts.
    ''' </summary>
    Private Function CustomStileRailDoorPrice(ByVal oCommon As VSACommon, ByVal oSlabSU As Window) As Single

        ' Slabs that CC_IsSubUnitIncludedSash rejects return 0 before any lookup runs, so the
        ' 999998 fallback near the end never applies to them.
        If Not CSSharedFunctions.CC_IsSubUnitIncludedSash(oSlabSU) Then Return 0

        'Initializing price and other variables

        Dim bHasTwoRaisedPanels As Boolean, bChangeBottomRail As Boolean, bChangeLeftStile As Boolean, bChangeRightStile As Boolean
        Dim bChangeTopRail As Boolean, bModifyPanel As Boolean, bCustomHeight As Boolean, bCustomLockRailLocation As Boolean
        Dim bNewStileRail As Boolean, bCustomSize As Boolean, bIsCustomStileRailDoor As Boolean, bCustomWidth As Boolean
        Dim bIsFoldingDoor As Boolean, bIsFoldingSash As Boolean
        Dim vModifyStilesAdded As Object
        Dim bIsFoldingSashPricedAsDoor As Boolean, bIsInsulatedGlass As Boolean, bIsLockRail8 As Boolean, bModifyPanelWidths As Boolean
        Dim bIsMultiSlide As Boolean, bIsOneWide As Boolean, bIsRemodbyCustomSizeForPricingException As Boolean, bIsRemodSize As Boolean
        Dim bIsSpecialRaisedPanel As Boolean, bIsThreeWide As Boolean, bIsTwoWide As Boolean
        Dim bIsLockRailWithUnequalMuntinSpacing As Boolean, bNotStandardStile As Boolean, bPriceGlass As Boolean
        Dim bCheckBottomRail As Boolean, bCheckLeftStile As Boolean, bCheckRightStile As Boolean, bCheckTopRail As Boolean
        Dim bStileAdded As Boolean, bIsCustomPricing As Boolean, bStdTopRailExt As Boolean, bIsSpecialConfiguration As Boolean
        Dim bUseSpecialConfiguration As Boolean, bIsStandardWidth As Boolean, bTopRail3 As Boolean, bStile3 As Boolean
        Dim bTopRail3Found As Boolean, bStdStileTopRail7 As Boolean, bBottomRail258 As Boolean, bTopRail258 As Boolean
        Dim bBottomRail12 As Boolean, bStiles258Deduct As Boolean, bExtBottomRail2 As Boolean, bExtBottomRail3 As Boolean
        Dim bRail4 As Boolean, bTopRail6 As Boolean, bExtBottomRail6 As Boolean, bLeftStile6 As Boolean, bRightStile6 As Boolean
        Dim bRail7 As Boolean, bGlazingPricing As Boolean, bStandardWideStile As Boolean
        Dim bModifyStilesAdded As Boolean
        Dim oIntRailList As WindowList, oIntStileList As WindowList, oIntList As WindowList, oGlassList As WindowList, oPanelList As WindowList
        Dim iPriceBookID As Integer
        Dim oModPWSD As Dimension

        ' The parent window owns the questions, dimensions and LookupPricingAttr calls used below.
        ' Only sizes, rails, stiles, panels and glass are read from the slab itself.
        Dim currentWindow As AWindow = CSSharedFunctions.GetParentWindow(oSlabSU, SubUnitTypes.None)

        ' Each list gathers the slab's sub-units of one type name. The panel list drives panel
        ' pricing, and the glass list is priced only on non-standard or bPriceGlass paths.
        oPanelList = New WindowList
        oPanelList.AddRange(CommonConstants.FindSubUnits(oSlabSU, "Wood Panel"))
        oGlassList = New WindowList
        oGlassList.AddRange(CommonConstants.FindSubUnits(oSlabSU, "Glass"))
        oIntStileList = New WindowList
        oIntStileList.AddRange(CommonConstants.FindSubUnits(oSlabSU, "Intermediate Stile"))
        oIntRailList = New WindowList
        oIntRailList.AddRange(CommonConstants.FindSubUnits(oSlabSU, "Intermediate Rail"))
        ' oIntList holds every intermediate stile first, then every intermediate rail. The
        ' cross-rail loop walks it in that order, and it separates the two kinds by SubUnitType
        ' rather than by position.
        oIntList = New WindowList
        oIntList.AddRange(oIntStileList)
        oIntList.AddRange(oIntRailList)

        Dim dPHeight As Single, dPWidth As Single, dSqr As Single, dSQF As Single
        Dim dSlabWidth As Single, dSlabHeight As Single, dSWidth As Single, dSHeight As Single
        Dim dSF As Single, dPF As Single, dPSQF As Single
        Dim dBotRailLinFt As Single, dBotRailLinFtExt As Single
        Dim dSpecialConfigPrice As Single, dSashPanelsPrice As Single
        Dim dTotalPrice As Single = 0
        Dim sGlass2 As String, sHinging As String, sModel As String, sSize2 As String, sPanelSize As String
        Dim sPanelStyle As String, sPanelThickness As String, sPriceLink As String, sSashMaterial As String, sSashSpecies As String
        Dim sPart As String = " "
        Dim dIntRail2 As Single = 0
        Dim dPanelTotalPrice As Single = 0
        Dim dFlatPanelAdder As Single = 0
        Dim dGlassTotalPrice As Single = 0
        Dim dPFStilesCharge As Single = 0
        Dim dOversizedSpacerCharge As Single = 0
        Dim dRaisedPanelTemplateCharge As Single = 0
        Dim dIntRail1 As Single = 0
        'Extruded Overage Charge (set to 0 since it is not yet needed for any truth statements)
        Dim dExtOverageCharge As Single = 0
        Dim dTopRailCharge As Single = 0
        Dim dBotRailCharge As Single = 0
        Dim dLStileCharge As Single = 0
        Dim dRStileCharge As Single = 0
        Dim dStdSlabPrice As Single = 0
        Dim dThicknessMultiplier As Single = 0
        Dim dTopRailStdCharge As Single = 0
        Dim dTopRailExtCharge As Single = 0
        Dim dBotRailStdCharge As Single = 0
        Dim dBotRailExtCharge As Single = 0
        Dim dLStileExtCharge As Single = 0
        Dim dRStileExtCharge As Single = 0
        Dim dLStileStdCharge As Single = 0
        Dim dRStileStdCharge As Single = 0
        Dim dPFStilesExtCharge As Single = 0
        Dim dRailLocChngCharge As Single = 0
        Dim dNonStdWidthCharge As Single = 0
        Dim dNonStdHeightCharge As Single = 0
        Dim dDecorativeMullionCost As Single = 0
        Dim dBotRailWidth As Single = 0
        Dim dBotRailLen As Single = 0
        Dim dTRailWidth As Single = 0
        Dim dTopRailLength As Single = 0
        Dim dLStileWidth As Single = 0
        Dim dStileLen As Single = 0
        Dim dRStileWidth As Single = 0
        Dim dRStileLen As Single = 0
        Dim dPanelAreaCharge As Single = 0
        Dim dPanelAreaCharge2 As Single = 0

        Dim dTopRailExtra As Single, dTopRailLinFt As Single, dTopRailLinFtExt As Single
        Dim dLStileLinFt As Single, dLStileLinFtExt As Single
        Dim dRStileLinFt As Single, dRStileLinFtExt As Single
        Dim oIntRail As AWindow
        Dim dIntRailHeight As Single, dIntRailWidth As Single, dCRailLen As Single, dCrossRailCharge As Single
        Dim dLINCH As Single
        Dim bSinglePanel As Boolean, bRowShared As Boolean
        Dim dPanelPrice As Single, dPanelSQFT As Single
        Dim sPnlType As String
        Dim dPFExtLen As Single, dTopRail258Len As Single, dTopRail258Charge As Single, dBotRailFt As Single
        Dim dGlazingPrice As Single, dGlassWidth As Single, dGlassHeight As Single, dGlassSQFT As Single
        Dim sGlassType As String, sGlass As String
        Dim dCustomTotal As Single

        'sets first question
        sPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Unit", "Panel Style", True)

        ' The answers below are back-end values of the parent unit. Their strings are compared
        ' literally throughout the method, so any change to an answer's back-end name changes
        ' which branch is priced.
        sSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Unit", "Sash Material", True)

        sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Unit", "Hinging", True)

        sGlass2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Glass", "Glass", True)

        ' When the glass answer is "Other", the "Other Glass" answer replaces it. Later tests for
        ' "Single Glazed", "H-K", "Insulated", "Solar" and the "No Glass" answers then see the
        ' specific glass.
        If sGlass2 = "Other" Then
            sGlass2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Glass", "Other Glass", True)
        End If

        ' sSize2 is the nominal size string. It serves as a price lookup key and is compared with
        ' "Oversized" throughout, and for multi-slide units it can be rewritten to "Oversized"
        ' below.
        sSize2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Unit", "Nominal Size", False)

        sPanelSize = " "

        sPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Unit", "Panel Thickness", True)

        ' sPriceLink is the key for the panel-area rates, the wood non-standard size charges, the
        ' raised panel template charge and the thickness multiplier.
        sPriceLink = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Unit", "Pricing Lookup", False)

        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Unit", "Model", True)

        sSashSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Species-Finish-Color", "Sash Species", True)

        'Set Booleans True/False
        bHasTwoRaisedPanels = CSSharedFunctions.CC_DoorWithTwoRaisedPanels(currentWindow)

        bCustomWidth = CSSharedFunctions.CC_IsCustomWidthUnit(currentWindow)
        bCustomHeight = CSSharedFunctions.CC_IsCustomHeightUnit(currentWindow)
        bCustomSize = CSSharedFunctions.CC_IsCustomSizeUnit(currentWindow)
        bModifyPanelWidths = False
        ' "Modify Panel Widths" counts only when the dimension exists, is visible, has a visible
        ' answer and that answer's back-end name is "Yes". It then forces custom width and custom
        ' size, which turns on custom pricing and non-standard width charges. bModifyPanelWidths
        ' also stops the template charge from being split across multi-wide units.
        oModPWSD = currentWindow.Dimensions("Modify Panel Widths")
        If Not oModPWSD Is Nothing Then
            If oModPWSD.Visible Then
                If Not oModPWSD.CurrentAnswer Is Nothing Then
                    If oModPWSD.CurrentAnswer.Visible = True Then
                        If oModPWSD.CurrentAnswerBackendName = "Yes" Then
                            bCustomWidth = True
                            bCustomSize = True
                            bModifyPanelWidths = True
                        End If
                    End If
                End If
            End If
        End If

        bIsInsulatedGlass = CSSharedFunctions.CC_InsulatedGlassUnit(currentWindow)
        bIsFoldingSash = CSSharedFunctions.CC_IsFoldingWindow(currentWindow)
        bIsFoldingSashPricedAsDoor = CSSharedFunctions.CC_IsFoldingWindowPricedAsDoor(currentWindow)
        bIsFoldingDoor = CSSharedFunctions.CC_IsFoldingDoor(currentWindow)
        bIsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(currentWindow)
        bIsSpecialRaisedPanel = CSSharedFunctions.CC_IsSpecialRaisedPanelDoor(currentWindow)
        bCustomLockRailLocation = CSSharedFunctions.CC_CustomLockRailLocation(currentWindow)

        ' The flags cleared here are only ever set to True by the rail and stile passes. bRail4
        ' and bRail7 are cleared again before the left stile pass.
        bIsLockRailWithUnequalMuntinSpacing = False
        bStileAdded = False
        bNotStandardStile = False
        bStandardWideStile = False
        bTopRail258 = False
        bBottomRail258 = False
        bExtBottomRail6 = False
        bExtBottomRail2 = False
        bExtBottomRail3 = False
        bIsOneWide = CSSharedFunctions.CC_IsOneWide(currentWindow)
        bIsTwoWide = CSSharedFunctions.CC_IsTwoWide(currentWindow)
        bIsThreeWide = CSSharedFunctions.CC_IsThreeWide(currentWindow)
        bRail4 = False
        bTopRail6 = False
        bRail7 = False
        bBottomRail12 = False
        bLeftStile6 = False
        bRightStile6 = False
        bIsRemodSize = CSSharedFunctions.CC_IsRemodSize(currentWindow)
        bIsRemodbyCustomSizeForPricingException = CSSharedFunctions.CC_IsRemodbyCustomSizeForPricingException(currentWindow)

        bIsCustomStileRailDoor = CSSharedFunctions.CC_IsCustomStileRailDoor(currentWindow)

        bChangeTopRail = False
        bChangeBottomRail = False
        bChangeLeftStile = False
        bChangeRightStile = False
        bStiles258Deduct = False
        bTopRail3 = False
        bTopRail3Found = False
        bStile3 = False
        bStdStileTopRail7 = False
        bIsCustomPricing = False

        dSpecialConfigPrice = 0
        dSashPanelsPrice = 0

        bIsLockRail8 = CSSharedFunctions.CC_IsLockRail8(currentWindow)
        bIsSpecialConfiguration = False

        ' iPriceBookID is passed to every price lookup in the method, so all charges come from the
        ' price book tied to the window's library object.
        iPriceBookID = GetPriceBookID(currentWindow.LibraryObject)
        dSlabWidth = oSlabSU.Width
        dSlabHeight = oSlabSU.Height

        dSWidth = SharedLibrary.MathHelpers.Round(dSlabWidth, 2)
        dSHeight = SharedLibrary.MathHelpers.Round(dSlabHeight, 2)
        ' dSF is the slab perimeter in feet, built from dimensions rounded with MathHelpers.Round.
        ' For a 36 by 80 slab it is (36 + 80) × 2 / 12 = 19.33, and it multiplies only the
        ' PFStiles charge on non-standard slabs.
        dSF = (dSWidth + dSHeight) * 2 / 12

        dPF = (dSlabWidth + dSlabHeight) * 2 / 12
        dSQF = dSlabWidth * dSlabHeight / 144
        dPSQF = dSWidth * dSHeight / 144

        ' The panel opening is the slab width minus 8.0625 and the slab height minus 11.125. A 36
        ' by 80 slab gives 27.9375 by 68.875, which is 1924.2 square inches or about 13.36 square
        ' feet in dSqr.
        dPWidth = dSlabWidth - 4.53125 - 4.53125 + 1
        dPHeight = dSlabHeight - 4.5625 - 7.5625 + 1

        ' dSqr is read only by the wood standard-width panel area charge, where it multiplies the
        ' combined area rates.
        dSqr = dPWidth * dPHeight / 144

        dSqr = SharedLibrary.MathHelpers.Round(dSqr, 0.01)

        ' A multi-slide unit whose nominal size contains "4-0" is treated as Oversized. That skips
        ' the sash-panel lookup, turns custom pricing off, and rules out standard-width pricing
        ' later.
        If bIsMultiSlide And sSize2.Contains("4-0") Then
            sSize2 = "Oversized"
        End If

        bNewStileRail = False
        bModifyPanel = False

        If sPanelStyle <> "Full Lite" And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) And CSSharedFunctions.CC_IsMultiSlide(currentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(currentWindow) Then
            bNewStileRail = True
        End If

        ' bModifyPanel marks non-Full Lite units where CC_IsVistaLuxe holds and the unit is a
        ' folding door or a folding window priced as a door. It lets "5" top rail and stile
        ' answers and "10" bottom rail answers count as the wide parts.
        If sPanelStyle <> "Full Lite" And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) And (CSSharedFunctions.CC_IsFoldingDoor(currentWindow) Or CSSharedFunctions.CC_IsFoldingWindowPricedAsDoor(currentWindow)) Then
            bModifyPanel = True
        End If

        ' vModifyStilesAdded is an Object that holds a Boolean. Later tests compare it with "=
        ' True" or "<> True", so it must keep holding a Boolean value.
        vModifyStilesAdded = False
        If sPanelStyle = "Full Lite" And CSSharedFunctions.CC_IsFoldingWindow(currentWindow) And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) Then
            bModifyStilesAdded = False
            Dim ModStilRS As Dimension
            ModStilRS = currentWindow.Dimensions("Modify Stiles and Rails")
            If Not ModStilRS Is Nothing Then
                If (Not (ModStilRS.CurrentAnswer Is Nothing)) Then
                    ' The answer is tested through ToString and its visibility is checked after
                    ' its value. Both must hold before the modify-stiles state is set.
                    If ModStilRS.CurrentAnswer.ToString = "Yes" Then
                        If ModStilRS.Visible = True Then
                            'setting the variable for Modify Stiles and Rails to true if "Yes" is selected
                            bModifyStilesAdded = True
                            vModifyStilesAdded = True
                        End If
                    End If
                End If
            End If
        End If

        ' Folding sash units with a "1 Lite Over 1 Lite" style where CC_IsVistaLuxe holds get the
        ' modify-stiles state without the question being asked.
        If sPanelStyle.Contains("1 Lite Over 1 Lite") And bIsFoldingSash And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) Then
            vModifyStilesAdded = True
        End If

        ' Custom pricing, which later weighs the component charges against the special
        ' configuration price, is on for custom stile-rail doors and for remodel or custom sizes.
        If bIsCustomStileRailDoor Then
            bIsCustomPricing = True
        End If
        If (bIsRemodSize Or bCustomSize) Then
            bIsCustomPricing = True
        End If

        ' Oversized units turn custom pricing back off, except Oversized Full Lite Extruded units,
        ' which turn it on again below.
        If sSize2 = "Oversized" Then
            bIsCustomPricing = False
        End If

        If sSize2 = "Oversized" And sPanelStyle = "Full Lite" And sSashMaterial = "Extruded" Then
            bIsCustomPricing = True
        End If

        sPart = "SpecialConfiguration"
        ' The flat special configuration price is looked up for every slab here. It is cleared
        ' later only when custom pricing is on and the component charges do not exceed it, so on
        ' other paths it keeps this value for the special-configuration formulas.
        dSpecialConfigPrice = currentWindow.LookupPricingAttr(sPart, "175", "-", "-", iPriceBookID)

        bGlazingPricing = False

        ' The ready-made sash-panel price is looked up only for non-Oversized sizes. When found,
        ' it sets bGlazingPricing, which later zeroes slab-level charges and switches the totals
        ' to formulas built on dSashPanelsPrice.
        If sSize2 <> "Oversized" Then

            Dim bIsException As Boolean = False
            sPanelSize = CommonConstants.PK_LookupAttribute(currentWindow, "209", sSize2, "-", "-")

            If sSashMaterial = "Extruded" Then
                ' Extruded styles other than the four lite-over-panel styles are priced at the
                ' Full Lite row and marked as an exception. They therefore keep the price found
                ' here but never turn glazing pricing on.
                If Not sPanelStyle = "1 Lite Over 2 Panels" And Not sPanelStyle = "2 Lites Over 2 Panels" And Not sPanelStyle = "1 Lite Over 1 Panel" And Not sPanelStyle = "1 Lite Over Pet Portal" Then
                    'Full Lite
                    dSashPanelsPrice = DataAccess.LookupPricingAttr("", "1776", sSize2, "Full Lite", iPriceBookID)
                    bIsException = True

                ElseIf bIsLockRail8 = False Then
                    'Others
                    dSashPanelsPrice = DataAccess.LookupPricingAttr("", "1776", sSize2, sPanelStyle, iPriceBookID)
                ElseIf bIsLockRail8 = True Then
                    ' With CC_IsLockRail8 set, only the four lite-over-panel styles get a price,
                    ' from a different attribute table. Any other style leaves dSashPanelsPrice at
                    ' 0.
                    If sPanelStyle = "1 Lite Over 2 Panels" Or sPanelStyle = "1 Lite Over 1 Panel" Or sPanelStyle = "2 Lites Over 2 Panels" Or sPanelStyle = "1 Lite Over Pet Portal" Then
                        dSashPanelsPrice = DataAccess.LookupPricingAttr("", "1794", sSize2, sPanelStyle, iPriceBookID)
                    End If
                End If

            ElseIf sSashMaterial = "Wood" Then
                If sModel <> "Craftsman" Then
                    dSashPanelsPrice = DataAccess.LookupPricingAttr("", "1775", sSize2, sPanelStyle, iPriceBookID)
                Else
                    ' For the "Craftsman" wood model, the style and sash species are joined with
                    ' "||" into one key, and the nominal size goes in the second key position, so
                    ' species changes the price.
                    Dim sWdProductStyle As String = sPanelStyle & "||" & sSashSpecies
                    dSashPanelsPrice = DataAccess.LookupPricingAttr("XD Craftsman Door Panels 2017", "0", sWdProductStyle, sSize2, iPriceBookID)
                End If
            End If

            ' A lookup result above 999990 is discarded and set to 0, leaving glazing pricing off.
            ' Any other result turns glazing pricing on, unless this was the Full Lite exception
            ' above.
            If dSashPanelsPrice > 999990 Then dSashPanelsPrice = 0 Else bGlazingPricing = True

            If bIsException Then bGlazingPricing = False
        End If

        'Check top rail
        bCheckTopRail = False
        bStdTopRailExt = False
        ' Every dimension of every "Head Rail" sub-unit is visited. A "Top Rail Width" or "Rail
        ' Width" dimension sets dTRailWidth, and once that is positive the answer tests below run
        ' against whichever dimension is current, keyed on the leading characters of its answer's
        ' display name.
        For Each oTRailSU As Window In CommonConstants.FindSubUnits(oSlabSU, "Head Rail")
            For Each oTRailDim As Dimension In oTRailSU.Dimensions
                If oTRailDim.DisplayName = "Top Rail Width" Or oTRailDim.DisplayName = "Rail Width" Then
                    dTRailWidth = oTRailDim.Value
                End If
                If dTRailWidth > 0 Then
                    If Not oTRailDim.DisplayName Is Nothing Then
                        If Not oTRailDim.CurrentAnswer Is Nothing Then
                            ' This decides whether the top rail needs pricing. Full Lite answers
                            ' qualify when they do not contain "Standard" and do not start with
                            ' "3". Other styles qualify when they do not contain "4" and do not
                            ' start with "3". A Full Lite answer "5..." is checked, while a
                            ' non-Full Lite answer containing "4" is not.
                            If Not oTRailDim.CurrentAnswer.DisplayName.Contains("Standard") And Not oTRailDim.CurrentAnswer.DisplayName.StartsWith("3") And sPanelStyle = "Full Lite" Then
                                bCheckTopRail = True
                            ElseIf Not oTRailDim.CurrentAnswer.DisplayName.Contains("4") And Not oTRailDim.CurrentAnswer.DisplayName.StartsWith("3") And sPanelStyle <> "Full Lite" Then
                                bCheckTopRail = True
                            End If
                            ' An Extruded answer starting with "3" is checked even though the test
                            ' above excluded it. It is later priced as StdTopRail3, which carries
                            ' no 175 charge.
                            If sSashMaterial = "Extruded" And oTRailDim.CurrentAnswer.DisplayName.StartsWith("3") Then
                                bTopRail3 = True
                                bTopRail3Found = True
                                bCheckTopRail = True
                            End If
                            If sSashMaterial = "Extruded" And oTRailDim.CurrentAnswer.DisplayName.Contains("Standard") Then
                                bStdTopRailExt = True
                            End If
                            ' Only the first matching branch applies. "6", or "5" on a multi-slide
                            ' overlap unit, with modify stiles, or with bModifyPanel, becomes the
                            ' wide top rail. Extruded "7" sets bRail7 except on Full Lite, where
                            ' it becomes bStdStileTopRail7. Extruded Full Lite "4" sets bRail4.
                            ' Non-Extruded "7" only marks the rail changed. "2" marks it changed,
                            ' and on Extruded also sets bTopRail258.
                            If oTRailDim.CurrentAnswer.DisplayName.StartsWith("6") Then
                                bTopRail6 = True
                                bCheckTopRail = True
                            ElseIf oTRailDim.CurrentAnswer.DisplayName.StartsWith("5") And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) And CSSharedFunctions.CC_IsMultiSlide(currentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(currentWindow) Then
                                bTopRail6 = True
                                bCheckTopRail = True
                            ElseIf oTRailDim.CurrentAnswer.DisplayName.StartsWith("5") And vModifyStilesAdded = True Then
                                bTopRail6 = True
                                bCheckTopRail = True
                            ElseIf oTRailDim.CurrentAnswer.DisplayName.StartsWith("5") And bModifyPanel Then
                                bTopRail6 = True
                                bCheckTopRail = True
                            ElseIf oTRailDim.CurrentAnswer.DisplayName.StartsWith("7") And sSashMaterial = "Extruded" Then
                                bRail7 = True
                                bChangeTopRail = True
                                bCheckTopRail = True
                                If sPanelStyle = "Full Lite" Then
                                    bChangeTopRail = False
                                    bStdStileTopRail7 = True
                                    bRail7 = False
                                End If
                            ElseIf oTRailDim.CurrentAnswer.DisplayName.StartsWith("4") And sSashMaterial = "Extruded" And sPanelStyle = "Full Lite" Then
                                bRail4 = True
                                bChangeTopRail = True
                            ElseIf oTRailDim.CurrentAnswer.DisplayName.StartsWith("7") And sSashMaterial <> "Extruded" Then
                                bChangeTopRail = True
                            ElseIf oTRailDim.CurrentAnswer.DisplayName.StartsWith("2") Then
                                bChangeTopRail = True
                                If sSashMaterial = "Extruded" Then
                                    bTopRail258 = True
                                End If
                            End If
                        End If
                    End If
                End If
                ' The "Overall Rail Width" value replaces the width only when dTRailWidth is
                ' negative at that point, and it then marks the rail as both checked and changed.
                If oTRailDim.DisplayName = "Overall Rail Width" AndAlso dTRailWidth < 0 Then
                    dTRailWidth = oTRailDim.Value
                    bCheckTopRail = True
                    bChangeTopRail = True
                End If
                ' The rail length is captured only once bCheckTopRail is already set. It therefore
                ' depends on "Rail Length" coming after the triggering dimension in the sub-unit's
                ' dimension order, and otherwise keeps its earlier value.
                If bCheckTopRail AndAlso oTRailDim.DisplayName = "Rail Length" Then
                    dTopRailLength = oTRailDim.Value
                End If
            Next
        Next

        If bCheckTopRail Then
            sPart = " "
            ' Width bands are tested before the flags. A width of 5 picks TopRail6 even if bRail7
            ' is set, and 8 picks TopRail9 unless bRail7 is set. A width of exactly 6.5625 falls
            ' through to the flags. Widths above 9 that match no flag use the BottomRail13, 18 or
            ' 24 parts.
            If dTRailWidth > 4.59375 And dTRailWidth < 6.5625 Then
                sPart = "TopRail6"
            ElseIf dTRailWidth > 6.5625 And dTRailWidth <= 9 And Not bRail7 Then
                sPart = "TopRail9"
            ElseIf bRail7 Then
                sPart = "TopRail7"
                bChangeTopRail = True
            ElseIf bRail4 Then
                sPart = "TopRail4"
            ElseIf bTopRail6 Then
                sPart = "TopRail6"
            ElseIf bTopRail3 Then
                sPart = "StdTopRail3"
            ElseIf bStdStileTopRail7 Then
                sPart = "StdStileTopRail7"
            ElseIf dTRailWidth > 9 And dTRailWidth <= 13.25 Then
                sPart = "BottomRail13"
            ElseIf dTRailWidth > 13.25 And dTRailWidth <= 18 Then
                sPart = "BottomRail18"
            ElseIf dTRailWidth > 18 Then
                sPart = "BottomRail24"
            End If

            ' A blank sPart, where nothing matched, skips pricing. A 36-inch rail gives 3 linear
            ' feet. On Extruded the extruded feet go through MathHelpers.Round with 0.5 and are
            ' floored at 2, so an 18-inch rail counts as 2 feet.
            If sPart.Contains("TopRail") Or sPart.Contains("BottomRail") Then
                dTopRailExtra = 0
                dTopRailLength = SharedLibrary.MathHelpers.Round(dTopRailLength, 2)
                dTopRailLinFt = dTopRailLength / 12
                dTopRailLinFtExt = dTopRailLength / 12
                If sSashMaterial = "Extruded" Then
                    dTopRailLinFtExt = SharedLibrary.MathHelpers.Round(dTopRailLinFtExt, 0.5)
                    If dTopRailLinFtExt < 2 Then
                        dTopRailLinFtExt = 2
                    End If
                End If
                ' StdTopRail3 has no 175 charge. Only part names containing "TopRail" are
                ' multiplied by length, so the BottomRail13, 18 and 24 parts used for very wide
                ' top rails stay flat charges.
                If sPart <> "StdTopRail3" Then
                    dTopRailCharge = currentWindow.LookupPricingAttr(sPart, "175", "-", "-", iPriceBookID)
                End If
                If sPart.Contains("TopRail") Then
                    dTopRailCharge = dTopRailCharge * dTopRailLinFt
                End If
                If sSashMaterial = "Extruded" Then
                    ' Extruded parts get a 176 charge. TopRail6 gets a per-foot extruded charge
                    ' plus a flat standard charge looked up under WideStiles6Both. Once sPart
                    ' holds WideStiles6Both, the TopRail7 and TopRail9 multiplication below no
                    ' longer applies. StdTopRail3 gets only the standard charge.
                    If sPart <> "TopRail6" And sPart <> "StdTopRail3" Then
                        dTopRailExtCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                    ElseIf sPart = "TopRail6" Then
                        dTopRailExtCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                        dTopRailExtCharge = dTopRailExtCharge * dTopRailLinFtExt
                        sPart = "WideStiles6Both"
                        dTopRailStdCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                    ElseIf sPart = "StdTopRail3" Then
                        dTopRailStdCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                    End If
                    ' Only TopRail7 and TopRail9 extruded charges scale with extruded feet.
                    ' TopRail4, StdStileTopRail7 and the BottomRail parts stay flat.
                    If sPart = "TopRail7" Or sPart = "TopRail9" Then
                        dTopRailExtCharge = dTopRailExtCharge * dTopRailLinFtExt
                    End If
                End If
                ' Each of the three top rail charges is rounded on its own, so later totals add
                ' rounded components.
                dTopRailCharge = SharedLibrary.MathHelpers.Round(dTopRailCharge, 1)
                dTopRailStdCharge = SharedLibrary.MathHelpers.Round(dTopRailStdCharge, 1)
                dTopRailExtCharge = SharedLibrary.MathHelpers.Round(dTopRailExtCharge, 1)
            End If
        End If

        'Evaluate bottom rail
        bCheckBottomRail = False
        ' Every dimension of every "Sill Rail" sub-unit is visited. The width comes from "Bottom
        ' Rail Width" or "Rail Width", and the answer tests run on the width dimensions.
        For Each oBRailSU As Window In CommonConstants.FindSubUnits(oSlabSU, "Sill Rail")
            For Each oBRailDim As Dimension In oBRailSU.Dimensions
                If oBRailDim.DisplayName = "Bottom Rail Width" Or oBRailDim.DisplayName = "Rail Width" Then
                    dBotRailWidth = oBRailDim.Value
                End If
                If dBotRailWidth > 0 And oBRailDim.DisplayName = "Bottom Rail Width" Or oBRailDim.DisplayName = "Rail Width" Then
                    If Not oBRailDim.DisplayName Is Nothing Then
                        If Not oBRailDim.CurrentAnswer Is Nothing Then
                            ' Full Lite bottom rails are checked when the answer lacks "Standard"
                            ' and its back-end name lacks "NotSupported". Other styles are checked
                            ' when the answer neither starts with "7" nor contains "Standard" and
                            ' modify stiles is off. "10" on a multi-slide overlap unit is also
                            ' checked.
                            If Not oBRailDim.CurrentAnswer.DisplayName.Contains("Standard") And Not oBRailDim.CurrentAnswer.BackendName.Contains("NotSupported") And sPanelStyle = "Full Lite" Then
                                bCheckBottomRail = True
                            ElseIf Not (oBRailDim.CurrentAnswer.DisplayName.StartsWith("7") Or oBRailDim.CurrentAnswer.DisplayName.Contains("Standard")) And sPanelStyle <> "Full Lite" And Not vModifyStilesAdded = True Then
                                bCheckBottomRail = True
                            ElseIf oBRailDim.CurrentAnswer.DisplayName.StartsWith("10") And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) And CSSharedFunctions.CC_IsMultiSlide(currentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(currentWindow) Then
                                bCheckBottomRail = True
                            End If
                            ' These are separate Ifs, so several can fire. "12" or "9", or "10" on
                            ' a multi-slide overlap unit, with bModifyPanel or with modify stiles,
                            ' set bBottomRail12. bRail4 and bRail7 are not cleared before this
                            ' pass, so values set by the top rail pass also reach the bottom rail
                            ' part choice.
                            If bCheckBottomRail Then
                                If oBRailDim.CurrentAnswer.DisplayName.StartsWith("12") Or oBRailDim.CurrentAnswer.DisplayName.StartsWith("9") Then
                                    bBottomRail12 = True
                                End If
                                If oBRailDim.CurrentAnswer.DisplayName.StartsWith("10") And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) And CSSharedFunctions.CC_IsMultiSlide(currentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(currentWindow) Then
                                    bBottomRail12 = True
                                End If
                                If oBRailDim.CurrentAnswer.DisplayName.StartsWith("10") And bModifyPanel Then
                                    bBottomRail12 = True
                                End If
                                If oBRailDim.CurrentAnswer.DisplayName.StartsWith("5") And vModifyStilesAdded = True Then
                                    bRail7 = True
                                End If
                                If oBRailDim.CurrentAnswer.DisplayName.StartsWith("10") And vModifyStilesAdded = True Then
                                    bBottomRail12 = True
                                End If
                                If oBRailDim.CurrentAnswer.DisplayName.StartsWith("4") Then
                                    bRail4 = True
                                    bChangeBottomRail = True
                                End If
                                If oBRailDim.CurrentAnswer.DisplayName.StartsWith("7") Then
                                    bRail7 = True
                                End If
                                If oBRailDim.CurrentAnswer.DisplayName.StartsWith("2") Then
                                    bChangeBottomRail = True
                                    If sSashMaterial = "Extruded" Then
                                        bBottomRail258 = True
                                    End If
                                End If
                                ' For Wood Full Lite, a non-Standard answer marks the bottom rail
                                ' changed unless it is the "12" rail and the top rail is
                                ' unchanged. For Extruded, "3" (without modify stiles, and not a
                                ' folding sash priced as a door), "6" and "2" each mark it changed
                                ' and select a specific part.
                                If sSashMaterial = "Wood" Then
                                    If Not oBRailDim.CurrentAnswer.DisplayName.Contains("Standard") And sPanelStyle = "Full Lite" And (Not bBottomRail12 Or bBottomRail12 And bChangeTopRail) Then
                                        bChangeBottomRail = True
                                    End If
                                ElseIf sSashMaterial = "Extruded" Then
                                    If oBRailDim.CurrentAnswer.DisplayName.StartsWith("3") And vModifyStilesAdded <> True And Not bIsFoldingSashPricedAsDoor Then
                                        bChangeBottomRail = True
                                        bExtBottomRail3 = True
                                    ElseIf oBRailDim.CurrentAnswer.DisplayName.StartsWith("6") Then
                                        bChangeBottomRail = True
                                        bExtBottomRail6 = True
                                    ElseIf oBRailDim.CurrentAnswer.DisplayName.StartsWith("2") Then
                                        bChangeBottomRail = True
                                        bExtBottomRail2 = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                If Not oBRailDim.DisplayName Is Nothing AndAlso oBRailDim.DisplayName = "Overall Rail Width" AndAlso dBotRailWidth < 0 Then
                    dBotRailWidth = oBRailDim.Value
                    bCheckBottomRail = True
                    bChangeBottomRail = True
                End If
                ' The bottom rail length is read whether or not the rail is checked, because the
                ' extruded fallback bottom rail charge also uses these feet.
                If oBRailDim.DisplayName = "Rail Length" Then
                    dBotRailLen = oBRailDim.Value
                End If
            Next
        Next

        ' The feet are computed outside the check for the same reason. A 36-inch rail gives 3
        ' feet, and on Extruded anything under 2 feet is raised to 2.
        dBotRailLen = SharedLibrary.MathHelpers.Round(dBotRailLen, 2)
        dBotRailLinFt = dBotRailLen / 12
        dBotRailLinFtExt = dBotRailLen / 12
        If sSashMaterial = "Extruded" Then
            dBotRailLinFtExt = SharedLibrary.MathHelpers.Round(dBotRailLinFt, 0.5)
            If dBotRailLinFtExt < 2 Then
                dBotRailLinFtExt = 2
            End If
        End If

        If bCheckBottomRail Then
            sPart = " "
            ' For Extruded, the first match wins. A "12" rail that is not Oversized with an
            ' unchanged top rail picks BottomRail12. Oversized picks BottomRail12OS. A changed top
            ' rail picks BottomRail13. After those come the 4, 7, 6, 258 and 3 parts.
            If sSashMaterial = "Extruded" Then
                If sSize2 <> "Oversized" And bBottomRail12 And Not bChangeTopRail Then
                    sPart = "BottomRail12"
                ElseIf sSize2 = "Oversized" And bBottomRail12 Then
                    sPart = "BottomRail12OS"
                ElseIf sSize2 <> "Oversized" And bBottomRail12 And bChangeTopRail Then
                    sPart = "BottomRail13"
                ElseIf bRail4 Then
                    sPart = "BottomRail4"
                    bChangeBottomRail = True
                ElseIf bRail7 Then
                    sPart = "BottomRail7"
                ElseIf bExtBottomRail6 Then
                    sPart = "BottomRail6"
                    bChangeBottomRail = True
                ElseIf bExtBottomRail2 Then
                    sPart = "BottomRail258"
                ElseIf bExtBottomRail3 Then
                    sPart = "BottomRail3"
                End If
            ElseIf sSashMaterial = "Wood" Then
                If bBottomRail12 And sHinging = "Sidelite" And sPanelStyle = "Full Lite" Then
                    sPart = "BottomRail12Sdlt"
                ElseIf bBottomRail12 And Not bChangeBottomRail And sPanelStyle = "Full Lite" Then
                    sPart = "BottomRail12"
                ElseIf bBottomRail12 And bChangeBottomRail Then
                    sPart = "BottomRail13"
                ElseIf dBotRailWidth < 13.25 And dBotRailWidth <> 7.5625 And dBotRailWidth <> 6.9375 Then
                    sPart = "BottomRail13"
                ElseIf dBotRailWidth <= 18 And dBotRailWidth <> 7.5625 And dBotRailWidth <> 6.9375 Then
                    sPart = "BottomRail18"
                ElseIf dBotRailWidth > 18 Then
                    sPart = "BottomRail24"
                End If
            End If

            ' Full Lite Extruded rails are mapped to the Std parts, or to BottomRail12OS when
            ' Oversized, and lose their changed state. They then no longer disqualify
            ' standard-width pricing.
            If sPanelStyle = "Full Lite" And sSashMaterial = "Extruded" Then
                If sPart.Contains("BottomRail12") And sSize2 <> "Oversized" Then
                    sPart = "StdBottomRail12"
                    bChangeBottomRail = False
                ElseIf sPart.Contains("BottomRail12") And sSize2 = "Oversized" Then
                    sPart = "BottomRail12OS"
                    bChangeBottomRail = False
                ElseIf sPart = "BottomRail4" Then
                    sPart = "StdBottomRail4"
                    bChangeBottomRail = False
                ElseIf sPart = "BottomRail6" Then
                    sPart = "StdBottomRail6"
                    bChangeBottomRail = False
                End If
            End If

            If sPart.Contains("BottomRail") Then
                ' Std bottom rail parts skip the 175 charge and get only the 176 standard charge.
                If Not sPart.Contains("StdBottomRail") Then
                    dBotRailCharge = currentWindow.LookupPricingAttr(sPart, "175", "-", "-", iPriceBookID)
                End If
                If sSashMaterial = "Extruded" Then
                    If sPart <> "BottomRail12" And Not sPart.Contains("StdBottomRail") Then
                        dBotRailExtCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                    ElseIf sPart = "BottomRail12" Or sPart.Contains("StdBottomRail") Then
                        dBotRailStdCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                        If Not sPart.Contains("StdBottomRail") Then
                            sPart = "BottomRail12OS"
                            dBotRailExtCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                        End If
                    End If
                    If sPart <> "BottomRail12" And Not sPart.Contains("StdBottomRail") Then
                        dBotRailExtCharge = dBotRailExtCharge * dBotRailLinFtExt
                    End If
                End If
                dBotRailCharge = SharedLibrary.MathHelpers.Round(dBotRailCharge, 1)
                dBotRailStdCharge = SharedLibrary.MathHelpers.Round(dBotRailStdCharge, 1)
                dBotRailExtCharge = SharedLibrary.MathHelpers.Round(dBotRailExtCharge, 1)
            End If
        End If

        'Left Stile
        bCheckLeftStile = False
        ' The shared rail flags are cleared so rail answers do not choose a stile part.
        ' bChangeTopRail and bChangeBottomRail are kept, because the SDLT stile tests read them.
        bStiles258Deduct = False
        bRail4 = False
        bRail7 = False
        For Each oLStileSU As Window In CommonConstants.FindSubUnits(oSlabSU, "Left Stile")
            For Each oLStileDim As Dimension In oLStileSU.Dimensions
                ' Unlike the rail passes, the answer tests run only on the "Stile Width" or
                ' "Overall Stile Width" dimension itself.
                If oLStileDim.DisplayName = "Stile Width" Or oLStileDim.DisplayName = "Overall Stile Width" Then
                    dLStileWidth = oLStileDim.Value
                    If Not oLStileDim.DisplayName Is Nothing Then
                        If Not oLStileDim.CurrentAnswer Is Nothing Then
                            ' Only the first match applies. Full Lite non-Standard answers not
                            ' starting "3" or "4" are checked and changed. A "5" on a multi-slide
                            ' overlap unit or with bModifyPanel is checked and changed only off
                            ' Full Lite. A "5" with modify stiles is checked. Non-Craftsman
                            ' non-SDLT other styles are checked. SDLT non-Standard is changed
                            ' without being checked. SDLT Standard is checked when a rail changed.
                            If Not oLStileDim.CurrentAnswer.DisplayName.Contains("Standard") And Not oLStileDim.CurrentAnswer.DisplayName.StartsWith("3") And Not oLStileDim.CurrentAnswer.DisplayName.StartsWith("4") And sPanelStyle = "Full Lite" Then
                                bCheckLeftStile = True
                                If sPanelStyle = "Full Lite" Then
                                    bChangeLeftStile = True
                                End If
                            ElseIf oLStileDim.CurrentAnswer.DisplayName.StartsWith("5") And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) And CSSharedFunctions.CC_IsMultiSlide(currentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(currentWindow) Then
                                bCheckLeftStile = True
                                If sPanelStyle <> "Full Lite" Then
                                    bChangeLeftStile = True
                                End If
                            ElseIf oLStileDim.CurrentAnswer.DisplayName.StartsWith("5") And bModifyPanel Then
                                bCheckLeftStile = True
                                If sPanelStyle <> "Full Lite" Then
                                    bChangeLeftStile = True
                                End If
                            ElseIf oLStileDim.CurrentAnswer.DisplayName.StartsWith("5") And vModifyStilesAdded = True Then
                                bCheckLeftStile = True
                            ElseIf Not oLStileDim.CurrentAnswer.DisplayName.StartsWith("4") And sModel <> "Craftsman" And Not oLStileDim.CurrentAnswer.DisplayName.StartsWith("3") And sPanelStyle <> "Full Lite" And sHinging <> "SDLT" Then
                                bCheckLeftStile = True
                            ElseIf sHinging = "SDLT" And Not oLStileDim.CurrentAnswer.DisplayName.Contains("Standard") Then
                                bChangeLeftStile = True
                            ElseIf oLStileDim.CurrentAnswer.DisplayName.StartsWith("Standard") And sHinging = "SDLT" And (bChangeBottomRail Or bChangeTopRail) Then
                                bCheckLeftStile = True
                            End If
                            ' Extruded Full Lite answers starting with "3" or "7" are forced into
                            ' checking so the StdStileTopRail3 or StdStileTopRail7 parts get
                            ' priced.
                            If sSashMaterial = "Extruded" And sPanelStyle = "Full Lite" And oLStileDim.CurrentAnswer.DisplayName.StartsWith("3") Then
                                bCheckLeftStile = True
                            End If
                            If sSashMaterial = "Extruded" And sPanelStyle = "Full Lite" And oLStileDim.CurrentAnswer.DisplayName.StartsWith("7") Then
                                bCheckLeftStile = True
                            End If
                            ' These Ifs can all fire. "6" sets the wide left stile. "7" sets
                            ' Stiles7 and changed, except on Extruded Full Lite where it becomes
                            ' bStdStileTopRail7. "3" or "4" sets bRail4, and Extruded Full Lite
                            ' "3" sets bStile3 instead. SDLT answers mark the stile changed, and
                            ' Standard SDLT also sets bStiles258Deduct.
                            If bCheckLeftStile Then
                                If oLStileDim.CurrentAnswer.DisplayName.StartsWith("6") Then
                                    bLeftStile6 = True
                                End If
                                If oLStileDim.CurrentAnswer.DisplayName.StartsWith("7") Then
                                    bRail7 = True
                                    bChangeLeftStile = True
                                    If sSashMaterial = "Extruded" And sPanelStyle = "Full Lite" Then
                                        bChangeLeftStile = False
                                        bRail7 = False
                                        bStdStileTopRail7 = True
                                    End If
                                End If
                                If oLStileDim.CurrentAnswer.DisplayName.StartsWith("4") Or oLStileDim.CurrentAnswer.DisplayName.StartsWith("3") Then
                                    bRail4 = True
                                End If
                                If sSashMaterial = "Extruded" And sPanelStyle = "Full Lite" And oLStileDim.CurrentAnswer.DisplayName.StartsWith("3") Then
                                    bStile3 = True
                                    bRail4 = False
                                End If
                                If oLStileDim.CurrentAnswer.DisplayName.StartsWith("Standard") And sHinging = "SDLT" Then
                                    bStiles258Deduct = True
                                    bChangeLeftStile = True
                                End If
                                If Not oLStileDim.CurrentAnswer.DisplayName.StartsWith("Standard") And sHinging = "SDLT" Then
                                    bChangeLeftStile = True
                                End If
                                If oLStileDim.CurrentAnswer.DisplayName.StartsWith("5") And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) And CSSharedFunctions.CC_IsMultiSlide(currentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(currentWindow) Then
                                    bLeftStile6 = True
                                End If
                                If oLStileDim.CurrentAnswer.DisplayName.StartsWith("5") And bModifyPanel Then
                                    bLeftStile6 = True
                                End If
                                If oLStileDim.CurrentAnswer.DisplayName.StartsWith("5") And vModifyStilesAdded = True Then
                                    bLeftStile6 = True
                                End If
                            End If
                        End If
                    End If
                End If
                ' The "Overall Stile Width" value replaces the width only when the width read so
                ' far is negative, and it marks the stile as changed.
                If oLStileDim.DisplayName = "Overall Stile Width" AndAlso dLStileWidth < 0 Then
                    dLStileWidth = oLStileDim.Value
                    bChangeLeftStile = True
                End If
                ' As with the top rail, the stile length is captured only after the stile is
                ' checked, so dimension order decides whether it is read.
                If bCheckLeftStile AndAlso oLStileDim.DisplayName = "Stile Length" Then
                    dStileLen = oLStileDim.Value
                End If
            Next
        Next

        If bCheckLeftStile Then
            sPart = " "
            If sSashMaterial <> "Extruded" Then
                ' For non-Extruded stiles 5.9 to 6.0314 wide with the wide top rail, the standard
                ' part is chosen by glass: insulated, "Single Glazed", or either "No Glass"
                ' answer, and otherwise sPart stays blank. A custom size picks WideStiles6Both and
                ' drops the top rail's 175 charge.
                If Not bCustomSize And (dLStileWidth >= 5.9 And dLStileWidth <= 6.0314) And bTopRail6 Then
                    bStandardWideStile = True
                    If bIsInsulatedGlass Then
                        sPart = "WideStiles6StdIns"
                    ElseIf sGlass2 = "Single Glazed" Then
                        sPart = "WideStiles6StdSgl"
                    ElseIf sGlass2 = "No Glass - Open for Insulated" Or sGlass2 = "No Glass - Open for Single Glazed" Then
                        sPart = "WideStiles6StdNGI"
                    End If
                ElseIf bCustomSize And (dLStileWidth >= 5.9 And dLStileWidth <= 6.0314) And bTopRail6 Then
                    sPart = "WideStiles6Both"
                    dTopRailCharge = 0
                ElseIf dLStileWidth > 2.625 And dLStileWidth < 4.5 Then
                    sPart = "WideStiles4"
                ElseIf dLStileWidth <= 6.0625 And dLStileWidth > 4.6 Then
                    sPart = "WideStiles6"
                ElseIf dLStileWidth <= 9 And dLStileWidth > 6 Then
                    sPart = "WideStiles9"
                End If
            ElseIf sSashMaterial = "Extruded" Then
                ' For Extruded, the first match wins. A wide left stile with an unchanged bottom
                ' rail on a non-folding unit picks WideStiles6Both. After that come Stiles7,
                ' Stiles6, Stiles4, StdStileTopRail3, Stiles258deduct and StdStileTopRail7.
                If bLeftStile6 And Not bChangeBottomRail And Not bIsFoldingDoor And Not bIsFoldingSash Then
                    sPart = "WideStiles6Both"
                ElseIf bRail7 Then
                    sPart = "Stiles7"
                    bChangeLeftStile = True
                ElseIf bLeftStile6 Then
                    sPart = "Stiles6"
                ElseIf bRail4 Then
                    sPart = "Stiles4"
                ElseIf bStile3 Then
                    sPart = "StdStileTopRail3"
                ElseIf bStiles258Deduct Then
                    sPart = "Stiles258deduct"
                ElseIf bStdStileTopRail7 Then
                    sPart = "StdStileTopRail7"
                End If
                If bTopRail6 And sPart = "WideStiles6Both" Then
                    dTRailWidth = 0
                End If
                ' The standard stile-and-top-rail parts carry the top rail's standard charge, so
                ' the top rail's own standard charge is cleared to avoid counting it twice.
                If bStile3 And sPart = "StdStileTopRail3" Then
                    dTopRailStdCharge = 0
                End If
                If bStdStileTopRail7 And sPart = "StdStileTopRail7" Then
                    dTopRailStdCharge = 0
                End If
            End If

            If sPart.Contains("Stile") Then
                ' An 80-inch stile gives 6.67 feet. On Extruded the extruded feet go through
                ' MathHelpers.Round with 0.5 and are floored at 2.
                dStileLen = SharedLibrary.MathHelpers.Round(dStileLen, 2)
                dLStileLinFt = dStileLen / 12
                dLStileLinFtExt = dLStileLinFt
                If sSashMaterial = "Extruded" Then
                    dLStileLinFtExt = SharedLibrary.MathHelpers.Round(dLStileLinFtExt, 0.5)
                    If dLStileLinFtExt < 2 Then
                        dLStileLinFtExt = 2
                    End If
                End If
                If sPart <> "" And sPart <> "StdStileTopRail3" And sPart <> "StdStileTopRail7" Then
                    dLStileCharge = currentWindow.LookupPricingAttr(sPart, "175", "-", "-", iPriceBookID)
                    ' The Std and Special parts, WideStiles4, Stiles258deduct and WideStiles6Both
                    ' are flat. Other parts scale with length, so WideStiles6 on an 80-inch stile
                    ' is its price × 6.67.
                    If Not sPart.Contains("Std") And Not sPart.Contains("Special") And sPart <> "WideStiles4" And sPart <> "Stiles258deduct" And sPart <> "WideStiles6Both" Then
                        dLStileCharge = dLStileCharge * dLStileLinFt
                    End If
                End If
                If sSashMaterial = "Extruded" Then
                    ' The Extruded standard charge is looked up for WideStiles6Both and the two
                    ' StdStileTopRail parts. WideStiles6Both is then renamed Stiles6, so its
                    ' extruded charge comes from Stiles6 and scales with the extruded feet, as do
                    ' names containing "7" or "4" and Stiles258deduct.
                    If sPart = "WideStiles6Both" Or sPart = "StdStileTopRail3" Or sPart = "StdStileTopRail7" Then
                        dLStileStdCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                    End If
                    If sPart = "WideStiles6Both" Then
                        sPart = "Stiles6"
                    End If
                    If sPart <> "StdStileTopRail3" And sPart <> "StdStileTopRail7" Then
                        dLStileExtCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                        If sPart.Contains("7") Or sPart.Contains("4") Or sPart = "Stiles6" Or sPart = "Stiles258deduct" Then
                            dLStileExtCharge = dLStileExtCharge * dLStileLinFtExt
                        End If
                    End If
                End If
                dLStileCharge = SharedLibrary.MathHelpers.Round(dLStileCharge, 1)
                dLStileStdCharge = SharedLibrary.MathHelpers.Round(dLStileStdCharge, 1)
                dLStileExtCharge = SharedLibrary.MathHelpers.Round(dLStileExtCharge, 1)
            End If
        End If

        'Evaluate right stiles
        bCheckRightStile = False
        ' Resetting sPart here also guards the right stile pricing block, which sits outside the
        ' right stile check. When no right stile is checked, sPart stays blank and that block is
        ' skipped.
        sPart = " "
        For Each oRStileSU As Window In CommonConstants.FindSubUnits(oSlabSU, "Right Stile")
            For Each oRStileDim As Dimension In oRStileSU.Dimensions
                If oRStileDim.DisplayName = "Stile Width" Or oRStileDim.DisplayName = "Overall Stile Width" Then
                    dRStileWidth = oRStileDim.Value
                    If Not oRStileDim.DisplayName Is Nothing Then
                        If Not oRStileDim.CurrentAnswer Is Nothing Then
                            ' This mirrors the left stile chain, with differences. Full Lite
                            ' qualifying answers are checked and changed. The three "5" cases are
                            ' checked without being marked changed.
                            If Not oRStileDim.CurrentAnswer.DisplayName.Contains("Standard") And Not oRStileDim.CurrentAnswer.DisplayName.StartsWith("3") And Not oRStileDim.CurrentAnswer.DisplayName.StartsWith("4") And sPanelStyle = "Full Lite" Then
                                bCheckRightStile = True
                                bChangeRightStile = True
                            ElseIf oRStileDim.CurrentAnswer.DisplayName.StartsWith("5") And CSSharedFunctions.CC_IsVistaLuxe(currentWindow) And CSSharedFunctions.CC_IsMultiSlide(currentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(currentWindow) Then
                                bCheckRightStile = True
                            ElseIf oRStileDim.CurrentAnswer.DisplayName.StartsWith("5") And bModifyPanel Then
                                bCheckRightStile = True
                            ElseIf oRStileDim.CurrentAnswer.DisplayName.StartsWith("5") And vModifyStilesAdded = True Then
                                bCheckRightStile = True
                            ElseIf Not oRStileDim.CurrentAnswer.DisplayName.StartsWith("4") And sModel <> "Craftsman" And Not oRStileDim.CurrentAnswer.DisplayName.StartsWith("3") And sPanelStyle <> "Full Lite" And sHinging <> "SDLT" Then
                                bCheckRightStile = True
                            ElseIf sHinging = "SDLT" And Not oRStileDim.CurrentAnswer.DisplayName.Contains("Standard") Then
                                bChangeRightStile = True
                            ElseIf oRStileDim.CurrentAnswer.DisplayName.StartsWith("Standard") And sHinging = "SDLT" And (bChangeBottomRail Or bChangeTopRail) Then
                                bCheckRightStile = True
                            End If
                            If sSashMaterial = "Extruded" And sPanelStyle = "Full Lite" And oRStileDim.CurrentAnswer.DisplayName.StartsWith("3") Then
                                bCheckRightStile = True
                            End If
                            If sSashMaterial = "Extruded" And sPanelStyle = "Full Lite" And oRStileDim.CurrentAnswer.DisplayName.StartsWith("7") Then
                                bCheckRightStile = True
                            End If
                            If bCheckRightStile Then
                                If oRStileDim.CurrentAnswer.DisplayName.StartsWith("6") Then
                                    bRightStile6 = True
                                End If
                                ' On multi-slide units a right stile answer starting with "5"
                                ' becomes the wide right stile whether or not CC_IsVistaLuxe
                                ' holds.
                                If bIsMultiSlide And oRStileDim.CurrentAnswer.DisplayName.StartsWith("5") Then
                                    bRightStile6 = True
                                End If
                                If oRStileDim.CurrentAnswer.DisplayName.StartsWith("7") Then
                                    bRail7 = True
                                    bChangeRightStile = True
                                    If sSashMaterial = "Extruded" And sPanelStyle = "Full Lite" Then
                                        bChangeRightStile = False
                                        bRail7 = False
                                        bStdStileTopRail7 = True
                                    End If
                                End If
                                If oRStileDim.CurrentAnswer.DisplayName.StartsWith("4") Or oRStileDim.CurrentAnswer.DisplayName.StartsWith("3") Then
                                    bRail4 = True
                                End If
                                If oRStileDim.CurrentAnswer.DisplayName.StartsWith("5") And vModifyStilesAdded = True Then
                                    bRightStile6 = True
                                End If
                                ' bStiles258Deduct and bRail4 are not cleared after the left stile
                                ' pass, so a left SDLT Standard or "3"/"4" answer also steers the
                                ' right stile part.
                                If oRStileDim.CurrentAnswer.DisplayName.StartsWith("Standard") And sHinging = "SDLT" Then
                                    bStiles258Deduct = True
                                    bChangeRightStile = True
                                End If
                                If Not oRStileDim.CurrentAnswer.DisplayName.StartsWith("Standard") And sHinging = "SDLT" Then
                                    bChangeRightStile = True
                                End If
                                If sSashMaterial = "Extruded" And sPanelStyle = "Full Lite" And oRStileDim.CurrentAnswer.DisplayName.StartsWith("3") Then
                                    bStile3 = True
                                    bRail4 = False
                                End If
                            End If
                        End If
                    End If
                End If
                If oRStileDim.DisplayName = "Overall Stile Width" AndAlso dRStileWidth < 0 Then
                    dRStileWidth = oRStileDim.Value
                    bChangeRightStile = True
                End If
                If bCheckRightStile AndAlso oRStileDim.DisplayName = "Stile Length" Then
                    dRStileLen = oRStileDim.Value
                End If
            Next
        Next

        If bCheckRightStile Then
            sPart = " "
            If sSashMaterial <> "Extruded" Then
                ' Unlike the left stile, the non-Extruded 5.9 to 6.0314 band does not need the
                ' wide top rail here. Custom sizes pick WideStiles6Special, which is priced flat
                ' because its name contains "Special".
                If Not bCustomSize And (dRStileWidth >= 5.9 And dRStileWidth <= 6.0314) Then
                    bStandardWideStile = True
                    If bIsInsulatedGlass Then
                        sPart = "WideStiles6StdIns"
                    ElseIf sGlass2 = "Single Glazed" Then
                        sPart = "WideStiles6StdSgl"
                    ElseIf sGlass2 = "No Glass - Open for Insulated" Or sGlass2 = "No Glass - Open for Single Glazed" Then
                        sPart = "WideStiles6StdNGI"
                    End If
                ElseIf bCustomSize And (dRStileWidth >= 5.9 And dRStileWidth <= 6.0314) Then
                    sPart = "WideStiles6Special"
                ElseIf dRStileWidth > 2.625 And dRStileWidth < 4.5 Then
                    sPart = "WideStiles4"
                ElseIf dRStileWidth <= 6.0625 And dRStileWidth > 4.6 Then
                    sPart = "WideStiles6"
                ElseIf dRStileWidth <= 9 And dRStileWidth > 6 Then
                    sPart = "WideStiles9"
                End If
            ElseIf sSashMaterial = "Extruded" Then
                ' For Extruded, a wide right stile on a non-folding unit picks WideStiles6, which
                ' gets a WideStiles6 standard charge and a Stiles6 per-foot extruded charge. Here
                ' Stiles258deduct is tested before StdStileTopRail3, the reverse of the left stile
                ' order.
                If bRightStile6 And Not bIsFoldingDoor And Not bIsFoldingSash Then
                    sPart = "WideStiles6"
                ElseIf bRail7 Then
                    sPart = "Stiles7"
                    bChangeRightStile = True
                ElseIf bRightStile6 Then
                    sPart = "Stiles6"
                ElseIf bRail4 Then
                    sPart = "Stiles4"
                ElseIf bStiles258Deduct Then
                    sPart = "Stiles258deduct"
                ElseIf bStile3 Then
                    sPart = "StdStileTopRail3"
                ElseIf bStdStileTopRail7 Then
                    sPart = "StdStileTopRail7"
                End If
            End If

            ' When the wide top rail, both wide stiles and the "12" bottom rail all hold, the
            ' right stile takes the combined WideStiles6and12 part. The bottom rail, top rail and
            ' left stile charges (175 charges for non-Extruded, standard charges for Extruded) are
            ' zeroed, and the stiles lose their changed state.
            If bTopRail6 And bLeftStile6 And bRightStile6 And bBottomRail12 Then
                bTopRail6 = True
                sPart = "WideStiles6and12"
                If sSashMaterial <> "Extruded" Then
                    dBotRailCharge = 0
                    dTopRailCharge = 0
                    dLStileCharge = 0
                    bChangeLeftStile = False
                    bChangeRightStile = False
                Else
                    dBotRailStdCharge = 0
                    dTopRailStdCharge = 0
                    dLStileStdCharge = 0
                    bChangeLeftStile = False
                    bChangeRightStile = False
                End If
            ElseIf bTopRail6 And Not bChangeBottomRail And bLeftStile6 And bRightStile6 Then
                bTopRail6 = True
                sPart = "WideStiles6Both"
                If sSashMaterial <> "Extruded" Then
                    dBotRailCharge = 0
                    dTopRailCharge = 0
                    dLStileCharge = 0
                    bChangeLeftStile = False
                    bChangeRightStile = False
                Else
                    dBotRailStdCharge = 0
                    dTopRailStdCharge = 0
                    dLStileStdCharge = 0
                    bChangeLeftStile = False
                    bChangeRightStile = False
                End If
            ElseIf Not bTopRail6 And bLeftStile6 And bRightStile6 And Not vModifyStilesAdded = True Then
                sPart = "WideStiles6Both"
                dLStileStdCharge = 0
                bChangeLeftStile = False
                bChangeRightStile = False
                If sSashMaterial = "Wood" Then
                    dLStileCharge = 0
                End If
            ElseIf bLeftStile6 And bRightStile6 And vModifyStilesAdded = True Then
                sPart = "WideStiles6Both"
                dLStileStdCharge = 0
                dLStileExtCharge = 0
                dLStileCharge = 0
                dRStileCharge = 0
                bChangeLeftStile = False
                bChangeRightStile = False
            ElseIf Not bTopRail6 And Not bLeftStile6 And bRightStile6 Then
                sPart = "WideStiles6Both"
                bChangeLeftStile = False
                bChangeRightStile = False
            ElseIf bTopRail6 And Not bChangeBottomRail And (bLeftStile6 Or bRightStile6) Then
                sPart = "WideStiles6Both"
                dTopRailCharge = 0
                dLStileStdCharge = 0
                dTopRailStdCharge = 0
                bChangeLeftStile = False
                bChangeRightStile = False
            Else
                bTopRail6 = False
                bBottomRail12 = False
                bLeftStile6 = False
                bRightStile6 = False
            End If
        End If

        ' And binds tighter than Or here, so this reads as (bTopRail3 And bStile3) Or (bStile3 And
        ' bStdTopRailExt). Either way the left stile and top rail standard charges are dropped.
        If bTopRail3 And bStile3 Or bStile3 And bStdTopRailExt Then
            dLStileStdCharge = 0
            dTopRailStdCharge = 0
        End If

        ' When the right stile resolves to StdStileTopRail7, its standard charge stands for the
        ' top rail and the left stile, whose standard charges are cleared first.
        If bStdStileTopRail7 And sPart = "StdStileTopRail7" Then
            dTopRailStdCharge = 0
            dLStileStdCharge = 0
            If bStdStileTopRail7 Or bRightStile6 Or bStile3 And sSashMaterial = "Extruded" Then
                If dRStileStdCharge > dLStileStdCharge Then
                    dLStileStdCharge = 0
                End If
            End If
        End If

        If sPart.Contains("Stile") Then
            dRStileLen = SharedLibrary.MathHelpers.Round(dRStileLen, 2)
            dRStileLinFt = dRStileLen / 12
            dRStileLinFtExt = dRStileLinFt
            If sSashMaterial = "Extruded" Then
                dRStileLinFtExt = SharedLibrary.MathHelpers.Round(dRStileLinFtExt, 0.5)
                If dRStileLinFtExt < 2 Then
                    dRStileLinFtExt = 2
                End If
            End If
            ' The 175 lookup is skipped for the StdStileTopRail parts and for WideStiles6Both with
            ' modify stiles. WideStiles6and12 joins the flat-priced names, and other names scale
            ' with the right stile's feet.
            If Not (sPart = "WideStiles6Both" And vModifyStilesAdded = True) And sPart <> "StdStileTopRail3" And sPart <> "StdStileTopRail7" Then
                dRStileCharge = currentWindow.LookupPricingAttr(sPart, "175", "-", "-", iPriceBookID)
                If Not sPart.Contains("Std") And Not sPart.Contains("Special") And sPart <> "WideStiles6Both" And sPart <> "WideStiles6and12" And sPart <> "WideStiles4" And sPart <> "Stiles258deduct" Then
                    dRStileCharge = dRStileCharge * dRStileLinFt
                End If
            End If
            If sSashMaterial = "Extruded" AndAlso sPart <> "" Then
                ' Every WideStiles6 variant and the StdStileTopRail parts get a 176 standard
                ' charge. Only plain WideStiles6 is renamed to Stiles6, so WideStiles6Both and
                ' WideStiles6and12 get a flat extruded charge under their own names.
                If sPart.Contains("WideStiles6") Or sPart = "StdStileTopRail3" Or sPart = "StdStileTopRail7" Then
                    dRStileStdCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                End If
                If sPart = "WideStiles6" Then
                    sPart = "Stiles6"
                End If
                If sPart <> "StdStileTopRail3" And sPart <> "StdStileTopRail7" Then
                    dRStileExtCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                    If sPart.Contains("7") Or sPart.Contains("4") Or sPart = "Stiles6" Or sPart = "Stiles258deduct" Then
                        dRStileExtCharge = dRStileExtCharge * dRStileLinFtExt
                    End If
                End If
            End If
            dRStileCharge = SharedLibrary.MathHelpers.Round(dRStileCharge, 1)
            dRStileStdCharge = SharedLibrary.MathHelpers.Round(dRStileStdCharge, 1)
            dRStileExtCharge = SharedLibrary.MathHelpers.Round(dRStileExtCharge, 1)
        End If

        ' Intermediate members, panels and the raised panel template are priced only for styles
        ' other than "Full Lite", so for Full Lite those totals stay 0.
        If sPanelStyle <> "Full Lite" Then

            'Check for cross rails...
            For Each oIntRail In oIntList
                ' The per-member values are reset on each pass so one member's length or width
                ' cannot carry into the next.
                dCrossRailCharge = 0
                dIntRailHeight = 0
                dIntRailWidth = 0
                dCRailLen = 0
                Dim bCheckInt As Boolean = True
                ' For a rail, the run is its Width. The member width starts as its Height and is
                ' replaced by "Overall Intermediate Rail Width" when that dimension exists.
                If oIntRail.SubUnitType = SubUnitTypes.IntermediateRail Then
                    dIntRailHeight = oIntRail.Height
                    dIntRailWidth = oIntRail.Width
                    dCRailLen = dIntRailHeight

                    Dim CRailW As Dimension
                    CRailW = oIntRail.Dimensions("Overall Intermediate Rail Width")
                    If Not CRailW Is Nothing Then
                        dCRailLen = CRailW.Value
                    End If
                ElseIf oIntRail.SubUnitType = SubUnitTypes.IntermediateStile Then
                    ' Stiles stand upright, so height and width swap roles: the run is the Height,
                    ' and the member width comes from the Width or from "Overall Intermediate
                    ' Stile Width".
                    dIntRailHeight = oIntRail.Width
                    dIntRailWidth = oIntRail.Height
                    dCRailLen = dIntRailHeight

                    Dim CRailH As Dimension
                    CRailH = oIntRail.Dimensions("Overall Intermediate Stile Width")
                    If Not CRailH Is Nothing Then
                        dCRailLen = CRailH.Value
                    End If
                End If

                If bCheckInt Then

                    sPart = "CrossRail"
                    ' For Extruded, each member gets a flat CrossRail charge. Members wider than
                    ' 4.625 add CrossRail8, or CrossRail8Sdlt for sidelites. Two rails 4.625 and 8
                    ' wide get CrossRail and CrossRail plus CrossRail8.
                    If sSashMaterial = "Extruded" Then

                        dCrossRailCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)

                        If dCRailLen > 4.625 Then
                            If Not sHinging = "Sidelite" Then
                                sPart = "CrossRail8"
                            Else
                                sPart = "CrossRail8Sdlt"
                            End If

                            dCrossRailCharge = dCrossRailCharge + currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                        End If
                        ' The count check keeps oIntRailList(0) from being read on an empty list.
                        ' CrossRailBase is added once per slab, on the first intermediate rail,
                        ' and never on stiles.
                        If oIntRailList.Count > 0 Then
                            If oIntRail Is oIntRailList(0) Then
                                dCrossRailCharge = dCrossRailCharge + currentWindow.LookupPricingAttr("CrossRailBase", "176", "-", "-", iPriceBookID)
                            End If
                        End If
                    Else
                        ' Non-Extruded member widths pick a per-foot part: up to 2.5 is
                        ' CrossRail2, up to 4.5 CrossRail4, up to 6.5 CrossRail6, up to 8
                        ' CrossRail8, and anything wider CrossRail11. A 5-inch member with a
                        ' 30-inch run costs the CrossRail6 price × 2.5.
                        If dCRailLen <= 2.5 Then
                            sPart = "CrossRail2"
                        ElseIf dCRailLen <= 4.5 Then
                            sPart = "CrossRail4"
                        ElseIf dCRailLen <= 6.5 Then
                            sPart = "CrossRail6"
                        ElseIf dCRailLen <= 8 Then
                            sPart = "CrossRail8"
                        Else
                            sPart = "CrossRail11"
                        End If

                        dIntRailWidth = SharedLibrary.MathHelpers.Round(dIntRailWidth, 2)
                        dLINCH = dIntRailWidth / 12

                        dCrossRailCharge = currentWindow.LookupPricingAttr(sPart, "175", "-", "-", iPriceBookID)
                        dCrossRailCharge = dCrossRailCharge * dLINCH

                    End If

                End If

                ' Rail charges accumulate in dIntRail1 and stile charges in dIntRail2. Both are
                ' added to the non-glazing totals and zeroed when glazing pricing applies.
                If oIntRail.SubUnitType = SubUnitTypes.IntermediateRail Then
                    dIntRail1 = dIntRail1 + dCrossRailCharge
                ElseIf oIntRail.SubUnitType = SubUnitTypes.IntermediateStile Then
                    dIntRail2 = dIntRail2 + dCrossRailCharge
                End If

            Next

            'Panels
            For Each oPanel As AWindow In oPanelList
                dPanelPrice = 0
                bSinglePanel = True
                bRowShared = False
                ' A panel counts as single unless an earlier panel in the list has an equal
                ' StartY. Of two panels side by side at the same StartY, the first is priced as
                ' SinglePanel and the second as DoublePanel.
                For Each oOtherPanel As AWindow In oPanelList
                    If oOtherPanel Is oPanel Then
                        If bRowShared Then
                            bSinglePanel = False
                        End If
                    ElseIf CommonConstants.SinglesAreEqual(oPanel.StartY, oOtherPanel.StartY) Then
                        bRowShared = True
                    End If
                Next

                ' Extruded panels get a flat 176 charge picked only by the single or double test,
                ' whatever their size.
                If sSashMaterial = "Extruded" Then
                    sPart = "SinglePanel"
                    If Not bSinglePanel Then
                        sPart = "DoublePanel"
                    End If
                    dPanelPrice = dPanelPrice + currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                Else
                    ' Area is taken one inch in from each side. A 12 by 30 panel gives 11 × 29 /
                    ' 144 = 2.22 square feet, which falls in the up-to-3 band because its width is
                    ' not over 12.25.
                    dPanelSQFT = (oPanel.Width - 1) * (oPanel.Height - 1) / 144

                    If oPanel.Width <= 12.25 Or oPanel.Height <= 12.25 Then
                        ' Up to 1 sq ft and up to 3 sq ft are flat prices; over 3 sq ft is per
                        ' square foot, here and in the laminate bands.
                        If dPanelSQFT <= 1 Then
                            dPanelPrice = currentWindow.LookupPricingAttr("PanelSQFT1", "175", "-", "-", iPriceBookID)
                        ElseIf dPanelSQFT <= 3 Then
                            dPanelPrice = currentWindow.LookupPricingAttr("PanelSQFT3", "175", "-", "-", iPriceBookID)
                        ElseIf dPanelSQFT > 3 Then
                            dPanelPrice = currentWindow.LookupPricingAttr("PanelSQFT999", "175", "-", "-", iPriceBookID)
                            dPanelPrice = dPanelPrice * dPanelSQFT
                            dPanelPrice = SharedLibrary.MathHelpers.Round(dPanelPrice, 1)
                        End If
                    Else
                        'If the length of either side of the panel is greater than 12 inches,
                        'use the laminate panel price
                        If dPanelSQFT <= 3 Then
                            ' When both sides exceed 12.25, the laminate parts apply. A 20 by 30
                            ' panel gives 19 × 29 / 144 = 3.83 square feet, priced as
                            ' XLamiPanelSQFT999 × 3.83.
                            dPanelPrice = currentWindow.LookupPricingAttr("XLamiPanelSQFT", "175", "-", "-", iPriceBookID)
                        ElseIf dPanelSQFT > 3 Then
                            dPanelPrice = currentWindow.LookupPricingAttr("XLamiPanelSQFT999", "175", "-", "-", iPriceBookID)
                            dPanelPrice = dPanelPrice * dPanelSQFT
                            dPanelPrice = SharedLibrary.MathHelpers.Round(dPanelPrice, 1)
                        End If
                    End If
                End If

                dPanelTotalPrice = dPanelTotalPrice + dPanelPrice

                ' The flat panel adder is added per panel whose "Wood Panel Type" answer is "Flat
                ' Panel", for either sash material.
                sPnlType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oPanel, "Intermediate Stiles and Panels", "Wood Panel Type", True)

                If sPnlType = "Flat Panel" Then
                    dFlatPanelAdder = dFlatPanelAdder + currentWindow.LookupPricingAttr("FlatPanel", "175", "-", "-", iPriceBookID)
                End If
            Next

            'Calculate Extruded Raised Panel Template Charge
            If sSashMaterial = "Extruded" Then
                'Initialize truth statement
                Dim RPTpl As Boolean = False
                'FULL PANEL
                If sPanelStyle = "Full Panel" Then
                    ' A "Full Panel" style qualifies for the template charge on its own. Custom
                    ' width or a custom lock rail location can also qualify it below.
                    RPTpl = True
                End If
                If sPanelStyle <> "8 Panels" Then
                    Dim dRL4TLTWidth As Single = 0
                    Dim dRL4TLTLocat As Single = 0
                    ' Only the first intermediate rail is read before Exit For. With no
                    ' intermediate rails both values stay 0, and neither custom location test
                    ' below matches.
                    For Each LRL4TL As AWindow In oIntRailList
                        Dim LRL4TLW As Dimension
                        LRL4TLW = LRL4TL.Dimensions("Overall Intermediate Rail Width")
                        If Not LRL4TLW Is Nothing Then
                            dRL4TLTWidth = LRL4TLW.Value
                        End If
                        Dim LRL4TLL As Dimension
                        LRL4TLL = LRL4TL.Dimensions("Intermediate Rail Location from Bottom of Slab")
                        If Not LRL4TLL Is Nothing Then
                            dRL4TLTLocat = LRL4TLL.Value
                        End If
                        Exit For
                    Next
                    ' A first rail 4.625 wide counts as a custom lock rail location unless it sits
                    ' at 30 or 24, and an 8-wide rail unless it sits at 40. This flag also brings
                    ' in the rail location change charge later.
                    If dRL4TLTLocat <> 30 And dRL4TLTLocat <> 24 And dRL4TLTWidth = 4.625 Then
                        bCustomLockRailLocation = True
                    ElseIf dRL4TLTLocat <> 40 And dRL4TLTWidth = 8 Then
                        bCustomLockRailLocation = True
                    End If
                End If

                If bCustomWidth Then
                    RPTpl = True
                ElseIf bCustomLockRailLocation Then
                    RPTpl = True
                End If
                ' The lite-over-lite styles never get the template charge, even with custom width
                ' or a custom location.
                If sPanelStyle = "1 Lite Over 1 Lite" Or sPanelStyle = "1 Lite Over 1 Lite Over 1 Lite" Or sPanelStyle = "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite" Then
                    RPTpl = False
                End If
                'Assign Raised Panel Template Charge
                'Condition is either for custom stiles and rails or the modify panel widths answer
                If bCustomWidth And sSashMaterial = "Extruded" And RPTpl = True Or sPanelStyle = "Full Panel" And RPTpl = True Then
                    ' The charge applies to custom-width Extruded units or "Full Panel" units that
                    ' passed the tests above. A custom lock rail location alone sets RPTpl but
                    ' does not meet this condition.
                    dRaisedPanelTemplateCharge = DataAccess.LookupPricingAttr("Extruded Raised Panel Template Charge 2017", "0", sPriceLink, "", iPriceBookID)
                    'Split the charge for two or three wide units
                    If (Not bModifyPanelWidths) Then
                        ' A template charge of 300 becomes 150 on a two-wide unit and 100 on a
                        ' three-wide unit. With "Modify Panel Widths" the full charge is kept on
                        ' each slab.
                        If (bIsTwoWide) Then
                            dRaisedPanelTemplateCharge = dRaisedPanelTemplateCharge / 2
                        ElseIf (bIsThreeWide) Then
                            dRaisedPanelTemplateCharge = dRaisedPanelTemplateCharge / 3
                        End If
                    End If
                End If
            End If
        End If

        'Standard size check
        bIsStandardWidth = False
        bPriceGlass = False

        ' Standard width starts on for non-Oversized non-folding units, folding sash priced as
        ' doors, and folding custom stile-rail doors. It is then cleared by any changed rail or
        ' stile, by Oversized special raised panels, and by an "Oversized" panel size.
        If sSize2 <> "Oversized" And Not bIsFoldingSash Then
            bIsStandardWidth = True
        End If

        If bIsFoldingSash And bIsFoldingSashPricedAsDoor Then
            bIsStandardWidth = True
        End If

        If bIsFoldingSash And bIsCustomStileRailDoor Then
            bIsStandardWidth = True
        End If

        If bChangeBottomRail Or bChangeTopRail Or bChangeLeftStile Or bChangeRightStile Then
            bIsStandardWidth = False
        End If

        If bIsSpecialRaisedPanel And sSashMaterial = "Wood" And sSize2 = "Oversized" Then
            bIsStandardWidth = False
        End If

        ' These checks run before the later Oversized tests. A Wood special raised panel or custom
        ' lock rail slab that is still standard here gets its glass priced on top of the standard
        ' slab price.
        If bIsSpecialRaisedPanel And sSashMaterial = "Wood" And bIsStandardWidth Then
            bPriceGlass = True
        End If

        If bCustomLockRailLocation And sSashMaterial = "Wood" And bIsStandardWidth Then
            bPriceGlass = True
        End If

        If bIsSpecialRaisedPanel And sSashMaterial = "Extruded" And sSize2 = "Oversized" Then
            bIsStandardWidth = False
        End If

        If sPanelSize = "Oversized" Then
            bIsStandardWidth = False
        End If

        ' The panel size is looked up again only for standard widths. A lookup that returns
        ' "Oversized" still clears standard width on the next check.
        If bIsStandardWidth Then
            sPanelSize = CommonConstants.PK_LookupAttribute(currentWindow, "209", sSize2, "-", "-")
        Else
            sPanelSize = "Oversized"
        End If

        If sPanelSize = "Oversized" Then
            bIsStandardWidth = False
        End If

        If bIsStandardWidth Then
            ' The non-Extruded standard slab starts from the Full Lite row for the size. Other
            ' styles add the rates under attributes 478 and 480 times dSqr, so rates summing to 5
            ' on a 13.36 square-foot opening add 66.8.
            If sSashMaterial <> "Extruded" Then
                dStdSlabPrice = DataAccess.LookupPricingAttr("", "1775", sSize2, "Full Lite", iPriceBookID)
                If sPanelStyle <> "Full Lite" Then
                    dPanelAreaCharge = currentWindow.LookupPricingAttr(sPriceLink, "478", "-", "-", iPriceBookID)
                    dPanelAreaCharge2 = currentWindow.LookupPricingAttr(sPriceLink, "480", "-", "-", iPriceBookID)
                    dPanelAreaCharge = dPanelAreaCharge + dPanelAreaCharge2
                    dPanelAreaCharge = dPanelAreaCharge * dSqr
                    dPanelAreaCharge = SharedLibrary.MathHelpers.Round(dPanelAreaCharge, 1)
                    dStdSlabPrice = dStdSlabPrice + dPanelAreaCharge
                End If
            ElseIf sSashMaterial = "Extruded" Then
                ' The Extruded standard slab uses the Full Lite row alone, with no panel area
                ' charge.
                dStdSlabPrice = DataAccess.LookupPricingAttr("", "1776", sSize2, "Full Lite", iPriceBookID)
            End If
        ElseIf Not bIsStandardWidth Then
            ' Non-standard slabs get no slab base price. They pay PFStiles per perimeter foot
            ' instead, so a 36 by 80 slab pays the PFStiles rate × 19.33.
            dStdSlabPrice = 0
            sPart = "PFStiles"
            dPFStilesCharge = currentWindow.LookupPricingAttr(sPart, "175", "-", "-", iPriceBookID)
            dPFStilesCharge = dPFStilesCharge * dSF
            dPFStilesCharge = SharedLibrary.MathHelpers.Round(dPFStilesCharge, 1)
            ' On Extruded, each side with no priced stile or rail adds its length to the extruded
            ' PFStiles footage. A slab with no checked stiles or top rail, 36 by 80, totals 196
            ' inches, which is 16.33 feet. Footage under 2 feet is raised to 2.
            If sSashMaterial = "Extruded" Then
                dPFExtLen = 0
                dTopRail258Len = 0
                If Not bCheckLeftStile Then
                    dPFExtLen = dSlabHeight
                End If
                If Not bCheckRightStile Then
                    dPFExtLen = dPFExtLen + dSlabHeight
                End If
                If Not bCheckTopRail Then
                    ' A top rail with the "2" answer is charged by slab width as TopRail258 rather
                    ' than as perimeter footage, and that charge is added into dPFStilesExtCharge.
                    If Not bTopRail258 Then
                        dPFExtLen = dPFExtLen + dSlabWidth
                    Else
                        dTopRail258Len = dSlabWidth
                    End If
                End If
                If dPFExtLen > 0 Then
                    dPFExtLen = dPFExtLen / 12
                    If dPFExtLen > 0 And dPFExtLen < 2 Then
                        dPFExtLen = 2
                    End If
                    If dPFExtLen > 0 Then
                        dPFStilesExtCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                        dPFStilesExtCharge = dPFStilesExtCharge * dPFExtLen
                        dPFStilesExtCharge = SharedLibrary.MathHelpers.Round(dPFStilesExtCharge, 1)
                    End If
                End If
                If dTopRail258Len > 0 Then
                    dTopRail258Charge = 0
                    dTopRail258Len = dTopRail258Len / 12
                    If dTopRail258Len > 0 And dTopRail258Len < 2 Then
                        dTopRail258Len = 2
                    End If
                    If dTopRail258Len > 0 Then
                        sPart = "TopRail258"
                        dTopRail258Charge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                        dTopRail258Charge = dTopRail258Charge * dTopRail258Len
                        dTopRail258Charge = SharedLibrary.MathHelpers.Round(dTopRail258Charge, 1)
                        dPFStilesExtCharge = dPFStilesExtCharge + dTopRail258Charge
                    End If
                End If
                ' When no bottom rail extruded or standard charge was set and modify stiles is
                ' off, the bottom rail falls back to BottomRail7, or BottomRail258 for a "2" rail,
                ' at the bottom rail's extruded feet with a 2-foot minimum.
                If dBotRailExtCharge = 0 And dBotRailStdCharge = 0 And Not vModifyStilesAdded = True Then
                    If Not bBottomRail258 Then
                        sPart = "BottomRail7"
                    Else
                        sPart = "BottomRail258"
                    End If
                    dBotRailFt = dBotRailLinFtExt
                    If dBotRailFt > 0 And dBotRailFt < 2 Then
                        dBotRailFt = 2
                    End If
                    dBotRailExtCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
                    dBotRailExtCharge = dBotRailExtCharge * dBotRailFt
                    dBotRailExtCharge = SharedLibrary.MathHelpers.Round(dBotRailExtCharge, 1)
                End If
            End If
        End If

        'Glass
        If Not bIsStandardWidth Or bPriceGlass Then
            ' Each glass sub-unit is priced per square foot from its rounded size. A 20 by 30 pane
            ' is 4.17 square feet, and a 12 by 12 pane, at 1 square foot, is charged as 2.
            For Each oGlassSU As AWindow In oGlassList
                dGlazingPrice = 0
                dGlassWidth = SharedLibrary.MathHelpers.Round(oGlassSU.Width, 2)
                dGlassHeight = SharedLibrary.MathHelpers.Round(oGlassSU.Height, 2)
                dGlassSQFT = dGlassWidth * dGlassHeight / 144
                sGlassType = " "
                ' Glass answers containing "H-K", "Insulated" or "Solar" use the HK rate, and
                ' everything else uses SGL, both looked up with "TE" as the second key.
                If sGlass2.Contains("H-K") Or sGlass2.Contains("Insulated") Or sGlass2.Contains("Solar") Then
                    sGlassType = "HK"
                Else
                    sGlassType = "SGL"
                End If
                sGlass = "TE"
                dGlazingPrice = currentWindow.LookupPricingAttr(sGlassType, "186", sGlass, "-", iPriceBookID)
                If dGlassSQFT < 2 Then
                    dGlassSQFT = 2
                End If
                dGlazingPrice = dGlassSQFT * dGlazingPrice
                dGlazingPrice = SharedLibrary.MathHelpers.Round(dGlazingPrice, 1)
                dGlassTotalPrice = dGlassTotalPrice + dGlazingPrice
            Next
        End If

        'Non-standard panel size charges
        If bIsStandardWidth Or bGlazingPricing Then
            ' Non-standard size charges apply only to standard-width or glazing-priced slabs that
            ' are not Oversized and not folding sash. When both height and width are custom, the
            ' combined charge is stored in dNonStdHeightCharge. The remodel pricing exception
            ' suppresses all three charges.
            If sSashMaterial = "Wood" And sSize2 <> "Oversized" And Not bIsFoldingSash Then
                If bCustomHeight And bCustomWidth And Not bIsRemodbyCustomSizeForPricingException Then
                    dNonStdHeightCharge = DataAccess.LookupPricingAttr("XD Panel Non-Std Both NGI 2017", "0", sPriceLink, "", iPriceBookID)
                ElseIf bCustomWidth And Not bIsRemodbyCustomSizeForPricingException Then
                    dNonStdWidthCharge = DataAccess.LookupPricingAttr("XD Panel Non-Std Width NGI 2017", "0", sPriceLink, "", iPriceBookID)
                ElseIf bCustomHeight And Not bIsRemodbyCustomSizeForPricingException Then
                    dNonStdHeightCharge = DataAccess.LookupPricingAttr("XD Panel Non-Std Height NGI 2017", "0", sPriceLink, "", iPriceBookID)
                End If
            ElseIf sSashMaterial = "Extruded" And sSize2 <> "Oversized" And Not bIsFoldingSash Then
                ' Extruded non-standard charges are keyed by sash material. Insulated glass uses
                ' its own tables, while single-glazed tables also take the glass answer as a
                ' second key.
                If bIsInsulatedGlass Then
                    If bCustomHeight And bCustomWidth And Not bIsRemodbyCustomSizeForPricingException Then
                        dNonStdHeightCharge = DataAccess.LookupPricingAttr("XD Panel Non-Std Both INS 2017", "0", sSashMaterial, "", iPriceBookID)
                    ElseIf bCustomWidth And Not bIsRemodbyCustomSizeForPricingException Then
                        dNonStdWidthCharge = DataAccess.LookupPricingAttr("XD Panel Non-Std Width INS 2017", "0", sSashMaterial, "", iPriceBookID)
                    ElseIf bCustomHeight And Not bIsRemodbyCustomSizeForPricingException Then
                        dNonStdHeightCharge = DataAccess.LookupPricingAttr("XD Panel Non-Std Height INS 2017", "0", sSashMaterial, "", iPriceBookID)
                    End If
                ElseIf bCustomHeight And bCustomWidth And Not bIsRemodbyCustomSizeForPricingException Then
                    dNonStdHeightCharge = DataAccess.LookupPricingAttr("XD Panel Non-Std Both SGL 2017", "0", sSashMaterial, sGlass2, iPriceBookID)
                ElseIf bCustomWidth And Not bIsRemodbyCustomSizeForPricingException Then
                    dNonStdWidthCharge = DataAccess.LookupPricingAttr("XD Panel Non-Std Width SGL 2017", "0", sSashMaterial, sGlass2, iPriceBookID)
                ElseIf bCustomHeight And Not bIsRemodbyCustomSizeForPricingException Then
                    dNonStdHeightCharge = DataAccess.LookupPricingAttr("XD Panel Non-Std Height SGL 2017", "0", sSashMaterial, sGlass2, iPriceBookID)
                End If
            End If
        End If

        bUseSpecialConfiguration = False
        ' A custom lock rail location adds a location change charge: a 175 charge for
        ' non-Craftsman Wood, and a 176 charge for Extruded, split by insulated or single glass.
        ' Wood "Craftsman" models get none.
        If bCustomLockRailLocation Then
            If sSashMaterial = "Wood" And sModel <> "Craftsman" Then
                sPart = "CrossRailLocationChanged"
                dRailLocChngCharge = currentWindow.LookupPricingAttr(sPart, "175", "-", "-", iPriceBookID)
            ElseIf sSashMaterial = "Extruded" Then
                If bIsInsulatedGlass Then
                    sPart = "CrossRailLocationChangedIns"
                Else
                    sPart = "CrossRailLocationChangedSgl"
                End If
                dRailLocChngCharge = currentWindow.LookupPricingAttr(sPart, "176", "-", "-", iPriceBookID)
            End If
        End If

        'Compare custom charges against the special configuration price
        If bIsCustomPricing Then
            ' Only parts that changed or carry a positive charge are summed, plus the location and
            ' non-standard charges. A sum of 320 against a special configuration price of 250
            ' switches to the flat 250 and zeroes every component. A sum of 200 keeps the
            ' components and zeroes the special configuration price.
            dCustomTotal = 0
            If bChangeBottomRail Or dBotRailCharge > 0 Or dBotRailExtCharge > 0 Or dBotRailStdCharge > 0 Then
                dCustomTotal = dCustomTotal + dBotRailCharge + dBotRailExtCharge + dBotRailStdCharge
            End If
            If bChangeLeftStile Or dLStileCharge > 0 Or dLStileExtCharge > 0 Or dLStileStdCharge > 0 Then
                dCustomTotal = dCustomTotal + dLStileCharge + dLStileExtCharge + dLStileStdCharge
            End If
            If bChangeRightStile Or dRStileCharge > 0 Or dRStileExtCharge > 0 Or dRStileStdCharge > 0 Then
                dCustomTotal = dCustomTotal + dRStileCharge + dRStileExtCharge + dRStileStdCharge
            End If
            If bChangeTopRail Or dTopRailCharge > 0 Or dTopRailExtCharge > 0 Or dTopRailStdCharge > 0 Then
                dCustomTotal = dCustomTotal + dTopRailCharge + dTopRailExtCharge + dTopRailStdCharge
            End If
            If bCustomLockRailLocation Then
                dCustomTotal = dCustomTotal + dRailLocChngCharge
            End If
            dCustomTotal = dCustomTotal + dNonStdWidthCharge + dNonStdHeightCharge
            If dCustomTotal > dSpecialConfigPrice Then
                bUseSpecialConfiguration = True
                If bUseSpecialConfiguration Then
                    dNonStdWidthCharge = 0
                    dNonStdHeightCharge = 0
                    dRailLocChngCharge = 0
                    dTopRailCharge = 0
                    dTopRailExtCharge = 0
                    dTopRailStdCharge = 0
                    dRStileCharge = 0
                    dRStileExtCharge = 0
                    dRStileStdCharge = 0
                    dLStileCharge = 0
                    dLStileExtCharge = 0
                    dLStileStdCharge = 0
                    dBotRailCharge = 0
                    dBotRailExtCharge = 0
                    dBotRailStdCharge = 0
                End If
            Else
                dSpecialConfigPrice = 0
            End If
        End If

        ' With a sash-panel price, the slab base, perimeter, glass, panel and intermediate charges
        ' are zeroed because dSashPanelsPrice replaces them. Rail and stile charges remain for the
        ' formulas that still add them.
        If bGlazingPricing Then
            dPFStilesCharge = 0
            dPFStilesExtCharge = 0
            dStdSlabPrice = 0
            dGlassTotalPrice = 0
            dPanelTotalPrice = 0
            dIntRail1 = 0
            dIntRail2 = 0
        End If

        'Folding sash
        If bIsFoldingSash And Not bIsFoldingSashPricedAsDoor Then
            ' Folding sash not priced as doors use their own formulas, which never add glass,
            ' perimeter or slab base charges, and never add the non-standard size charges.
            If sSashMaterial <> "Extruded" Then
                If bUseSpecialConfiguration Then
                    If bGlazingPricing Then
                        dTotalPrice = dSashPanelsPrice + dSpecialConfigPrice
                    ElseIf Not bGlazingPricing Then
                        dTotalPrice = dTopRailCharge + dBotRailCharge + dLStileCharge + dRStileCharge + dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice +
                            dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder + dSpecialConfigPrice
                        ' In the special-configuration component sum, a total of 245 or less is
                        ' replaced by the standard slab price plus the special configuration
                        ' price. A total of 200 therefore becomes dStdSlabPrice +
                        ' dSpecialConfigPrice.
                        If dTotalPrice <= 245 Then
                            dTotalPrice = dStdSlabPrice + dSpecialConfigPrice
                        End If
                    End If
                ElseIf Not bUseSpecialConfiguration Then
                    If bGlazingPricing Then
                        dTotalPrice = dTopRailCharge + dBotRailCharge + dLStileCharge + dRStileCharge + dRailLocChngCharge + dOversizedSpacerCharge +
                            dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder + dSashPanelsPrice
                    Else
                        dTotalPrice = dTopRailCharge + dBotRailCharge + dLStileCharge + dRStileCharge + dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice +
                            dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder
                    End If
                End If
            ElseIf sSashMaterial = "Extruded" Then
                If bGlazingPricing Then
                    If bUseSpecialConfiguration Then
                        dTotalPrice = dSashPanelsPrice + dSpecialConfigPrice
                    ElseIf Not bUseSpecialConfiguration Then
                        dTotalPrice = dTopRailCharge + dTopRailStdCharge + dBotRailCharge + dBotRailStdCharge + dLStileCharge + dLStileStdCharge + dRStileCharge + dRStileStdCharge +
                            dIntRail2 + dPanelTotalPrice + dIntRail1 + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder + dSashPanelsPrice
                        ' This fallback also applies without special configuration. A component
                        ' total of 245 or less is replaced by the standard slab price plus
                        ' dSpecialConfigPrice, which keeps its looked-up value unless custom
                        ' pricing cleared it.
                        If dTotalPrice <= 245 Then
                            dTotalPrice = dStdSlabPrice + dSpecialConfigPrice
                        End If
                    End If
                ElseIf bUseSpecialConfiguration Then
                    If bGlazingPricing Then
                        dTotalPrice = dSashPanelsPrice + dSpecialConfigPrice
                    ElseIf Not bGlazingPricing Then
                        dTotalPrice = dTopRailCharge + dTopRailExtCharge + dBotRailCharge + dBotRailExtCharge + dLStileCharge + dLStileExtCharge + dRStileCharge + dRStileExtCharge +
                            dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder + dSpecialConfigPrice
                        ' For Extruded special configuration without glazing pricing, a total of
                        ' 245 or less falls back to the sash-panel price plus the special
                        ' configuration price.
                        If dTotalPrice <= 245 Then
                            dTotalPrice = dSashPanelsPrice + dSpecialConfigPrice
                        End If
                    End If
                ElseIf Not bUseSpecialConfiguration Then
                    If bGlazingPricing Then
                        dTotalPrice = dTopRailCharge + dTopRailExtCharge + dBotRailCharge + dBotRailExtCharge + dLStileCharge + dLStileExtCharge + dRStileCharge + dRStileExtCharge +
                            dIntRail2 + dPanelTotalPrice + dRailLocChngCharge + dIntRail1 + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder + dSashPanelsPrice
                    Else
                        dTotalPrice = dTopRailCharge + dTopRailExtCharge + dBotRailCharge + dBotRailExtCharge + dLStileCharge + dLStileExtCharge + dRStileCharge + dRStileExtCharge +
                            dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder
                    End If
                End If
            End If
        End If

        'Doors and sash priced as doors
        If Not (bIsFoldingSash And Not bIsFoldingSashPricedAsDoor) Then
            ' The doubled quote makes the compared string 2 1/4". Other thicknesses add the
            ' non-standard size charges inside most formulas. The 2 1/4" formulas leave them out
            ' so they can be added after the thickness multiplier.
            If sPanelThickness <> "2 1/4""" Then
                If sSashMaterial <> "Extruded" Then
                    If bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dSashPanelsPrice + dSpecialConfigPrice
                        ElseIf bUseSpecialConfiguration Then
                            dTotalPrice = dTopRailCharge + dBotRailCharge + dLStileCharge + dRStileCharge + dIntRail2 + dPanelTotalPrice + dIntRail1 + dOversizedSpacerCharge +
                                dRaisedPanelTemplateCharge + dGlassTotalPrice + dPFStilesCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder + dSpecialConfigPrice
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dTopRailCharge + dBotRailCharge + dLStileCharge + dRStileCharge + dIntRail2 + dRailLocChngCharge + dIntRail1 + dOversizedSpacerCharge +
                                dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder + dNonStdWidthCharge + dNonStdHeightCharge + dSashPanelsPrice
                        Else
                            dTotalPrice = dTopRailCharge + dBotRailCharge + dLStileCharge + dRStileCharge + dIntRail2 + dPanelTotalPrice + dRailLocChngCharge + dIntRail1 +
                                dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dGlassTotalPrice + dPFStilesCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder +
                                dNonStdWidthCharge + dNonStdHeightCharge
                        End If
                    End If
                ElseIf sSashMaterial = "Extruded" And bIsStandardWidth Then
                    If bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dSashPanelsPrice + dSpecialConfigPrice
                        Else
                            dTotalPrice = dTopRailStdCharge + dBotRailStdCharge + dLStileStdCharge + dRStileStdCharge + dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice +
                                dGlassTotalPrice + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder +
                                dNonStdWidthCharge + dNonStdHeightCharge + dSpecialConfigPrice
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dTopRailStdCharge + dBotRailStdCharge + dLStileStdCharge + dRStileStdCharge + dRailLocChngCharge + dOversizedSpacerCharge + dFlatPanelAdder +
                                dNonStdWidthCharge + dNonStdHeightCharge + dSashPanelsPrice
                        Else
                            dTotalPrice = dTopRailStdCharge + dBotRailStdCharge + dLStileStdCharge + dRStileStdCharge + dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice +
                                dGlassTotalPrice + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder +
                                dNonStdWidthCharge + dNonStdHeightCharge
                        End If
                    End If
                ElseIf sSashMaterial = "Extruded" And Not bIsStandardWidth Then
                    ' Extruded non-standard "1 Lite Over 1 Panel" or "1 Lite Over Pet Portal" SDLT
                    ' slabs with sizes containing "x9-0" or "x10-0" are forced onto the
                    ' special-configuration formulas. Those formulas use whatever
                    ' dSpecialConfigPrice holds at this point.
                    If sSashMaterial = "Extruded" And (sPanelStyle.Contains("1 Lite Over 1 Panel") Or sPanelStyle.Contains("1 Lite Over Pet Portal")) And (sSize2.Contains("x9-0") Or sSize2.Contains("x10-0")) And sHinging = "SDLT" Then
                        bUseSpecialConfiguration = True
                    End If
                    If bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dSashPanelsPrice + dSpecialConfigPrice
                        Else
                            dTotalPrice = dTopRailCharge + dTopRailExtCharge + dBotRailCharge + dBotRailExtCharge + dLStileCharge + dLStileExtCharge + dRStileCharge + dRStileExtCharge +
                                dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice + dGlassTotalPrice + dPFStilesCharge + dPFStilesExtCharge + dOversizedSpacerCharge +
                                dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder + dNonStdWidthCharge + dNonStdHeightCharge + dSpecialConfigPrice
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dTopRailCharge + dTopRailExtCharge + dBotRailCharge + dBotRailExtCharge + dLStileCharge + dLStileExtCharge + dRStileCharge + dRStileExtCharge +
                                dRailLocChngCharge + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder + dNonStdWidthCharge +
                                dNonStdHeightCharge + dSashPanelsPrice
                        Else
                            dTotalPrice = dTopRailCharge + dTopRailExtCharge + dBotRailCharge + dBotRailExtCharge + dLStileCharge + dLStileExtCharge + dRStileCharge + dRStileExtCharge +
                                dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice + dGlassTotalPrice + dPFStilesCharge + dPFStilesExtCharge + dOversizedSpacerCharge +
                                dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder + dNonStdWidthCharge + dNonStdHeightCharge
                        End If
                    End If
                End If
            ElseIf sPanelThickness = "2 1/4""" Then
                If sSashMaterial <> "Extruded" Then
                    If bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dSashPanelsPrice + dSpecialConfigPrice
                        Else
                            dTotalPrice = dTopRailCharge + dBotRailCharge + dLStileCharge + dRStileCharge + dIntRail2 + dPanelTotalPrice + dRailLocChngCharge + dIntRail1 +
                                dGlassTotalPrice + dPFStilesCharge + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost +
                                dFlatPanelAdder + dSpecialConfigPrice
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dTopRailCharge + dBotRailCharge + dLStileCharge + dRStileCharge + dIntRail2 + dRailLocChngCharge + dOversizedSpacerCharge +
                                dRaisedPanelTemplateCharge + dDecorativeMullionCost + dFlatPanelAdder + dSashPanelsPrice
                        Else
                            dTotalPrice = dTopRailCharge + dBotRailCharge + dLStileCharge + dRStileCharge + dIntRail2 + dPanelTotalPrice + dRailLocChngCharge + dIntRail1 +
                                dGlassTotalPrice + dPFStilesCharge + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder
                        End If
                    End If
                ElseIf sSashMaterial = "Extruded" And bIsStandardWidth Then
                    If bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dSpecialConfigPrice + dSashPanelsPrice
                        Else
                            dTotalPrice = dTopRailStdCharge + dBotRailStdCharge + dLStileStdCharge + dRStileStdCharge + dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice +
                                dGlassTotalPrice + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder + dSpecialConfigPrice
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If Not bGlazingPricing Then
                            dTotalPrice = dTopRailStdCharge + dBotRailStdCharge + dLStileStdCharge + dRStileStdCharge + dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice +
                                dGlassTotalPrice + dOversizedSpacerCharge + dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder
                        Else
                            dTotalPrice = dTopRailStdCharge + dBotRailStdCharge + dLStileStdCharge + dRStileStdCharge + dRailLocChngCharge + dFlatPanelAdder + dSashPanelsPrice
                        End If
                    End If
                ElseIf sSashMaterial = "Extruded" And Not bIsStandardWidth Then
                    If bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dSpecialConfigPrice + dSashPanelsPrice
                        Else
                            dTotalPrice = dTopRailCharge + dTopRailExtCharge + dBotRailCharge + dBotRailExtCharge + dLStileCharge + dLStileExtCharge + dRStileCharge + dRStileExtCharge +
                                dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice + dGlassTotalPrice + dPFStilesCharge + dPFStilesExtCharge + dOversizedSpacerCharge +
                                dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder + dSpecialConfigPrice
                        End If
                    End If
                    ' Kept as a separate If. Special configuration does not change between the two
                    ' tests, so exactly one of the two blocks sets the total.
                    If Not bUseSpecialConfiguration Then
                        If bGlazingPricing Then
                            dTotalPrice = dTopRailCharge + dTopRailExtCharge + dBotRailCharge + dBotRailExtCharge + dLStileCharge + dLStileExtCharge + dRStileCharge + dRStileExtCharge +
                                dRailLocChngCharge + dFlatPanelAdder + dSashPanelsPrice
                        ElseIf Not bGlazingPricing Then
                            dTotalPrice = dTopRailCharge + dTopRailExtCharge + dBotRailCharge + dBotRailExtCharge + dLStileCharge + dLStileExtCharge + dRStileCharge + dRStileExtCharge +
                                dIntRail2 + dRailLocChngCharge + dIntRail1 + dPanelTotalPrice + dGlassTotalPrice + dPFStilesCharge + dPFStilesExtCharge + dOversizedSpacerCharge +
                                dRaisedPanelTemplateCharge + dStdSlabPrice + dDecorativeMullionCost + dFlatPanelAdder
                        End If
                    End If
                End If
            End If
        End If

        ' The 2 1/4" multiplier scales the whole total, folding sash included. A total of 500 at
        ' 1.2 becomes 600, and non-standard charges of 50 are then added unscaled, giving 650,
        ' unless special configuration zeroed them.
        If sPanelThickness = "2 1/4""" Then
            dThicknessMultiplier = DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", sPriceLink, "", iPriceBookID)
            dTotalPrice = dTotalPrice * dThicknessMultiplier
            If Not bUseSpecialConfiguration Then
                dTotalPrice = dTotalPrice + dNonStdHeightCharge + dNonStdWidthCharge
            End If
        End If

        ' A door, or a folding sash priced as a door, whose total is still 0, including after a
        ' zero multiplier, returns 999998 instead. Other folding sash can return 0.
        If Not (bIsFoldingSash And Not bIsFoldingSashPricedAsDoor) AndAlso dTotalPrice = 0 Then
            dTotalPrice = 999998
        End If

        ' The returned price is one more MathHelpers.Round with 1 over a sum of components that
        ' were each rounded on their own.
        dTotalPrice = SharedLibrary.MathHelpers.Round(dTotalPrice, 1)
        Return dTotalPrice

    End Function

End Class

' Maps a pricing rule name to the routine that calculates it for one window, and returns that
' routine's result as a Single. The caller supplies the rule name, the shared VSACommon context
' and the window. The Select Case picks one branch, which checks the window, marks the rule as
' found through the ByRef flag and returns the routine's result. Most branches pass oCommon and
' oWindow straight through. Some fix a string argument so that one routine serves several names,
' and a few ask a CC_RunNew switch which of two routines to run. The dispatch keeps no state of
' its own, so the return value and FunctionFound are its only effects.
Imports System.Math
Imports WeltaRia.VSACommon
Imports WeltaRia.Window
Imports System.Data.SqlClient
Imports WeltaRia.BlindTypes
Imports WeltaRia
Imports ZALDETIA.PatioDoor

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region " CustomValue "

    ' ***************************************************************************
    ' * This function is used to return a single value based on the passed      
    ' * argument conditions. The user can add any functionality that needs to   
    ' * return a single value based on the parameters and current configuration 
    ' * of a passed window.                                                     
    ' ***************************************************************************
    Public Overloads Function CustomValue(ByVal FunctionName As String, ByVal oCommon As VSACommon, ByVal oWindow As WeltaRia.Window, Optional ByRef FunctionFound As Boolean = False) As Single
        ' Dispatches a named pricing rule to the routine that calculates it and returns that
        ' routine's value. The name must match a case label exactly, and under VB's default binary
        ' compare the match is case-sensitive, so a misspelled or differently cased name matches
        ' nothing. When no label matches, or oWindow is Nothing, no branch returns. The function
        ' then yields 0 and leaves FunctionFound at whatever the caller passed in. A caller that
        ' wants to tell a miss from a rule that prices at 0 has to clear FunctionFound before the
        ' call. Every matched branch sets FunctionFound to True before its calculation runs, so a
        ' rule that returns 0 still counts as found. oCommon is never checked here and is handed
        ' on as given. Labels are tested top to bottom and the first match wins, so a second label
        ' with a name already used above would never be reached.
        Select Case FunctionName
            ' Labels are plain string constants, so a rule name matches on its exact characters
            ' and nothing is trimmed. A name with a trailing space, such as "ReturnRadiusFrameAdd
            ' ", reaches no branch and comes back as 0.
            Case "ReturnRadiusFrameAdd"
                ' Every branch repeats this Nothing guard before touching oWindow. A new branch
                ' should keep it, so that a missing window still gives 0 with FunctionFound
                ' unchanged, as every existing rule does.
                If Not oWindow Is Nothing Then
                    ' FunctionFound is Optional and ByRef. When the caller omits it, VB binds the
                    ' parameter to a hidden copy of the default False, so this True is written and
                    ' then lost. Only a caller that passes its own variable sees the flag.
                    FunctionFound = True
                    ' Return leaves the function at once, and a VB Select Case never runs on into
                    ' the next Case. An exception thrown inside the routine is not caught here, so
                    ' it reaches the caller, and a variable passed as FunctionFound already holds
                    ' True by then.
                    Return RadiusFrameAdd(oCommon, oWindow)
                End If
            Case "ReturnRadiusPanelAdd"
                ' The condition reads as Not (oWindow Is Nothing), because Is binds tighter than
                ' Not. The body therefore runs only when a window object was passed.
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return RadiusPanelAdd(oCommon, oWindow)
                End If
            ' The frame, panel and unit radius amounts come from three independent names, and
            ' nothing here adds them together. A caller that needs more than one asks for each
            ' name in a separate call.
            Case "ReturnRadiusUnitAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return RadiusUnitAdd(oCommon, oWindow)
                End If
            ' This rule is separate from ReturnRadiusUnitAdd. Each name reaches only its own
            ' routine.
            Case "ReturnRadiusInSquareOutUnitAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return RadiusInSquareOutUnitAdd(oCommon, oWindow)
                End If
            ' Vent and stationary hardware come as a pair of names, an Add and a Deduct, each with
            ' its own routine. The two results are not netted against each other here.
            Case "ReturnExtraVentHrdwAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ExtraVentHrdwAdd(oCommon, oWindow)
                End If
            ' ExtraStatHrdwDeduct decides whether a deduct comes back negative or as a positive
            ' amount to subtract. This dispatcher passes the value on unchanged, sign included.
            Case "ReturnExtraStatHrdwDeduct"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ExtraStatHrdwDeduct(oCommon, oWindow)
                End If
            ' The screen Add and Deduct names follow the same pairing as the hardware pair above.
            ' Each reaches only its own routine, and the two values are returned separately.
            Case "ReturnExtraVentScreenAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ExtraVentScreenAdd(oCommon, oWindow)
                End If
            Case "ReturnExtraStatScreenDeduct"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ExtraStatScreenDeduct(oCommon, oWindow)
                End If
            ' The word New in this rule name has nothing to do with the CC_RunNew switches further
            ' down. This branch always calls NewScreenPrice and has no alternate path.
            Case "ReturnNewScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return NewScreenPrice(oCommon, oWindow)
                End If
            ' This rule and several others return counts, quantities or lengths rather than money.
            ' Examples are the 90 degree bay counts, StandAloneComponentPartsQuantity,
            ' OtherPartQuantity and ComponentPartLength. They all come back through the same
            ' Single result, so the caller must know from the rule name which kind of value it
            ' gets.
            Case "ReturnNumberVenting90DegreeBay"
                ' A count travels back as a Single. Whole numbers up to 16,777,216 convert
                ' exactly, so a count of 3 arrives as 3.0 and turns back into 3 without loss.
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return NumberVenting90DegreeBay(oCommon, oWindow)
                End If
            ' The venting and stationary bay counts come from two routines, and nothing here adds
            ' them, so a combined total needs two calls.
            Case "ReturnNumberStat90DegreeBay"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return NumberStat90DegreeBay(oCommon, oWindow)
                End If
            Case "ReturnSpecialSqFtChargeKVW"
                ' The result is narrowed to a Single, which keeps about seven significant digits.
                ' An amount such as 12345.678 is held as about 12345.68.
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return SpecialSqFtChargeKVW(oCommon, oWindow)
                End If
            Case "ReturnKVWPocketReplacementChargeUI"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return KVWPocketReplacementChargeUI(oCommon, oWindow)
                End If
            ' The oversized names from here to ReturnOversizedMultiWideTransomPrice each call a
            ' routine named like the label without its Return prefix. None of them consults a
            ' CC_RunNew switch.
            Case "ReturnOversizedGASquareFootCharge"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OversizedGASquareFootCharge(oCommon, oWindow)
                End If
            Case "ReturnOversizedSashKitPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OversizedSashKitPrice(oCommon, oWindow)
                End If
            Case "ReturnOversizedInswingCSBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OversizedInswingCSBasePrice(oCommon, oWindow)
                End If
            ' ReturnOversizedSterlingAdd and ReturnCottageSterlingAdd both end in SterlingAdd, but
            ' they call different routines and share no code here.
            Case "ReturnOversizedSterlingAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OversizedSterlingAdd(oCommon, oWindow)
                End If
            Case "ReturnCottageSterlingAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CottageSterlingAdd(oCommon, oWindow)
                End If
            Case "ReturnOversizedMultiWideTransomPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OversizedMultiWideTransomPrice(oCommon, oWindow)
                End If
            ' Lift slide frame and panel prices are separate names, as the exterior door frame and
            ' panel are further down. Here, though, no switch chooses between an old and a new
            ' routine.
            Case "ReturnLiftSlideFramePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return LiftSlideFramePrice(oCommon, oWindow)
                End If
            Case "ReturnLiftSlidePanelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return LiftSlidePanelPrice(oCommon, oWindow)
                End If
            Case "ReturnFoldingWindowPanelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FoldingWindowPanelPrice(oCommon, oWindow)
                End If
            ' The special raised panel price and the custom stile and rail door price below are
            ' single-routine rules. Each returns exactly what its routine calculates.
            Case "ReturnSpecialRaisedPanelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return SpecialRaisedPanelPrice(oCommon, oWindow)
                End If
            Case "ReturnCustomStileRailDoorPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomStileRailDoorPrice(oCommon, oWindow)
                End If

            ' Each cottage name from here to ReturnOversizedCottageNonStdHeight reaches its own
            ' routine. A cottage total built from the unit base, sash, frame and screen adds is
            ' summed by the caller, because nothing here combines them.
            Case "ReturnCottageStyleAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CottageStyleAdd(oCommon, oWindow)
                End If
            Case "ReturnCottageStyleNonStdSashAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CottageStyleNonStdSashAdd(oCommon, oWindow)
                End If
            Case "ReturnCottageStyleNonStdFrameAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CottageStyleNonStdFrameAdd(oCommon, oWindow)
                End If
            Case "ReturnCottageStyleNonStdScreenAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CottageStyleNonStdScreenAdd(oCommon, oWindow)
                End If
            Case "ReturnCottageSashAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CottageSashAdd(oCommon, oWindow)
                End If
            Case "ReturnCottageUnitBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CottageUnitBasePrice(oCommon, oWindow)
                End If
            Case "ReturnOversizedCottageNonStdWidth"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' VB identifiers are case-insensitive, so the lowercase w in
                    ' OversizedCottageNonStdwidth still binds to the routine whatever its declared
                    ' casing. The Case label above it, by contrast, is a case-sensitive string
                    ' match.
                    Return OversizedCottageNonStdwidth(oCommon, oWindow)
                End If
            Case "ReturnOversizedCottageNonStdHeight"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OversizedCottageNonStdHeight(oCommon, oWindow)
                End If
            ' The wide stile add and the energy performance add below each return one amount from
            ' one routine, with no switch and no fixed argument.
            Case "ReturnWideStileAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return WideStileAdd(oCommon, oWindow)
                End If

            Case "ReturnEnergyPerformanceAdd"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return EnergyPerformanceAdd(oCommon, oWindow)
                End If
            ' This name has no "Return" prefix, unlike most rules here, so callers must pass it
            ' exactly as written.
            Case "BowBayBaseCharge"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return BowBayBaseCharge(oCommon, oWindow)
                End If
            ' Standard bow and standard bay prices are separate names with separate routines.
            ' ReturnStandardBowBayBasePriceByFormula further down is a third, independent path
            ' that these two never fall back to.
            Case "ReturnStandardBowPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return StandardBowPrice(oCommon, oWindow)
                End If
            Case "ReturnStandardBayPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return StandardBayPrice(oCommon, oWindow)
                End If
            ' The head and seat, insulated platform, bracket and sill cover names each return
            ' their own value. The bow or bay base names do not add them, so any total is
            ' assembled by the caller.
            Case "ReturnHeadSeatPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return HeadSeatPrice(oCommon, oWindow)
                End If
            Case "ReturnInsulatedPlatformPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return InsulatedPlatformPrice(oCommon, oWindow)
                End If
            Case "ReturnBowBayBracketPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return BowBayBracketPrice(oCommon, oWindow)
                End If

            Case "ReturnSillCoverPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return SillCoverPrice(oCommon, oWindow)
                End If

            ' This Deduct name returns MagnumBasePriceSingleDeduct as given, sign included. It is
            ' independent of ReturnMagnumBasePriceByFormula further down.
            Case "ReturnMagnumBasePriceSingleDeduct"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MagnumBasePriceSingleDeduct(oCommon, oWindow)
                End If
            Case "ReturnOversizedVinylSLPatioPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OversizedVinylSLPatioPrice(oCommon, oWindow)
                End If
            ' The non-standard size charges are split by name into a table-style rule, a formula
            ' rule and a screen formula rule. A caller chooses which one applies by the name it
            ' sends, and none falls back to another.
            Case "ReturnNonStandardSizeCharge"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return NonStandardSizeCharge(oCommon, oWindow)
                End If
            ' The formula-based charge is a separate rule from ReturnNonStandardSizeCharge. Each
            ' name reaches only its own routine.
            Case "ReturnNonStandardSizeChargeByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return NonStandardSizeChargeByFormula(oCommon, oWindow)
                End If
                'SP-491
            Case "ReturnNonStandardScreenSizeChargeByFormula"
                ' The screen size formula charge shares no routine with ReturnScreenPriceByFormula
                ' or with the size charge above, so changing one does not move the others.
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return NonStandardScreenSizeChargeByFormula(oCommon, oWindow)
                End If
            ' The sliding patio panel charge has no switch. Only the XD panel charge below it has
            ' two possible routines.
            Case "ReturnNonStandardSLPatioPanelCharge"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return NonStandardSLPatioPanelCharge(oCommon, oWindow)
                End If
            Case "ReturnNonStandardXDPanelCharge"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' CC_RunNewXDPanel chooses between two calculations for this one rule name.
                    ' Callers cannot tell which path ran, because both results come back under the
                    ' same name and FunctionFound is already True either way.
                    If CC_RunNewXDPanel(oWindow) = True Then
                        ' Both possible routines receive the same two arguments, so flipping the
                        ' switch changes only which calculation runs, not what it is given.
                        Return NewNonStandardXDPanelCharge(oCommon, oWindow)
                    Else
                        Return NonStandardXDPanelCharge(oCommon, oWindow)
                    End If

                End If
            ' BasePriceByFormula runs here with no switch. CC_RunNewCSBase is consulted only by
            ' the casement formula name and the VistaLuxe base name.
            Case "ReturnBasePriceByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return BasePriceByFormula(oCommon, oWindow)
                End If
            ' All five CGIMyQ rule names go through CGIMyQPricing. The third argument ("Base",
            ' "Jambs", "Boring", "MixedColors" or "Casing") is the only difference between them.
            Case "ReturnCGIMyQBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The literal "Base" is the only thing telling CGIMyQPricing which part to
                    ' price. A sixth CGIMyQ part would need its own Case and a string
                    ' CGIMyQPricing recognizes.
                    Return CGIMyQPricing(oCommon, oWindow, "Base")
                End If
            Case "ReturnCGIMyQJambs"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CGIMyQPricing(oCommon, oWindow, "Jambs")
                End If
            Case "ReturnCGIMyQBoring"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CGIMyQPricing(oCommon, oWindow, "Boring")
                End If
            Case "ReturnCGIMyQMixedColors"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CGIMyQPricing(oCommon, oWindow, "MixedColors")
                End If
            Case "ReturnCGIMyQCasing"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CGIMyQPricing(oCommon, oWindow, "Casing")
                End If
            Case "ReturnCasementBasePriceByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' When CC_RunNewCSBase is True, the price book ID is looked up from the
                    ' window's LibraryObject and the newer base price routine runs. The ID is
                    ' fetched only on this path. The same flag and routine also serve
                    ' ReturnVistaLuxeBasePrice, so a change to either the flag or
                    ' Pricing_NewCSBasePrice moves the price of both rule names.
                    If CC_RunNewCSBase(oWindow) = True Then
                        ' GetPriceBookID receives oWindow.LibraryObject as it stands. Only oWindow
                        ' itself is guarded in this method, so LibraryObject has to be in a state
                        ' GetPriceBookID can use.
                        Dim priceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
                        ' priceBookID is a local scoped to this If block. That is why the same
                        ' name can be declared again in the VistaLuxe and multi-wide branches
                        ' without conflict.
                        Return Pricing_NewCSBasePrice(oCommon, oWindow, priceBookID)
                    Else
                        ' The older casement routine takes only oCommon and oWindow, so no price
                        ' book ID reaches it from here.
                        Return CasementBasePriceByFormula(oCommon, oWindow)
                    End If

                End If
            ' The Magnum formula base price has no CC_RunNewCSBase switch and always runs
            ' MagnumBasePriceByFormula.
            Case "ReturnMagnumBasePriceByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MagnumBasePriceByFormula(oCommon, oWindow)
                End If
            Case "ReturnStandardBowBayBasePriceByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return StandardBowBayBasePriceByFormula(oCommon, oWindow)
                End If
            Case "ReturnScreenPriceByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ScreenPriceByFormula(oCommon, oWindow)
                End If
            ' This name has no "Return" prefix, so callers must pass it exactly as written. This
            ' branch also differs from the rest: it hands the window's ParentWindowset to the
            ' calculation in place of oCommon. It adds a price book ID read from
            ' oWindow.LibraryObject on every call and a fixed False as the last argument.
            Case "MultiWideCasementPricingByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim priceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
                    ' The last argument is fixed at False, so no rule name in this method reaches
                    ' Pricing_GetMultWideCasementPricingByFormula with True.
                    Return Pricing_GetMultWideCasementPricingByFormula(oWindow.ParentWindowset, oWindow, priceBookID, False)
                End If

            ' The DH product formula base price has no switch and calls its routine directly.
            Case "ReturnDHProductBasePriceByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return DHProductBasePriceByFormula(oCommon, oWindow)
                End If
            ' ReturnBasePrice and ReturnBasePriceByFormula are separate rules with separate
            ' routines. One does not fall back to the other.
            Case "ReturnBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return BasePrice(oCommon, oWindow)
                End If
            ' Sash-only and frame-only prices are separate names and are not derived from
            ' ReturnBasePrice here. A change to BasePrice therefore does not reach them through
            ' this method.
            Case "ReturnSashOnlyPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return SashOnlyPrice(oCommon, oWindow)
                End If
            Case "ReturnFrameOnlyPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FrameOnlyPrice(oCommon, oWindow)
                End If
            ' The tilt turn base price and shape price come from two names. Any combined figure is
            ' the sum of two calls made by the caller.
            Case "ReturnUltraTiltTurnBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return UltraTiltTurnBasePrice(oCommon, oWindow)
                End If
            Case "ReturnUltraTiltTurnShapePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return UltraTiltTurnShapePrice(oCommon, oWindow)
                End If
            Case "ReturnVivanteWoodPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return VivanteWoodPrice(oCommon, oWindow)
                End If
            ' The glass and hardware rule names omit "Price", but the routines they call carry it.
            Case "ReturnVivanteGlass"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return VivanteGlassPrice(oCommon, oWindow)
                End If
            Case "ReturnVivanteHardware"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return VivanteHardwarePrice(oCommon, oWindow)
                End If
            ' Despite its general name, this rule runs the Vivante finish calculation. No other
            ' branch prices finish for windows.
            Case "ReturnFinishPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return VivanteFinishPrice(oCommon, oWindow)
                End If
            ' ReturnVivanteLabor calls VivanteLabor, which has no Price suffix, unlike the wood,
            ' glass, hardware and finish routines in this group.
            Case "ReturnVivanteLabor"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return VivanteLabor(oCommon, oWindow)
                End If
            ' The architectural detail names spell the word differently (Archit, Architect,
            ' Architectural) and use both Addon and Add. Each label must be sent exactly as
            ' written, so a caller cannot build these names from a single pattern.
            Case "ReturnCustomExtStickArchitDetailAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomExtStickArchitDetailAddonPrice(oCommon, oWindow)
                End If
            Case "ReturnCustGlazingBeadArchitectDetailListAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustGlazingBeadArchitectDetailListAddonPrice(oCommon, oWindow)
                End If
            Case "ReturnCustIntStopsArchitectDetailListAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustIntStopsArchitectDetailListAddonPrice(oCommon, oWindow)
                End If
            Case "ReturnCustIntMullArchitecturalDetailListAddPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustIntMullArchitecturalDetailListAddPrice(oCommon, oWindow)
                End If

            ' The astragal architectural detail name is separate from the astragal only, species
            ' and finish names further down, and it calls its own routine.
            Case "ReturnCustomAstragalArchitecturalDetailPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomAstragalArchitecturalDetailPrice(oCommon, oWindow)
                End If
            Case "ReturnVistaLuxeBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' This shares the new base price path with ReturnCasementBasePriceByFormula.
                    ' Only the fallback, VistaLuxeBasePrice, is specific to this name.
                    If CC_RunNewCSBase(oWindow) = True Then
                        Dim priceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
                        Return Pricing_NewCSBasePrice(oCommon, oWindow, priceBookID)
                    Else
                        Return VistaLuxeBasePrice(oCommon, oWindow)
                    End If
                End If
            Case "ReturnVistaLuxeXDPanelPrice"
                If Not oWindow Is Nothing Then

                    FunctionFound = True
                    ' With CC_RunNewXDPanel True, this returns the same calculation as
                    ' ReturnExteriorDoorPanelPrice. Only the fallback is specific to VistaLuxe.
                    If CC_RunNewXDPanel(oWindow) = True Then
                        Return NewExteriorDoorPanelPrice(oCommon, oWindow)
                    Else
                        Return VistaLuxeXDPanelPrice(oCommon, oWindow)
                    End If
                End If
            Case "ReturnVistaLuxeXDFramePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' With CC_RunNewXDFrame True, this shares NewExteriorDoorFramePrice with
                    ' ReturnExteriorDoorFramePrice. Only the fallback differs.
                    If CC_RunNewXDFrame(oWindow) = True Then
                        Return NewExteriorDoorFramePrice(oCommon, oWindow)
                    Else
                        Return VistaLuxeXDFramePrice(oCommon, oWindow)
                    End If

                End If
            Case "ReturnVistaLuxeCornerBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The corner base price has no CC_RunNewCSBase switch, unlike
                    ' ReturnVistaLuxeBasePrice, so it always runs VistaLuxeCornerBasePrice.
                    Return VistaLuxeCornerBasePrice(oCommon, oWindow)
                End If
            Case "ReturnForgentBasePriceByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The two Forgent rule names run the same routine. They differ only in the
                    ' string passed as its third argument: "sPrice" here and "spdImpact" for the
                    ' impact rule.
                    Dim sPrice As String = "sPrice"
                    Return ForgentBasePriceByFormula(oCommon, oWindow, sPrice)
                End If
            Case "ReturnForgentBasePriceByFormulaImpact"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' A third Forgent variant would need its own Case with a string that
                    ' ForgentBasePriceByFormula handles. This method passes no other value for
                    ' that argument.
                    Dim sPrice As String = "spdImpact"
                    Return ForgentBasePriceByFormula(oCommon, oWindow, sPrice)
                End If
            Case "ReturnExteriorDoorFramePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' This is the same CC_RunNewXDFrame switch as ReturnVistaLuxeXDFramePrice, and
                    ' both names reach NewExteriorDoorFramePrice on the new path.
                    If CC_RunNewXDFrame(oWindow) = True Then
                        Return NewExteriorDoorFramePrice(oCommon, oWindow)
                    Else
                        Return ExteriorDoorFramePrice(oCommon, oWindow)
                    End If
                End If
            ' This deduct has no CC_RunNewXDFrame switch. It runs ExteriorDoorFrameOnlyDeduct
            ' whichever frame price path the frame rule takes.
            Case "ReturnExteriorDoorFrameOnlyDeduct"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ExteriorDoorFrameOnlyDeduct(oCommon, oWindow)
                End If
            Case "ReturnExteriorDoorPanelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' This is the same CC_RunNewXDPanel switch as ReturnVistaLuxeXDPanelPrice, and
                    ' both names reach NewExteriorDoorPanelPrice on the new path.
                    If CC_RunNewXDPanel(oWindow) = True Then
                        Return NewExteriorDoorPanelPrice(oCommon, oWindow)
                    Else
                        Return ExteriorDoorPanelPrice(oCommon, oWindow)
                    End If
                End If
            ' The fiberglass door base price has a table-style name and a formula name. Neither
            ' consults a switch, so the caller chooses between them by the name it sends.
            Case "ReturnFiberglassDoorBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FiberglassDoorBasePrice(oCommon, oWindow)
                End If
            Case "ReturnFiberglassDoorBasePriceByFormula"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FiberglassDoorBasePriceByFormula(oCommon, oWindow)
                End If
            ' The panel package price and the flat panel price are separate rules, and neither is
            ' tied to the exterior door panel switch above.
            Case "ReturnPanelPackagePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return PanelPackagePrice(oCommon, oWindow)
                End If
            Case "ReturnFlatPanelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FlatPanelPrice(oCommon, oWindow)
                End If
            ' The vinyl drip cap and vinyl basement unit prices each call one routine with the
            ' window as given.
            Case "ReturnVinylDripCapPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return VinylDripCapPrice(oCommon, oWindow)
                End If
            Case "ReturnVinylBasementUnitPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return VinylBasementUnitPrice(oCommon, oWindow)
                End If
            ' An astragal's base, species and finish amounts come from three names, one value per
            ' call, and nothing here adds them together.
            Case "ReturnAstragalOnlyPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return AstragalOnlyPrice(oCommon, oWindow)
                End If
            Case "ReturnAstragalSpeciesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return AstragalSpeciesPrice(oCommon, oWindow)
                End If
            Case "ReturnAstragalFinishPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return AstragalFinishPrice(oCommon, oWindow)
                End If
            ' CC_RunNewXDPanel does not switch this oversized door panel price, unlike the
            ' exterior door panel names, so OversizedDoorPanelPrice always runs.
            Case "ReturnOversizedDoorPanelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OversizedDoorPanelPrice(oCommon, oWindow)
                End If
            ' The stile and rail prices for the three-wide base, the multi-slide panel and the
            ' transom are three independent names with three routines.
            Case "ReturnGardenAire3WideBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return GardenAire3WideBasePrice(oCommon, oWindow)
                End If
            Case "ReturnGardenAireStileRailPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return GardenAireStileRailPrice(oCommon, oWindow)
                End If
            Case "ReturnMultiSlideStileRailPanelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MultiSlideStileRailPanelPrice(oCommon, oWindow)
                End If
            Case "ReturnTransomStileRailPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return TransomStileRailPrice(oCommon, oWindow)
                End If
            ' The ComponentParts names from here each price one piece through their own routine.
            ' None of them applies MinimumComponentPartsPrice, which is a separate name further
            ' down, so any minimum is a separate value for the caller.
            Case "ReturnComponentPartsHardwarePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsHardwarePrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsWeatherstripPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsWeatherstripPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsGlazingBeadPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsGlazingBeadPrice(oCommon, oWindow)
                End If
            ' GlazingBead and GlazingBeadNonVinyl are two names with two routines. The NonVinyl
            ' suffix is part of the exact match.
            Case "ReturnComponentPartsGlazingBeadNonVinylPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsGlazingBeadNonVinylPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsBackbevelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsBackbevelPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsLinealBulkPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsLinealBulkPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsFrameComponentsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsFrameComponentsPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsSashComponentsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsSashComponentsPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsNonVinylPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsNonVinylPrice(oCommon, oWindow)
                End If
            Case "ReturnStandAloneComponentPartsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return StandAloneComponentPartsPrice(oCommon, oWindow)
                End If
            ' The "FromCost" rule is separate from ReturnStandAloneComponentPartsPrice above. Each
            ' name reaches only its own routine.
            Case "ReturnStandAloneComponentPartsPriceFromCost"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return StandAloneComponentPartsPriceFromCost(oCommon, oWindow)
                End If
            Case "ReturnCustomPaintColorAddon"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomPaintColorAddon(oCommon, oWindow)
                End If
            ' The operator kit price has its own routine and does not depend on the hardware price
            ' name above.
            Case "ReturnComponentPartsEvoOperatorKitPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsEvoOperatorKitPrice(oCommon, oWindow)
                End If
            Case "ReturnStandAloneComponentPartsQuantity"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return StandAloneComponentPartsQuantity(oCommon, oWindow)
                End If
            ' The ten complementary part slots share one routine. The number in the rule name
            ' selects the "PartN Price" string that is passed on; for example,
            ' ReturnStandAloneComplementaryPartsPrice7 passes "Part7 Price". A new slot needs both
            ' a new case here and a matching string.
            Case "ReturnStandAloneComplementaryPartsPrice1"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part1 Price"
                    ' sJoin only carries the literal into the call.
                    ' StandAloneComplementaryPartsPrice decides how "Part1 Price" is used.
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            Case "ReturnStandAloneComplementaryPartsPrice2"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part2 Price"
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            Case "ReturnStandAloneComplementaryPartsPrice3"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part3 Price"
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            Case "ReturnStandAloneComplementaryPartsPrice4"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part4 Price"
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            Case "ReturnStandAloneComplementaryPartsPrice5"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part5 Price"
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            Case "ReturnStandAloneComplementaryPartsPrice6"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part6 Price"
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            Case "ReturnStandAloneComplementaryPartsPrice7"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part7 Price"
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            Case "ReturnStandAloneComplementaryPartsPrice8"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part8 Price"
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            Case "ReturnStandAloneComplementaryPartsPrice9"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part9 Price"
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            Case "ReturnStandAloneComplementaryPartsPrice10"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sJoin As String = "Part10 Price"
                    ' Slot 10 is the highest one listed and slot numbering starts at 1. A name
                    ' such as ReturnStandAloneComplementaryPartsPrice11 therefore reaches no
                    ' branch and comes back as 0.
                    Return StandAloneComplementaryPartsPrice(oCommon, oWindow, sJoin)
                End If
            ' The by-cost slots pass the same "PartN Price" strings as the price slots above. Only
            ' the routine called differs, so slot 3 by cost and slot 3 by price read the same
            ' named entry through different calculations.
            Case "ReturnStandAloneComplementaryPartsPriceByCost1"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part1 Price"
                    ' The local is named sCost, but it holds the "Part1 Price" text, not a cost
                    ' column name.
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            Case "ReturnStandAloneComplementaryPartsPriceByCost2"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part2 Price"
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            Case "ReturnStandAloneComplementaryPartsPriceByCost3"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part3 Price"
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            Case "ReturnStandAloneComplementaryPartsPriceByCost4"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part4 Price"
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            Case "ReturnStandAloneComplementaryPartsPriceByCost5"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part5 Price"
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            Case "ReturnStandAloneComplementaryPartsPriceByCost6"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part6 Price"
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            Case "ReturnStandAloneComplementaryPartsPriceByCost7"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part7 Price"
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            Case "ReturnStandAloneComplementaryPartsPriceByCost8"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part8 Price"
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            Case "ReturnStandAloneComplementaryPartsPriceByCost9"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part9 Price"
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            Case "ReturnStandAloneComplementaryPartsPriceByCost10"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sCost As String = "Part10 Price"
                    ' Slot 10 by cost also ends the by-cost range. An eleventh slot needs a new
                    ' Case in both groups if the price and cost slots are to stay matched.
                    Return StandAloneComplementaryPartsPriceByCost(oCommon, oWindow, sCost)
                End If
            ' The key-alike handle set price and the wood part price below each call one routine
            ' with no fixed argument.
            Case "ReturnDoorHandleSetKeyAlikePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return DoorHandleSetKeyAlikePrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsWoodPartPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsWoodPartPrice(oCommon, oWindow)
                End If
            ' This rule calls CustomPanelStyleAddon, whose name does not follow the rule name.
            Case "ReturnCustomPanelStyleAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomPanelStyleAddon(oCommon, oWindow)
                End If
            Case "ReturnVinyl4500SeriesBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return Vinyl4500SeriesBasePrice(oCommon, oWindow)
                End If
            Case "ReturnUltraDoorJambExtensionPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return UltraDoorJambExtensionPrice(oCommon, oWindow)
                End If
            Case "ReturnMinimumComponentPartsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' This minimum comes back as a value of its own. The method never compares it
                    ' with the other component part results, so any use as a floor is left to the
                    ' caller.
                    Return MinimumComponentPartsPrice(oCommon, oWindow)
                End If
            ' This name and ReturnComponentPartLength1 both pass "Length1" to ComponentPartLength,
            ' so they always return the same value.
            Case "ReturnComponentPartLength"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sLengthName As Object = "Length1"
                    Return ComponentPartLength(oCommon, oWindow, "Length1")
                End If
            Case "ReturnComponentPartLength1"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sLengthName As Object = "Length1"
                    Return ComponentPartLength(oCommon, oWindow, "Length1")
                End If
            Case "ReturnComponentPartLength2"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sLengthName As Object = "Length2"
                    ' Length2 and Length2UD are different keys, so ReturnComponentPartLength2 and
                    ' ReturnComponentPartLength2UD can return different values for the same
                    ' window.
                    Return ComponentPartLength(oCommon, oWindow, "Length2")
                End If

            Case "ReturnComponentPartLength2UD"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sLengthName As Object = "Length2UD"
                    Return ComponentPartLength(oCommon, oWindow, "Length2UD")
                End If

            Case "ReturnComponentPartLength3"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sLengthName As Object = "Length3"
                    ' Length3 is the highest numbered key passed here, and a fourth length would
                    ' need its own Case. Like the other lengths, the result is a measure, not
                    ' money.
                    Return ComponentPartLength(oCommon, oWindow, "Length3")
                End If
            Case "ReturnOtherPartQuantity"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OtherPartQuantity(oCommon, oWindow)
                End If
            ' ReturnComponentPartsFinishPrice is not ReturnFinishPrice. That name reaches
            ' VivanteFinishPrice, while this one reaches ComponentPartsFinishPrice.
            Case "ReturnComponentPartsFinishPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsFinishPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsSpeciesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsSpeciesPrice(oCommon, oWindow)
                End If
            ' The NoFJ, kerf jamb and backband applied prices are independent add-ons, and each
            ' name calls only its own routine.
            Case "ReturnComponentPartsNoFJPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsNoFJPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsKerfJambPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsKerfJambPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsBackbandAppliedPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsBackbandAppliedPrice(oCommon, oWindow)
                End If
            ' ComponentPartsWoodpartBackbevelPrice is a different routine from
            ' ComponentPartsBackbevelPrice above, and each is reached only by its own name.
            Case "ReturnComponentPartsWoodpartBackbevelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsWoodpartBackbevelPrice(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsRadiusPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsRadiusPrice(oCommon, oWindow)
                End If
            ' The rule name and the routine name differ here. This rule calls
            ' WoodpartCustomSpeciesAddon, and ReturnComponentPartCustomProfilePrice calls
            ' WoodpartCustomProfileAddon.
            Case "ReturnComponentPartCustomSpeciesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return WoodpartCustomSpeciesAddon(oCommon, oWindow)
                End If

            Case "ReturnComponentPartCustomProfilePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return WoodpartCustomProfileAddon(oCommon, oWindow)
                End If
            Case "ReturnComponentPartsXJMBPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsXJMBPrice(oCommon, oWindow)
                End If
            ' The component parts non-standard size price is separate from
            ' ReturnNonStandardSizeCharge and its formula variants. The two families share no
            ' routine here.
            Case "ReturnComponentPartsNonStdSizePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComponentPartsNonStdSizePrice(oCommon, oWindow)
                End If
            ' This rule calls OtherComponentAddon, whose name does not follow the rule name.
            Case "ReturnOtherComponentAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OtherComponentAddon(oCommon, oWindow)
                End If
            ' This rule calls WoodpartRadiusListAddon, whose name does not follow the rule name.
            Case "ReturnWoodpartRadiusListAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return WoodpartRadiusListAddon(oCommon, oWindow)
                End If
            ' The three stand-alone screen rules share one routine and differ only in the column
            ' name passed. The values are "Screen Price", "Anodized Screen Price" and "Ultra
            ' Screen Price".
            Case "ReturnStandAloneScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sScreenColumnName As String = "Screen Price"
                    ' The column name is fixed per rule, so a caller cannot choose a column by
                    ' passing it in. A new screen column needs its own Case and literal.
                    Return StandAloneScreenPrice(oCommon, oWindow, sScreenColumnName)
                End If
            Case "ReturnStandAloneAnodizedScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sScreenColumnName As String = "Anodized Screen Price"
                    Return StandAloneScreenPrice(oCommon, oWindow, sScreenColumnName)
                End If
            Case "ReturnStandAloneUltraScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sScreenColumnName As String = "Ultra Screen Price"
                    Return StandAloneScreenPrice(oCommon, oWindow, sScreenColumnName)
                End If
            ' The panel insert rule passes the plain column name "Price" to its own routine.
            Case "ReturnStandAlonePanelInsert"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim sScreenColumnName As String = "Price"
                    ' This is a new local that reuses the name sScreenColumnName. Here it carries
                    ' "Price" for the panel insert routine, not a screen column.
                    Return StandAlonePanelInsertPrice(oCommon, oWindow, sScreenColumnName)
                End If
            ' This rule and the insert bead rule below call routines named ...Addon without the
            ' "Price" suffix the rule names carry.
            Case "ReturnCustomWoodInsertAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomWoodInsertAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomInsertBeadAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomInsertBeadAddon(oCommon, oWindow)
                End If
            ' This is the last label. Any name not listed above falls past it and leaves the
            ' function with 0.
            Case "ReturnPivotDoorBasePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The 0 for unmatched names comes from VB returning the default value of
                    ' Single when control reaches End Function without a Return.
                    Return PivotDoorBasePrice(oCommon, oWindow)
                End If

        End Select
    End Function

#End Region


End Class

' Sets a "Hardware" price modification on each window whose door hardware answer is one of 22
' fixed values, or whose hardware color answer is "Guts Only". The question must be visible,
' custom conditions IsLooseSash and IsSlidingDoor must hold, and IsVinyl must not. For each window
' index the method pairs the window info, grille info and price-mod container that share that
' index, finds the window set holding the window, then runs a chain of 23 alternatives. Each
' alternative is tried only while all earlier ones have failed. The three custom conditions are
' computed at most once per window and cached on the window info through its CFNotSet_ flags, so
' later alternatives reuse them. On a match, DataAccess.LookupPricingAttr supplies a price keyed
' by the door hardware answer and price book; it is stored in the container and logged with
' AddPricingHistory, and on no match the container is left untouched.
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

    ''' <summary>
    ''' Preconditions: lWinInfos, lGaInfos and Me.m_lUnitPriceMods need at least iWindowCount
    ''' entries, and lWsInfos needs at least iWindowsetCount, because each is indexed directly by a
    ''' loop counter. A short array throws IndexOutOfRangeException and ends the pass for all
    ''' remaining windows. With iWindowCount of zero or less, the outer loop never runs and nothing
    ''' is priced or logged. Nothing is returned; the results are the price mods written to each
    ''' window's container, the pricing history entries and the custom-condition values cached on
    ''' each window info.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S108(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, oWrap As AVSAWrapping, wrapProps As WrapInfo_PB8, lWsInfos() As WindowSetInfo_PB8, _
                                   lMullInfos() As MullInfo_PB8, lWinInfos() As WindowInfo_PB8, lGaInfos() As GrilleAppInfo_PB8, _
                                   lGlassInfos()() As GlassInfo_PB8, lSlabInfos()() As SlabInfo_PB8, lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Holds the price returned by the lookup for the current window; it is assigned only
        ' inside the action set, so it is read only after a successful match.
        Dim dLocalModTemp As Single
        ' Value reported to the pricing history as the outcome; it always equals dLocalModTemp
        ' because the single action assigns the looked-up price straight across.
        Dim dFinal As Single
        Dim oGa As GrilleAppInfo_PB8
        ' First answer key for the pricing lookup, taken from the door hardware answer whenever
        ' the chain succeeds.
        Dim sAns As String
        ' Second and third answer keys for the lookup, reset to String.Empty for every matching
        ' window.
        Dim sAns2 As String
        Dim sAns3 As String
        ' Running result of the condition chain; each "If Not" guard below means that once an
        ' alternative leaves it True, no later alternative runs or changes it.
        Dim bConditionEvaluation As Boolean
        ' Price-mod container of the current window, fetched by index; every CustomCondition call
        ' and the SetPriceModValue call for that window go through it.
        Dim pmcLocalPriceModContainer As PriceModContainer
        ' Window info for the current index; its CF_ and CFNotSet_ members serve as the per-window
        ' cache for the custom conditions.
        Dim wiLocal As WindowInfo_PB8

        ' Starts as Nothing so it has a defined value before any window set is matched.
        Dim wsiLocal As WindowSetInfo_PB8 = Nothing

        ' Windows are handled one at a time in index order; the same index selects the container,
        ' the window info and the grille info, so those three collections must be ordered alike.
        For index As Integer = 0 To iWindowCount - 1
            ' Reads the container from the inherited list by position; if the list is shorter than
            ' iWindowCount, this line throws.
            pmcLocalPriceModContainer = Me.m_lUnitPriceMods(index)

            wiLocal = lWinInfos(index)
            ' Grille info is fetched by the same index as the window, so lGaInfos must be as long
            ' as lWinInfos.
            oGa = lGaInfos(index)
            ' Linear scan over the window sets to find the one that owns this window; the cost per
            ' window grows with iWindowsetCount.
            For j As Integer = 0 To iWindowsetCount - 1
                ' Membership is tested through the window set's Windows collection using its
                ' Contains method on the window's oWindow, so every set's windowSet.Windows must
                ' be non-null for the scan to get through.
                If lWsInfos(j).windowSet.Windows.Contains(wiLocal.oWindow) Then
                    ' Takes the first set in lWsInfos order that contains the window; Exit For
                    ' stops the scan so later sets that also contain it are never considered.
                    wsiLocal = lWsInfos(j)
                    Exit For
                End If
            Next

            ' First alternative: the door hardware answer must equal "Multi-Point Lock w/ Guts
            ' Only" and that question must be visible. AndAlso short-circuits, so IsVisible runs
            ' only after the string matches and a Nothing answer simply fails. The = operator
            ' follows the Option Compare setting for case sensitivity.
            bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
            If bConditionEvaluation Then
                ' Lazy cache: CustomCondition runs only while CFNotSet_IsLooseSash is True. The
                ' result goes into CF_IsLooseSash and the flag is cleared, so every later
                ' alternative for this window reads the stored value. Without the flag reset, the
                ' call would repeat in each later block that reaches this step.
                If wiLocal.CFNotSet_IsLooseSash Then
                    ' The parameter carries only this window's price-mod container and the price
                    ' book ID, so the custom condition judges the window through those two values.
                    wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                    wiLocal.CFNotSet_IsLooseSash = False
                End If
                ' Steps gate each other: the sliding-door and vinyl checks run only while the
                ' result is still True, so a window that fails loose sash never triggers the other
                ' two custom calls in this block.
                bConditionEvaluation = (wiLocal.CF_IsLooseSash)
            End If
            If bConditionEvaluation Then
                ' Same caching pattern for IsSlidingDoor; if an earlier call already set
                ' CFNotSet_IsSlidingDoor to False, only the cached CF_IsSlidingDoor is read.
                If wiLocal.CFNotSet_IsSlidingDoor Then
                    wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                    wiLocal.CFNotSet_IsSlidingDoor = False
                End If
                bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
            End If
            If bConditionEvaluation Then
                ' Third cached condition; it is reached only when both loose sash and sliding door
                ' are True.
                If wiLocal.CFNotSet_IsVinyl Then
                    wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                    wiLocal.CFNotSet_IsVinyl = False
                End If
                ' Inverted test: this alternative passes only when CF_IsVinyl is False, so vinyl
                ' windows are excluded from every alternative.
                bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
            End If

            ' Second alternative, tried only after the first failed; it repeats the same three
            ' custom checks, which now hit the cache if the first block got that far.
            If Not bConditionEvaluation Then
                ' Example: answer "Multi-Point Prep", visible, loose sash and sliding door True,
                ' vinyl False. The first block fails at its string test without calling
                ' CustomCondition. Here all three calls happen for the first time, the result ends
                ' True, and every later block is skipped.
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    ' If the first alternative's string had matched, CFNotSet_IsLooseSash is
                    ' already False here and only CF_IsLooseSash is read.
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    ' Vinyl exclusion again; with the cached value, a window already found to be
                    ' vinyl fails here with no further CustomCondition call.
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Third alternative: single point lock with guts only, same visibility rule and the
            ' same three cached checks.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Fourth alternative and the only one that reads the hardware color question instead
            ' of the door hardware question. It matches on color "Guts Only" plus visibility of
            ' that question, whatever the door hardware answer is, yet the action below still
            ' prices by the door hardware answer.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV107_HardwareAccessories_HardwareColorAnswer = "Guts Only" AndAlso Me.IsVisible(wiLocal.Q107_HardwareAccessories_HardwareColor))
                ' Example: door answer "Multi-Point Prep", color "Guts Only", vinyl True. The
                ' second block computes all three flags and fails on vinyl. This block passes its
                ' string and visibility test, reads the cached True for vinyl and fails again with
                ' no new CustomCondition call.
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Fifth alternative: the C handle single point lock with guts only; it tests the door
            ' hardware question again.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Sixth alternative: "#404 Multi-Point Lock w/ Guts Only". The text must match
            ' exactly, including the "#" and spacing, since = compares the whole string.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Seventh alternative: the "#404 Multi-Point Prep" answer; the prep variants follow
            ' the same gating as the lock variants.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Eighth alternative: "Pre-#404 Multi-Point Lock w/ Guts Only". It differs from the
            ' sixth only by its prefix, so each spelling needs its own block.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Pre-#404 Multi-Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Ninth alternative: "Pre-#404 Multi-Point Prep".
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Pre-#404 Multi-Point Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Tenth alternative: Allure single point lock with guts only.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Eleventh alternative: Allure single point prep; a window whose answer matched
            ' neither string reaches this point having made no CustomCondition call at all.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Twelfth alternative: Dallas multi-point lock with guts only.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Thirteenth alternative: Dallas multi-point prep.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Fourteenth alternative: dual point flush pull lock with guts only.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Fifteenth alternative: dual point flush pull prep.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Sixteenth alternative: Madison dual point lock with guts only.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Seventeenth alternative: Madison dual point prep. A door hardware answer can equal
            ' only one of these literals, so for door answers at most one block ever gets past its
            ' string test; only the color alternative can overlap with one of them.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Eighteenth alternative: "No Lock - No Prep" is still priced through the same lookup
            ' when the custom conditions hold, so this answer is not a skip case.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - No Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Nineteenth alternative: plain single point prep, placed after the lock variants;
            ' order does not change the outcome because all alternatives apply the same custom
            ' checks.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Twentieth alternative: square single point lock with guts only.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Twenty-first alternative: square single point prep.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Twenty-second alternative: square dual point lock with guts only.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Dual Point Lock w/ Guts Only" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Last alternative: square dual point prep. If it also fails, the result stays False
            ' and the window gets no price mod in this method.
            If Not bConditionEvaluation Then
                bConditionEvaluation = (wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Dual Point Prep" AndAlso Me.IsVisible(wiLocal.Q112_HardwareAccessories_DoorHardware))
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsLooseSash Then
                        wiLocal.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsLooseSash = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsLooseSash)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsSlidingDoor Then
                        wiLocal.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionEvaluation = (wiLocal.CF_IsSlidingDoor)
                End If
                If bConditionEvaluation Then
                    If wiLocal.CFNotSet_IsVinyl Then
                        wiLocal.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcLocalPriceModContainer, m_iPriceBookID))
                        wiLocal.CFNotSet_IsVinyl = False
                    End If
                    bConditionEvaluation = (Not wiLocal.CF_IsVinyl)
                End If
            End If

            ' Reached with True only when some alternative passed all four tests: answer,
            ' visibility, loose sash with sliding door, and not vinyl.
            If bConditionEvaluation Then
                'BEGIN ACTION-SET ActionSet01
                sAns = wiLocal.QV112_HardwareAccessories_DoorHardwareAnswer
                ' The second and third keys are reset to String.Empty for every matching window,
                ' so no value from an earlier window can reach the lookup.
                sAns2 = String.Empty
                sAns3 = String.Empty

                ' Argument order matters: sAns3 comes first, then the attribute key "1791", then
                ' sAns and sAns2, then the price book. Because the key is the door hardware
                ' answer, a window matched through the hardware-color alternative is priced by its
                ' door hardware answer.
                dLocalModTemp = DataAccess.LookupPricingAttr(sAns3, "1791", sAns, sAns2, Me.m_iPriceBookID)

                'ACTION-START(Act01, SetPriceMod)
                dFinal = dLocalModTemp
                ' Stores the looked-up price under the name "Hardware" on this window's container;
                ' windows that matched no alternative never reach this call.
                pmcLocalPriceModContainer.SetPriceModValue("Hardware", dLocalModTemp)
                ' Logs the change for this window index after the value is stored, passing the
                ' looked-up price both as the modifier and as dFinal with "=" as the operator; the
                ' -1 values and the fixed number are passed as they stand.
                AddPricingHistory("Hardware", dLocalModTemp, index, -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 87416, dFinal, False)
                'ACTION-END(Act01, SetPriceMod)
                'END ACTION-SET ActionSet01
            End If
        Next
    End Sub

End Class

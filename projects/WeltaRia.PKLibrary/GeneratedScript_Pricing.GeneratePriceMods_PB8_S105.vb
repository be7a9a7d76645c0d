' Adds a door-hardware surcharge to the "Hardware" price mod of each qualifying unit during
' pricing, as one rule of a partial class built on NonCS_Pricing. For every unit index the method
' pairs m_lUnitPriceMods, lWinInfos and lGaInfos by position, looks up the unit's window set, and
' then tries fourteen answer blocks in a fixed order until one accepts the unit. Each block
' compares the visible Q112 door-hardware answer, then runs five shape checks through
' CustomCondition. Each check's result is cached on the unit info behind a CFNotSet_ flag, so a
' result computed once is reused instead of being asked again. When a block accepts, the price is
' looked up by the answer text in price book m_iPriceBookID, added to the existing Hardware value
' and recorded with AddPricingHistory.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Adds the door-hardware surcharge for each unit index from 0 to iWindowCount - 1. A unit
    ''' qualifies when its visible Q112 Door Hardware answer is one of fourteen listed prep or lock
    ''' texts, and the unit is not sill-only component parts, not loose sash, a sliding door,
    ''' two-wide and not vinyl. The "No Lock - No Prep" answer also excludes series 29. The price
    ''' comes from price book m_iPriceBookID, is added to the unit's "Hardware" price mod and is
    ''' logged to pricing history. When iWindowCount is zero, nothing is read or changed. Calling
    ''' the method twice on the same containers adds the surcharge twice, because it adds to the
    ''' current value rather than replacing it.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S105( _
        ByVal iWindowCount As Integer, _
        ByVal iMullCount As Integer, _
        ByVal iWindowsetCount As Integer, _
        ByVal oWrap As AVSAWrapping, _
        ByVal wrapProps As WrapInfo_PB8, _
        ByVal lWsInfos() As WindowSetInfo_PB8, _
        ByVal lMullInfos() As MullInfo_PB8, _
        ByVal lWinInfos() As WindowInfo_PB8, _
        ByVal lGaInfos() As GrilleAppInfo_PB8, _
        ByVal lGlassInfos()() As GlassInfo_PB8, _
        ByVal lSlabInfos()() As SlabInfo_PB8, _
        ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' sBaseOption, sLookupTable and sLookupValue are assigned only inside the final applying
        ' branch, just before the lookup. A unit that fails every block never touches them, and
        ' any value left from an earlier unit is overwritten before it is used again.
        Dim sBaseOption, sLookupTable, sLookupValue As String
        ' Both prices are Single, so sums carry single-precision rounding; amounts such as 0.1 are
        ' not stored exactly.
        Dim dBasePrice, dOrigPrice As Single
        ' Refreshed from lGaInfos at index i on every pass of the unit loop, so it refers to the
        ' current unit's entry.
        Dim oGrilleAppInfo As GrilleAppInfo_PB8
        ' bAddCondMet is reassigned by the first answer test for every unit, so a pass on one unit
        ' never carries over to the next.
        Dim bAddCondMet As Boolean
        ' The current unit's price mod container. The same object is wrapped into every
        ' CustomCondition parameter for the unit, and its Hardware value is the one read and
        ' written at the end of the pass.
        Dim oPriceModContainer As PriceModContainer
        ' The current unit's info. The method reads the Q112 answer, the question, the series and
        ' the window from it, and also writes the CF_ and CFNotSet_ cache fields through it.
        Dim oWinInfo As WindowInfo_PB8
        ' Stays Nothing until some window set is found to contain a unit's window.
        Dim oWinSetInfo As WindowSetInfo_PB8 = Nothing

        '''''''''''''''''''''''''''''''' Begin Generated Pricing Code ''''''''''''''''''''''''''''
        'Adds price change based on Q112 Hardware Accessories answer for Door Hardware
        For i As Integer = 0 To iWindowCount - 1
            ' m_lUnitPriceMods, lWinInfos and lGaInfos are all read at index i. They must each
            ' hold at least iWindowCount entries in the same unit order, or a shorter array throws
            ' IndexOutOfRangeException.
            oPriceModContainer = m_lUnitPriceMods(i)
            ' If an entry of lWinInfos is Nothing, the first member access on oWinInfo throws
            ' NullReferenceException. That access is either in the window set scan or in the
            ' answer test.
            oWinInfo = lWinInfos(i)
            oGrilleAppInfo = lGaInfos(i)

            ' Takes the first window set whose Windows contains this unit's window. Exit For stops
            ' at that match, so a window listed in two sets resolves to the lower index.
            For ws As Integer = 0 To iWindowsetCount - 1
                ' When iWindowsetCount is zero, this loop body never runs. oWinSetInfo is not
                ' reset for each unit. If no set holds this window, it keeps the set found for an
                ' earlier unit, or Nothing if no set has been found yet.
                If lWsInfos(ws).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWinSetInfo = lWsInfos(ws)
                    Exit For
                End If
            Next

            ' The answer and visibility test comes first, so the custom conditions are evaluated
            ' only for units with a qualifying answer. An answer left on a hidden Q112 question
            ' does not price. The five checks that follow run in order, and each runs only if the
            ' previous one passed. For a unit that fails early, the later CFNotSet_ flags stay
            ' True and this rule does not compute their CF_ values.
            bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
            ' Example: a unit has a visible Multi-Point Prep answer and is not sill-only, not
            ' loose sash, a sliding door, two-wide and not vinyl. It passes all five nested checks
            ' below and leaves bAddCondMet True. The thirteen later blocks are then skipped, and
            ' the surcharge is applied once.
            If bAddCondMet Then
                ' The CF_ results are cached on the unit info. CustomCondition runs only while
                ' CFNotSet_IsComponentPartsSillOnly is True, and the result is stored before the
                ' NotSet flag is cleared. Once the flag is cleared, the stored value is used
                ' without asking CustomCondition again. The two fields must therefore be set
                ' together and in this order, or a stale CF_ value would be read as a real answer.
                If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                    ' CustomCondition is asked by condition name, with a new
                    ' CustomPricingConditionParam that wraps this unit's container and the current
                    ' price book. Its Boolean result is what gets cached.
                    oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                            New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    ' The flag is cleared only after the assignment. If CustomCondition throws,
                    ' the flag stays True, so the condition is asked again next time instead of an
                    ' unassigned CF_ value being taken as the answer.
                    oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' A sill-only component parts unit gets no surcharge.
                bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
            End If
            ' bAddCondMet is False here whenever the answer test or the sill-only check failed. In
            ' that case this whole step, including any CustomCondition call, is skipped.
            If bAddCondMet Then
                ' When an earlier evaluation through this same info has already cleared this flag,
                ' the cached CF_IsLooseSash is read directly and CustomCondition is not called.
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                            New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                ' Loose sash units are excluded.
                bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
            End If
            ' The sliding-door check is positive: a False result ends the chain here. The two
            ' checks before it end the chain on a True result.
            If bAddCondMet Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                            New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' Only sliding doors qualify.
                bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
            End If
            ' Only sliding doors reach this step. A single-wide sliding door stops here with
            ' bAddCondMet False.
            If bAddCondMet Then
                ' IsTwoWide is asked only after IsSlidingDoor has returned True for this unit. For
                ' units that are not sliding doors, this rule never clears the two-wide flag.
                If oWinInfo.CFNotSet_IsTwoWide Then
                    oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                            New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsTwoWide = False
                End If
                ' The sliding door must also be two-wide.
                bAddCondMet = (oWinInfo.CF_IsTwoWide)
            End If
            ' Worked case: for a two-wide vinyl sliding door, CF_IsVinyl is True, so bAddCondMet
            ' becomes False. The unit falls through to the later blocks, and each of them fails at
            ' its answer comparison.
            If bAddCondMet Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                            New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    ' Vinyl is evaluated last. This rule therefore fills in CF_IsVinyl only for
                    ' two-wide sliding doors that are neither sill-only nor loose sash.
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' Vinyl units are excluded. This is the last check, so True here means every
                ' condition for this answer is met.
                bAddCondMet = (Not oWinInfo.CF_IsVinyl)
            End If
            ' Each later block runs only while no earlier block has passed. The answer is a single
            ' string, so at most one block can match it, and the surcharge is added at most once
            ' per unit per call. If a unit's answer matches but a shape check fails, every later
            ' block stops at its answer comparison, so CustomCondition is not called again. This
            ' block alone also requires iSeriesID to differ from 29; the other thirteen answers
            ' qualify in any series.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.iSeriesID <> 29 AndAlso oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - No Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                ' AndAlso evaluates the series test first. For a series 29 unit, neither the
                ' answer text nor IsVisible is looked at, and none of the five checks below run
                ' for this block.
                If bAddCondMet Then
                    ' Same five checks, in the same order, as the Multi-Point Prep block.
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        ' Within one call, no earlier block can have reached its own sill-only
                        ' check for a unit that gets here, because each block needs a different
                        ' answer. A False flag here can only come from an evaluation made before
                        ' this method reached this block.
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    ' The sill-only exclusion works exactly as in the first block. The only
                    ' difference in this block is the added series test.
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                ' Units of any series other than 29 that are not sill-only and not loose sash are
                ' tested for sliding door here.
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                ' A sliding door in this block still has to be two-wide before the vinyl check is
                ' made.
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                ' Vinyl rejects the unit here as well. Only a non-vinyl result lets the No Lock -
                ' No Prep answer be priced.
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    ' A True result here means the unit is priced under the No Lock - No Prep
                    ' answer. The twelve blocks after this one are then skipped.
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' Single Point Prep uses the same five checks and, unlike "No Lock - No Prep", has no
            ' series restriction.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                ' This is reached only when the answer failed the answer tests of both earlier
                ' blocks. A series 29 unit with Single Point Prep is handled normally here,
                ' because this block has no series test.
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        ' For a Single Point Prep unit, this is the first shape check of this
                        ' call. If the flag is still True, CustomCondition is asked here.
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    ' A unit at this line is neither sill-only nor loose sash. The sliding-door
                    ' result decides whether the two remaining checks run.
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    ' bAddCondMet after this line is this block's verdict. A True value skips the
                    ' answer tests of the eleven blocks that follow.
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' The answer is compared in full. This text is therefore a different string from the
            ' first block's answer, even though both end with the same words. A unit with this
            ' answer fails the first block at its answer test and can be priced only here.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' The blocks from here on differ only in the answer text they accept. Because no two
            ' answer strings are equal, their order does not change which unit is priced. It does
            ' set how many comparisons a unit with no matching answer costs: up to fourteen per
            ' unit.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Lock w/ Guts Only" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                ' This passes only when the answer matched and the question is visible. The five
                ' shape checks below never look at the answer again.
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' Example: a unit's answer matches this block, but its Q112 question is hidden.
            ' IsVisible makes bAddCondMet False and the five checks are skipped. The remaining
            ' blocks then fail on their answer tests, so the Hardware value is not changed and no
            ' history entry is written.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' The comparison needs an exact match, including spaces and punctuation. An answer
            ' with a trailing space matches none of the fourteen blocks, and this rule leaves the
            ' unit unpriced.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    ' A vinyl unit is rejected here even though every earlier check passed, and
                    ' nothing is written to its price mods.
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' A unit that reaches this answer test has had no shape check made by this call. Any
            ' of the five CustomCondition calls below may therefore run for it, if its flags are
            ' still set.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' The five checks run in the same order as in every other block. Changing the order
            ' would change which CustomCondition calls are made for a rejected unit, because the
            ' chain stops at the first failing check and leaves the later flags set.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        ' CustomCondition receives only the container and the price book, not the
                        ' answer text. Its result therefore does not depend on which block asked,
                        ' which is what lets one cached value serve all fourteen blocks.
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' The checks do not depend on which answer matched. Only the lookup key, taken from
            ' the answer later, differs between blocks.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' When this block accepts the unit, sBaseOption later holds this exact text, slash
            ' included, as the lookup key.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Lock w/ Guts Only" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' Worked case: a visible answer matches this block on a loose-sash unit. The chain
            ' stops at the second check with CF_IsLooseSash True. CFNotSet_IsSlidingDoor,
            ' CFNotSet_IsTwoWide and CFNotSet_IsVinyl stay True, so those conditions remain
            ' uncomputed for the unit.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' Each block assigns bAddCondMet only inside its own If Not bAddCondMet guard. Once a
            ' block has accepted the unit, no later block can set the value back to False.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Dual Point Lock w/ Guts Only" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        ' Not is applied to the cached value, so a vinyl result of True rejects
                        ' the unit and False accepts it.
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' This is the last answer block. If it also fails, bAddCondMet stays False and the
            ' loop moves to the next index with this unit's price mods untouched.
            If Not bAddCondMet Then
                'add property condition
                bAddCondMet = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Dual Point Prep" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAddCondMet = (Not oWinInfo.CF_IsLooseSash)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsSlidingDoor)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsTwoWide Then
                        oWinInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAddCondMet = (oWinInfo.CF_IsTwoWide)
                End If
                If bAddCondMet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", _
                                New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    ' This is the final shape check of the final block. Its result alone decides
                    ' whether a unit with this answer is priced.
                    bAddCondMet = (Not oWinInfo.CF_IsVinyl)
                End If
            End If
            ' True here only when one answer block passed its answer, visibility and all five
            ' shape checks.
            If bAddCondMet Then
                ' sBaseOption takes the answer that matched, which is also the key for the price
                ' lookup below.
                sBaseOption = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                ' Both strings are set again for every unit that is priced, so nothing from an
                ' earlier unit's lookup is passed on.
                sLookupTable = String.Empty
                sLookupValue = String.Empty
                ' The matched answer text itself is passed as the base option, with empty table
                ' and value strings, so the lookup is keyed on the exact answer wording used in
                ' these blocks. Changing an answer string here changes what is looked up.
                dOrigPrice = DataAccess.LookupPricingAttr(sLookupValue, "1782", sBaseOption, sLookupTable, m_iPriceBookID)
                ' dOrigPrice is kept apart from the running total so the history can report this
                ' rule's share on its own.
                dBasePrice = dOrigPrice
                ' The surcharge is added to whatever the "Hardware" price mod already holds rather
                ' than written over it, so other hardware charges on the unit are kept. For
                ' example, an existing Hardware value of 25 and a looked-up price of 40 store 65.
                dBasePrice += oPriceModContainer.GetPriceModValue("Hardware")
                ' SetPriceModValue runs before AddPricingHistory, so the history records a total
                ' that is already stored on the container. Example with a lookup result of 0: the
                ' Hardware value is written back unchanged, and a history entry with 0 as this
                ' rule's amount is still added.
                oPriceModContainer.SetPriceModValue("Hardware", dBasePrice)
                ' The history entry gets both the new running total (dBasePrice, 65 in the example
                ' above) and this rule's own amount (dOrigPrice, 40), tied to unit index i with
                ' the "+" operator. It is written only when the surcharge was applied, so units
                ' that fail the checks leave no history here.
                AddPricingHistory("Hardware", dBasePrice, i, -1, CType(-1, SubUnitTypes), -1, "+", 87413, dOrigPrice, False)
            End If
        Next
        '''''''''''''''''''''''''''''''' End Generated Pricing Code ''''''''''''''''''''''''''''
    End Sub

End Class

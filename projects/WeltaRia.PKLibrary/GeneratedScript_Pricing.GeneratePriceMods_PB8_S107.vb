' Adds a door hardware upcharge to the "Hardware" price mod of each unit in a pricing pass. For
' each unit index it takes the unit info, grille info and price mod container at that position,
' looks for the first window set holding the unit, and then tries fourteen answer blocks in a
' fixed order until one ends True. A block matches on the door hardware answer text and the
' question's visibility, then runs the six CustomCondition gates, storing each result and clearing
' its not-set flag on the unit info. A unit that passes gets one DataAccess.LookupPricingAttr
' call, the result is added to its existing "Hardware" value, and AddPricingHistory records the
' change.
Option Strict Off
Option Explicit On

Imports System
Imports WeltaRia.VSAPKLibrary
Imports System.Runtime.CompilerServices

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


	''' <summary>
	''' Adds the door hardware upcharge to each unit's "Hardware" price mod. A unit is charged only
	''' when its door hardware answer is one of the listed options, the question is visible, and the
	''' unit passes six conditions: not sill-only, four-wide, not a loose astragal, not a loose
	''' sash, a sliding door, and not vinyl. lWinInfos, lGaInfos and m_lUnitPriceMods are all read
	''' at the same index, so each needs at least iWindowCount entries, in the same unit order.
	''' </summary>
	<JitInPKCaching> 
    Private Sub GeneratePriceMods_PB8_S107(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Single keeps about seven significant digits, so a looked-up amount or a running total
        ' with more precision is rounded when stored in these variables. With Option Strict Off,
        ' any narrowing from the lookup result or the container's value into Single happens
        ' implicitly at run time and is not rejected at compile time. dBasePriceLookedUp keeps the
        ' raw lookup for the history entry, and dOptionCost holds the sum that is written back to
        ' the container.
        Dim dOptionCost, dBasePriceLookedUp As Single
        Dim lGAInfo As GrilleAppInfo_PB8
        ' Reassigned at the top of every unit iteration. It is the object whose CF_ values and
        ' CFNotSet_ flags all fourteen blocks read and write, so the flags are shared by every
        ' option block rather than kept per option.
        Dim lWinInfo As WindowInfo_PB8
        ' Both are set only inside the final If, just before the lookup. sQuestToLookUp receives
        ' the matched answer text, and sAnswerToLookUp is always the empty string at that point.
        Dim sQuestToLookUp, sAnswerToLookUp As String
        Dim sWhereClause As String
        ' Carries the state of the whole chain for one unit. After an answer test it means the
        ' answer matched and the question is visible. After each gate it means every gate so far
        ' has passed. Its value when the fourteenth block is done, or when a block ends True and
        ' the rest are skipped, alone decides whether the lookup and the price mod update happen.
        Dim bDoLookup As Boolean
        ' Serves both as the index into the three per-unit lists and as the unit number passed to
        ' AddPricingHistory. The history entry therefore names the same position whose container
        ' was priced, and it depends on the same positional pairing of lists and containers.
        Dim iCurrentModContainer As Integer
        ' Holds the container for the current unit. The same object is passed into every
        ' CustomCondition call for this unit and is the one whose "Hardware" value is read and
        ' written at the end, so a gate result and the upcharge always refer to one container.
        Dim lCurrentPriceModContainer As PriceModContainer
        ' Declared and set to Nothing once, before the unit loop, not once per unit. A unit that
        ' is found in no window set therefore leaves this holding the set found for an earlier
        ' unit, or Nothing if no earlier unit was found in any set.
        Dim m_lWinSetInfo As WindowSetInfo_PB8 = Nothing
        ' When iWindowCount is 0 the loop body never runs and no price mod is touched.
        For iCurrentModContainer = 0 To iWindowCount - 1
            ' The container is taken by position, so container i must belong to lWinInfos(i). If
            ' the two lists are out of step, the upcharge lands on the wrong unit.
            lCurrentPriceModContainer = m_lUnitPriceMods.Item(iCurrentModContainer)
            ' The answer, the series and every gate below are read through this object. If the
            ' entry at this index is Nothing, the first member access on it throws
            ' NullReferenceException and the remaining units are not priced.
            lWinInfo = lWinInfos(iCurrentModContainer)
            lGAInfo = lGaInfos(iCurrentModContainer)

            ' With iWindowsetCount of 0 the search loop does not run, and m_lWinSetInfo keeps
            ' whatever it held before this unit.
            Dim iWidx As Integer
            ' Takes the first window set whose Windows contains this unit. Exit For stops the
            ' search, so if a unit is in more than one set, later sets are not considered.
            For iWidx = 0 To iWindowsetCount - 1
                ' Membership is tested with the window object held on the unit info. lWsInfos
                ' needs at least iWindowsetCount entries, each with a windowSet and a Windows
                ' collection, or this line throws before the unit's hardware is checked.
                If lWsInfos(iWidx).windowSet.Windows.Contains(lWinInfo.oWindow) = True Then
                    m_lWinSetInfo = lWsInfos(iWidx)
                    Exit For
                End If
            Next

            ' Door Hardware
            ' Add upcharge to the box for a special hardware counterface
            ' or prep for an existing hardware.
            bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
            ' Once the answer matches, the six conditions are checked in turn. The first one that
            ' fails leaves bDoLookup False, and none of the remaining conditions are evaluated for
            ' this option. Reordering them does not change the result, but it does change which
            ' conditions get evaluated and cached for the unit.
            If bDoLookup Then
                ' Each condition is computed at most once per unit and stored on lWinInfo. The
                ' CFNotSet flag is cleared only after the value is stored. If CustomCondition
                ' throws, the flag stays set and the next check tries again instead of reading an
                ' unfilled value.
                If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                    ' The condition is evaluated against this unit's price mod container and the
                    ' current price book, so the result belongs to this unit alone.
                    lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                    ' Example for this block: a unit answering "Multi-Point Prep" with a visible
                    ' question and a sill-only result of False stores False here, clears the flag,
                    ' and keeps bDoLookup True, so the four-wide gate is the next one evaluated.
                    lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If

                ' Sill-only component orders never get the hardware upcharge, whatever hardware is
                ' chosen.
                bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
            End If
            If bDoLookup Then
                ' Four-wide is a required condition: the stored value is used directly, not
                ' negated as the exclusions are.
                If lWinInfo.CFNotSet_IsFourWide Then
                    ' Every gate passes the same two inputs, this unit's container and
                    ' m_iPriceBookID. The condition name string is the only argument that differs
                    ' between the six gates.
                    lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                    lWinInfo.CFNotSet_IsFourWide = False
                End If

                ' A unit that is not four-wide stops here and skips the astragal, sash, sliding
                ' door and vinyl checks.
                bDoLookup = lWinInfo.CF_IsFourWide
            End If
            ' Reached only by units that are not sill-only and are four-wide. A False from either
            ' earlier gate leaves bDoLookup False, this If is skipped, and the astragal value for
            ' the unit is left as it was.
            If bDoLookup Then
                ' Loose astragal parts are excluded.
                If lWinInfo.CFNotSet_IsLooseAstragal Then
                    lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                    lWinInfo.CFNotSet_IsLooseAstragal = False
                End If

                ' A True from IsLooseAstragal turns bDoLookup False here, and the sash, sliding
                ' door and vinyl gates of this block are then skipped for the unit.
                bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
            End If
            If bDoLookup Then
                ' Loose sash parts are excluded in the same way.
                If lWinInfo.CFNotSet_IsLooseSash Then
                    lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                    lWinInfo.CFNotSet_IsLooseSash = False
                End If

                ' Same negation as the astragal gate: True from IsLooseSash blocks the charge,
                ' False lets the sliding door gate run next.
                bDoLookup = Not (lWinInfo.CF_IsLooseSash)
            End If
            If bDoLookup Then
                ' Only sliding doors qualify. This is the second required condition, after
                ' four-wide.
                If lWinInfo.CFNotSet_IsSlidingDoor Then
                    lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                    lWinInfo.CFNotSet_IsSlidingDoor = False
                End If

                ' Unlike the exclusions, a False here blocks the charge, so a unit that is not a
                ' sliding door stops before its vinyl value is looked at.
                bDoLookup = lWinInfo.CF_IsSlidingDoor
            End If
            If bDoLookup Then
                ' Vinyl is the last gate. After it, bDoLookup is the final decision for this
                ' option.
                If lWinInfo.CFNotSet_IsVinyl Then
                    lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                    lWinInfo.CFNotSet_IsVinyl = False
                End If

                ' Full pass example: answer "Multi-Point Prep", visible, with gate results False,
                ' True, False, False, True, False in order, leaves bDoLookup True. Every later
                ' block is then skipped, and the lookup below runs with "Multi-Point Prep" as the
                ' question text.
                bDoLookup = Not (lWinInfo.CF_IsVinyl)
            End If
            ' Each later option runs only when no earlier option qualified. bDoLookup is
            ' reassigned from scratch at the start of each block, so a failure in an earlier block
            ' does not carry over. The answer is one string, so at most one block can match it.
            ' After a failed condition, the remaining blocks cost only a string comparison each.
            If Not bDoLookup Then
                ' This is the only option with a series test: series 29 never gets the "No Lock -
                ' No Prep" upcharge. Every other option is charged regardless of series.
                bDoLookup = lWinInfo.iSeriesID <> 29 AndAlso lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - No Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                ' Conditions already stored on lWinInfo for this unit are reused here, not
                ' evaluated again.
                If bDoLookup Then
                    ' Series example: for a series 29 unit answering "No Lock - No Prep", the
                    ' series test is False and AndAlso stops there, so neither the answer nor
                    ' visibility is examined and no gate runs. No later block compares that text,
                    ' so the unit ends with no hardware upcharge.
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                ' If a flag is already False when its gate is reached, the value stored on
                ' lWinInfo is used as is, and CustomCondition is not called for that gate.
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                ' The gate order matches the first block exactly, so the same unit data passes or
                ' fails here in the same way. Only the series and answer test in front of the
                ' gates differ.
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    ' After this line, bDoLookup settles the second block. True here means "No
                    ' Lock - No Prep" on a series other than 29 with a visible question passed all
                    ' six gates.
                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' For a "Single Point Prep" unit, the first two blocks end False at their answer or
            ' series tests without calling any gate, so this is the first block where that unit's
            ' gates can run.
            If Not bDoLookup Then
                ' Same visibility rule and same six conditions as the first option. A hidden
                ' question never charges, even when it still holds this answer.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    ' A True from this block skips every later block, so a passing "Single Point
                    ' Prep" unit has made at most three answer comparisons of the fourteen. A
                    ' series 29 unit makes two, because the second block stops at its series test.
                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' A Nothing answer compares equal only to an empty string in Visual Basic. It
            ' therefore matches none of the fourteen option texts and falls through every block
            ' with bDoLookup False and no gate evaluated.
            If Not bDoLookup Then
                ' Matching is on the whole answer text, so "#404 Multi-Point Prep" and
                ' "Multi-Point Prep" reach different blocks. Either one still gets the same
                ' conditions.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' IsVisible is the second operand of each AndAlso, so it is called only for the one
            ' block whose answer text matches. A unit whose answer matches nothing never has
            ' IsVisible called in this method.
            If Not bDoLookup Then
                ' The "Lock w/ Guts Only" answers use the same gate as the prep answers. Any price
                ' difference comes only from the lookup keyed by the answer text.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Lock w/ Guts Only" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' The comparison is against the whole stored text, so added spacing or a changed word
            ' in the answer means no block matches. The unit is then not charged, and no error is
            ' raised.
            If Not bDoLookup Then
                ' Each option block differs only in the answer text it compares. A new option
                ' needs its own block, or it is never charged.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' Trace for an answer outside the fourteen, such as "None": it fails every answer test
            ' (the second block may stop at its series test instead), calls no gate, no IsVisible
            ' and no lookup, and the container's "Hardware" value is left unchanged.
            If Not bDoLookup Then
                ' Same conditions as the other single point options.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' Gates are reached in the same sequence in every block. Which CustomCondition calls
            ' run for a unit therefore depends on the flags it arrived with and on where its first
            ' failing gate sits, not on which option it chose.
            If Not bDoLookup Then
                ' Same conditions as the other multi-point options.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' A hidden question is handled like a non-matching answer. The block ends False before
            ' any gate, and the later blocks then compare their own texts, which cannot match
            ' either.
            If Not bDoLookup Then
                ' Same conditions as the other dual point options.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' Block position does not change which units are charged. The texts are distinct, so
            ' moving a block earlier or later only changes how many comparisons come before it.
            If Not bDoLookup Then
                ' Same conditions as "Dual Point Flush Pull Prep".
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' When the answer matches here, the ten earlier blocks have all ended at their answer
            ' test, or the second block at its series test, without running a gate. This block is
            ' then the first and only one to evaluate the unit's gates.
            If Not bDoLookup Then
                ' The square options are matched as four separate answers, each checked against
                ' the full six conditions.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Lock w/ Guts Only" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' Trace: a "Square Single Point Prep" unit that is vinyl passes the first five gates
            ' here and is set False at the vinyl gate. The last two square blocks then compare
            ' their texts and fail, so the unit gets no upcharge.
            If Not bDoLookup Then
                ' Same conditions as "Square Single Point Lock w/ Guts Only".
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' Gate values already stored on lWinInfo before this block are reused here exactly as
            ' in the first block, because the flags are fields of lWinInfo shared by all fourteen
            ' blocks.
            If Not bDoLookup Then
                ' Same conditions as the other square options.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Dual Point Lock w/ Guts Only" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            If Not bDoLookup Then
                ' Last option in the chain. If it fails too, bDoLookup stays False and this unit
                ' gets no hardware upcharge.
                bDoLookup = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Dual Point Prep" AndAlso IsVisible(lWinInfo.Q112_HardwareAccessories_DoorHardware)
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsComponentPartsSillOnly Then
                        lWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsComponentPartsSillOnly)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsFourWide Then
                        lWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsFourWide = False
                    End If

                    bDoLookup = lWinInfo.CF_IsFourWide
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseAstragal Then
                        lWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseAstragal = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseAstragal)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsLooseSash Then
                        lWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsLooseSash = False
                    End If

                    bDoLookup = Not (lWinInfo.CF_IsLooseSash)
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsSlidingDoor Then
                        lWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsSlidingDoor = False
                    End If

                    bDoLookup = lWinInfo.CF_IsSlidingDoor
                End If
                If bDoLookup Then
                    If lWinInfo.CFNotSet_IsVinyl Then
                        lWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceModContainer, m_iPriceBookID))
                        lWinInfo.CFNotSet_IsVinyl = False
                    End If

                    ' This is the last assignment of bDoLookup for the unit. Nothing between here
                    ' and the final If changes it, so the result of this vinyl gate alone decides
                    ' the charge for a unit whose answer is "Square Dual Point Prep".
                    bDoLookup = Not (lWinInfo.CF_IsVinyl)
                End If
            End If
            ' True only when one option's answer matched, its question was visible and all six of
            ' its conditions passed.
            If bDoLookup Then
                ' The answer text is passed as the question to look up. The answer and where
                ' clause are empty, and the attribute and price book are the same for every unit.
                ' That makes the option text the only unit-specific input to the price, so
                ' renaming an option string changes which price is read.
                sQuestToLookUp = lWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                ' The matched answer text is the question argument, so a "Multi-Point Prep" unit
                ' and a "#404 Multi-Point Prep" unit are looked up under different question
                ' strings even when their gate results are identical.
                sAnswerToLookUp = String.Empty
                sWhereClause = String.Empty
                ' The lookup is made once per qualifying unit, and only after every condition has
                ' passed. Units that fail a condition never reach it.
                dBasePriceLookedUp = DataAccess.LookupPricingAttr(sWhereClause, "1783", sQuestToLookUp, sAnswerToLookUp, m_iPriceBookID)
                ' Copying before the add keeps dBasePriceLookedUp as the looked-up amount alone.
                ' The history call needs that amount as its own argument after the sum has been
                ' formed.
                dOptionCost = dBasePriceLookedUp
                ' The upcharge is added to whatever "Hardware" amount the container already holds,
                ' never used to replace it. For example, 40 already present plus a looked-up 25
                ' stores 65.
                dOptionCost += lCurrentPriceModContainer.GetPriceModValue("Hardware")
                ' The write uses the same key as the read, so the stored value replaces the
                ' earlier amount with the total. Running this method again on the same container
                ' would read that total and add the looked-up amount a second time, for example 65
                ' plus 25 giving 90.
                lCurrentPriceModContainer.SetPriceModValue("Hardware", dOptionCost)
                ' The history entry gets the running total (65 in the example above) and the
                ' looked-up base (25) as separate values. The two differ whenever the container
                ' already held a "Hardware" amount.
                AddPricingHistory("Hardware", dOptionCost, iCurrentModContainer, -1, SubUnitTypes.UNDEFINED, -1, "+", 87415, dBasePriceLookedUp, False)
            End If

        Next
    End Sub



End Class

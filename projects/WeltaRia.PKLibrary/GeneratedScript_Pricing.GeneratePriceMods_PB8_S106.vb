' Applies one pricing rule to every window of a wall: it adds a looked-up amount to the window's
' "Hardware" price modifier when the door-hardware answer and a fixed set of custom conditions all
' agree. For each window index, the code takes the matching entries from the parallel info arrays
' and from m_lUnitPriceMods. It then tries fourteen answer blocks in turn, each stopping at its
' first failed check. Each custom condition is computed at most once per window object and cached
' on it through a CFNotSet/CF flag pair. When a block passes, the action block looks up the amount
' by the answer text, adds it to the running "Hardware" value and writes a pricing-history entry.
Option Strict Off

Imports PF = PKLibrary.PF
Imports PKDO = PKLibrary.PKDO


Imports WeltaRia
Imports WeltaRia.Interface
Imports WeltaRia.DataAccess.Interface

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Runs once per call over windows 0 to iWindowCount - 1; with a count of zero or less the body
    ''' never runs and nothing is changed. lWinInfos, lGaInfos and m_lUnitPriceMods must each hold
    ''' at least iWindowCount entries, and lWsInfos at least iWindowsetCount, or indexing throws.
    ''' Results are written into the shared price-mod containers and the pricing history rather than
    ''' returned. Changes made to earlier windows stay in place if a later window throws.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S106(ByVal iWindowCount As Integer, _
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

        ' Per-window modifier container taken from m_lUnitPriceMods; the action block reads and
        ' writes its "Hardware" value, so the change lands in the shared collection, not in a copy
        ' held by this method.
        Dim oPriceMod As PriceModContainer
        Dim oWinInfo As WindowInfo_PB8
        Dim oGaInfo As GrilleAppInfo_PB8
        Dim oWindowSetInfo As WindowSetInfo_PB8 = Nothing
        Dim i As Integer
        Dim j As Integer
        ' Carries the outcome of the whole condition chain for the current window; each step runs
        ' only while it is still True, and the action block fires only if it ends True.
        Dim bCompute As Boolean
        ' The lookup result and the running modifier are both Single, so the sum written back to
        ' "Hardware" is computed in single precision.
        Dim dLookupValue As Single
        Dim dModValue As Single
        Dim sVer As String
        Dim sFieldname As String
        Dim sPPA As String


        ' Loop through all windows in wall
        For i = 0 To iWindowCount - 1

            'Get references to various Info classes for optimized data access

            oPriceMod = m_lUnitPriceMods(i)
            ' The window-info, grille-info and price-mod collections are indexed in parallel, so
            ' entry i of each must describe the same window.
            oWinInfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)


            '############ BEGIN RULE "S106 - MULTI-PTS"

            'Looping on windowset to use wsinfo information
            For j = 0 To iWindowsetCount - 1
                ' Membership is tested by the window object in oWinInfo.oWindow; the search stops
                ' at the first windowset whose Windows collection contains it, so the lowest index
                ' wins when several match.
                If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(j)
                    Exit For
                End If
            Next j


            'Start Condition Block
            bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep") _
                AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
            ' The Multi-Point Prep answer is screened by the component-parts hardware, sill-only,
            ' loose-sash, sliding-door, three-wide and vinyl checks, like every other answer
            ' below.
            If bCompute = True Then
                ' Lazy cache: while CFNotSet_IsComponentPartsHardware is True, CustomCondition is
                ' called with this window's price mod and the price book ID. The result is stored
                ' in CF_IsComponentPartsHardware and the flag is cleared. Any later check of the
                ' same condition on this window object reads the stored value without calling
                ' CustomCondition again. Both fields must be updated together, or the cache would
                ' either never fill or hold a stale value.
                If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                    oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                ' Component-parts hardware rejects the window; when this is True, the checks below
                ' are skipped and their CustomCondition calls never run.
                bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
            End If
            If bCompute = True Then
                If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                    oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' A sill-only component-parts window is rejected the same way, before the
                ' loose-sash condition is evaluated.
                bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
            End If
            If bCompute = True Then
                If oWinInfo.CFNotSet_IsLooseSash = True Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                ' A loose-sash window is rejected too; the first three checks all require False.
                bCompute = (oWinInfo.CF_IsLooseSash = False)
            End If
            If bCompute = True Then
                If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' The polarity flips here: the sliding-door condition must be True to continue.
                bCompute = (oWinInfo.CF_IsSlidingDoor = True)
            End If
            If bCompute = True Then
                If oWinInfo.CFNotSet_IsThreeWide = True Then
                    oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsThreeWide = False
                End If
                ' Three-wide must also be True. For example, a visible "Multi-Point Prep" window
                ' that is a sliding door but not three-wide stops here with bCompute False.
                ' IsVinyl is then left unevaluated and its CFNotSet flag stays True.
                bCompute = (oWinInfo.CF_IsThreeWide = True)
            End If
            If bCompute = True Then
                If oWinInfo.CFNotSet_IsVinyl = True Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' Vinyl must be False. Passing therefore needs the pattern False, False, False,
                ' True, True, False across the six conditions in this order. Reordering the checks
                ' would change which CustomCondition calls run and get cached, but not the
                ' pass/fail result.
                bCompute = (oWinInfo.CF_IsVinyl = False)
            End If

            ' Reached when the first block failed at any step, either on the answer test or on a
            ' custom condition. Each following block tests a different literal, so at most one
            ' block can get past its answer test for a given window. A window that matched one
            ' answer but failed a condition therefore gets no modifier from the later blocks.
            If bCompute = False Then
                ' Only this answer carries an extra series test: a window with iSeriesID 29 is
                ' excluded before the answer text or visibility is examined.
                bCompute = (oWinInfo.iSeriesID <> 29) _
                    AndAlso (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - No Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    ' The flag may already be False on entry when this condition was evaluated
                    ' earlier for the same window object. In that case the stored CF value is used
                    ' as is, and CustomCondition is not called.
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    ' The component-parts rejection is the same as in the first block, so this
                    ' answer is screened identically apart from the series test.
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    ' As in every block, the sliding-door result must be True here and three-wide
                    ' must be True below; vinyl is the only later check that requires False.
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Same chain for the single-point answer; it only runs when the earlier blocks left
            ' bCompute False.
            If bCompute = False Then
                ' Example: answer "Single Point Prep", question visible, not component parts, not
                ' sill-only, not loose sash, sliding door, three-wide, not vinyl. All six checks
                ' pass, bCompute stays True through the remaining blocks, and the action block
                ' adds the amount looked up for that answer.
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    ' If a CustomCondition call throws, nothing here handles it. The exception
                    ' leaves the method, and windows before i keep the modifiers already added.
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' This literal differs from the first block's text, so a window with this answer fails
            ' the first block's answer test and is screened here instead.
            If bCompute = False Then
                ' Visibility of Q112 is required in every block. A window whose hardware question
                ' is hidden never gets this modifier, whatever its stored answer.
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Blocks are tried in a fixed order, but because the answer holds one string, the
            ' order does not change which block can pass for a given window.
            If bCompute = False Then
                ' Adding a new qualifying answer means repeating the whole block with its six
                ' condition steps. Every block shares the same fields and the same polarity for
                ' each condition.
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Lock w/ Guts Only") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Another single-point answer with the same six-step chain.
            If bCompute = False Then
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Same screening; failing here leaves bCompute False, so the next block still gets its
            ' chance.
            If bCompute = False Then
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Multi-point answer block; its checks are the same as in the first block.
            If bCompute = False Then
                ' Example: a window answered this way that is a vinyl sliding door and three-wide
                ' passes the first five checks. IsVinyl then yields True, bCompute becomes False,
                ' and no modifier is added.
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Dual-point answer block, screened by the same chain.
            If bCompute = False Then
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Same structure; the answer test runs first so that non-matching windows skip all the
            ' condition work below.
            If bCompute = False Then
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' From here on, the remaining blocks each cover one more answer text with the
            ' unchanged chain.
            If bCompute = False Then
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Lock-with-guts answer, screened like the prep answers.
            If bCompute = False Then
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Lock w/ Guts Only") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Dual-point answer with the same screening.
            If bCompute = False Then
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Dual Point Prep") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Last answer tested. If it also fails, bCompute ends False and the window's
            ' "Hardware" value is left untouched.
            If bCompute = False Then
                bCompute = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Dual Point Lock w/ Guts Only") _
                    AndAlso (IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) = True)
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsHardware = True Then
                        oWinInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsHardware = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsComponentPartsSillOnly = True Then
                        oWinInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bCompute = (oWinInfo.CF_IsComponentPartsSillOnly = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsLooseSash = True Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCompute = (oWinInfo.CF_IsLooseSash = False)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsSlidingDoor = True Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCompute = (oWinInfo.CF_IsSlidingDoor = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsThreeWide = True Then
                        oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsThreeWide = False
                    End If
                    bCompute = (oWinInfo.CF_IsThreeWide = True)
                End If
                If bCompute = True Then
                    If oWinInfo.CFNotSet_IsVinyl = True Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCompute = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            'Check custom condition
            If bCompute = True Then

                'Start Action Block
                sVer = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                ' The field name and the first lookup argument are passed as empty strings. Only
                ' the table key "1782", the answer text in sVer and the price book ID vary the
                ' lookup.
                sFieldname = String.Empty
                sPPA = String.Empty
                ' The lookup is keyed by the window's answer text, so each qualifying answer can
                ' map to its own amount. Whatever number comes back is used directly as the
                ' increment.
                dLookupValue = DataAccess.LookupPricingAttr(sPPA, "1782", sVer, sFieldname, m_iPriceBookID)
                ' The increment starts from the lookup value and then has the current "Hardware"
                ' amount added to it. This keeps any value earlier rules already put into that
                ' modifier.
                dModValue = dLookupValue
                ' Example: if "Hardware" already holds 50 and the lookup returns 120, dModValue
                ' becomes 170.
                dModValue += oPriceMod.GetPriceModValue("Hardware")
                ' Writes the total back under the same "Hardware" key used for the read. Both key
                ' strings must stay identical, or the increment would go to a different modifier.
                oPriceMod.SetPriceModValue("Hardware", dModValue)
                ' The history entry receives both numbers: the new total in dModValue (170 in the
                ' example) and the looked-up increment in dLookupValue (120), together with the
                ' "+" operator and the window index i.
                AddPricingHistory("Hardware", dModValue, i, -1, CType(-1, SubUnitTypes), -1, "+", 87414, dLookupValue, False)

            End If
        Next i
    End Sub


End Class

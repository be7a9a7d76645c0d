' Sets Half Pair, Base Price and Astragal price mod values on each unit's container, then logs
' each value set to pricing history. Per unit index, four tests run in a fixed order: Half Pair,
' sash-only Base Price, frame-only Base Price, then Astragal. Each test starts by reassigning one
' shared Boolean. The tests read and fill the condition values kept on the unit's WindowInfo_PB7,
' so whichever test first needs a condition pays for its CustomCondition call and later tests read
' the stored result. Prices come from DataAccess.LookupPricingAttr or CustomValue, both given
' m_iPriceBookID. Each price goes to SetPriceModValue and then to AddPricingHistory with the same
' unit index.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' For each of the first iWindowCount units, this sets up to four price mods on that unit's
    ''' container: Half Pair, Base Price (sash-only or frame-only) and Astragal. Each one set is
    ''' also written to pricing history. m_lUnitPriceMods, lWinInfos and lGaInfos must hold at least
    ''' iWindowCount entries, and lWsInfos at least iWindowsetCount. A count of zero does nothing.
    ''' Every CustomCondition result is cached on the WindowInfo_PB7 through its CF_ and CFNotSet_
    ''' pair, so within this method a condition is evaluated at most once per unit, however many
    ''' checks use it.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S47(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' iCount is the unit index for the whole loop body. It selects the container and the
        ' infos, and it is passed to AddPricingHistory for each price mod set, so history entries
        ' line up with the container indexes.
        Dim iCount As Integer
        ' Every CustomCondition and CustomValue parameter is built from oPMC, and each price mod
        ' is written to it. Conditions are therefore judged against the same container that
        ' receives the value.
        Dim oPMC As PriceModContainer

        ' oWinInfo supplies the question answers and also holds the CF_ values and CFNotSet_ flags
        ' that every test reads and updates.
        Dim oWinInfo As WindowInfo_PB7
        Dim oGAInfo As GrilleAppInfo_PB7

        ' sPrice and sCost are shared by the four price steps of a unit. Each step assigns both
        ' before reading them, so no figure carries over from an earlier step or unit.
        Dim sPrice As Single
        Dim sCost As Single
        ' These three strings are used only by the Half Pair lookup.
        Dim sLookupAnswer As String
        Dim sLookupResult As String
        Dim sDependencyResult As String

        Dim iCntr2 As Integer
        ' bCondition holds one test at a time. The sash-only, frame-only and Astragal tests each
        ' begin by assigning it afresh, so the Half Pair outcome has no effect on them.
        Dim bCondition As Boolean

        Dim oWSInfo As WindowSetInfo_PB7


        oWSInfo = Nothing
        ' When iWindowCount is zero or negative, the range 0 To iWindowCount - 1 is empty and no
        ' container or history entry is touched.
        For iCount = 0 To iWindowCount - 1

            ' The same index selects the unit's price mod container, its info and its grille info,
            ' so these lists must stay aligned by unit.
            oPMC = m_lUnitPriceMods(iCount)
            oWinInfo = lWinInfos(iCount)
            oGAInfo = lGaInfos(iCount)

            ' The first window set whose Windows contains this unit is taken, and later sets are
            ' not searched.
            For iCntr2 = 0 To iWindowsetCount - 1
                If lWsInfos(iCntr2).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWSInfo = lWsInfos(iCntr2)
                    Exit For
                End If
            Next


            ' Half Pair test with six AND chains joined by OR, since each later chain runs only
            ' while bCondition is still False. Every chain needs a size answer other than
            ' "Oversized", IsLooseSash, IsMajestaDH and not IsVinyl. The chains differ only in
            ' DoubleHung, SingleHung or SashKit combined with SUTop or SUBottom. A step is skipped
            ' once bCondition is False, so later conditions in a failed chain are never evaluated
            ' for that unit. A Nothing answer compares unequal to "Oversized" in Visual Basic, so
            ' it counts as not oversized.
            bCondition = Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            ' First chain: not oversized, IsDoubleHung, IsLooseSash, IsMajestaDH, IsSUTop, not
            ' IsVinyl. The steps are separate Ifs on bCondition rather than nested blocks, which
            ' is why a False result passes over every remaining step without a call.
            If bCondition Then
                ' A True CFNotSet_ flag means no value is stored yet. If the flag was already
                ' False when this runs, the stored CF_IsDoubleHung is read as it stands and
                ' CustomCondition is not called.
                If oWinInfo.CFNotSet_IsDoubleHung Then
                    ' The result is stored before the flag is cleared. If CustomCondition throws,
                    ' the flag stays set and the condition is evaluated again the next time it is
                    ' needed.
                    oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHung = False
                End If
                bCondition = oWinInfo.CF_IsDoubleHung
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bCondition = oWinInfo.CF_IsLooseSash
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsMajestaDH Then
                    oWinInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsMajestaDH = False
                End If
                bCondition = oWinInfo.CF_IsMajestaDH
            End If
            ' IsSUTop is the only condition that separates this chain from the second. A unit with
            ' IsSUTop True and IsVinyl False passes here, and the other five chains are skipped
            ' because each one is guarded by Not bCondition.
            If bCondition Then
                If oWinInfo.CFNotSet_IsSUTop Then
                    oWinInfo.CF_IsSUTop = CustomCondition("IsSUTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSUTop = False
                End If
                bCondition = oWinInfo.CF_IsSUTop
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' Every Half Pair chain ends with this negated IsVinyl test, so the method sets no
                ' Half Pair for a unit whose IsVinyl is True.
                bCondition = Not oWinInfo.CF_IsVinyl
            End If

            ' Second chain, tried only after the first failed, with IsSUBottom in place of
            ' IsSUTop. Example: size answer other than "Oversized", IsDoubleHung, IsLooseSash and
            ' IsMajestaDH True, IsSUTop False. The first chain stops at IsSUTop. Here the first
            ' three conditions are read from stored values, IsSUBottom is computed, and with
            ' IsVinyl False bCondition ends True.
            If Not bCondition Then
                ' The size check heads every chain. For an "Oversized" unit each chain stops at
                ' this step, so the Half Pair test makes no CustomCondition call for that unit.
                bCondition = Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If oWinInfo.CFNotSet_IsDoubleHung Then
                        oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHung = False
                    End If
                    bCondition = oWinInfo.CF_IsDoubleHung
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsMajestaDH Then
                        oWinInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bCondition = oWinInfo.CF_IsMajestaDH
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSUBottom Then
                        oWinInfo.CF_IsSUBottom = CustomCondition("IsSUBottom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSUBottom = False
                    End If
                    bCondition = oWinInfo.CF_IsSUBottom
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Third chain: IsSingleHung replaces IsDoubleHung and comes after IsMajestaDH, paired
            ' with IsSUTop.
            If Not bCondition Then
                bCondition = Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsMajestaDH Then
                        oWinInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bCondition = oWinInfo.CF_IsMajestaDH
                End If
                If bCondition Then
                    ' This is the first place in the method that can call CustomCondition for
                    ' IsSingleHung. It is reached only by a unit that failed both double-hung
                    ' chains and passed the size, IsLooseSash and IsMajestaDH checks here.
                    If oWinInfo.CFNotSet_IsSingleHung Then
                        oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = oWinInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSUTop Then
                        oWinInfo.CF_IsSUTop = CustomCondition("IsSUTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSUTop = False
                    End If
                    bCondition = oWinInfo.CF_IsSUTop
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Fourth chain: the same as the third but with IsSUBottom. A unit that failed the
            ' third chain only on IsSUTop is rechecked here, with IsLooseSash, IsMajestaDH and
            ' IsSingleHung already stored.
            If Not bCondition Then
                bCondition = Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsMajestaDH Then
                        oWinInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bCondition = oWinInfo.CF_IsMajestaDH
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSingleHung Then
                        oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = oWinInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSUBottom Then
                        oWinInfo.CF_IsSUBottom = CustomCondition("IsSUBottom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSUBottom = False
                    End If
                    bCondition = oWinInfo.CF_IsSUBottom
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Fifth and sixth chains use IsSashKit where the third and fourth used IsSingleHung,
            ' first with IsSUTop and then with IsSUBottom.
            If Not bCondition Then
                bCondition = Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsMajestaDH Then
                        oWinInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bCondition = oWinInfo.CF_IsMajestaDH
                End If
                If bCondition Then
                    ' IsSashKit is only evaluated for a unit that failed all four earlier chains
                    ' and still passes the size, IsLooseSash and IsMajestaDH checks in this chain.
                    If oWinInfo.CFNotSet_IsSashKit Then
                        oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSashKit = False
                    End If
                    bCondition = oWinInfo.CF_IsSashKit
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSUTop Then
                        oWinInfo.CF_IsSUTop = CustomCondition("IsSUTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSUTop = False
                    End If
                    bCondition = oWinInfo.CF_IsSUTop
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Last Half Pair chain. If it fails, bCondition stays False and the method does not
            ' touch the "Half Pair" key of this container for this unit.
            If Not bCondition Then
                bCondition = Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsMajestaDH Then
                        oWinInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bCondition = oWinInfo.CF_IsMajestaDH
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSashKit Then
                        oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSashKit = False
                    End If
                    bCondition = oWinInfo.CF_IsSashKit
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSUBottom Then
                        oWinInfo.CF_IsSUBottom = CustomCondition("IsSUBottom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSUBottom = False
                    End If
                    bCondition = oWinInfo.CF_IsSUBottom
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Reached when any one of the six chains passed. The value written does not depend on
            ' which chain it was.
            If bCondition Then

                ' The lookup gets the unit's pricing lookup answer, fixed strings and the price
                ' book ID. Nothing else from the unit is passed, so the chain that passed does not
                ' change the arguments.
                sLookupAnswer = oWinInfo.QV16_Unit_PricingLookupAnswer
                ' This is reset for each unit so no value from an earlier unit is passed into the
                ' lookup.
                sLookupResult = String.Empty
                sDependencyResult = "DH Sash Half Pair Charge Magnum 2017"

                sPrice = DataAccess.LookupPricingAttr(sDependencyResult, "0", sLookupAnswer, sLookupResult, m_iPriceBookID)
                ' The looked-up price is not rounded, so price and cost in the history entry are
                ' the same figure.
                sCost = sPrice
                ' The container is updated before the history call, so if AddPricingHistory
                ' throws, the container already holds the new Half Pair value.
                oPMC.SetPriceModValue("Half Pair", sPrice)
                ' Bug 85480
                AddPricingHistory("Half Pair", sPrice, iCount, -1, -1, -1, "=", 85480, sCost, False)
            End If

            ' IsForgent is evaluated here for every unit, so the check on it in the frame-only
            ' chain always finds the cached value.
            If oWinInfo.CFNotSet_IsForgent Then
                oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsForgent = False
            End If
            ' Sash-only Base Price needs not IsForgent, IsLooseSash, not IsMultiSlide,
            ' IsSlidingDoor, IsSubUnitIncludedSash and not IsVinyl, all together.
            bCondition = Not oWinInfo.CF_IsForgent
            ' Example: a sliding door with IsForgent False, IsLooseSash True, IsMultiSlide False,
            ' IsSubUnitIncludedSash True and IsVinyl False passes. The same unit with IsMultiSlide
            ' True stops at the next step, and IsSlidingDoor, IsSubUnitIncludedSash and IsVinyl
            ' are not evaluated in this chain.
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bCondition = oWinInfo.CF_IsLooseSash
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsMultiSlide Then
                    oWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsMultiSlide = False
                End If
                bCondition = Not oWinInfo.CF_IsMultiSlide
            End If
            If bCondition Then
                ' When IsSlidingDoor is computed here, the first Astragal alternative later reads
                ' the stored value instead of calling CustomCondition again.
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCondition = oWinInfo.CF_IsSlidingDoor
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bCondition = oWinInfo.CF_IsSubUnitIncludedSash
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWinInfo.CF_IsVinyl
            End If

            ' The sash-only price comes from CustomValue, with a new parameter built from the same
            ' container and price book ID that the conditions used.
            If bCondition Then

                sPrice = CustomValue("ReturnSashOnlyPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                ' sCost takes the price before rounding, so history records the unrounded figure
                ' as cost beside the rounded price.
                sCost = sPrice

                sPrice = Round(sPrice, 1.0!, RoundingDirections.updown0)


                oPMC.SetPriceModValue("Base Price", sPrice)
                ' Bug 85481
                AddPricingHistory("Base Price", sPrice, iCount, -1, -1, -1, "=", 85481, sCost, False)

            End If

            ' Frame-only Base Price is a single AND chain. It needs IsLooseFrame, and none of
            ' Is4500, IsExteriorDoor, IsFoldingDoorOrWindow, IsForgent, IsInteriorDoor,
            ' IsLiftandSlide, IsMultiSlide, IsPivotDoor or IsVinyl.
            If oWinInfo.CFNotSet_Is4500 Then
                ' The chain checks six exclusions before IsLooseFrame. Example: a unit whose
                ' IsInteriorDoor is True stops at that step, and IsLiftandSlide, IsLooseFrame,
                ' IsMultiSlide, IsPivotDoor and IsVinyl are not evaluated in this chain.
                oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_Is4500 = False
            End If
            bCondition = Not oWinInfo.CF_Is4500
            If bCondition Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = Not oWinInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bCondition = Not oWinInfo.CF_IsFoldingDoorOrWindow
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsForgent Then
                    oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsForgent = False
                End If
                bCondition = Not oWinInfo.CF_IsForgent
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsInteriorDoor Then
                    oWinInfo.CF_IsInteriorDoor = CustomCondition("IsInteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsInteriorDoor = False
                End If
                bCondition = Not oWinInfo.CF_IsInteriorDoor
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLiftandSlide Then
                    oWinInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLiftandSlide = False
                End If
                bCondition = Not oWinInfo.CF_IsLiftandSlide
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = oWinInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsMultiSlide Then
                    oWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsMultiSlide = False
                End If
                bCondition = Not oWinInfo.CF_IsMultiSlide
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsPivotDoor Then
                    oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsPivotDoor = False
                End If
                bCondition = Not oWinInfo.CF_IsPivotDoor
            End If
            If bCondition Then
                ' Both Base Price chains end with not IsVinyl, so the method sets neither Base
                ' Price value for a unit whose IsVinyl is True.
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWinInfo.CF_IsVinyl
            End If

            If bCondition Then
                ' This uses the same "Base Price" key as the sash-only step above, and nothing in
                ' this chain excludes sliding doors. When both chains pass for a unit, this later
                ' value is the one set, and both history entries are written.
                sPrice = CustomValue("ReturnFrameOnlyPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                sCost = sPrice
                ' As with the sash-only price, sCost keeps the unrounded value. The step here is
                ' 0.05, against 1.0 for the sash-only price.
                sPrice = Round(sPrice, 0.05!, RoundingDirections.updown0)
                oPMC.SetPriceModValue("Base Price", sPrice)
                ' Bug 85482
                AddPricingHistory("Base Price", sPrice, iCount, -1, -1, -1, "=", 85482, sCost, False)

            End If


            ' Astragal test with nine alternatives, each tried only while none before it has
            ' passed. Only the first two and the last require not IsVinyl. The folding and
            ' multi-slide alternatives apply whatever IsVinyl returns.
            If oWinInfo.CFNotSet_IsLooseAstragal Then
                oWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseAstragal = False
            End If
            ' First alternative: IsLooseAstragal, IsSlidingDoor and not IsVinyl. Unlike the Half
            ' Pair chains, the alternatives do not share a common first step, so each one begins
            ' with its own condition.
            bCondition = oWinInfo.CF_IsLooseAstragal
            If bCondition Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCondition = oWinInfo.CF_IsSlidingDoor
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWinInfo.CF_IsVinyl
            End If

            ' Second alternative: IsExteriorDoor, IsLooseAstragal, not IsVinyl. Its first step is
            ' unguarded, so IsExteriorDoor is computed for every unit that failed the first
            ' alternative, even when IsLooseAstragal is already known to be False.
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = oWinInfo.CF_IsExteriorDoor
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseAstragal Then
                        oWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseAstragal = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseAstragal
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Third alternative: IsFoldingDoorOrWindow and IsLooseAstragal, with no vinyl check.
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bCondition = oWinInfo.CF_IsFoldingDoorOrWindow
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseAstragal Then
                        oWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseAstragal = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseAstragal
                End If
            End If

            ' Fourth alternative: IsCompleteUnit and IsFoldingDoorOrWindow. Example: a complete
            ' folding unit without a loose astragal fails the third alternative at
            ' IsLooseAstragal. It passes here, with IsFoldingDoorOrWindow read from the value the
            ' third alternative stored.
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = oWinInfo.CF_IsCompleteUnit
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bCondition = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
            End If

            If Not bCondition Then
                ' This is True only when the WithAstragal answer is "Yes" and its question is
                ' visible. Because of AndAlso, IsVisible is not called for any other answer. The
                ' If(..., 1, 0) <> 0 form gives the same result as the plain condition.
                bCondition = If((oWinInfo.QV38_HardwareAccessories_WithAstragalAnswer = "Yes") AndAlso IsVisible(oWinInfo.Q38_HardwareAccessories_WithAstragal), 1, 0) <> 0
                ' Fifth alternative: the visible "Yes" answer for WithAstragal, plus
                ' IsFoldingDoorOrWindow and IsLooseSash. A Nothing answer compares unequal to
                ' "Yes", so it fails this first step.
                If bCondition Then
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bCondition = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseSash
                End If
            End If

            ' Sixth alternative: IsLooseAstragal and IsMultiSlide, the multi-slide counterpart of
            ' the third.
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsLooseAstragal Then
                    oWinInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseAstragal = False
                End If
                bCondition = oWinInfo.CF_IsLooseAstragal
                If bCondition Then
                    If oWinInfo.CFNotSet_IsMultiSlide Then
                        oWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMultiSlide = False
                    End If
                    bCondition = oWinInfo.CF_IsMultiSlide
                End If
            End If

            ' Seventh alternative: IsCompleteUnit and IsMultiSlide, the multi-slide counterpart of
            ' the fourth.
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = oWinInfo.CF_IsCompleteUnit
                If bCondition Then
                    If oWinInfo.CFNotSet_IsMultiSlide Then
                        oWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMultiSlide = False
                    End If
                    bCondition = oWinInfo.CF_IsMultiSlide
                End If
            End If

            ' Eighth alternative: the WithAstragal test of the fifth alternative with IsLooseSash
            ' and IsMultiSlide. IsVisible is not stored, so for a "Yes" answer it can run twice
            ' for the same unit, once here and once in the fifth alternative.
            If Not bCondition Then
                bCondition = If((oWinInfo.QV38_HardwareAccessories_WithAstragalAnswer = "Yes") AndAlso IsVisible(oWinInfo.Q38_HardwareAccessories_WithAstragal), 1, 0) <> 0
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsMultiSlide Then
                        oWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMultiSlide = False
                    End If
                    bCondition = oWinInfo.CF_IsMultiSlide
                End If
            End If

            ' Ninth and last alternative: IsExteriorDoor, IsLooseStationaryAstragal and not
            ' IsVinyl. If it also fails, no Astragal value is written for this unit.
            If Not bCondition Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = oWinInfo.CF_IsExteriorDoor
                If bCondition Then
                    ' This uses IsLooseStationaryAstragal rather than IsLooseAstragal, so an
                    ' exterior door that is not vinyl reaches the astragal price through either
                    ' flag.
                    If oWinInfo.CFNotSet_IsLooseStationaryAstragal Then
                        oWinInfo.CF_IsLooseStationaryAstragal = CustomCondition("IsLooseStationaryAstragal", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseStationaryAstragal = False
                    End If
                    bCondition = oWinInfo.CF_IsLooseStationaryAstragal
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' bCondition is True here when any one of the nine alternatives passed. The price
            ' written does not depend on which one it was.
            If bCondition Then
                sPrice = CustomValue("ReturnAstragalOnlyPrice", New CustomPricingValueParam(oPMC, m_iPriceBookID))
                sCost = sPrice
                ' The astragal price is stored unrounded, so price and cost match in history.
                oPMC.SetPriceModValue("Astragal", sPrice)
                ' Bug 85483
                AddPricingHistory("Astragal", sPrice, iCount, -1, -1, -1, "=", 85483, sCost, False)

            End If
        Next

    End Sub


End Class

' Adjusts the shared "Head\Seat Board Material" price mod for one wrapping, using the first
' window's extension-jamb species answer and the wrap's head/seat board answer. A first group of
' chained conditions decides whether a species multiplier from a pricing table applies. If it
' does, the mod is multiplied and the "Temp Head\Seat Board Price" base is then subtracted, so
' only the add-on remains. A second group of chains looks for a head-board-only, non-vinyl bay or
' bow configuration and, on a match, halves the mod. Custom conditions are evaluated lazily and
' stored on wrapProps, and each change to the mod is logged with AddPricingHistory.
Option Strict Off
Option Explicit On

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

	''' <summary>
	''' Works only through wrapProps, the first window info and the class-level m_CommonPriceMods
	''' and m_iPriceBookID, and returns nothing. Its effects are the changed "Head\Seat Board
	''' Material" mod, the pricing history rows, and the condition results cached back onto
	''' wrapProps. The multiply-then-subtract step runs before the halving step, so when both match,
	''' the halving acts on the net add-on rather than on the full multiplied price.
	''' </summary>
	<WeltaRia.JitInPKCachingAttribute()>
	Private Sub GeneratePriceMods_PB7_S6(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

		'TFS#11918 - Rename Head Board to Head and Seat Board Material
		Dim v As Single
		' Holds the extra figure passed to each AddPricingHistory call: the looked-up multiplier,
		' then the base price that was subtracted, then the halved value itself.
		Dim tmpMaterialPrice As Single
		' Running result of the current condition chain; each later alternative is tried only
		' while this is still False, so the chains in a group behave as an OR of AND-chains.
		Dim bApply As Boolean


        ' Starts as Nothing and is set from the first window-set entry below.
        Dim ws As WindowSetInfo_PB7 = Nothing

        ' Only element 0 is read, so lWinInfos must hold at least one element or the indexing
        ' throws; all species answers below come from this first window.
        Dim wi As WindowInfo_PB7 = lWinInfos(0)
        ' Like the other two arrays, lGaInfos is indexed at 0 and so must not be empty.
        Dim ga As GrilleAppInfo_PB7 = lGaInfos(0)
        ' Takes the first window-set entry; lWsInfos must not be empty.
        ws = lWsInfos(0)


        'TFS#11918 - Rename Head Board to Head and Seat Board Material
        'Pattern: Triple State or Pairs Of SubQuestion/Answer, No Like Answer
        bApply = wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Pine" AndAlso IsVisible(wi.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
        ' AndAlso short-circuits, so once any comparison fails, the later answer comparisons and
        ' IsVisible calls in the chain are skipped; Pine, Mixed Grain Fir and Custom therefore
        ' never receive the multiplier here.
        bApply = bApply AndAlso wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Mixed Grain Fir" AndAlso IsVisible(wi.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
        bApply = bApply AndAlso wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Custom" AndAlso IsVisible(wi.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
        ' The wrap answer must equal this exact text and its question must be visible; this first
        ' alternative covers the head-and-seat-board case.
        bApply = bApply AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board and Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
        If bApply Then
            ' The CFNotSet flag makes CustomCondition run at most once per condition on this
            ' wrapProps; later checks in this method reuse the stored CF_ value instead of
            ' evaluating again.
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            ' Component-part wraps are excluded, so a True custom condition turns the chain off.
            bApply = Not wrapProps.CF_IsComponentParts
        End If
        If bApply Then
            ' Vinyl is checked only after component parts has passed, so for wraps already
            ' excluded as component parts, IsVinyl is not evaluated by this chain.
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bApply = Not wrapProps.CF_IsVinyl
        End If

        ' Second alternative: the same species checks, but for the head-board-only answer; it runs
        ' only if the first chain ended False.
        If Not bApply Then
            bApply = wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Pine" AndAlso IsVisible(wi.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
            bApply = bApply AndAlso wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Mixed Grain Fir" AndAlso IsVisible(wi.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
            bApply = bApply AndAlso wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Custom" AndAlso IsVisible(wi.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
            ' The answer text differs from the first chain only in the seat-board part; the three
            ' chains together accept exactly the three listed head/seat board answers.
            bApply = bApply AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bApply Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bApply = Not wrapProps.CF_IsComponentParts
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bApply = Not wrapProps.CF_IsVinyl
            End If
        End If

        ' Third alternative, for the seat-board-only answer; it runs only if neither earlier chain
        ' matched.
        If Not bApply Then
            bApply = wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Pine" AndAlso IsVisible(wi.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
            bApply = bApply AndAlso wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Mixed Grain Fir" AndAlso IsVisible(wi.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
            bApply = bApply AndAlso wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Custom" AndAlso IsVisible(wi.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
            bApply = bApply AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "No Head Board, With Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bApply Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bApply = Not wrapProps.CF_IsComponentParts
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bApply = Not wrapProps.CF_IsVinyl
            End If
        End If

        ' Reached when any of the three chains matched. Example: a multiplier of 1.2, a current
        ' material mod of 100 and a temp base of 100 give 1.2 × 100 = 120, then 120 − 100 = 20
        ' left in the mod.
        If bApply Then
            'Triple State Table Look-up
            Dim strInputValue As String = wi.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer
            Dim strColumn2Value As String = String.Empty   'produces * match on col 2

            ' The table name, including its year, is used verbatim as the lookup key, so it must
            ' match the pricing data exactly.
            Dim strTable As String = "Head\Seat Board Species Multiplier 2014"
            ' The DirectCast succeeds only when this object is a WeltaRia.VSAPKLibrary at runtime;
            ' otherwise an InvalidCastException is thrown. The lookup returns the Single
            ' multiplier for this species within the current price book.
            v = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(strTable, "0", strInputValue, strColumn2Value, m_iPriceBookID)
            ' The raw multiplier is kept so that the history row can show the factor that was
            ' applied.
            tmpMaterialPrice = v

            'TFS#11918 - Rename Head Board to Head and Seat Board Material
            v *= m_CommonPriceMods.GetPriceModValue("Head\Seat Board Material")
            ' The mod now holds multiplier × prior value; the subtraction below reads it back from
            ' m_CommonPriceMods, so this store must happen first.
            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Material", v)
            ' Logs the multiplied value with the "x" operator and the multiplier as the extra
            ' figure.
            AddPricingHistory("Head\Seat Board Material", v, -1, -1, -1, -1, "x", 85655, tmpMaterialPrice, False)

            'mod value back to base price...
            v = m_CommonPriceMods.GetPriceModValue("Temp Head\Seat Board Price")
            ' The base price is remembered so that the next history row shows what was subtracted.
            tmpMaterialPrice = v

            'TFS#11918 - Rename Head Board to Head and Seat Board Material
            'subtract base component price again, so only net add-on amount is left in PriceMod value
            v = m_CommonPriceMods.GetPriceModValue("Head\Seat Board Material") - v
            ' Reads the just-stored multiplied value and subtracts the base; with the numbers
            ' above, 120 − 100 = 20, and a multiplier of 1.0 would leave 0.
            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Material", v)
            ' Logs the net add-on with the "-" operator and the subtracted base price.
            AddPricingHistory("Head\Seat Board Material", v, -1, -1, -1, -1, "-", 85656, tmpMaterialPrice, False)
        End If


        'Pattern: State Machine
        bApply = wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
        ' Every chain in this group excludes vinyl wraps first, reusing the cached IsVinyl result
        ' whenever an earlier chain has already evaluated it.
        If bApply Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bApply = Not wrapProps.CF_IsVinyl
        End If
        If bApply Then
            ' First chain: casement bay, standard size, not component parts.
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            ' Unlike the exclusions, this condition must be True for the chain to continue.
            bApply = wrapProps.CF_IsCasementBay
        End If
        If bApply Then
            ' Standard-size bays pass here; the non-standard case is handled by a later chain.
            If wrapProps.CFNotSet_IsStandardSizeBay Then
                wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBay = False
            End If
            bApply = wrapProps.CF_IsStandardSizeBay
        End If
        If bApply Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bApply = Not wrapProps.CF_IsComponentParts
        End If

        'Pattern: State Machine
        If Not bApply Then
            ' Second chain: casement bow of standard size.
            bApply = wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bApply Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bApply = Not wrapProps.CF_IsVinyl
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                ' The bow conditions are evaluated only when the casement-bay chain failed, so a
                ' bay wrap may never evaluate IsCasementBow here.
                bApply = wrapProps.CF_IsCasementBow
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsStandardSizeBow Then
                    wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBow = False
                End If
                bApply = wrapProps.CF_IsStandardSizeBow
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bApply = Not wrapProps.CF_IsComponentParts
            End If
        End If

        'Pattern: State Machine
        If Not bApply Then
            ' Third chain: casement bow that is not standard size; together with the previous
            ' chain, this accepts any casement bow.
            bApply = wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bApply Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bApply = Not wrapProps.CF_IsVinyl
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bApply = wrapProps.CF_IsCasementBow
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsStandardSizeBow Then
                    wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBow = False
                End If
                ' The size test is negated here, in contrast with the previous chain.
                bApply = Not wrapProps.CF_IsStandardSizeBow
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bApply = Not wrapProps.CF_IsComponentParts
            End If
        End If

        'Pattern: State Machine
        If Not bApply Then
            ' Fourth chain: double-hung bay of standard size.
            bApply = wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bApply Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bApply = Not wrapProps.CF_IsVinyl
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bApply = wrapProps.CF_IsDoubleHungBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                bApply = wrapProps.CF_IsStandardSizeBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bApply = Not wrapProps.CF_IsComponentParts
            End If
        End If

        'Pattern: State Machine
        If Not bApply Then
            ' Fifth chain: single-hung bay of standard size.
            bApply = wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bApply Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bApply = Not wrapProps.CF_IsVinyl
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bApply = wrapProps.CF_IsSingleHungBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                bApply = wrapProps.CF_IsStandardSizeBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bApply = Not wrapProps.CF_IsComponentParts
            End If
        End If

        'Pattern: State Machine
        If Not bApply Then
            ' Sixth chain: casement bay that is not standard size; together with the first chain,
            ' this accepts any casement bay.
            bApply = wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bApply Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bApply = Not wrapProps.CF_IsVinyl
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsCasementBay Then
                    wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBay = False
                End If
                bApply = wrapProps.CF_IsCasementBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                ' The negated size test is the only difference from the first chain.
                bApply = Not wrapProps.CF_IsStandardSizeBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bApply = Not wrapProps.CF_IsComponentParts
            End If
        End If

        'Pattern: State Machine
        If Not bApply Then
            ' Seventh chain: double-hung bay that is not standard size, pairing with the fourth
            ' chain.
            bApply = wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bApply Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bApply = Not wrapProps.CF_IsVinyl
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bApply = wrapProps.CF_IsDoubleHungBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                ' The negated size test pairs with the standard-size test in the fourth chain.
                bApply = Not wrapProps.CF_IsStandardSizeBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bApply = Not wrapProps.CF_IsComponentParts
            End If
        End If

        'Pattern: State Machine
        If Not bApply Then
            ' Eighth chain: single-hung bay that is not standard size, pairing with the fifth
            ' chain. Taken together, the eight chains accept any non-vinyl, non-component
            ' head-board-only wrap that is a casement bay, casement bow, double-hung bay or
            ' single-hung bay, whatever its standard-size result.
            bApply = wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard)
            If bApply Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bApply = Not wrapProps.CF_IsVinyl
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bApply = wrapProps.CF_IsSingleHungBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                ' The negated size test pairs with the standard-size test in the fifth chain.
                bApply = Not wrapProps.CF_IsStandardSizeBay
            End If
            If bApply Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bApply = Not wrapProps.CF_IsComponentParts
            End If
        End If

        ' Reached when any of the eight chains matched. The current mod value is halved, so the
        ' earlier net add-on of 20 becomes 10; if the multiplier block did not run, whatever value
        ' the mod already held is halved instead.
        If bApply Then
            'SCR 9366 - Wood Material Add-on Price for head board only answers
            'halve the Head\Seat Board Material price mod
            v = m_CommonPriceMods.GetPriceModValue("Head\Seat Board Material")
            ' The F suffix makes the literal a Single, so the arithmetic stays in Single like the
            ' stored mod value.
            v *= 0.5F
            ' The halved value is recorded as both the logged value and the extra figure.
            tmpMaterialPrice = v
            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Material", v)
            ' Logs the halved value with the "=" operator, marking it as a direct replacement
            ' rather than a factor or a subtraction.
            AddPricingHistory("Head\Seat Board Material", v, -1, -1, -1, -1, "=", 85657, tmpMaterialPrice, False)
        End If

    End Sub

End Class

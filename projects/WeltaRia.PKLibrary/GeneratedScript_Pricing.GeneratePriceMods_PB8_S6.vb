' Adjusts the shared "Head\Seat Board Material" price modifier in m_CommonPriceMods, using answers
' from the first window and from wrapProps. The first block applies when a species other than
' Pine, Mixed Grain Fir or Custom is chosen with one of three head/seat board answers on a unit
' that is neither vinyl nor component parts. It multiplies the modifier by a species multiplier
' looked up from pricing data, then subtracts the "Temp Head\Seat Board Price" modifier so only
' the difference remains. The second block always runs after the first, whatever the first
' decided, and halves the modifier when only a head board is chosen on certain non-vinyl bay or
' bow types. Custom conditions are evaluated lazily and cached on wrapProps through paired CF_ and
' CFNotSet_ fields. Each change to the modifier is written to the pricing history.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Returns nothing; its only effects are on m_CommonPriceMods, the pricing history and the
    ''' condition cache in wrapProps. The price decisions read only wininfo and wrapProps, so the
    ''' order in which this runs against other price-mod routines decides what "Head\Seat Board
    ''' Material" and "Temp Head\Seat Board Price" hold when it starts.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S6(ByVal iWindowCount As Integer, _
                                ByVal iMullCount As Integer, _
                                ByVal iWindowsetCount As Integer, _
                                ByVal oWrap As AVSAWrapping, _
                                ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB8, _
                                ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB8, _
                                ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB8, _
                                ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB8, _
                                ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB8, _
                                ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB8, _
                                ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB8, _
                                ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB8)
        ' dPrice1 is the working value that gets stored back into the modifier, while dPrice2 is
        ' the second figure handed to AddPricingHistory. Both are Single, so all arithmetic here
        ' is single precision.
        Dim dPrice1 As Single
        Dim dPrice2 As Single
        Dim gainfo As GeneratedScript_Pricing.GrilleAppInfo_PB8
        Dim sAnswerName As String
        Dim sAnswerPriceType As String
        Dim sLookupKey As String
        ' Holds the result of the condition currently being assembled. Each alternative below
        ' resets it from scratch before testing its own clauses.
        Dim temp12151 As Boolean
        Dim wininfo As GeneratedScript_Pricing.WindowInfo_PB8
        Dim wsInfo As WindowSetInfo_PB8 = Nothing
        ' Index 0 is read from lWinInfos, lGaInfos and lWsInfos without any check, so each array
        ' must have at least one element or an IndexOutOfRangeException is thrown before any
        ' pricing happens.
        wininfo = lWinInfos(0)
        gainfo = lGaInfos(0)
        wsInfo = lWsInfos(0)
        'Adding Head\Seat Board Material.
        'Div: Group: Type: Opt:
        'Q11: Multiplier  for 3" Ext Jamb, Head and/or Seat Board Species Selection
        '0305/10/1/5
        'Answer: Price: % Desc: Type: Actual Price:
        'Pine  $0.00 $0.00
        'Mixed Grain Fir  $0.00 $0.00
        'Custom  $0.00 $0.00

        '<CalcMultiplier DescriptionFrom="WindowAnswer" FormulaLookupKey="Head/Seat Board Species Multiplier" MaterialRef="Head\Seat Board Species Multiplier 2014" />
        temp12151 = (wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Pine" AndAlso Me.IsVisible(wininfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
        ' The species exclusions are chained with AndAlso. Once one fails, later comparisons and
        ' IsVisible calls are skipped. A hidden Q11 question makes the whole first block fail
        ' whatever its answer says.
        temp12151 = (temp12151 AndAlso wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Mixed Grain Fir" AndAlso Me.IsVisible(wininfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
        temp12151 = (temp12151 AndAlso wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Custom" AndAlso Me.IsVisible(wininfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
        ' This first alternative needs both boards. The two retries below are identical except
        ' that they accept the head-only and the seat-only answers, so together they admit exactly
        ' these three Q9 answers.
        temp12151 = (temp12151 AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board and Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
        If temp12151 Then
            ' Lazy cache: the CFNotSet_ flag starts true, the custom condition is evaluated once
            ' and stored in CF_IsComponentParts, and the flag is cleared so that later tests read
            ' the stored value. Because a condition is evaluated only when the chain reaches it, a
            ' flag can stay set when an earlier clause fails.
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            ' Component parts excludes the multiplier. In this block it is tested before vinyl, so
            ' IsVinyl is never evaluated for component-parts units here.
            temp12151 = Not wrapProps.CF_IsComponentParts
        End If
        ' Reached only while everything before it holds. A vinyl unit makes the alternative fail.
        If temp12151 Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            temp12151 = Not wrapProps.CF_IsVinyl
        End If
        ' Second alternative, tried only when the first failed. It recomputes every clause rather
        ' than reusing partial results, so a false from the first attempt cannot carry over.
        If Not temp12151 Then
            temp12151 = (wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Pine" AndAlso Me.IsVisible(wininfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
            temp12151 = (temp12151 AndAlso wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Mixed Grain Fir" AndAlso Me.IsVisible(wininfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
            temp12151 = (temp12151 AndAlso wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Custom" AndAlso Me.IsVisible(wininfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
            ' Differs from the first alternative only in accepting the head-board-only answer.
            temp12151 = (temp12151 AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
            If temp12151 Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                temp12151 = Not wrapProps.CF_IsComponentParts
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                temp12151 = Not wrapProps.CF_IsVinyl
            End If
        End If
        ' Third and last alternative, accepting the seat-board-only answer. If it fails too, the
        ' multiplier step is skipped and the modifier keeps its incoming value for the halving
        ' block.
        If Not temp12151 Then
            temp12151 = (wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Pine" AndAlso Me.IsVisible(wininfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
            temp12151 = (temp12151 AndAlso wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Mixed Grain Fir" AndAlso Me.IsVisible(wininfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
            temp12151 = (temp12151 AndAlso wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer <> "Custom" AndAlso Me.IsVisible(wininfo.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies))
            temp12151 = (temp12151 AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "No Head Board, With Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
            If temp12151 Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                temp12151 = Not wrapProps.CF_IsComponentParts
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                temp12151 = Not wrapProps.CF_IsVinyl
            End If
        End If
        ' True here means: Q11 visible with a species other than the three named, Q9 visible with
        ' one of the three board answers, and the unit is neither component parts nor vinyl.
        If temp12151 Then
            ' The chosen species answer itself is the lookup answer name, so each species gets its
            ' own row under the multiplier key.
            sAnswerName = wininfo.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer
            sAnswerPriceType = String.Empty
            sLookupKey = "Head\Seat Board Species Multiplier 2014"

            ' this code hardcoded, and looks at current answer to determine the species.
            dPrice1 = Me.DataAccess.LookupPricingAttr(sLookupKey, "0", sAnswerName, sAnswerPriceType, m_iPriceBookID)
            ' Keeps the raw multiplier so that the history entry can show both the multiplier and
            ' the resulting product.
            dPrice2 = dPrice1

            ' Worked example: with the modifier at 100 and a looked-up multiplier of 1.25, dPrice1
            ' becomes 125. That value is stored back and logged with the "x" marker and the
            ' multiplier 1.25 as the second figure.
            dPrice1 *= m_CommonPriceMods.GetPriceModValue("Head\Seat Board Material")

            'set the multipler as the price
            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Material", dPrice1)

            'add the history.
            Me.AddPricingHistory("Head\Seat Board Material", dPrice1, -1, -1, -1, -1, "x", 88077, dPrice2, False)

            ' replace the base material with it's multiplier
            ' temporary variable set in the get price mods routine
            dPrice1 = m_CommonPriceMods.GetPriceModValue("Temp Head\Seat Board Price")

            ' save it so there is no need to reprice in order to just a grill multiplier.
            dPrice2 = dPrice1

            ' Finally, subtract the base material from the option price
            dPrice1 = m_CommonPriceMods.GetPriceModValue("Head\Seat Board Material") - dPrice1
            ' Continuing the example: a temp price of 100 gives 125 - 100 = 25. When the temp
            ' price equals the incoming modifier, the result is that modifier times (multiplier -
            ' 1). A multiplier below 1 makes the result negative.
            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Material", dPrice1)

            ' Logs the subtraction with the "-" marker and the subtracted base as the second
            ' figure, under an id different from the multiply step. This lets the history show
            ' both stages.
            Me.AddPricingHistory("Head\Seat Board Material", dPrice1, -1, -1, -1, -1, "-", 88078, dPrice2, False)

        End If
        'Bugzilla#721-Included casement bays,Bay with stationary sidelights,Casement Bows and Bows with stationary Sidelights into Innies
        temp12151 = (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
        If temp12151 Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            temp12151 = Not wrapProps.CF_IsVinyl
        End If
        ' First pairing: casement bay with standard size.
        If temp12151 Then
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            temp12151 = wrapProps.CF_IsCasementBay
        End If
        ' Reached only for casement bays. IsStandardSizeBay is cached here and reused by the later
        ' bay alternatives.
        If temp12151 Then
            If wrapProps.CFNotSet_IsStandardSizeBay Then
                wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBay = False
            End If
            temp12151 = wrapProps.CF_IsStandardSizeBay
        End If
        ' In this block component parts is tested last, after the type and size conditions, so
        ' those are evaluated and cached even for component-parts units.
        If temp12151 Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            temp12151 = Not wrapProps.CF_IsComponentParts
        End If
        ' Second pairing: casement bow with standard size.
        If Not temp12151 Then
            temp12151 = (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
            If temp12151 Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                temp12151 = Not wrapProps.CF_IsVinyl
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                temp12151 = wrapProps.CF_IsCasementBow
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsStandardSizeBow Then
                    wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBow = False
                End If
                temp12151 = wrapProps.CF_IsStandardSizeBow
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                temp12151 = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Third pairing: casement bow that is not standard size. Combined with the previous
        ' alternative, any casement bow qualifies, although IsStandardSizeBow is still evaluated
        ' when the chain gets this far.
        If Not temp12151 Then
            temp12151 = (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
            If temp12151 Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                temp12151 = Not wrapProps.CF_IsVinyl
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                temp12151 = wrapProps.CF_IsCasementBow
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsStandardSizeBow Then
                    wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBow = False
                End If
                ' Negated here, unlike the previous alternative, which required the standard size.
                temp12151 = Not wrapProps.CF_IsStandardSizeBow
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                temp12151 = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Fourth pairing: double-hung bay with standard size.
        If Not temp12151 Then
            temp12151 = (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
            If temp12151 Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                temp12151 = Not wrapProps.CF_IsVinyl
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                temp12151 = wrapProps.CF_IsDoubleHungBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                temp12151 = wrapProps.CF_IsStandardSizeBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                temp12151 = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Fifth pairing: single-hung bay with standard size.
        If Not temp12151 Then
            temp12151 = (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
            If temp12151 Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                temp12151 = Not wrapProps.CF_IsVinyl
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                temp12151 = wrapProps.CF_IsSingleHungBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                temp12151 = wrapProps.CF_IsStandardSizeBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                temp12151 = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Sixth pairing: casement bay that is not standard size. Together with the first pairing,
        ' it admits any casement bay.
        If Not temp12151 Then
            temp12151 = (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
            If temp12151 Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                temp12151 = Not wrapProps.CF_IsVinyl
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsCasementBay Then
                    wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBay = False
                End If
                temp12151 = wrapProps.CF_IsCasementBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                ' Negated size test, the counterpart of the first pairing.
                temp12151 = Not wrapProps.CF_IsStandardSizeBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                temp12151 = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Seventh pairing: double-hung bay that is not standard size. With the fourth, any
        ' double-hung bay qualifies.
        If Not temp12151 Then
            temp12151 = (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
            If temp12151 Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                temp12151 = Not wrapProps.CF_IsVinyl
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                temp12151 = wrapProps.CF_IsDoubleHungBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                temp12151 = Not wrapProps.CF_IsStandardSizeBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                temp12151 = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Eighth pairing: single-hung bay that is not standard size. With the fifth, any
        ' single-hung bay qualifies.
        If Not temp12151 Then
            temp12151 = (wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer = "With Head Board, No Seat Board" AndAlso Me.IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard))
            If temp12151 Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                temp12151 = Not wrapProps.CF_IsVinyl
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                temp12151 = wrapProps.CF_IsSingleHungBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                temp12151 = Not wrapProps.CF_IsStandardSizeBay
            End If
            If temp12151 Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(Me.m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                temp12151 = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Net condition: Q9 visible with the head-board-only answer, not vinyl, not component
        ' parts, and the unit is a casement bay, casement bow, double-hung bay or single-hung bay
        ' of either size.
        If temp12151 Then
            ' when only 1 head/seat board here's the formula
            dPrice1 = m_CommonPriceMods.GetPriceModValue("Head\Seat Board Material")
            ' Halves whatever the modifier holds. In the earlier example the 25 left by the first
            ' block becomes 12.5. If the first block was skipped and the modifier was 100, it
            ' becomes 50.
            dPrice1 *= 0.5F
            dPrice2 = dPrice1
            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Material", dPrice1)
            ' Logged with the "=" marker. Both figures passed are the same halved value, because
            ' dPrice2 was copied after the multiplication.
            Me.AddPricingHistory("Head\Seat Board Material", dPrice1, -1, -1, -1, -1, "=", 88079, dPrice2, False)

        End If

    End Sub

End Class

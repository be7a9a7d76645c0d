' Adds handicap-sill amounts to each unit's "Sill" price modifier in a partial pricing class built
' on NonCS_Pricing. One private routine walks the units by index. It reads per-unit answers from
' the window infos and shared door-sill answers from wrapProps. Custom conditions are evaluated
' lazily and cached on each window info object. Two independent steps each test a series of
' alternative condition chains. When any chain in a step holds, a price is looked up for that
' step's result name, added to the running Sill value and logged with AddPricingHistory.
' m_lUnitPriceMods, lWinInfos and lGaInfos are all read at every index below iWindowCount, so they
' must be at least that long.
Imports WeltaRia.Interface
Imports WeltaRia.VSALibrary

Imports System.Windows.Forms
Imports WeltaRiaExceptionHandling
Imports WeltaRia.DataAccessInterface

Partial Public Class GeneratedScript_Pricing
    Inherits PKLibrary.NonCS_Pricing

    ''' <summary>
    ''' For each unit, step C1 can add the "XD Handicap Sill Outswing 2Wide 2017" amount to the
    ''' unit's Sill entry, and step C2 can add the "XD Handicap Sill Outswing 2Wide Over60 2017"
    ''' amount. Neither step stops the other. Because the condition results are cached in CF_ fields
    ''' on each WindowInfo_PB8, calling this method also changes those objects. With iWindowCount
    ''' zero or negative the loop body never runs.
    ''' </summary>
    <WeltaRia.JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S82(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        Dim sSelectedOption As String
        Dim sKey As String
        Dim sResult As String
        Dim bSuccess As Boolean
        ' Holds the current unit's price modifiers. Both steps read and write its "Sill" value, so
        ' their amounts accumulate on the same entry.
        Dim oPriceModContainer As PKLibrary.NonCS_Pricing.PriceModContainer

        ' Initialised once before the loop and never reset per unit. When no window set contains
        ' the current window, it keeps the set found for an earlier unit, or Nothing for the first
        ' unit.
        Dim oCurrentWindowSet As WindowSetInfo_PB8 = Nothing
        Dim oWin As WindowInfo_PB8
        Dim oGA As GrilleAppInfo_PB8

        ' dNonHistory_Price keeps the looked-up amount on its own, while dNew_Price becomes the
        ' running Sill total. Both are Single.
        Dim dNonHistory_Price As Single
        Dim dNew_Price As Single

        ' Each step is an OR of alternative chains written as If Not bSuccess blocks. A chain runs
        ' only while no earlier chain of the same step has matched, and the step's price is added
        ' once if any chain matched. C2 opens with a fresh assignment to bSuccess, so a C1 result
        ' neither forces nor blocks it.
        For iWindow As Integer = 0 To iWindowCount - 1
            ' The same index selects the price mod container, window info and grille info. This
            ' container is fetched before any test because every CustomCondition call below
            ' receives it, with m_iPriceBookID, inside a CustomPricingConditionParam.
            oPriceModContainer = m_lUnitPriceMods(iWindow)
            oWin = lWinInfos(iWindow)
            oGA = lGaInfos(iWindow)
            ' Linear search over the first iWindowsetCount window sets. Exit For keeps the first
            ' set whose Windows collection contains this unit's window object.
            For ws As Integer = 0 To iWindowsetCount - 1
                If (lWsInfos(ws).windowSet.Windows.Contains(oWin.oWindow)) Then
                    oCurrentWindowSet = lWsInfos(ws)
                    Exit For
                End If
            Next

            'Step 1 C1 - XD Handicap Sill Outswing 2Wide 2017
            bSuccess = (oWin.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
            ' The first C1 chain was opened on the line above with a fresh assignment, and further
            ' answers are ANDed on here. Because AndAlso short-circuits, IsVisible is only called
            ' for a question whose answer already matched. For example, a frame width of 80 stops
            ' the chain before Q24 is examined, while 75.375 passes the width test.
            bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
            ' The door sill answer comes from wrapProps and is shared by all units, while the
            ' width and operation answers belong to the unit. The chains alternate between
            ' "ADA-compliant w/ Thermal Break" and "ADA-compliant w/o Thermal Break", so each set
            ' of conditions appears once per sill answer.
            bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            If bSuccess Then
                ' Lazy cache: CustomCondition is called only while the CFNotSet_ flag is True. The
                ' result is then stored in the matching CF_ field and the flag is cleared, so
                ' later chains and step C2 read the stored value. Because the call sits inside If
                ' bSuccess, a condition is evaluated only when a chain reaches it, and a chain
                ' that fails earlier leaves the flag set.
                If oWin.CFNotSet_IsComponentPartsSillOnly Then
                    oWin.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' From here on bSuccess is the cached IsComponentPartsSillOnly result. False ends
                ' this chain, since each later test is guarded by If bSuccess.
                bSuccess = oWin.CF_IsComponentPartsSillOnly
            End If
            If bSuccess Then
                If oWin.CFNotSet_IsExteriorDoor Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                bSuccess = oWin.CF_IsExteriorDoor
            End If
            If bSuccess Then
                If oWin.CFNotSet_IsFrenchHinged Then
                    oWin.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsFrenchHinged = False
                End If
                bSuccess = oWin.CF_IsFrenchHinged
            End If
            If bSuccess Then
                ' Last test of the first chain. Together with the tests above, this chain needs
                ' sill-only, exterior door, French hinged and two-wide all to be True.
                If oWin.CFNotSet_IsTwoWide Then
                    oWin.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsTwoWide = False
                End If
                bSuccess = oWin.CF_IsTwoWide
            End If

            ' The second C1 chain, reached only if the first failed. It matches the first except
            ' that it needs the "w/o Thermal Break" sill answer. Conditions the first chain
            ' already cached are read back here rather than evaluated again.
            If Not bSuccess Then
                bSuccess = (oWin.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
                bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsComponentPartsSillOnly Then
                        oWin.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSuccess = oWin.CF_IsComponentPartsSillOnly
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsFrenchHinged Then
                        oWin.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsFrenchHinged = False
                    End If
                    bSuccess = oWin.CF_IsFrenchHinged
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsTwoWide Then
                        oWin.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsTwoWide = False
                    End If
                    bSuccess = oWin.CF_IsTwoWide
                End If
            End If

            ' The third C1 chain drops the frame-width test and checks IsThreeWide instead of
            ' IsFrenchHinged and IsTwoWide. A three-wide unit of any width, or with its width
            ' question hidden, can therefore match and receive the C1 price.
            If Not bSuccess Then
                bSuccess = (oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsComponentPartsSillOnly Then
                        oWin.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSuccess = oWin.CF_IsComponentPartsSillOnly
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsThreeWide Then
                        oWin.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsThreeWide = False
                    End If
                    bSuccess = oWin.CF_IsThreeWide
                End If
            End If

            ' The fourth C1 chain is the three-wide case with the "w/o Thermal Break" sill answer.
            If Not bSuccess Then
                bSuccess = (oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsComponentPartsSillOnly Then
                        oWin.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSuccess = oWin.CF_IsComponentPartsSillOnly
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsThreeWide Then
                        oWin.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsThreeWide = False
                    End If
                    bSuccess = oWin.CF_IsThreeWide
                End If
            End If

            ' The fifth C1 chain is like the first but requires IsFrenchHinged to be False.
            ' Between them, the first and fifth chains accept a two-wide unit up to 75.375 wide
            ' with the "w/ Thermal Break" answer, whether or not it is French hinged.
            If Not bSuccess Then
                bSuccess = (oWin.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
                bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsComponentPartsSillOnly Then
                        oWin.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSuccess = oWin.CF_IsComponentPartsSillOnly
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsFrenchHinged Then
                        oWin.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsFrenchHinged = False
                    End If
                    ' Negated: a cached True for IsFrenchHinged fails this chain, the reverse of
                    ' the test in the first chain.
                    bSuccess = Not oWin.CF_IsFrenchHinged
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsTwoWide Then
                        oWin.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsTwoWide = False
                    End If
                    bSuccess = oWin.CF_IsTwoWide
                End If
            End If

            ' The sixth and last C1 chain is the non-French-hinged two-wide case with the "w/o
            ' Thermal Break" sill answer. If it also fails, bSuccess stays False and no C1 amount
            ' is added.
            If Not bSuccess Then
                bSuccess = (oWin.DV19_FrameWidthValue <= 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
                bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsComponentPartsSillOnly Then
                        oWin.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bSuccess = oWin.CF_IsComponentPartsSillOnly
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsFrenchHinged Then
                        oWin.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsFrenchHinged = False
                    End If
                    bSuccess = Not oWin.CF_IsFrenchHinged
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsTwoWide Then
                        oWin.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsTwoWide = False
                    End If
                    bSuccess = oWin.CF_IsTwoWide
                End If
            End If

            ' True when any of the six C1 chains matched. The amount is added only once, because
            ' the chains after a match are skipped.
            If bSuccess Then
                ' Every C1 chain required the operation answer to be "Outswing", so that is the
                ' option value passed to the lookup.
                sSelectedOption = oWin.QV24_Unit_OperationAnswer
                sKey = String.Empty
                ' Names the pricing row for the lookup below, which is called with attribute "0",
                ' an empty key and the current price book.
                sResult = "XD Handicap Sill Outswing 2Wide 2017"

                'Lookup the prices for the handicap sill
                dNew_Price = DataAccess.LookupPricingAttr(sResult, "0", sSelectedOption, sKey, m_iPriceBookID)
                ' Keeps the looked-up amount on its own for the history entry, before it is merged
                ' into the running Sill total.
                dNonHistory_Price = dNew_Price

                ' Adds to the Sill value already in the container rather than replacing it, so
                ' earlier modifiers are kept. For example, with 40 already in Sill and a lookup of
                ' 120, Sill becomes 160.
                dNew_Price = dNew_Price + oPriceModContainer.GetPriceModValue("Sill")
                ' Writes the new total back. Step C2 below starts from this updated value if it
                ' also matches for the same unit.
                oPriceModContainer.SetPriceModValue("Sill", dNew_Price)

                ' Logs the Sill change for this unit index: the new total (160 in the example),
                ' the base amount (120), the operator "+" and the step-specific constant 86931.
                ' The -1 and False arguments are the same in both steps.
                Call AddPricingHistory("Sill", dNew_Price, iWindow, -1, -1, -1, "+", 86931, dNonHistory_Price, False)
            End If

            'Step 1 C2 - XD Handicap Sill Outswing 2Wide Over60 2017
            bSuccess = (oWin.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
            ' Step C2 was opened on the line above with a fresh bSuccess and a frame width
            ' strictly above 75.375, the complement of C1's width test: 75.5 qualifies here but
            ' 75.375 does not. Every C2 chain keeps this width test. Unlike C1, none of them tests
            ' IsComponentPartsSillOnly, and all of them require IsSubUnitIncludedFrame.
            bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
            bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
            If bSuccess Then
                ' The first C2 chain needs exterior door, French hinged, sub-unit included frame
                ' and two-wide, with the "w/ Thermal Break" answer. IsExteriorDoor and
                ' IsFrenchHinged may already be cached from C1, but only if a C1 chain reached
                ' those tests for this unit.
                If oWin.CFNotSet_IsExteriorDoor Then
                    oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsExteriorDoor = False
                End If
                bSuccess = oWin.CF_IsExteriorDoor
            End If
            If bSuccess Then
                If oWin.CFNotSet_IsFrenchHinged Then
                    oWin.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsFrenchHinged = False
                End If
                bSuccess = oWin.CF_IsFrenchHinged
            End If
            If bSuccess Then
                ' IsSubUnitIncludedFrame is first tested in step C2. Its CustomCondition call
                ' happens only for units that reach this point with a width above 75.375.
                If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                    oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bSuccess = oWin.CF_IsSubUnitIncludedFrame
            End If
            If bSuccess Then
                If oWin.CFNotSet_IsTwoWide Then
                    oWin.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsTwoWide = False
                End If
                bSuccess = oWin.CF_IsTwoWide
            End If

            ' The second C2 chain has the same tests as the first, with the "w/o Thermal Break"
            ' sill answer.
            If Not bSuccess Then
                bSuccess = (oWin.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
                bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsFrenchHinged Then
                        oWin.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsFrenchHinged = False
                    End If
                    bSuccess = oWin.CF_IsFrenchHinged
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSuccess = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsTwoWide Then
                        oWin.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsTwoWide = False
                    End If
                    bSuccess = oWin.CF_IsTwoWide
                End If
            End If

            ' The third C2 chain is the three-wide case and adds a TurnedOff condition. A
            ' three-wide unit wider than 75.375 can match both C1 (through its third or fourth
            ' chain) and C2, and then both amounts are added to Sill.
            If Not bSuccess Then
                bSuccess = (oWin.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
                bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSuccess = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsThreeWide Then
                        oWin.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsThreeWide = False
                    End If
                    bSuccess = oWin.CF_IsThreeWide
                End If
                If bSuccess Then
                    ' TurnedOff is tested only in the three-wide C2 chains and is cached like the
                    ' other conditions.
                    If oWin.CFNotSet_TurnedOff Then
                        oWin.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_TurnedOff = False
                    End If
                    bSuccess = oWin.CF_TurnedOff
                End If
            End If

            ' The fourth C2 chain is three-wide with TurnedOff and the "w/o Thermal Break" sill
            ' answer.
            If Not bSuccess Then
                bSuccess = (oWin.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
                bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSuccess = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsThreeWide Then
                        oWin.CF_IsThreeWide = CustomCondition("IsThreeWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsThreeWide = False
                    End If
                    bSuccess = oWin.CF_IsThreeWide
                End If
                If bSuccess Then
                    If oWin.CFNotSet_TurnedOff Then
                        oWin.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_TurnedOff = False
                    End If
                    bSuccess = oWin.CF_TurnedOff
                End If
            End If

            ' The fifth C2 chain is the non-French-hinged two-wide case with "w/ Thermal Break".
            ' Together with the first chain, it makes French hinging irrelevant for a two-wide
            ' unit wider than 75.375.
            If Not bSuccess Then
                bSuccess = (oWin.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
                bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsFrenchHinged Then
                        oWin.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsFrenchHinged = False
                    End If
                    ' Negated, as in the fifth and sixth C1 chains.
                    bSuccess = Not oWin.CF_IsFrenchHinged
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSuccess = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsTwoWide Then
                        oWin.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsTwoWide = False
                    End If
                    bSuccess = oWin.CF_IsTwoWide
                End If
            End If

            ' The last C2 chain. If it fails, bSuccess stays False and this unit gets no C2
            ' amount.
            If Not bSuccess Then
                bSuccess = (oWin.DV19_FrameWidthValue > 75.375 AndAlso IsVisible(oWin.D19_FrameWidthFree))
                bSuccess = (bSuccess AndAlso oWin.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(oWin.Q24_Unit_Operation))
                bSuccess = (bSuccess AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill))
                If bSuccess Then
                    If oWin.CFNotSet_IsExteriorDoor Then
                        oWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bSuccess = oWin.CF_IsExteriorDoor
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsFrenchHinged Then
                        oWin.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsFrenchHinged = False
                    End If
                    bSuccess = Not oWin.CF_IsFrenchHinged
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bSuccess = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bSuccess Then
                    If oWin.CFNotSet_IsTwoWide Then
                        oWin.CF_IsTwoWide = CustomCondition("IsTwoWide", New NonCS_Pricing.CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsTwoWide = False
                    End If
                    bSuccess = oWin.CF_IsTwoWide
                End If
            End If

            ' Same pricing sequence as in C1, only with the Over60 result name and the history
            ' constant 86932.
            If bSuccess Then
                sSelectedOption = oWin.QV24_Unit_OperationAnswer
                sKey = String.Empty
                sResult = "XD Handicap Sill Outswing 2Wide Over60 2017"

                'Lookup the prices for the handicap sill
                dNew_Price = DataAccess.LookupPricingAttr(sResult, "0", sSelectedOption, sKey, m_iPriceBookID)
                ' Base amount for the history entry, kept separate from the accumulated total.
                dNonHistory_Price = dNew_Price

                ' Adds onto the Sill value left after C1, so a unit matching both steps ends with
                ' the earlier Sill plus the C1 amount plus the C2 amount. For example, 160 after
                ' C1 plus a lookup of 90 gives 250.
                dNew_Price = dNew_Price + oPriceModContainer.GetPriceModValue("Sill")
                oPriceModContainer.SetPriceModValue("Sill", dNew_Price)

                ' Logged after the container update, so the history entry records the same total
                ' now stored under Sill.
                Call AddPricingHistory("Sill", dNew_Price, iWindow, -1, -1, -1, "+", 86932, dNonHistory_Price, False)
            End If

        Next
    End Sub

End Class

' Walks every window of the order and adjusts two entries in that window's price-modifier
' container: it scales "Square Foot" by a custom multiplier, and it adds "Perimeter Foot" into
' "Base Price". Each adjustment is gated by a set of alternative rule chains. Every custom
' condition a chain reaches is evaluated at most once per window and cached on the window info, so
' later chains reuse the answer instead of calling CustomCondition again. Each change is written
' back with SetPriceModValue and logged through AddPricingHistory. The per-window price containers
' in m_lUnitPriceMods must already hold the values being read.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs both adjustments for windows 0 through iWindowCount - 1, in index order.
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos are treated as parallel arrays indexed by window,
    ''' so each needs at least iWindowCount entries, and lWsInfos needs at least iWindowsetCount
    ''' entries. With iWindowCount = 0 nothing is read or changed. The mull, glass, slab,
    ''' wood-panel, wrap and mull-count arguments are accepted but not read here.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S36(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' fVal1 keeps the operand that was applied (the multiplier or the added amount) for the
        ' history entry, while fVal2 carries the running result through the rounding step.
        Dim fVal1, fVal2 As Single
        Dim ga As GrilleAppInfo_PB8
        Dim bConditionResult As Boolean
        Dim pmc As PriceModContainer
        Dim win As WindowInfo_PB8
        Dim iWSet As Integer
        Dim wsInfo As WindowSetInfo_PB8 = Nothing
        Dim iWin As Integer = 0
        ' A While loop with a manual increment at its end; iWin is the shared index into the price
        ' containers, window infos and grille infos.
        While iWin <= iWindowCount - 1

            ' The container fetched here is both the target of the price changes and the context
            ' handed to every CustomCondition and CustomValue call for this window.
            pmc = m_lUnitPriceMods(iWin)
            win = lWinInfos(iWin)
            ga = lGaInfos(iWin)

            ' Finds the window set whose window collection contains this window's underlying
            ' window object. Exit For makes the first matching set the one used, scanning sets in
            ' index order.
            For iWSet = 0 To iWindowsetCount - 1
                If lWsInfos(iWSet).windowSet.Windows.Contains(win.oWindow) Then
                    wsInfo = lWsInfos(iWSet)
                    Exit For
                End If
            Next

            'Loose Glass does not include Square Foot or Perimeter Foot charges.
            bConditionResult = (win.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' First of eleven alternative chains for the square-foot multiplier. All eleven
            ' require the nominal size answer to be "Oversized", the window not to be loose glass,
            ' to be a rectangle and not to be a KVW pocket replacement. They differ in the
            ' product-type condition, and in whether vinyl is required.
            If bConditionResult Then
                ' Memoization pattern used throughout: the CFNotSet_ flag is true until the
                ' condition has been computed. Clearing it right after storing CF_ means any later
                ' chain reaching the same condition for this window reads the cached value instead
                ' of calling CustomCondition again.
                If win.CFNotSet_IsCasementAwningPicture Then
                    win.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsCasementAwningPicture = False
                End If
                bConditionResult = win.CF_IsCasementAwningPicture
            End If
            ' Each step runs only while every earlier step held. A chain therefore stops at its
            ' first failing condition, and the conditions after it are never evaluated for that
            ' chain.
            If bConditionResult Then
                If win.CFNotSet_IsLooseGlass Then
                    win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseGlass = False
                End If
                ' Loose glass is a negative test here: a cached True excludes the window, so the
                ' chain continues only when IsLooseGlass is False.
                bConditionResult = Not win.CF_IsLooseGlass
            End If
            If bConditionResult Then
                If win.CFNotSet_IsRectangle Then
                    win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsRectangle = False
                End If
                bConditionResult = win.CF_IsRectangle
            End If
            If bConditionResult Then
                If win.CFNotSet_IsVinyl Then
                    win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsVinyl = False
                End If
                bConditionResult = win.CF_IsVinyl
            End If
            ' The pocket-replacement condition is also inverted. A KVW pocket replacement unit
            ' fails this alternative even when every earlier test passed.
            If bConditionResult Then
                If win.CFNotSet_KVWPocketReplacement Then
                    win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_KVWPocketReplacement = False
                End If
                bConditionResult = Not win.CF_KVWPocketReplacement
            End If
            ' Second alternative, tried only when the first chain failed at any step. The sequence
            ' of If Not blocks acts as an OR across chains, and once any chain ends True all
            ' following blocks are skipped.
            If Not bConditionResult Then
                ' Each alternative restarts from the size test, because bConditionResult still
                ' holds the failure of the previous chain. The conditions shared with the first
                ' chain usually come from the cache set above, unless the first chain stopped
                ' before reaching them.
                bConditionResult = (win.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bConditionResult Then
                    If win.CFNotSet_IsCasementAwningTransom Then
                        win.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsCasementAwningTransom = False
                    End If
                    ' Swaps the casement/awning picture test of the first chain for the
                    ' casement/awning transom test. Everything else in this chain matches the
                    ' first one.
                    bConditionResult = win.CF_IsCasementAwningTransom
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    bConditionResult = win.CF_IsVinyl
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: oversized double-hung studio units, with the same loose glass,
            ' rectangle, vinyl and pocket-replacement checks.
            If Not bConditionResult Then
                bConditionResult = (win.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bConditionResult Then
                    If win.CFNotSet_IsDoubleHungStudio Then
                        win.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bConditionResult = win.CF_IsDoubleHungStudio
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    bConditionResult = win.CF_IsVinyl
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' Fourth alternative: single-hung studio. Here the type test comes after the loose
            ' glass and rectangle tests, so IsSingleHungStudio is only computed for windows that
            ' already passed those two.
            If Not bConditionResult Then
                bConditionResult = (win.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    ' Because the chains reach conditions in different orders, a window can have
                    ' some CF_ values computed and others still unset when the loop moves on.
                    ' Reordering steps changes which CustomCondition calls happen, not the final
                    ' result.
                    If win.CFNotSet_IsSingleHungStudio Then
                        win.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsSingleHungStudio = False
                    End If
                    bConditionResult = win.CF_IsSingleHungStudio
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    bConditionResult = win.CF_IsVinyl
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' Fifth alternative: oversized double-hung transom units that meet the shared
            ' requirements.
            If Not bConditionResult Then
                bConditionResult = (win.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bConditionResult Then
                    If win.CFNotSet_IsDoubleHungTransom Then
                        win.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bConditionResult = win.CF_IsDoubleHungTransom
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    bConditionResult = win.CF_IsVinyl
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' Sixth alternative: single-hung transom, again tested after the loose glass and
            ' rectangle checks.
            If Not bConditionResult Then
                bConditionResult = (win.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsSingleHungTransom Then
                        win.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsSingleHungTransom = False
                    End If
                    bConditionResult = win.CF_IsSingleHungTransom
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    bConditionResult = win.CF_IsVinyl
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' Seventh alternative: transoms over swinging doors.
            If Not bConditionResult Then
                bConditionResult = (win.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsSwingingDoorTransom Then
                        win.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bConditionResult = win.CF_IsSwingingDoorTransom
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    bConditionResult = win.CF_IsVinyl
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' Eighth alternative: transoms over sliding doors. This is the last chain that
            ' requires IsVinyl.
            If Not bConditionResult Then
                bConditionResult = (win.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsSlidingDoorTransom Then
                        win.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bConditionResult = win.CF_IsSlidingDoorTransom
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    bConditionResult = win.CF_IsVinyl
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' Ninth alternative: series 32 units whose hinging answer is "S" with the hinging
            ' question visible, limited to oversized awnings. Unlike the eight chains above, no
            ' vinyl test is applied.
            If Not bConditionResult Then
                ' AndAlso short-circuits left to right. IsVisible on the hinging question is only
                ' called when the series is 32 and the answer is "S", and the size answer is
                ' checked last.
                bConditionResult = ((win.iSeriesID = 32 AndAlso win.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(win.Q20_Unit_Hinging)) AndAlso win.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bConditionResult Then
                    If win.CFNotSet_IsAwning Then
                        win.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsAwning = False
                    End If
                    bConditionResult = win.CF_IsAwning
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' Tenth alternative: the same series 32 and "S" hinging requirement as the ninth, but
            ' for casements instead of awnings.
            If Not bConditionResult Then
                bConditionResult = ((win.iSeriesID = 32 AndAlso win.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(win.Q20_Unit_Hinging)) AndAlso win.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bConditionResult Then
                    If win.CFNotSet_IsCasement Then
                        win.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsCasement = False
                    End If
                    bConditionResult = win.CF_IsCasement
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            If Not bConditionResult Then
                ' Eleventh alternative: CGII product type, series 32, frame width strictly greater
                ' than 36 with the width field visible, "S" hinging visible and oversized. A width
                ' of exactly 36 fails here, while 36.5 passes.
                bConditionResult = ((((win.iPType = ProductTypes.CGII) AndAlso win.iSeriesID = 32 AndAlso win.DV19_FrameWidthValue > 36) AndAlso IsVisible(win.D19_FrameWidthFree)) AndAlso win.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(win.Q20_Unit_Hinging)) AndAlso win.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bConditionResult Then
                    If win.CFNotSet_IsCasementBay Then
                        win.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsCasementBay = False
                    End If
                    bConditionResult = win.CF_IsCasementBay
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsRectangle Then
                        win.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsRectangle = False
                    End If
                    bConditionResult = win.CF_IsRectangle
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' Reached with True only if one of the eleven chains passed completely. Otherwise
            ' "Square Foot" is left unchanged for this window.
            If bConditionResult Then
                ' The multiplier comes from the custom value routine, evaluated with the same
                ' container and price book as the conditions. It is not cached, so it is computed
                ' once per qualifying window.
                fVal2 = CustomValue("ReturnSpecialSqFtChargeKVW", New CustomPricingValueParam(pmc, m_iPriceBookID))
                fVal1 = fVal2
                ' Scales the current "Square Foot" amount. For example, a multiplier of 1.25 on
                ' 3.17 gives 3.9625, which the next step passes to Round with a 0.05 step in the
                ' upward direction.
                fVal2 = fVal2 * pmc.GetPriceModValue("Square Foot")
                fVal2 = Round(fVal2, 0.05, RoundingDirections.Up)
                pmc.SetPriceModValue("Square Foot", fVal2)
                ' Logs the new amount for this window with the "x" operator and the multiplier as
                ' the operand. The three -1 arguments are passed where no more specific target
                ' applies to this entry.
                AddPricingHistory("Square Foot", fVal2, iWin, -1, -1, -1, "x", 87989, fVal1, True)
            End If
            ' Starts the independent base-price test. Is4500 is evaluated here unconditionally, so
            ' from this point its cached value is always available for the GeoPrice alternative
            ' below.
            If win.CFNotSet_Is4500 Then
                win.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                win.CFNotSet_Is4500 = False
            End If
            ' Overwrites bConditionResult, so the outcome of the square-foot chains has no effect
            ' on the base-price decision.
            bConditionResult = Not win.CF_Is4500
            If bConditionResult Then
                If win.CFNotSet_IsForgent Then
                    win.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsForgent = False
                End If
                bConditionResult = Not win.CF_IsForgent
            End If
            If bConditionResult Then
                If win.CFNotSet_IsLooseGlass Then
                    win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseGlass = False
                End If
                bConditionResult = Not win.CF_IsLooseGlass
            End If
            ' The first base-price alternative requires a special-radius vinyl window that is
            ' neither a 4500, a Forgent nor loose glass.
            If bConditionResult Then
                If win.CFNotSet_IsSpecialRadius Then
                    win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsSpecialRadius = False
                End If
                bConditionResult = win.CF_IsSpecialRadius
            End If
            If bConditionResult Then
                If win.CFNotSet_IsVinyl Then
                    win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsVinyl = False
                End If
                bConditionResult = win.CF_IsVinyl
            End If
            ' Second base-price alternative: a GeoPrice window with the same exclusions and the
            ' vinyl requirement, but no special-radius test. It is only tried when the first
            ' alternative failed.
            If Not bConditionResult Then
                If win.CFNotSet_GeoPrice Then
                    win.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_GeoPrice = False
                End If
                bConditionResult = win.CF_GeoPrice
                If bConditionResult Then
                    ' The flag was cleared at the unconditional evaluation above, so this block
                    ' never calls CustomCondition again. A window that failed the first
                    ' alternative only because it is a 4500 fails here at once.
                    If win.CFNotSet_Is4500 Then
                        win.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_Is4500 = False
                    End If
                    bConditionResult = Not win.CF_Is4500
                End If
                If bConditionResult Then
                    ' IsForgent and IsLooseGlass may still be unset here if the first alternative
                    ' stopped early. For example, a window that failed at Is4500 reaches these
                    ' conditions for the first time in this chain.
                    If win.CFNotSet_IsForgent Then
                        win.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsForgent = False
                    End If
                    bConditionResult = Not win.CF_IsForgent
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionResult = Not win.CF_IsLooseGlass
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    bConditionResult = win.CF_IsVinyl
                End If
            End If
            ' Adds the window's "Perimeter Foot" amount into "Base Price". The perimeter amount
            ' itself is read but not modified.
            If bConditionResult Then
                fVal2 = pmc.GetPriceModValue("Perimeter Foot")
                fVal1 = fVal2
                ' For example, a perimeter amount of 12.30 on a base price of 250.00 gives 262.30,
                ' which the next step passes to Round with a step of 1 in the upward direction.
                fVal2 = fVal2 + pmc.GetPriceModValue("Base Price")
                fVal2 = Round(fVal2, 1, RoundingDirections.Up)
                pmc.SetPriceModValue("Base Price", fVal2)
                ' Logs the new base price with the "+" operator and the added perimeter amount as
                ' the operand. Unlike the square-foot entry, the last argument here is False.
                AddPricingHistory("Base Price", fVal2, iWin, -1, -1, -1, "+", 87990, fVal1, False)
            End If

            ' Manual advance of the shared index. Both adjustments for this window are complete
            ' before the next window's container is fetched.
            iWin += 1
        End While

    End Sub

End Class

' Prices one pass of hardware and option mods per window. For each index it takes the matching
' container from m_lUnitPriceMods and the matching entry of lWinInfos, then runs the condition
' blocks top to bottom against that single container. Amounts come from two sources: pricing table
' rows fetched by DataAccess.LookupPricingAttr, or CustomValue calls that are given the container
' and m_iPriceBookID. Custom flags are written into the window info objects passed in, not into
' locals. So one lookup of a flag serves every later block for the same window. The loop reads
' only the window set, window and grille arrays among its inputs.
Imports ZALDETIA.Interface
Imports WeltaRia.INTGCLibrary
Imports WeltaRia.ASIPKLibrary
Imports WeltaRia.KLibrary

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' For each window in index order, this tests its answers and cached custom conditions,
    ''' then adds to ("+"), multiplies ("x") or replaces ("=") named price mods in that window's
    ''' container. Each change is logged through AddPricingHistory. The blocks run in a fixed
    ''' order, and later blocks read values that earlier ones wrote, so reordering them changes
    ''' prices.
    ''' </summary>
    <WeltaRia.JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S113(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        '=====================================================
        'Local Variables
        '=====================================================
        Dim fRV As Single, fDefValue As Single
        Dim iNewSub As Integer
        Dim iNextSub As Integer
        Dim oGaWinfo As GrilleAppInfo_PB8
        Dim sAttr As String
        Dim sLookup As String
        Dim sTable As String
        ' bCondition carries the multi-step tests. Each step runs only while the previous step
        ' left it True. When a chain ends False, an alternative chain under "If Not bCondition"
        ' gets a second try and overwrites it.
        Dim bCondition As Boolean
        ' pancont is replaced at the top of each window iteration. Every CustomCondition and
        ' CustomValue call in that iteration builds its param from it, so custom code sees the
        ' container of the window being priced.
        Dim pancont As PriceModContainer
        '*********************************************
        'HTML Attribute Variables - Window Variables
        '*********************************************
        Dim oWinfo As WindowInfo_PB8
        '*********************************************
        'HTML Attribute Variables - Window Set Variables
        '*********************************************
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing
        Dim iWin1 As Integer
        Dim iWinSet1 As Integer
        '=====================================================

        '=====================================================
        'Window section
        '=====================================================
        For iWin1 = 0 To iWindowCount - 1
            ' This assumes m_lUnitPriceMods holds one container per window at the same index
            ' as lWinInfos. A shorter list makes Item throw ArgumentOutOfRangeException.
            pancont = CType(m_lUnitPriceMods, List(Of PriceModContainer)).Item(iWin1)
            '=====================================================
            oWinfo = lWinInfos(iWin1)
            oGaWinfo = lGaInfos(iWin1)
            '=====================================================
            For iWinSet1 = 0 To iWindowsetCount - 1
                ' The first window set whose Windows list holds this window is taken. Later
                ' sets are not checked.
                If CType(lWsInfos(iWinSet1).windowSet.Windows, ArrayList).Contains(oWinfo.oWindow) Then
                    oWsInfo = lWsInfos(iWinSet1)
                    Exit For
                End If
            Next

            '=====================================================
            If oWinfo.DV27_FrameHeightValue >= 97.75 AndAlso oWinfo.QV121_HardwareAccessories_HingeColorAnswer <> "Satin Brass" AndAlso IsVisible(oWinfo.Q121_HardwareAccessories_HingeColor) Then
                ' Each custom flag is computed through CustomCondition once, and its CFNotSet
                ' flag is then cleared. Every later block reuses the stored CF value instead
                ' of calling again. A flag is computed only where some block actually reaches
                ' it, so this check must stay before every read of the CF value.
                If oWinfo.CFNotSet_IsInteriorSwingingDoor Then
                    ' CustomCondition gets a new CustomPricingConditionParam built from this
                    ' window's container and price book ID. Its Boolean result is stored on the
                    ' window info, not in a local, so later blocks in this iteration can read it.
                    oWinfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsInteriorSwingingDoor = False
                End If
                ' Reaching this test needs a frame height of at least 97.75, so 97.75 passes and
                ' 97.74 does not. It also needs a hinge color other than Satin Brass and a visible
                ' hinge color question.
                If oWinfo.CF_IsInteriorSwingingDoor Then
                    ' sAttr, sLookup and sTable are shared by every lookup block. Each block
                    ' assigns all three before its call, so no key carries over from an earlier
                    ' block.
                    sAttr = oWinfo.QV120_HardwareAccessories_HingeTypeAnswer
                    sLookup = oWinfo.QV121_HardwareAccessories_HingeColorAnswer
                    sTable = "Hardware - Swing Int. Door Hinges (8-0) 2017"
                    ' The lookup uses hinge type as the attribute and hinge color as the
                    ' second key. Every other table lookup in this method passes an empty
                    ' second key.
                    fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                    fRV = fDefValue
                    ' The table price is added to whatever earlier code left in Hinges. The
                    ' log records the new total plus the table price as base, so the history
                    ' shows both the step and the running total.
                    fRV += pancont.GetPriceModValue("Hinges")
                    pancont.SetPriceModValue("Hinges", fRV)
                    ' Every history call in this method passes -1 for the four arguments after the
                    ' window index. The operator string names the arithmetic just done, and each
                    ' block passes its own distinct integer after it.
                    AddPricingHistory("Hinges", fRV, iWin1, -1, -1, -1, "+", 87454, fDefValue, False)

                End If

            End If
            '=====================================================
            If oWinfo.CFNotSet_IsInteriorSwingingDoor Then
                ' For a window that failed the height, color or visibility test above, the
                ' swinging door flag is computed here for the first time. For any other window
                ' CFNotSet is already False, and the call is skipped.
                oWinfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                oWinfo.CFNotSet_IsInteriorSwingingDoor = False
            End If
            If oWinfo.CF_IsInteriorSwingingDoor Then
                ' This multiplies the accumulated Hinges value by the ReturnNumberVenting
                ' result, so it must stay after the hinge addition above. If it ran first, it
                ' would scale a total that lacks this unit's hinge price. It runs for every
                ' interior swinging door, even when the height and color test above failed,
                ' and then scales whatever Hinges already held. Example: a table price of
                ' 12.50 added to 0 gives 12.50, and a result of 3 makes 37.50.
                fRV = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(pancont, m_iPriceBookID))
                ' fDefValue holds the multiplier itself, so the history base for this step is the
                ' factor and not a price. With a factor of 3, the logged base is 3.
                fDefValue = fRV
                fRV *= pancont.GetPriceModValue("Hinges")
                pancont.SetPriceModValue("Hinges", fRV)
                ' This is the only "x" step in the method. The logged total depends on the factor
                ' and on whatever Hinges held before this block, whether or not the addition above
                ' ran in this pass.
                AddPricingHistory("Hinges", fRV, iWin1, -1, -1, -1, "x", 87455, fDefValue, False)

            End If

            '=====================================================
            If oWinfo.CFNotSet_IsInteriorSwingingDoor Then
                oWinfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                oWinfo.CFNotSet_IsInteriorSwingingDoor = False
            End If
            If oWinfo.CF_IsInteriorSwingingDoor Then
                ' IsFrenchHinged is asked only after the swinging door test passes, so
                ' CustomCondition is not called for it on other unit types.
                If oWinfo.CFNotSet_IsFrenchHinged Then
                    oWinfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsFrenchHinged = False
                End If
                ' IsFrenchHinged is computed only for interior swinging doors, so it can stay
                ' unset for other units.
                If oWinfo.CF_IsFrenchHinged Then
                    ' The flush bolts color answer alone selects the row. sLookup is set to empty
                    ' so the hinge color used as the second key in the hinge lookup is not passed
                    ' again.
                    sAttr = oWinfo.QV180_HardwareAccessories_FlushBoltsColorAnswer
                    sLookup = ""
                    sTable = "Hardware - Swing Int. Door Flush Bolts 2017"
                    fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                    fRV = fDefValue
                    ' Flushbolts accumulates like Hinges: the table price is added to the value
                    ' read from the container, and the new total is stored back.
                    fRV += pancont.GetPriceModValue("Flushbolts")
                    pancont.SetPriceModValue("Flushbolts", fRV)
                    AddPricingHistory("Flushbolts", fRV, iWin1, -1, -1, -1, "+", 87456, fDefValue, False)

                End If
            End If
            '=====================================================
            If oWinfo.QV20_Unit_HingingAnswer = "B" Then
                ' The hinging answer "B" is tested first. So IsInteriorSwingingDoor is computed in
                ' this block only for B units whose flag is still unset.
                If oWinfo.CFNotSet_IsInteriorSwingingDoor Then
                    oWinfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsInteriorSwingingDoor = False
                End If
                If oWinfo.CF_IsInteriorSwingingDoor Then
                    sAttr = oWinfo.QV181_HardwareAccessories_RollerCatchAnswer
                    sLookup = ""
                    sTable = "Hardware - Swing Int. Door Roller Catch 2017"
                    fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                    fRV = fDefValue
                    ' Roller Catches is another "+" mod. Its total is the table price for the
                    ' roller catch answer plus the amount already held under that name.
                    fRV += pancont.GetPriceModValue("Roller Catches")
                    pancont.SetPriceModValue("Roller Catches", fRV)
                    AddPricingHistory("Roller Catches", fRV, iWin1, -1, -1, -1, "+", 87457, fDefValue, False)

                End If
            End If
            '=====================================================
            If oWinfo.CFNotSet_IsInteriorByPassDoor Then
                ' This check has no answer test in front of it, so IsInteriorByPassDoor is settled
                ' for every window here. The bypass hardware block further down then finds it
                ' already cached.
                oWinfo.CF_IsInteriorByPassDoor = CustomCondition("IsInteriorByPassDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                oWinfo.CFNotSet_IsInteriorByPassDoor = False
            End If
            ' The finger pull price is added onto any existing "Finger Pull" value, keyed by
            ' the finger pull answer alone.
            If oWinfo.CF_IsInteriorByPassDoor Then
                sAttr = oWinfo.QV176_HardwareAccessories_FingerPullAnswer
                sLookup = ""
                sTable = "Hardware - By Pass Interior Door Finger Pull 2017"
                ' The finger pull table is read with the usual "0" second argument and an empty
                ' second key. Only the finger pull answer picks the row.
                fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                fRV = fDefValue
                fRV += pancont.GetPriceModValue("Finger Pull")
                pancont.SetPriceModValue("Finger Pull", fRV)
                AddPricingHistory("Finger Pull", fRV, iWin1, -1, -1, -1, "+", 87458, fDefValue, False)

            End If
            '=====================================================
            bCondition = oWinfo.QV155_Unit_PanelThicknessAnswer = "1 3/8"" Hollow Core" AndAlso IsVisible(oWinfo.Q155_Unit_PanelThickness) AndAlso oWinfo.QV182_HardwareAccessories_HardwareKitAnswer = "Yes" AndAlso IsVisible(oWinfo.Q182_HardwareAccessories_HardwareKit)
            ' The hollow core and solid core chains differ only in the thickness string. Each one
            ' computes IsInteriorPocketDoor only after its answer and visibility tests pass, so a
            ' unit without a kit never triggers the call.
            If bCondition Then
                If oWinfo.CFNotSet_IsInteriorPocketDoor Then
                    oWinfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsInteriorPocketDoor = False
                End If
                ' bCondition now equals the pocket door flag. If it is False, the solid core test
                ' below replaces it. For a hollow core unit that test then fails on the thickness
                ' string.
                bCondition = oWinfo.CF_IsInteriorPocketDoor
            End If
            If Not bCondition Then
                bCondition = oWinfo.QV155_Unit_PanelThicknessAnswer = "1 3/8"" Solid Core" AndAlso IsVisible(oWinfo.Q155_Unit_PanelThickness) AndAlso oWinfo.QV182_HardwareAccessories_HardwareKitAnswer = "Yes" AndAlso IsVisible(oWinfo.Q182_HardwareAccessories_HardwareKit)
                If bCondition Then
                    If oWinfo.CFNotSet_IsInteriorPocketDoor Then
                        oWinfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsInteriorPocketDoor = False
                    End If
                    ' Example: a visible "1 3/8" Solid Core" answer with kit "Yes" fails the first
                    ' chain on thickness. It passes this one, and the kit price is added only when
                    ' the unit is a pocket door.
                    bCondition = oWinfo.CF_IsInteriorPocketDoor
                End If
            End If
            ' The panel thickness answer can equal only one of the four strings tested here
            ' and in the 1 3/4 block. So at most one kit table adds into "Hardware Kit" per
            ' window, even though both blocks use "+".
            If bCondition Then
                ' The nominal size answer selects the kit row. The 1 3/8 table and the 1 3/4 table
                ' further down are both keyed by it.
                sAttr = oWinfo.QV17_Unit_NominalSizeAnswer
                sLookup = ""
                sTable = "Hardware - Pocket Int Door 1.375 Hrdw Kit 2017"
                fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                fRV = fDefValue
                fRV += pancont.GetPriceModValue("Hardware Kit")
                pancont.SetPriceModValue("Hardware Kit", fRV)
                ' Hardware Kit is a "+" mod. The logged base is the kit table price, and the
                ' logged value is the new Hardware Kit total.
                AddPricingHistory("Hardware Kit", fRV, iWin1, -1, -1, -1, "+", 87459, fDefValue, False)

            End If
            '=====================================================
            bCondition = oWinfo.QV20_Unit_HingingAnswer = "AL" AndAlso IsVisible(oWinfo.Q20_Unit_Hinging) AndAlso oWinfo.QV183_HardwareAccessories_AstragalAnswer <> "No" AndAlso IsVisible(oWinfo.Q183_HardwareAccessories_Astragal)
            ' Hinging "AL" and "AR" are the two alternatives. Each also needs a visible astragal
            ' answer other than "No" and a swinging door flag before the astragal price applies.
            If bCondition Then
                If oWinfo.CFNotSet_IsInteriorSwingingDoor Then
                    oWinfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsInteriorSwingingDoor = False
                End If
                ' An AL unit that is not a swinging door leaves bCondition False. The AR test
                ' below then fails on the hinging answer, so no astragal price is set.
                bCondition = oWinfo.CF_IsInteriorSwingingDoor
            End If
            If Not bCondition Then
                bCondition = oWinfo.QV20_Unit_HingingAnswer = "AR" AndAlso IsVisible(oWinfo.Q20_Unit_Hinging) AndAlso oWinfo.QV183_HardwareAccessories_AstragalAnswer <> "No" AndAlso IsVisible(oWinfo.Q183_HardwareAccessories_Astragal)
                If bCondition Then
                    If oWinfo.CFNotSet_IsInteriorSwingingDoor Then
                        oWinfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsInteriorSwingingDoor = False
                    End If
                    bCondition = oWinfo.CF_IsInteriorSwingingDoor
                End If
            End If
            If bCondition Then
                ' The astragal price comes from CustomValue and not from a table. CustomValue gets
                ' a value param built from this window's container and the price book ID.
                fRV = CustomValue("GetInteriorDoorAstragalPrice", New CustomPricingValueParam(pancont, m_iPriceBookID))
                fDefValue = fRV
                ' "=" overwrites any earlier Astragal value instead of adding to it, so the
                ' logged base and the result are the same number.
                pancont.SetPriceModValue("Astragal", fRV)
                AddPricingHistory("Astragal", fRV, iWin1, -1, -1, -1, "=", 87460, fDefValue, False)

            End If
            '=====================================================
            If oWinfo.CFNotSet_IsInteriorByPassDoor Then
                ' The finger pull block has already cleared this flag for every window. So this
                ' guard only reads the cached result and does not call CustomCondition again.
                oWinfo.CF_IsInteriorByPassDoor = CustomCondition("IsInteriorByPassDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                oWinfo.CFNotSet_IsInteriorByPassDoor = False
            End If
            If oWinfo.CF_IsInteriorByPassDoor Then
                ' The bypass hardware amount is computed by the GetBypassHardwarePrice custom
                ' value for this container. No table lookup is made.
                fRV = CustomValue("GetBypassHardwarePrice", New CustomPricingValueParam(pancont, m_iPriceBookID))
                fDefValue = fRV
                ' This replaces "Bypass Hardware" outright, while the finger pull above
                ' accumulates. Running a second time on the same container gives the same
                ' bypass value but doubles the finger pull.
                pancont.SetPriceModValue("Bypass Hardware", fRV)
                AddPricingHistory("Bypass Hardware", fRV, iWin1, -1, -1, -1, "=", 87461, fDefValue, False)

            End If
            '=====================================================
            bCondition = oWinfo.QV155_Unit_PanelThicknessAnswer = "1 3/4"" Hollow Core" AndAlso IsVisible(oWinfo.Q155_Unit_PanelThickness) AndAlso oWinfo.QV182_HardwareAccessories_HardwareKitAnswer = "Yes" AndAlso IsVisible(oWinfo.Q182_HardwareAccessories_HardwareKit)
            ' This is the 1 3/4 counterpart of the 1 3/8 kit chain. If an earlier chain computed
            ' the pocket door flag, that cached result is reused here.
            If bCondition Then
                If oWinfo.CFNotSet_IsInteriorPocketDoor Then
                    oWinfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsInteriorPocketDoor = False
                End If
                bCondition = oWinfo.CF_IsInteriorPocketDoor
            End If
            ' Example: a visible "1 3/4" Solid Core" answer with kit "Yes" fails the hollow core
            ' test above. It passes here and, for a pocket door, adds the 1.75 kit price to
            ' Hardware Kit.
            If Not bCondition Then
                bCondition = oWinfo.QV155_Unit_PanelThicknessAnswer = "1 3/4"" Solid Core" AndAlso IsVisible(oWinfo.Q155_Unit_PanelThickness) AndAlso oWinfo.QV182_HardwareAccessories_HardwareKitAnswer = "Yes" AndAlso IsVisible(oWinfo.Q182_HardwareAccessories_HardwareKit)
                If bCondition Then
                    If oWinfo.CFNotSet_IsInteriorPocketDoor Then
                        oWinfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsInteriorPocketDoor = False
                    End If
                    bCondition = oWinfo.CF_IsInteriorPocketDoor
                End If
            End If
            If bCondition Then
                sAttr = oWinfo.QV17_Unit_NominalSizeAnswer
                sLookup = ""
                ' Apart from the table name, this lookup and its accumulation into Hardware Kit
                ' match the 1 3/8 block, including the empty second key.
                sTable = "Hardware - Pocket Int Door 1.75 Hrdw Kit 2017"
                fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                fRV = fDefValue
                fRV += pancont.GetPriceModValue("Hardware Kit")
                pancont.SetPriceModValue("Hardware Kit", fRV)
                AddPricingHistory("Hardware Kit", fRV, iWin1, -1, -1, -1, "+", 87462, fDefValue, False)

            End If
            '=====================================================
            If oWinfo.QV114_HardwareAccessories_BoringAnswer = "2-1/8"" Face with 2-3/8"" Backset" AndAlso IsVisible(oWinfo.Q114_HardwareAccessories_Boring) Then
                ' Only this exact visible boring answer leads to the pocket door check and a
                ' Boring charge. Any other boring answer skips the block.
                If oWinfo.CFNotSet_IsInteriorPocketDoor Then
                    oWinfo.CF_IsInteriorPocketDoor = CustomCondition("IsInteriorPocketDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsInteriorPocketDoor = False
                End If
                If oWinfo.CF_IsInteriorPocketDoor Then
                    ' The series ID is turned into a string to serve as the lookup attribute
                    ' for the machining table.
                    sAttr = CStr(oWinfo.iSeriesID)
                    sLookup = ""
                    ' Boring and the Machining block below read the same machining table with the
                    ' same series key. They write the price under different mod names.
                    sTable = "Hardware - Int. Door Machining Charge 2017"
                    fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                    fRV = fDefValue
                    ' Boring accumulates. The table price is added to the Boring value read from
                    ' the container before the total is stored.
                    fRV += pancont.GetPriceModValue("Boring")
                    pancont.SetPriceModValue("Boring", fRV)
                    AddPricingHistory("Boring", fRV, iWin1, -1, -1, -1, "+", 87463, fDefValue, False)

                End If
            End If
            '=====================================================
            bCondition = oWinfo.QV114_HardwareAccessories_BoringAnswer <> "None" AndAlso IsVisible(oWinfo.Q114_HardwareAccessories_Boring)
            ' The boring chain needs, in order: a visible boring answer other than "None", a
            ' swinging door, a loose sash, and a unit that is not IsSUAll. Each flag is computed
            ' only when all earlier steps held.
            If bCondition Then
                If oWinfo.CFNotSet_IsInteriorSwingingDoor Then
                    oWinfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsInteriorSwingingDoor = False
                End If
                bCondition = oWinfo.CF_IsInteriorSwingingDoor
            End If
            If bCondition Then
                If oWinfo.CFNotSet_IsLooseSash Then
                    oWinfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsLooseSash = False
                End If
                ' IsLooseSash is computed here only for swinging doors with a boring answer.
                ' Otherwise it may first be computed in the hinge chain or the push-out blocks
                ' below.
                bCondition = oWinfo.CF_IsLooseSash
            End If
            If bCondition Then
                If oWinfo.CFNotSet_IsSUAll Then
                    oWinfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsSUAll = False
                End If
                bCondition = Not oWinfo.CF_IsSUAll
            End If
            ' bCondition is False here either because the boring chain failed or because the
            ' unit is IsSUAll. The hinge chain repeats the same door, sash and SUAll tests, so
            ' an IsSUAll unit never gets Machining.
            If Not bCondition Then
                ' A unit that failed only on its boring answer, for instance "None", can still
                ' qualify here. It needs a visible hinge type other than "No Hinges or Prep" and
                ' the same door, sash and SUAll results.
                bCondition = oWinfo.QV120_HardwareAccessories_HingeTypeAnswer <> "No Hinges or Prep" AndAlso IsVisible(oWinfo.Q120_HardwareAccessories_HingeType)
                If bCondition Then
                    If oWinfo.CFNotSet_IsInteriorSwingingDoor Then
                        oWinfo.CF_IsInteriorSwingingDoor = CustomCondition("IsInteriorSwingingDoor", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsInteriorSwingingDoor = False
                    End If
                    ' The swinging door, loose sash and SUAll flags reached in the boring chain
                    ' are read from cache here, so each CustomCondition runs at most once per
                    ' window.
                    bCondition = oWinfo.CF_IsInteriorSwingingDoor
                End If
                If bCondition Then
                    If oWinfo.CFNotSet_IsLooseSash Then
                        oWinfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWinfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If oWinfo.CFNotSet_IsSUAll Then
                        oWinfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsSUAll = False
                    End If
                    bCondition = Not oWinfo.CF_IsSUAll
                End If
            End If
            ' Machining is added at most once per window even when both chains would pass. The
            ' hinge chain runs only after the boring chain has ended False.
            If bCondition Then
                sAttr = CStr(oWinfo.iSeriesID)
                sLookup = ""
                sTable = "Hardware - Int. Door Machining Charge 2017"
                fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                fRV = fDefValue
                fRV += pancont.GetPriceModValue("Machining")
                pancont.SetPriceModValue("Machining", fRV)
                ' The Machining history entry logs the new Machining total, with the machining
                ' table price as its base.
                AddPricingHistory("Machining", fRV, iWin1, -1, -1, -1, "+", 87464, fDefValue, False)

            End If
            '=====================================================
            If oWinfo.CFNotSet_IsComponentPartsSillOnly Then
                ' IsComponentPartsSillOnly has no answer test in front of it, so it is computed
                ' for every window at this point.
                oWinfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                oWinfo.CFNotSet_IsComponentPartsSillOnly = False
            End If
            ' The "Hardware" price is skipped for sill-only component parts. The Edge Pull
            ' block further down has no such test and charges every multi-slide unit.
            If Not oWinfo.CF_IsComponentPartsSillOnly Then
                ' IsMultiSlide is first computed here for units that are not sill-only. For
                ' sill-only units it stays unset until a later block reaches it.
                If oWinfo.CFNotSet_IsMultiSlide Then
                    oWinfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsMultiSlide = False
                End If
                If oWinfo.CF_IsMultiSlide Then
                    fRV = CustomValue("ReturnMultiSlideHardwarePrice", New CustomPricingValueParam(pancont, m_iPriceBookID))
                    fDefValue = fRV
                    ' Hardware is written with "=", so the multi-slide price replaces any earlier
                    ' Hardware amount instead of adding to it.
                    pancont.SetPriceModValue("Hardware", fRV)
                    AddPricingHistory("Hardware", fRV, iWin1, -1, -1, -1, "=", 87465, fDefValue, False)

                End If
            End If
            '=====================================================
            If oWinfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Lock" AndAlso IsVisible(oWinfo.Q112_HardwareAccessories_DoorHardware) AndAlso oWinfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Prep" AndAlso IsVisible(oWinfo.Q112_HardwareAccessories_DoorHardware) Then
                ' This block needs a visible door hardware answer other than "Single Point Lock"
                ' and "Single Point Prep". Those two answers are priced in the next block instead.
                If oWinfo.CFNotSet_IsMultiSlide Then
                    oWinfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsMultiSlide = False
                End If
                If oWinfo.CF_IsMultiSlide Then
                    fRV = CustomValue("ReturnMultiSlideHandlePrice", New CustomPricingValueParam(pancont, m_iPriceBookID))
                    fDefValue = fRV
                    ' Multi-PT Hardware and Single Point Hardware both take the
                    ' ReturnMultiSlideHandlePrice value. The door hardware answer cannot pass both
                    ' tests, so at most one of the two mods is set per window.
                    pancont.SetPriceModValue("Multi-PT Hardware", fRV)
                    AddPricingHistory("Multi-PT Hardware", fRV, iWin1, -1, -1, -1, "=", 87466, fDefValue, False)

                End If
            End If
            '=====================================================
            bCondition = oWinfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinfo.Q112_HardwareAccessories_DoorHardware)
            If bCondition Then
                If oWinfo.CFNotSet_IsMultiSlide Then
                    oWinfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsMultiSlide = False
                End If
                bCondition = oWinfo.CF_IsMultiSlide
            End If
            If Not bCondition Then
                ' "Single Point Prep" is tried only when the "Single Point Lock" chain ended
                ' False. A visible lock answer on a unit that is not multi-slide fails this test
                ' on the answer string.
                bCondition = oWinfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(oWinfo.Q112_HardwareAccessories_DoorHardware)
                If bCondition Then
                    If oWinfo.CFNotSet_IsMultiSlide Then
                        oWinfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsMultiSlide = False
                    End If
                    bCondition = oWinfo.CF_IsMultiSlide
                End If
            End If
            If bCondition Then
                fRV = CustomValue("ReturnMultiSlideHandlePrice", New CustomPricingValueParam(pancont, m_iPriceBookID))
                fDefValue = fRV
                pancont.SetPriceModValue("Single Point Hardware", fRV)
                AddPricingHistory("Single Point Hardware", fRV, iWin1, -1, -1, -1, "=", 87467, fDefValue, False)

            End If
            '=====================================================
            If oWinfo.CFNotSet_IsMultiSlide Then
                ' A sill-only unit whose door hardware question is hidden still has IsMultiSlide
                ' unset at this point. This unguarded check computes the flag for every window
                ' that reaches it.
                oWinfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                oWinfo.CFNotSet_IsMultiSlide = False
            End If
            If oWinfo.CF_IsMultiSlide Then
                ' Edge Pull gets its price from ReturnMultiSlideEdgePullPrice. It is written with
                ' "=", and the same amount is logged as result and base.
                fRV = CustomValue("ReturnMultiSlideEdgePullPrice", New CustomPricingValueParam(pancont, m_iPriceBookID))
                fDefValue = fRV
                pancont.SetPriceModValue("Edge Pull", fRV)
                AddPricingHistory("Edge Pull", fRV, iWin1, -1, -1, -1, "=", 87468, fDefValue, False)

            End If
            '=====================================================
            If oWinfo.QV184_Unit_ReverseOperationAnswer = "Yes" AndAlso IsVisible(oWinfo.Q184_Unit_ReverseOperation) Then
                ' The visible "Yes" reverse operation answer is tested before IsCompleteUnit. So
                ' IsCompleteUnit may first be computed here or in the push-out blocks below.
                If oWinfo.CFNotSet_IsCompleteUnit Then
                    oWinfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsCompleteUnit = False
                End If
                If oWinfo.CF_IsCompleteUnit Then
                    If oWinfo.CFNotSet_IsVinyl Then
                        oWinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsVinyl = False
                    End If
                    ' The reverse operation surcharge applies only when the unit is not vinyl.
                    ' IsVinyl is computed only after the reverse operation answer and unit
                    ' type tests pass.
                    If Not oWinfo.CF_IsVinyl Then
                        ' The unit's pricing lookup answer selects the row in the reverse
                        ' operation table.
                        sAttr = oWinfo.QV16_Unit_PricingLookupAnswer
                        sLookup = ""
                        sTable = "Slider Reverse Operation - Unit 2017"
                        fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                        fRV = fDefValue
                        ' Reverse Operation keeps no running total. The table price is stored as
                        ' is and logged as both the result and the base.
                        pancont.SetPriceModValue("Reverse Operation", fRV)
                        AddPricingHistory("Reverse Operation", fRV, iWin1, -1, -1, -1, "=", 87469, fDefValue, False)

                    End If
                End If
            End If
            '=====================================================
            If oWinfo.QV184_Unit_ReverseOperationAnswer = "Yes" AndAlso IsVisible(oWinfo.Q184_Unit_ReverseOperation) Then
                ' This repeats the reverse operation test for loose combinations and writes the
                ' same Reverse Operation mod. When both the complete unit and combination flags
                ' hold, the combination price written here is the one kept.
                If oWinfo.CFNotSet_IsLooseCombination Then
                    oWinfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsLooseCombination = False
                End If
                If oWinfo.CF_IsLooseCombination Then
                    ' When the complete unit block above has already computed IsVinyl, this reuses
                    ' it. Otherwise this is where it is computed.
                    If oWinfo.CFNotSet_IsVinyl Then
                        oWinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsVinyl = False
                    End If
                    If Not oWinfo.CF_IsVinyl Then
                        sAttr = oWinfo.QV16_Unit_PricingLookupAnswer
                        sLookup = ""
                        ' The combination table is keyed by the same pricing lookup answer as the
                        ' unit table, with an empty second key.
                        sTable = "Slider Reverse Operation - Combination 2017"
                        fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                        fRV = fDefValue
                        pancont.SetPriceModValue("Reverse Operation", fRV)
                        AddPricingHistory("Reverse Operation", fRV, iWin1, -1, -1, -1, "=", 87470, fDefValue, False)

                    End If
                End If
            End If
            '=====================================================
            bCondition = oWinfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinfo.Q35_Unit_Model)
            If bCondition Then
                If oWinfo.CFNotSet_IsCompleteUnit Then
                    oWinfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsCompleteUnit = False
                End If
                ' bCondition now equals the complete unit flag. A Push Out that is not a complete
                ' unit goes on to the EP Push Out test, which fails on the model string.
                bCondition = oWinfo.CF_IsCompleteUnit
            End If
            If Not bCondition Then
                ' "EP Push Out" is the second model accepted by every push-out block. Each block
                ' tests both model strings against its own flag.
                bCondition = oWinfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinfo.Q35_Unit_Model)
                If bCondition Then
                    If oWinfo.CFNotSet_IsCompleteUnit Then
                        oWinfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = oWinfo.CF_IsCompleteUnit
                End If
            End If
            If bCondition Then
                ' All three venting tables are keyed by the window hardware answer.
                sAttr = oWinfo.QV110_HardwareAccessories_WindowHardwareAnswer
                sLookup = ""
                ' This complete unit price is the first write to "Push-Out (Venting)". Either of
                ' the two blocks below can replace it.
                sTable = "CS Pushout Add - Venting - Complete Unit 2017"
                fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                fRV = fDefValue
                pancont.SetPriceModValue("Push-Out (Venting)", fRV)
                AddPricingHistory("Push-Out (Venting)", fRV, iWin1, -1, -1, -1, "=", 87472, fDefValue, False)

            End If
            '=====================================================
            bCondition = oWinfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinfo.Q35_Unit_Model)
            ' This is the same model test as above, paired with IsLooseSash. It writes the
            ' same mod, so it overrides the complete-unit price when both hold.
            If bCondition Then
                If oWinfo.CFNotSet_IsLooseSash Then
                    oWinfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsLooseSash = False
                End If
                ' IsLooseSash may already be cached from the boring or hinge chain, in which case
                ' CustomCondition is not called again.
                bCondition = oWinfo.CF_IsLooseSash
            End If
            If Not bCondition Then
                bCondition = oWinfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinfo.Q35_Unit_Model)
                If bCondition Then
                    If oWinfo.CFNotSet_IsLooseSash Then
                        oWinfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWinfo.CF_IsLooseSash
                End If
            End If
            If bCondition Then
                sAttr = oWinfo.QV110_HardwareAccessories_WindowHardwareAnswer
                sLookup = ""
                ' Example: a Push Out unit that is both a complete unit and a loose sash first
                ' gets the complete unit price. This write then replaces it, and the history keeps
                ' both entries.
                sTable = "CS Pushout Add - Venting - Sash Only 2017"
                fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                fRV = fDefValue
                pancont.SetPriceModValue("Push-Out (Venting)", fRV)
                AddPricingHistory("Push-Out (Venting)", fRV, iWin1, -1, -1, -1, "=", 87473, fDefValue, False)

            End If
            '=====================================================
            bCondition = oWinfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinfo.Q35_Unit_Model)
            ' This is the same model test again, paired with IsLooseFrame. It is the last
            ' write to "Push-Out (Venting)".
            If bCondition Then
                ' IsLooseFrame is computed only for units whose model is Push Out or EP Push Out.
                ' For other models it stays unset after this method.
                If oWinfo.CFNotSet_IsLooseFrame Then
                    oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                    oWinfo.CFNotSet_IsLooseFrame = False
                End If
                bCondition = oWinfo.CF_IsLooseFrame
            End If
            If Not bCondition Then
                bCondition = oWinfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinfo.Q35_Unit_Model)
                If bCondition Then
                    If oWinfo.CFNotSet_IsLooseFrame Then
                        oWinfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pancont, m_iPriceBookID))
                        oWinfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = oWinfo.CF_IsLooseFrame
                End If
            End If
            ' The three push-out blocks all set "Push-Out (Venting)" with "=". When more than
            ' one holds, the later one overwrites: frame only wins over sash only, and sash
            ' only wins over complete unit.
            If bCondition Then
                sAttr = oWinfo.QV110_HardwareAccessories_WindowHardwareAnswer
                sLookup = ""
                sTable = "CS Pushout Add - Venting - Frame Only 2017"
                fDefValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sTable, "0", sAttr, sLookup, m_iPriceBookID)
                fRV = fDefValue
                pancont.SetPriceModValue("Push-Out (Venting)", fRV)
                ' After this write the loop moves to the next index, which takes a new container
                ' and window info from the lists. The flags set during this iteration remain on
                ' this window's info object.
                AddPricingHistory("Push-Out (Venting)", fRV, iWin1, -1, -1, -1, "=", 87474, fDefValue, False)

            End If
        Next iWin1

    End Sub

End Class

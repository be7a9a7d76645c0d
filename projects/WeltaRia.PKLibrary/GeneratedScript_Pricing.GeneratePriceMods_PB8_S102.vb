' Computes the hardware price modifiers for each window unit in price book 8. For each index below
' iWindowCount, it reads the window's PriceModContainer from m_lUnitPriceMods and the matching
' entries of lWinInfos and lGaInfos at the same position. It runs a fixed series of rules, and
' each rule gates a lookup-table price or a custom value on question answers, question visibility
' and cached custom conditions. Results are written into named modifiers on the window or on its
' slab subunits. Each write is paired with an AddPricingHistory entry that records the combining
' operator, either "=", "+" or "x".
Option Explicit On

Imports WeltaRia.ClassLibrary

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " PriceBook 8 "
    '*******************************   Price Book 8   ******************************

#Region " GeneratePriceMods_PB8_S102 "
    '*******************************   GeneratePriceMods_PB8_S102   ******************************
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S102(ByVal iWindowCount As Integer, _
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

        '*==== START: Windows ====*'
        '' main object: _Windows - SUBUNIT_UNIT
        '' Wrap object: Window Wrap - SUBUNIT_WRAP

        '' Window Variable Declarations
        Dim dReturn As Single
        ' Holds the raw value from a lookup or custom value before it is added to or multiplied
        ' into the existing modifier. The history entry can then show both the raw input and the
        ' combined result that was stored.
        Dim dReturnHistory As Single
        Dim grilleAppInfo_ As GrilleAppInfo_PB8
        ' sLookupAnswer, sOption and sReturnHistoryCondition are the three strings handed to
        ' LookupPricingAttr. Each lookup below assigns all three first, so a value left by an
        ' earlier rule never reaches a later lookup.
        Dim sLookupAnswer As String
        Dim sOption As String
        Dim sReturnHistoryCondition As String
        ' Set inside the two slab loops to the current slab subunit container. Slab rules pass it
        ' to CustomValue and CustomCondition instead of oPM_simple, so their custom logic is
        ' evaluated against the slab rather than the window.
        Dim oPM_Slab As PriceModContainer

        ' The one flag shared by every rule. An independent rule resets it from its opening check,
        ' either through If/Else or by direct assignment from a cached condition. A block opening
        ' with "If Not bRequirementsSatisfied" deliberately continues the previous group and acts
        ' as an OR alternative.
        Dim bRequirementsSatisfied As Boolean
        ' The window's own modifier container. GetPriceModValue and SetPriceModValue on it read
        ' and overwrite named modifiers such as "Mortise", "Hardware" and "Hinges". Its
        ' lSubUnits(SUBUNIT_SLAB) list drives the slab loops.
        Dim oPM_simple As PriceModContainer
        Dim oWindowInfo As WindowInfo_PB8
        ' Starts as Nothing and is assigned only when the search below finds a window set whose
        ' Windows collection holds the current window.
        Dim oWindowSetInfo As WindowSetInfo_PB8 = Nothing

        '' iterate each window
        For iWindowIndex As Integer = 0 To iWindowCount - 1

            '' Expression objects exposed to mpl script
            oPM_simple = m_lUnitPriceMods(iWindowIndex)

            ' lWinInfos is indexed with the same position as m_lUnitPriceMods. Both must be in the
            ' same window order and hold at least iWindowCount entries, or this indexing throws.
            oWindowInfo = lWinInfos(iWindowIndex)
            ' Taken from lGaInfos at the same window position, so lGaInfos must also be aligned
            ' with the window order.
            grilleAppInfo_ = lGaInfos(iWindowIndex)

            '' associate with the correct windowset info
            For iII As Integer = 0 To iWindowsetCount - 1
                ' Matches on the window object itself. The first set whose Windows collection
                ' contains it is kept and Exit For stops the search, so a window listed in two
                ' sets gets the one with the lower index.
                If lWsInfos(iII).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(iII)
                    Exit For
                End If
            Next

            '*==== START: S102: Window Attributes ====*'

            '*==== START: If Hardware and Accessories: Mortise Prep is set to 1" x 2-1/4" ====*'

            'If Condition   -   _Windows.Hardware and Accessories: Mortise Prep Answer = 1" x 2-1/4"
            If oWindowInfo.QV117_HardwareAccessories_MortiseAnswer = "1"" x 2-1/4""" AndAlso IsVisible(oWindowInfo.Q117_HardwareAccessories_Mortise) Then
                ' The answer must equal the literal exactly, where the doubled quotes encode inch
                ' marks, and the question must also be visible. A hidden question with a stale
                ' answer therefore fails this check.
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            ' First of four alternative mortise groups, tried in order. They are: 1" prep with
            ' exterior door and not vinyl; 1-1/8" prep with exterior door and not vinyl; 1" prep
            ' with pivot door, not vinyl and one extra exclusion; and 1-1/8" prep with the same
            ' pivot gates. Any group passing is enough to run the mortise lookup.
            If bRequirementsSatisfied Then
                'If Condition   -   Is Exterior Door
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    ' Lazy cache: CustomCondition runs only the first time this window needs
                    ' IsExteriorDoor. Storing the result and clearing CFNotSet_IsExteriorDoor lets
                    ' every later rule reuse it without another call. Because this runs only after
                    ' the mortise check passed, a window failing that check does not trigger the
                    ' evaluation here.
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Plain assignment works as an AND because this line is only reached while the
                ' flag is already true.
                bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
            End If

            '*==== START: Is Vinyl ====*'

            If bRequirementsSatisfied Then
                'If Condition   -   Is Vinyl
                If oWindowInfo.CFNotSet_IsVinyl Then
                    ' Same lazy-cache pattern for IsVinyl, on its own pair of fields. The result
                    ' is inverted below because each mortise group requires a unit that is not
                    ' vinyl.
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                ' Example: mortise answer 1" x 2-1/4" and visible, exterior door true, vinyl
                ' false. The flag ends true, and the three remaining groups are all skipped by
                ' their If Not guards.
                bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
            End If
            '*==== END END: Is Vinyl ====*'

            '*==== END: If Hardware and Accessories: Mortise Prep is set to 1" x 2-1/4" ====*'

            If Not bRequirementsSatisfied Then

                '*==== START: If Hardware and Accessories: Mortise Prep is set to 1-1/8" x 2-1/4" ====*'

                'If Condition   -   _Windows.Hardware and Accessories: Mortise Prep Answer = 1-1/8" x 2-1/4"
                If oWindowInfo.QV117_HardwareAccessories_MortiseAnswer = "1-1/8"" x 2-1/4""" AndAlso IsVisible(oWindowInfo.Q117_HardwareAccessories_Mortise) Then
                    ' Tried only when group one failed. It resets the flag from its own literal,
                    ' so a partial pass in group one, such as the right door type but vinyl,
                    ' cannot carry over. Both answers cannot match at once, so at most one size
                    ' test succeeds.
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Exterior Door
                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        ' If group one already reached its exterior-door step,
                        ' CFNotSet_IsExteriorDoor is false and this reuses the stored result. It
                        ' only calls CustomCondition when no earlier step evaluated it.
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
                End If

                '*==== START: Is Vinyl ====*'

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Vinyl
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    ' Example: answer 1-1/8" x 2-1/4" and visible, exterior door true, vinyl
                    ' false. The flag ends true and the mortise lookup below runs.
                    bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
                End If
                '*==== END END: Is Vinyl ====*'

                '*==== END: If Hardware and Accessories: Mortise Prep is set to 1-1/8" x 2-1/4" ====*'
            End If

            ' Third group: the same 1" literal as group one but for pivot doors. It ends with an
            ' exclusion that the exterior-door groups do not have.
            If Not bRequirementsSatisfied Then

                '*==== START: If Hardware and Accessories: Mortise Prep is set to 1" x 2-1/4" ====*'

                'If Condition   -   _Windows.Hardware and Accessories: Mortise Prep Answer = 1" x 2-1/4"
                If oWindowInfo.QV117_HardwareAccessories_MortiseAnswer = "1"" x 2-1/4""" AndAlso IsVisible(oWindowInfo.Q117_HardwareAccessories_Mortise) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Pivot Door
                    If oWindowInfo.CFNotSet_IsPivotDoor Then
                        ' IsPivotDoor has its own cache fields on the window info, separate from
                        ' IsExteriorDoor. A pivot door can therefore qualify here even when the
                        ' exterior-door condition is false.
                        oWindowInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsPivotDoor = False
                    End If
                    bRequirementsSatisfied = oWindowInfo.CF_IsPivotDoor
                End If

                '*==== START: Is Vinyl ====*'

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Vinyl
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    ' Vinyl is checked for pivot doors too. After the first evaluation anywhere in
                    ' this window's rules, the cached value is simply reused.
                    bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
                End If
                '*==== END END: Is Vinyl ====*'

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Vista Luxe AL
                    If oWindowInfo.CFNotSet_IsVistaLuxeAL Then
                        ' This extra condition is evaluated only for non-vinyl pivot doors with
                        ' the 1" prep. A true result is inverted, so those units fail this group.
                        oWindowInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bRequirementsSatisfied = Not oWindowInfo.CF_IsVistaLuxeAL
                End If
                '*==== END END: Is Vista Luxe AL ====*'

                '*==== END: If Hardware and Accessories: Mortise Prep is set to 1" x 2-1/4" ====*'
            End If

            ' Fourth group mirrors the third with the 1-1/8" literal. If it fails too, the flag
            ' stays false and no mortise price is added for this window.
            If Not bRequirementsSatisfied Then

                '*==== START: If Hardware and Accessories: Mortise Prep is set to 1-1/8" x 2-1/4" ====*'

                'If Condition   -   _Windows.Hardware and Accessories: Mortise Prep Answer = 1-1/8" x 2-1/4"
                If oWindowInfo.QV117_HardwareAccessories_MortiseAnswer = "1-1/8"" x 2-1/4""" AndAlso IsVisible(oWindowInfo.Q117_HardwareAccessories_Mortise) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Pivot Door
                    If oWindowInfo.CFNotSet_IsPivotDoor Then
                        oWindowInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsPivotDoor = False
                    End If
                    ' Reuses the pivot-door result if group three already evaluated it for this
                    ' window.
                    bRequirementsSatisfied = oWindowInfo.CF_IsPivotDoor
                End If

                '*==== START: Is Vinyl ====*'

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Vinyl
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
                End If
                '*==== END END: Is Vinyl ====*'

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Vista Luxe AL
                    If oWindowInfo.CFNotSet_IsVistaLuxeAL Then
                        oWindowInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    ' Example: 1-1/8" prep visible, pivot door true, vinyl false, and this last
                    ' condition true. The inversion makes the flag false, so the lookup is
                    ' skipped.
                    bRequirementsSatisfied = Not oWindowInfo.CF_IsVistaLuxeAL
                End If
                '*==== END END: Is Vista Luxe AL ====*'

                '*==== END: If Hardware and Accessories: Mortise Prep is set to 1-1/8" x 2-1/4" ====*'
            End If

            ' Runs when any one of the four groups passed. The lookup key is the mortise answer
            ' itself, so both sizes share one table and each resolves to its own row.
            If bRequirementsSatisfied Then
                '' Lookup Table Node -  Hardware - Swing Door Mortise Prep 2017
                ''PK84733
                ''HardwareAccessories Mortise Answer

                sLookupAnswer = oWindowInfo.QV117_HardwareAccessories_MortiseAnswer

                ' The option argument is empty because this table is keyed only by the mortise
                ' answer.
                sOption = String.Empty
                sReturnHistoryCondition = "Hardware - Swing Door Mortise Prep 2017"
                ' The table name is passed as the history condition text together with "0". The
                ' first Hardware lookup further down instead passes an empty name and a different
                ' string in this position.
                dReturn = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sReturnHistoryCondition, "0", sLookupAnswer, sOption, m_iPriceBookID)
                dReturnHistory = dReturn
                ' Adds to whatever "Mortise" already holds rather than replacing it. Example:
                ' table returns 30 and the modifier held 5, so 35 is stored, and the history gets
                ' 35 with raw value 30 and operator "+".
                dReturn += oPM_simple.GetPriceModValue("Mortise")
                'Adding Condition Value
                oPM_simple.SetPriceModValue("Mortise", dReturn)
                ' History arguments are the modifier name, the stored value and the window index
                ' as Single. The two -1 values for slab index and subunit type mark a window-level
                ' entry. The operator symbol, a per-rule constant and the raw lookup value follow.
                AddPricingHistory("Mortise", dReturn, CSng(iWindowIndex), -1, -1, -1, "+", 87380, dReturnHistory, False)
            End If

            '*==== START: Is Vinyl ====*'

            If oWindowInfo.CFNotSet_IsVinyl Then
                ' This rule starts fresh from the vinyl flag by direct assignment, so its result
                ' does not depend on whether any mortise group passed. CustomCondition runs here
                ' only if no earlier step cached IsVinyl.
                oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsVinyl = False
            End If
            bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl

            'If condition Is Exterior Door
            If bRequirementsSatisfied Then
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Exterior door is required after the vinyl check; the cached result is reused
                ' when available.
                bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
            End If

            'If condition Is Not French Hinged
            If bRequirementsSatisfied Then
                ' IsFrenchHinged is evaluated only for non-vinyl exterior doors. Its result is
                ' inverted, so French-hinged units skip the multiplier below.
                If oWindowInfo.CFNotSet_IsFrenchHinged Then
                    oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFrenchHinged = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsFrenchHinged
            End If

            ' Scales the current "Mortise" by the count from ReturnNumberVenting. It must stay
            ' after the addition above, or the old value would be scaled and the new lookup added
            ' unscaled. Example: Mortise 35 and venting count 2 give 70. If no mortise lookup ran,
            ' whatever the modifier held before is scaled instead.
            If bRequirementsSatisfied Then
                dReturn = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oPM_simple, m_iPriceBookID))
                dReturnHistory = dReturn
                dReturn = dReturn * oPM_simple.GetPriceModValue("Mortise")
                'Multiplying with Condition Value
                oPM_simple.SetPriceModValue("Mortise", dReturn)
                ' The "x" operator marks a multiplicative entry, and dReturnHistory holds the
                ' count rather than a price.
                AddPricingHistory("Mortise", dReturn, CSng(iWindowIndex), -1, -1, -1, "x", 87381, dReturnHistory, False)
            End If

            'If condition Door Hardware is set to Electronic Multi-Point Lock
            If oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware) Then
                ' First Hardware rule: the door hardware answer must be exactly "Electronic
                ' Multi-Point Lock" and the question must be visible.
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            'If condition Door Hardware Handle Type is not set to No Handle
            If bRequirementsSatisfied Then
                ' The not-equal test still requires the handle question to be visible. A hidden
                ' handle question fails the rule instead of slipping through as "not No Handle".
                If oWindowInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWindowInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If
            End If

            'If condition Door Hardware Handle Type is not set to No Handle
            If bRequirementsSatisfied Then
                ' A second no-handle literal is excluded. Both tests must pass, so either
                ' no-handle variant stops the rule here.
                If oWindowInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWindowInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If
            End If

            'If condition Is Baldwin
            If bRequirementsSatisfied Then
                ' One more cached custom condition that must be true before this lookup. It is
                ' evaluated only for lock answers with a real handle type.
                If oWindowInfo.CFNotSet_IsBaldwin Then
                    oWindowInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsBaldwin = False
                End If
                bRequirementsSatisfied = oWindowInfo.CF_IsBaldwin
            End If

            'If condition Is Exterior Door
            If bRequirementsSatisfied Then
                ' Exterior door and then not-vinyl complete the gate chain for this Hardware
                ' lookup.
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
            End If

            '*==== START: Is Vinyl ====*'

            If bRequirementsSatisfied Then
                'If Condition   -   Is Vinyl
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
            End If
            If bRequirementsSatisfied Then
                ' Keyed by hardware color with the door hardware answer as option, so the price
                ' depends on both answers.
                sLookupAnswer = oWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer
                sOption = oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                ' The history condition name is left empty here and "1778" is passed in the
                ' argument position where the named-table lookups pass "0".
                sReturnHistoryCondition = String.Empty
                dReturn = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sReturnHistoryCondition, "1778", sLookupAnswer, sOption, m_iPriceBookID)
                dReturnHistory = dReturn
                'Adding Condition Value
                oPM_simple.SetPriceModValue("Hardware", dReturn)
                AddPricingHistory("Hardware", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87382, dReturnHistory, False)
            End If

            'If condition Door Hardware is set to Electronic Multi-Point Lock
            If oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware) Then
                ' Second Hardware rule. It resets the flag from the door hardware answer,
                ' independent of how the first rule ended.
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            'If condition Door Hardware Handle Type is set to Dallas
            If bRequirementsSatisfied Then
                ' The handle type must equal "Dallas" exactly and be visible. Unlike the first
                ' rule, no extra custom condition is checked.
                If oWindowInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas" AndAlso IsVisible(oWindowInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If
            End If

            'If condition Is Exterior Door
            If bRequirementsSatisfied Then
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
            End If

            '*==== START: Is Vinyl ====*'

            If bRequirementsSatisfied Then
                'If Condition   -   Is Vinyl
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
            End If

            ' Runs after the first Hardware rule and also writes with "=". When both pass for a
            ' window, this value is the one kept and the earlier one survives only in the history.
            If bRequirementsSatisfied Then
                'Lookup Table Node Hardware - Swing Door 3-pt Multi-Pt Dallas 2017
                sLookupAnswer = oWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer
                sOption = oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sReturnHistoryCondition = "Hardware - Swing Door 3-pt Multi-Pt Dallas 2017"
                ' A named table with "0", keyed by hardware color and door hardware answer like
                ' the first lookup.
                dReturn = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sReturnHistoryCondition, "0", sLookupAnswer, sOption, m_iPriceBookID)
                dReturnHistory = dReturn
                'Adding Condition Value
                oPM_simple.SetPriceModValue("Hardware", dReturn)
                AddPricingHistory("Hardware", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87383, dReturnHistory, False)
            End If

            'If condition Door Hardware is set to Electronic Multi-Point Lock
            If oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware) Then
                ' Electronic Hardware rule. Four door hardware answers form an OR, and each must
                ' combine with exterior door and not vinyl. This first branch tests the lock
                ' answer.
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            'If condition Is Exterior Door
            If bRequirementsSatisfied Then
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
            End If

            '*==== START: Is Vinyl ====*'

            If bRequirementsSatisfied Then
                'If Condition   -   Is Vinyl
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
            End If

            ' Tried only if the lock branch failed at any step, including the exterior or vinyl
            ' gates. It resets the flag from the "Electronic Multi-Point Prep" literal.
            If Not bRequirementsSatisfied Then
                'If condition Door Hardware is set to Electronic Multi-Point Prep
                If oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Prep" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If
                ' The cached exterior-door value means this and the later branches usually cost no
                ' extra CustomCondition call.
                If bRequirementsSatisfied Then
                    'If condition Is Exterior Door
                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
                End If

                '*==== START: Is Vinyl ====*'

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Vinyl
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' Third alternative: the "Prep Apply Guts" literal, with the same exterior and
            ' not-vinyl gates.
            If Not bRequirementsSatisfied Then

                'If condition Door Hardware is set to Electronic Multi-Point Prep Apply Guts
                If oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Prep Apply Guts" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If

                'If condition Is Exterior Door
                If bRequirementsSatisfied Then
                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
                End If

                '*==== START: Is Vinyl ====*'

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Vinyl
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' Fourth alternative: the "Prep Apply Strikes" literal. If this also fails, no
            ' Electronic Hardware price is written for the window.
            If Not bRequirementsSatisfied Then

                'If condition Door Hardware is set to Electronic Multi-Point Prep Apply Strikes
                If oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Prep Apply Strikes" AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If

                'If condition Is Exterior Door
                If bRequirementsSatisfied Then
                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
                End If

                '*==== START: Is Vinyl ====*'

                If bRequirementsSatisfied Then
                    'If Condition   -   Is Vinyl
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' Any of the four branches sets "Electronic Hardware" from
            ' ReturnElectronicMultiPointLockPrice with "=". The custom value gets only the
            ' container and price book ID, not which branch matched.
            If bRequirementsSatisfied Then
                'Custom Value Method 2 - Return Electronic Multi-Point Lock Price
                dReturn = CustomValue("ReturnElectronicMultiPointLockPrice", New CustomPricingValueParam(oPM_simple, m_iPriceBookID))
                dReturnHistory = dReturn
                'Setting Condition Value
                oPM_simple.SetPriceModValue("Electronic Hardware", dReturn)
                AddPricingHistory("Electronic Hardware", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87384, dReturnHistory, False)
            End If

            ' The ElseIf chain stops at the first match, but every branch sets true, so it acts as
            ' an OR. It covers top bolts of 6" or 12" and bottom bolts of 6" or 12", each with a
            ' visible question. Unlike most rules, there is no exterior or vinyl gate.
            If oWindowInfo.QV156_HardwareAccessories_TopFlushBoltsAnswer = "6""" AndAlso IsVisible(oWindowInfo.Q156_HardwareAccessories_TopFlushBolts) Then
                bRequirementsSatisfied = True
            ElseIf oWindowInfo.QV156_HardwareAccessories_TopFlushBoltsAnswer = "12""" AndAlso IsVisible(oWindowInfo.Q156_HardwareAccessories_TopFlushBolts) Then
                bRequirementsSatisfied = True
            ElseIf oWindowInfo.QV157_HardwareAccessories_BottomFlushBoltsAnswer = "6""" AndAlso IsVisible(oWindowInfo.Q157_HardwareAccessories_BottomFlushBolts) Then
                bRequirementsSatisfied = True
            ElseIf oWindowInfo.QV157_HardwareAccessories_BottomFlushBoltsAnswer = "12""" AndAlso IsVisible(oWindowInfo.Q157_HardwareAccessories_BottomFlushBolts) Then
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If
            ' The matched length is not passed to ReturnFlushboltsPrice; only the container and
            ' price book ID are. The result replaces "Flushbolts" through "=".
            If bRequirementsSatisfied Then
                'Custom Value Method 2 - Return Flush Bolts Price
                dReturn = CustomValue("ReturnFlushboltsPrice", New CustomPricingValueParam(oPM_simple, m_iPriceBookID))
                dReturnHistory = dReturn
                'Setting Condition Value
                oPM_simple.SetPriceModValue("Flushbolts", dReturn)
                AddPricingHistory("Flushbolts", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87385, dReturnHistory, False)
            End If

            'If condition Is Exterior Door
            If oWindowInfo.CFNotSet_IsExteriorDoor Then
                ' The Hinge Prep rule starts directly from the cached exterior-door result,
                ' discarding the flush-bolt outcome.
                oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsExteriorDoor = False
            End If
            bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor

            'If condition Is Loose Astragal
            If bRequirementsSatisfied Then
                ' Loose astragal must be true here, while the Hinges rule below requires it false.
                ' A given window can therefore get at most one of "Hinge Prep" and "Hinges" from
                ' ReturnHingesPrice.
                If oWindowInfo.CFNotSet_IsLooseAstragal Then
                    oWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseAstragal = False
                End If
                bRequirementsSatisfied = oWindowInfo.CF_IsLooseAstragal
            End If

            '*==== START: Is Vinyl ====*'

            If bRequirementsSatisfied Then
                'If Condition   -   Is Vinyl
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
            End If

            ' Uses the same custom value as the Hinges rule, but stores it under "Hinge Prep" with
            ' "=".
            If bRequirementsSatisfied Then
                'Custom Value Method 2 - Return Hinges Price
                dReturn = CustomValue("ReturnHingesPrice", New CustomPricingValueParam(oPM_simple, m_iPriceBookID))
                dReturnHistory = dReturn
                'Setting Condition Value
                oPM_simple.SetPriceModValue("Hinge Prep", dReturn)
                AddPricingHistory("Hinge Prep", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87386, dReturnHistory, False)
            End If

            'If condition Is Not CGI & MyQ
            If oWindowInfo.CFNotSet_IsCGIMyQ Then
                ' The Hinges rule opens with a cached condition that is inverted, so units for
                ' which it is true never get "Hinges" set by this rule.
                oWindowInfo.CF_IsCGIMyQ = CustomCondition("IsCGIMyQ", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCGIMyQ = False
            End If
            bRequirementsSatisfied = Not oWindowInfo.CF_IsCGIMyQ

            'If condition Is Exterior Door
            If bRequirementsSatisfied Then
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Exterior door, then not loose astragal, then not vinyl follow, each reusing its
                ' cache when it is already set.
                bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
            End If

            'If condition Is Not Loose Astragal
            If bRequirementsSatisfied Then
                If oWindowInfo.CFNotSet_IsLooseAstragal Then
                    oWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseAstragal = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsLooseAstragal
            End If

            '*==== START: Is Vinyl ====*'

            If bRequirementsSatisfied Then
                'If Condition   -   Is Vinyl
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
            End If


            ' Sets "Hinges" from ReturnHingesPrice with "=", replacing any earlier value.
            If bRequirementsSatisfied Then
                'Custom Value Method 2 - Return Hinges Price
                dReturn = CustomValue("ReturnHingesPrice", New CustomPricingValueParam(oPM_simple, m_iPriceBookID))
                dReturnHistory = dReturn
                'Setting Condition Value
                oPM_simple.SetPriceModValue("Hinges", dReturn)
                AddPricingHistory("Hinges", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87387, dReturnHistory, False)
            End If

            'If condition Is Exterior Door
            If oWindowInfo.CFNotSet_IsExteriorDoor Then
                ' The venting multiplier for Hinges repeats the exterior, not-loose-astragal and
                ' not-vinyl gates but drops the opening exclusion above. A window that failed only
                ' that exclusion still has whatever "Hinges" held multiplied here.
                oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsExteriorDoor = False
            End If
            bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor

            'If condition Is Not Loose Astragal
            If bRequirementsSatisfied Then
                If oWindowInfo.CFNotSet_IsLooseAstragal Then
                    oWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseAstragal = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsLooseAstragal
            End If

            '*==== START: Is Vinyl ====*'

            If bRequirementsSatisfied Then
                'If Condition   -   Is Vinyl
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
            End If


            ' Example: Hinges 40 and ReturnNumberVenting 3 give 120, recorded with "x" and raw
            ' value 3. This reuses the same venting custom value as the Mortise multiplier,
            ' evaluated again with a new parameter object.
            If bRequirementsSatisfied Then
                'Custom Value Method 2 - Return Number of Venting Sashes
                dReturn = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oPM_simple, m_iPriceBookID))
                dReturnHistory = dReturn
                'Multiplying with Condition Value
                dReturn = dReturn * oPM_simple.GetPriceModValue("Hinges")
                oPM_simple.SetPriceModValue("Hinges", dReturn)
                AddPricingHistory("Hinges", dReturn, CSng(iWindowIndex), -1, -1, -1, "x", 87388, dReturnHistory, False)
            End If

            'If condition Is 4500
            If oWindowInfo.CFNotSet_Is4500 Then
                ' Is4500 uses the same lazy cache. The If/Else below just copies the cached value
                ' into the flag.
                oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                oWindowInfo.CFNotSet_Is4500 = False
            End If
            If oWindowInfo.CF_Is4500 Then
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            If bRequirementsSatisfied Then
                'If condition Is Exterior Door
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Exterior door is the only further gate here; vinyl is not checked.
                bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
            End If

            ' Overwrites "Hinges" with "=" after the multiplier has run. For a unit passing both
            ' rules, the scaled value is replaced and the new value is not scaled.
            If bRequirementsSatisfied Then
                dReturn = CustomValue("ReturnTeutonicDoorHingesPrice", New CustomPricingValueParam(oPM_simple, m_iPriceBookID))
                dReturnHistory = dReturn
                'Setting condition result
                oPM_simple.SetPriceModValue("Hinges", dReturn)
                AddPricingHistory("Hinges", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87389, dReturnHistory, False)
            End If

            ' The bound comes from the container's slab subunit list, and the same index reads
            ' lSlabInfos(iWindowIndex). That inner array must have at least as many entries or
            ' indexing throws. A window with zero slabs skips the loop entirely.
            For iSlabIndex As Integer = 0 To oPM_simple.lSubUnits(SubUnitTypes.SUBUNIT_SLAB).Count - 1
                oPM_Slab = oPM_simple.lSubUnits(SubUnitTypes.SUBUNIT_SLAB)(iSlabIndex)
                ' slabInfo carries its own CF_ caches, separate from the window info. Its custom
                ' conditions receive oPM_Slab, so a slab's exterior-door result is evaluated and
                ' cached independently of the window's.
                Dim slabInfo As SlabInfo_PB8 = lSlabInfos(iWindowIndex)(iSlabIndex)
                ' First beveled-edge branch: the answer is "Yes", the question is visible, and the
                ' slab-level exterior door condition is true.
                If slabInfo.QV159_HardwareAccessories_BeveledPanelEdgeAnswer = "Yes" AndAlso IsVisible(slabInfo.Q159_HardwareAccessories_BeveledPanelEdge) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If
                'If condition Is Exterior Door
                If bRequirementsSatisfied Then
                    If slabInfo.CFNotSet_IsExteriorDoor Then
                        slabInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_Slab, m_iPriceBookID))
                        slabInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bRequirementsSatisfied = slabInfo.CF_IsExteriorDoor
                End If

                ' Second branch, reached only when the first failed. It needs the same "Yes"
                ' answer with pivot door true and the last cached condition false.
                If Not bRequirementsSatisfied Then

                    If slabInfo.QV159_HardwareAccessories_BeveledPanelEdgeAnswer = "Yes" AndAlso IsVisible(slabInfo.Q159_HardwareAccessories_BeveledPanelEdge) Then
                        bRequirementsSatisfied = True
                    Else
                        bRequirementsSatisfied = False
                    End If

                    'If condition Is Pivot Door
                    If bRequirementsSatisfied Then
                        If slabInfo.CFNotSet_IsPivotDoor Then
                            slabInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPM_Slab, m_iPriceBookID))
                            slabInfo.CFNotSet_IsPivotDoor = False
                        End If
                        bRequirementsSatisfied = slabInfo.CF_IsPivotDoor
                    End If

                    'If condition Is Not Vista Luxe AL
                    If bRequirementsSatisfied Then
                        If slabInfo.CFNotSet_IsVistaLuxeAL Then
                            slabInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPM_Slab, m_iPriceBookID))
                            slabInfo.CFNotSet_IsVistaLuxeAL = False
                        End If
                        bRequirementsSatisfied = Not slabInfo.CF_IsVistaLuxeAL
                    End If

                End If


                ' Either branch prices this slab through ReturnBeveledPanelEdgePrice on the slab
                ' container. It writes "Beveled Panel Edge" on the slab with "=", not on the
                ' window.
                If bRequirementsSatisfied Then
                    'Custom Value Method 2 - Return Beveled Panel Edge Price
                    dReturn = CustomValue("ReturnBeveledPanelEdgePrice", New CustomPricingValueParam(oPM_Slab, m_iPriceBookID))
                    dReturnHistory = dReturn
                    'Setting Condition Value
                    oPM_Slab.SetPriceModValue("Beveled Panel Edge", dReturn)
                    ' Slab-level history passes the slab index and SUBUNIT_SLAB instead of -1.
                    ' Example: window 1, slab 0 records (1, 0, SUBUNIT_SLAB).
                    AddPricingHistory("Beveled Panel Edge", dReturn, CSng(iWindowIndex), CSng(iSlabIndex), SubUnitTypes.SUBUNIT_SLAB, -1, "=", 87390, dReturnHistory, False)
                End If
            Next

            'If condition Radius Edge Prep is set to Yes
            If oWindowInfo.QV160_HardwareAccessories_RadiusEdgePrepAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q160_HardwareAccessories_RadiusEdgePrep) Then
                ' Radius edge prep requires a visible "Yes" answer and then the window-level
                ' exterior door condition.
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            'If condition Is Exterior Door
            If bRequirementsSatisfied Then
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor
            End If

            If bRequirementsSatisfied Then
                'Lookup Table Node Hardware - Radius Edge Prep 2017
                sLookupAnswer = oWindowInfo.QV16_Unit_PricingLookupAnswer
                sOption = String.Empty
                sReturnHistoryCondition = "Hardware - Radius Edge Prep 2017"
                dReturn = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sReturnHistoryCondition, "0", sLookupAnswer, sOption, m_iPriceBookID)

                dReturnHistory = dReturn
                'Setting Condition Value
                oPM_simple.SetPriceModValue("Radius Edge Prep", dReturn)
                AddPricingHistory("Radius Edge Prep", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87391, dReturnHistory, False)
            End If

            ' Peep site has two OR alternatives. One is a fiberglass sash material, the other is
            ' the Craftsman model, and each also needs a visible peep-site answer other than "No
            ' Peep Site Prep".
            If oWindowInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWindowInfo.Q28_Unit_SashMaterial) Then
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            'If condition Peep Site is not set to No Peep Site Prep
            If bRequirementsSatisfied Then
                ' A visible but empty peep-site answer passes this not-equal test and is then used
                ' as the lookup key.
                If oWindowInfo.QV161_HardwareAccessories_PeepSiteAnswer <> "No Peep Site Prep" AndAlso IsVisible(oWindowInfo.Q161_HardwareAccessories_PeepSite) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If
            End If

            ' Tried when the fiberglass path failed at either step. It resets the flag from the
            ' model answer.
            If Not bRequirementsSatisfied Then
                If oWindowInfo.QV35_Unit_ModelAnswer = "Craftsman" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model) Then
                    bRequirementsSatisfied = True
                Else

                    bRequirementsSatisfied = False
                End If


                'If condition Peep Site is not set to No Peep Site Prep
                If bRequirementsSatisfied Then
                    If oWindowInfo.QV161_HardwareAccessories_PeepSiteAnswer <> "No Peep Site Prep" AndAlso IsVisible(oWindowInfo.Q161_HardwareAccessories_PeepSite) Then
                        bRequirementsSatisfied = True
                    Else
                        bRequirementsSatisfied = False
                    End If
                End If
            End If


            ' Keyed by the peep-site answer. The lookup result is added to the existing "Peep
            ' Site" value.
            If bRequirementsSatisfied Then
                '' Lookup Table Node -  Hardware - Swing FG Door Peep Site 2017
                ''PK84629
                ''HardwareAccessories Peep Site Answer
                sLookupAnswer = oWindowInfo.QV161_HardwareAccessories_PeepSiteAnswer
                sOption = String.Empty
                sReturnHistoryCondition = "Hardware - Swing FG Door Peep Site 2017"
                dReturn = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sReturnHistoryCondition, "0", sLookupAnswer, sOption, m_iPriceBookID)
                dReturnHistory = dReturn
                ' Example: table returns 15 and "Peep Site" held 0, so 15 is stored; history logs
                ' "+" with raw 15.
                dReturn += oPM_simple.GetPriceModValue("Peep Site")
                'Adding Condition Value
                oPM_simple.SetPriceModValue("Peep Site", dReturn)
                AddPricingHistory("Peep Site", dReturn, CSng(iWindowIndex), -1, -1, -1, "+", 87392, dReturnHistory, False)
            End If

            ' Deadlock bore applies only when the sash material is exactly "Steel (Fire Rated)"
            ' and visible, so fiberglass units are not priced by this rule.
            If oWindowInfo.QV28_Unit_SashMaterialAnswer = "Steel (Fire Rated)" AndAlso IsVisible(oWindowInfo.Q28_Unit_SashMaterial) Then
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            'If condition Deadlock Bore is not set to No Deadlock Bore
            If bRequirementsSatisfied Then
                ' As with the other not-equal tests, a visible but empty answer differs from "No
                ' Deadlock Bore" and passes.
                If oWindowInfo.QV115_HardwareAccessories_DeadlockBoreAnswer <> "No Deadlock Bore" AndAlso IsVisible(oWindowInfo.Q115_HardwareAccessories_DeadlockBore) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If
            End If

            ' ReturnDeadlockBorePrice computes the price, and it replaces "Deadlock Bore" through
            ' "=".
            If bRequirementsSatisfied Then
                'Custom Value Method 2 - Return Deadlock Bore Price
                dReturn = CustomValue("ReturnDeadlockBorePrice", New CustomPricingValueParam(oPM_simple, m_iPriceBookID))
                dReturnHistory = dReturn
                'Setting Condition Value
                oPM_simple.SetPriceModValue("Deadlock Bore", dReturn)
                AddPricingHistory("Deadlock Bore", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87393, dReturnHistory, False)
            End If

            ' Mail slot requires a fiberglass sash and a visible "Yes" mail slot answer.
            If oWindowInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso IsVisible(oWindowInfo.Q28_Unit_SashMaterial) Then
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            If bRequirementsSatisfied Then
                If oWindowInfo.QV162_HardwareAccessories_MailslotPrepAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q162_HardwareAccessories_MailslotPrep) Then
                    bRequirementsSatisfied = True
                Else
                    bRequirementsSatisfied = False
                End If
            End If

            ' At this point the key answer can only be "Yes", so the lookup always hits that
            ' single row. The result is added to "Mail Slot".
            If bRequirementsSatisfied Then
                '' Lookup Table Node -  Hardware - Swing FG Door Mail Slot Prep 2017
                ''PK86993
                ''HardwareAccessories Mail Slot Prep Answer Yes
                sLookupAnswer = oWindowInfo.QV162_HardwareAccessories_MailslotPrepAnswer
                sOption = String.Empty
                sReturnHistoryCondition = "Hardware - Swing FG Door Mail Slot Prep 2017"
                dReturn = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sReturnHistoryCondition, "0", sLookupAnswer, sOption, m_iPriceBookID)
                dReturnHistory = dReturn
                dReturn += oPM_simple.GetPriceModValue("Mail Slot")
                'Adding Condition Value
                oPM_simple.SetPriceModValue("Mail Slot", dReturn)
                AddPricingHistory("Mail Slot", dReturn, CSng(iWindowIndex), -1, -1, -1, "+", 87394, dReturnHistory, False)
            End If

            'If condition Jamb Reinforce is not set to None
            If oWindowInfo.QV163_HardwareAccessories_JambReinforcementPlateAnswer <> "None" AndAlso IsVisible(oWindowInfo.Q163_HardwareAccessories_JambReinforcementPlate) Then
                ' Jamb reinforcement has no door-type gate. Any visible answer other than "None",
                ' including an empty one, passes and becomes the lookup key.
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            If bRequirementsSatisfied Then
                '' Lookup Table Node -  Hardware - Swing FG Door Jamb Reinf. Plate 2017
                ''PK84684
                '' HardwareAccessories Jamb Reinforcement Plate Answer
                sLookupAnswer = oWindowInfo.QV163_HardwareAccessories_JambReinforcementPlateAnswer
                sOption = String.Empty
                sReturnHistoryCondition = "Hardware - Swing FG Door Jamb Reinf. Plate 2017"
                dReturn = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sReturnHistoryCondition, "0", sLookupAnswer, sOption, m_iPriceBookID)
                dReturnHistory = dReturn
                ' Adds to the existing "Jamb Reinforcement Plate" value rather than replacing it.
                dReturn += oPM_simple.GetPriceModValue("Jamb Reinforcement Plate")
                'Adding Condition Value
                oPM_simple.SetPriceModValue("Jamb Reinforcement Plate", dReturn)
                AddPricingHistory("Jamb Reinforcement Plate", dReturn, CSng(iWindowIndex), -1, -1, -1, "+", 87395, dReturnHistory, False)
            End If

            ' Second slab loop, with the same bound and the same alignment precondition on
            ' lSlabInfos(iWindowIndex) as the first.
            For iSlabIndex As Integer = 0 To oPM_simple.lSubUnits(SubUnitTypes.SUBUNIT_SLAB).Count - 1
                oPM_Slab = oPM_simple.lSubUnits(SubUnitTypes.SUBUNIT_SLAB)(iSlabIndex)
                Dim slabInfo As SlabInfo_PB8 = lSlabInfos(iWindowIndex)(iSlabIndex)


                ' Three exact mantel literals are tried in order as an OR. Each requires the
                ' slab's mantel question to be visible.
                If slabInfo.QV164_HardwareAccessories_MantelAnswer = "Mantel on Interior and Exterior" AndAlso IsVisible(slabInfo.Q164_HardwareAccessories_Mantel) Then
                    bRequirementsSatisfied = True

                Else
                    bRequirementsSatisfied = False
                End If


                ' Reached only when "Mantel on Interior and Exterior" did not match.
                If Not bRequirementsSatisfied Then
                    If slabInfo.QV164_HardwareAccessories_MantelAnswer = "Mantel on Exterior" AndAlso IsVisible(slabInfo.Q164_HardwareAccessories_Mantel) Then
                        bRequirementsSatisfied = True
                    Else
                        bRequirementsSatisfied = False
                    End If
                End If


                ' Last alternative; any other answer leaves the flag false and the slab unpriced
                ' for mantel.
                If Not bRequirementsSatisfied Then
                    If slabInfo.QV164_HardwareAccessories_MantelAnswer = "Mantel on Interior" AndAlso IsVisible(slabInfo.Q164_HardwareAccessories_Mantel) Then
                        bRequirementsSatisfied = True
                    Else
                        bRequirementsSatisfied = False
                    End If
                End If

                ' ReturnMantelPrice runs against the slab container and writes "Mantel" on the
                ' slab with "=". The matched literal is not passed along.
                If bRequirementsSatisfied Then
                    'Custom Value Method 2 - Return Mantel Price
                    dReturn = CustomValue("ReturnMantelPrice", New CustomPricingValueParam(oPM_Slab, m_iPriceBookID))
                    dReturnHistory = dReturn
                    'Setting Condition Value
                    oPM_Slab.SetPriceModValue("Mantel", dReturn)
                    ' Slab-level history, carrying the window index, the slab index and
                    ' SUBUNIT_SLAB.
                    AddPricingHistory("Mantel", dReturn, CSng(iWindowIndex), CSng(iSlabIndex), SubUnitTypes.SUBUNIT_SLAB, -1, "=", 87396, dReturnHistory, False)
                End If

            Next

            'If condition Half Cylinder on Inactive Panel is set to No
            If oWindowInfo.QV153_HardwareAccessories_HalfCylinderonInactivePanelAnswer = "No" AndAlso IsVisible(oWindowInfo.Q153_HardwareAccessories_HalfCylinderonInactivePanel) Then
                ' Full cylinder applies when the half-cylinder question is visible and answered
                ' exactly "No".
                bRequirementsSatisfied = True
            Else
                bRequirementsSatisfied = False
            End If

            ' The key is that answer, which can only be "No" here, so a single row is read. The
            ' result replaces "Full Cylinder".
            If bRequirementsSatisfied Then
                '' Lookup Table Node -  Hardware - Full Key Cylinder for Ext Doors 2017
                'PK84628
                sLookupAnswer = oWindowInfo.QV153_HardwareAccessories_HalfCylinderonInactivePanelAnswer
                sOption = String.Empty
                sReturnHistoryCondition = "Hardware - Full Key Cylinder for Ext Doors 2017"
                dReturn = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sReturnHistoryCondition, "0", sLookupAnswer, sOption, m_iPriceBookID)
                dReturnHistory = dReturn
                'Setting Condition Value
                oPM_simple.SetPriceModValue("Full Cylinder", dReturn)
                AddPricingHistory("Full Cylinder", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87397, dReturnHistory, False)
            End If


            'If condition Is Exterior Door
            If oWindowInfo.CFNotSet_IsExteriorDoor Then
                ' Astragal rule: exterior door, not loose astragal, not loose stationary astragal
                ' and not vinyl, all from cached conditions.
                oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsExteriorDoor = False
            End If
            bRequirementsSatisfied = oWindowInfo.CF_IsExteriorDoor

            'If condition Is Not Loose Astragal
            If bRequirementsSatisfied Then
                If oWindowInfo.CFNotSet_IsLooseAstragal Then
                    oWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseAstragal = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsLooseAstragal
            End If

            'If condition Is Not Loose Stationary Astragal
            If bRequirementsSatisfied Then
                ' IsLooseStationaryAstragal is evaluated only in this rule and only for exterior
                ' doors that are not loose astragal. It is still cached through the same field
                ' pair.
                If oWindowInfo.CFNotSet_IsLooseStationaryAstragal Then
                    oWindowInfo.CF_IsLooseStationaryAstragal = CustomCondition("IsLooseStationaryAstragal", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseStationaryAstragal = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsLooseStationaryAstragal
            End If

            '*==== START: Is Vinyl ====*'

            If bRequirementsSatisfied Then
                'If Condition   -   Is Vinyl
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM_simple, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bRequirementsSatisfied = Not oWindowInfo.CF_IsVinyl
            End If

            'If condition Is True
            If bRequirementsSatisfied Then
                'Custom Pricing Value
                dReturn = CustomValue("ReturnAstragalGapPrice", New CustomPricingValueParam(oPM_simple, m_iPriceBookID))
                ' ReturnAstragalGapPrice's result is the raw history value, stored with "=".
                dReturnHistory = dReturn
                'Setting Method
                oPM_simple.SetPriceModValue("Astragal", dReturn)
                ' Last rule for this window. The loop then moves to the next index, while each CF_
                ' value stays cached on its info object.
                AddPricingHistory("Astragal", dReturn, CSng(iWindowIndex), -1, -1, -1, "=", 87398, dReturnHistory, False)
            End If

        Next iWindowIndex

    End Sub
#End Region

#End Region


    End Class

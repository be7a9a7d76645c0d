' Adds door-hardware prep charges to each unit's running "Hardware" price modifier for the
' swing-door single-point and multi-point prep attributes. For every window index, the method
' reads that unit's PriceModContainer from m_lUnitPriceMods and its WindowInfo_PB8. It then tests
' three independent groups of rules built from the door-hardware answer, the visibility of
' question 112 and named custom conditions. Each custom condition is computed through
' CustomCondition at most once per WindowInfo_PB8 and cached on that object behind a CFNotSet_
' flag, so the order of the checks decides which conditions are ever evaluated. When a group
' passes, its amount is looked up with DataAccess.LookupPricingAttr for m_iPriceBookID, added to
' the container's "Hardware" value and logged with AddPricingHistory.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " GeneratedPkNumbers "

    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1. m_lUnitPriceMods, lWinInfos and lGaInfos are all
    ''' indexed by the same window index, so each needs at least iWindowCount entries, and lWsInfos
    ''' needs at least iWindowsetCount. With iWindowCount zero the body never runs and nothing is
    ''' priced. The single-point group and the multi-point groups need different door-hardware
    ''' answers, so one unit cannot match both. The two multi-point groups are tested separately,
    ''' however, and can both add to the same unit.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB8_S97(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        '------------------------------------------------------------------------------------------
        '   Attribute: Hardware - Swing Door Single-Pt Prep 2017
        '------------------------------------------------------------------------------------------
        Dim pwcontainer As PriceModContainer
        Dim winInfo As WindowInfo_PB8
        Dim winsetInfo As WindowSetInfo_PB8 = Nothing
        Dim gaInfo As GrilleAppInfo_PB8
        Dim a_lookupAnswer As String
        Dim a_priceType As String
        Dim a_partCode As String
        ' a_bResult carries the outcome of the rule being tested. Each step of a rule runs only
        ' while it is True, and each later alternative of a group runs only while it is False.
        Dim a_bResult As Boolean
        ' a_fValue holds the looked-up amount and then the new running Hardware total.
        ' a_fBaseValue keeps the amount this group added, for the history entry.
        Dim a_fValue, a_fBaseValue As Single

        ' One pass per unit; every value read or written inside belongs to window index lw.
        For lw As Integer = 0 To (iWindowCount - 1)
            ' This unit's container is both the target of the price update and an argument to
            ' every CustomCondition call for this unit.
            pwcontainer = m_lUnitPriceMods(lw)
            winInfo = lWinInfos(lw)
            gaInfo = lGaInfos(lw)

            ' Takes the first window set whose Windows collection contains this unit's window
            ' object and stops searching there. DirectCast throws InvalidCastException if Windows
            ' is not an ArrayList.
            For ws As Integer = 0 To (iWindowsetCount - 1)
                If DirectCast(lWsInfos(ws).windowSet.Windows, System.Collections.ArrayList).Contains(winInfo.oWindow) Then winsetInfo = lWsInfos(ws) : Exit For
            Next

            ' First single-point rule. The answer must equal "Single Point Prep" and question 112
            ' must be visible, so an answer held on a hidden question does not qualify. The unit
            ' must then be IsExteriorDoor and none of IsLooseAstragal, IsLooseFrame, IsLooseSill,
            ' IsRemodSize or IsVinyl.
            a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
            If a_bResult Then
                ' Lazy cache. While CFNotSet_IsExteriorDoor is True, the condition has not been
                ' computed for this window, so CustomCondition runs once, its result goes into
                ' CF_IsExteriorDoor and the flag is cleared. Every later check of the same
                ' condition, in this rule or any later one, reads the stored value instead. The
                ' cache lives on the WindowInfo_PB8 object, so the value stays there after this
                ' method returns.
                If winInfo.CFNotSet_IsExteriorDoor Then
                    ' A fresh parameter object is built for each call, bundling this unit's
                    ' container with m_iPriceBookID.
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Each step sits behind If a_bResult, so a False result here skips the rest of
                ' this rule, and the CustomCondition calls for those conditions are not made yet.
                a_bResult = winInfo.CF_IsExteriorDoor
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsLooseAstragal Then
                    winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseAstragal = False
                End If
                ' Negated step: the rule continues only when the cached condition is False.
                a_bResult = Not winInfo.CF_IsLooseAstragal
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                a_bResult = Not winInfo.CF_IsLooseFrame
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsLooseSill Then
                    winInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseSill = False
                End If
                a_bResult = Not winInfo.CF_IsLooseSill
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsRemodSize Then
                    winInfo.CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsRemodSize = False
                End If
                a_bResult = Not winInfo.CF_IsRemodSize
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                a_bResult = Not winInfo.CF_IsVinyl
            End If

            ' Second alternative, tried only when the first rule failed. It uses the answer "2
            ' Point Flushbolt Prep" with the same exterior, astragal, frame, sill and vinyl
            ' checks, but without the IsRemodSize test. Conditions already cached by the first
            ' rule are read, not recomputed.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "2 Point Flushbolt Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    a_bResult = winInfo.CF_IsExteriorDoor
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseAstragal Then
                        winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseAstragal = False
                    End If
                    a_bResult = Not winInfo.CF_IsLooseAstragal
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    a_bResult = Not winInfo.CF_IsLooseFrame
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseSill Then
                        winInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSill = False
                    End If
                    a_bResult = Not winInfo.CF_IsLooseSill
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Third alternative: "Single Point Prep" on a unit where IsCompleteUnit and
            ' IsFoldingDoorOrWindow both hold and IsVinyl does not.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsCompleteUnit Then
                        winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    a_bResult = winInfo.CF_IsCompleteUnit
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    a_bResult = winInfo.CF_IsFoldingDoorOrWindow
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Fourth alternative: "Single Point Prep" with IsFoldingDoorOrWindow, IsLooseSash and
            ' IsSUAll all True and IsVinyl False.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    a_bResult = winInfo.CF_IsFoldingDoorOrWindow
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    a_bResult = winInfo.CF_IsLooseSash
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsSUAll Then
                        winInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUAll = False
                    End If
                    a_bResult = winInfo.CF_IsSUAll
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Fifth alternative: like the fourth, but it requires IsSUAll to be False and adds a
            ' test on the astragal answer before any custom condition.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                ' Together with the next line, this keeps the rule alive only when the QV38
                ' astragal answer is neither "Yes" nor "No". Either of those two answers ends this
                ' alternative before any CustomCondition call is made.
                a_bResult = (a_bResult AndAlso Not (winInfo.QV38_HardwareAccessories_WithAstragalAnswer = "Yes"))
                a_bResult = (a_bResult AndAlso Not (winInfo.QV38_HardwareAccessories_WithAstragalAnswer = "No"))
                If a_bResult Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    a_bResult = winInfo.CF_IsFoldingDoorOrWindow
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    a_bResult = winInfo.CF_IsLooseSash
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsSUAll Then
                        winInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUAll = False
                    End If
                    a_bResult = Not winInfo.CF_IsSUAll
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Sixth alternative: "Single Point Prep" where the unit is neither IsLooseFrame nor
            ' IsLooseSill, is IsPivotDoor, and is neither IsVinyl nor IsVistaLuxeAL.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    a_bResult = Not winInfo.CF_IsLooseFrame
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseSill Then
                        winInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSill = False
                    End If
                    a_bResult = Not winInfo.CF_IsLooseSill
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsPivotDoor Then
                        winInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsPivotDoor = False
                    End If
                    a_bResult = winInfo.CF_IsPivotDoor
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVistaLuxeAL Then
                        winInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    a_bResult = Not winInfo.CF_IsVistaLuxeAL
                End If
            End If

            ' True here when any one of the six single-point alternatives passed. The charge is
            ' added once however many alternatives would match, because later alternatives are
            ' skipped as soon as one passes.
            If a_bResult Then
                ' The lookup answer comes from this unit's QV16 pricing answer and is read again
                ' for each group that prices.
                a_lookupAnswer = winInfo.QV16_Unit_PricingLookupAnswer
                a_partCode = String.Empty
                ' The price type text is the key passed to the lookup and matches the attribute
                ' named in the header comment.
                a_priceType = "Hardware - Swing Door Single-Pt Prep 2017"
                ' The lookup is keyed by the price type, the constant "0", the unit's lookup
                ' answer, the part code and the current price book.
                a_fValue = DataAccess.LookupPricingAttr(a_priceType _
                         , "0" _
                         , a_lookupAnswer _
                         , a_partCode _
                         , m_iPriceBookID)

                ' The looked-up amount is kept before the running total is added, so the history
                ' can record both the increment and the new total.
                a_fBaseValue = a_fValue
                ' Accumulates rather than overwrites, keeping whatever "Hardware" amount the
                ' container already holds. Example: a lookup of 25 on a container holding 10 gives
                ' 35.
                a_fValue = (a_fValue + pwcontainer.GetPriceModValue("Hardware"))
                ' Writing the total back is what lets later groups in this method, and any later
                ' reader of "Hardware" on this container, see the added amount.
                pwcontainer.SetPriceModValue("Hardware", a_fValue)
                ' Records the new total (35 in the example above) and the increment (25), tied to
                ' window index lw, with this group's identifier 87343.
                AddPricingHistory("Hardware", a_fValue, lw, -1, -1, -1, "+", 87343, a_fBaseValue, False)
            End If

            ' The second group starts afresh: a_bResult is overwritten here, so the single-point
            ' outcome has no effect on the multi-point checks. First multi-point rule:
            ' "Multi-Point Prep" visible, IsCompleteUnit and IsExteriorDoor, and none of
            ' IsFrenchHinged, IsRemodSize or IsVinyl.
            a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
            If a_bResult Then
                If winInfo.CFNotSet_IsCompleteUnit Then
                    winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsCompleteUnit = False
                End If
                a_bResult = winInfo.CF_IsCompleteUnit
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                a_bResult = winInfo.CF_IsExteriorDoor
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsFrenchHinged Then
                    winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsFrenchHinged = False
                End If
                a_bResult = Not winInfo.CF_IsFrenchHinged
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsRemodSize Then
                    winInfo.CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsRemodSize = False
                End If
                a_bResult = Not winInfo.CF_IsRemodSize
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                a_bResult = Not winInfo.CF_IsVinyl
            End If

            ' Second multi-point alternative: IsExteriorDoor and IsLooseSash, with IsRemodSize,
            ' IsSUAll and IsVinyl all False. Conditions already cached by the first rule are read,
            ' not recomputed.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    a_bResult = winInfo.CF_IsExteriorDoor
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    a_bResult = winInfo.CF_IsLooseSash
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsRemodSize Then
                        winInfo.CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsRemodSize = False
                    End If
                    a_bResult = Not winInfo.CF_IsRemodSize
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsSUAll Then
                        winInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUAll = False
                    End If
                    a_bResult = Not winInfo.CF_IsSUAll
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Third multi-point alternative: IsCompleteUnit and IsFoldingDoorOrWindow, and not
            ' IsVinyl.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsCompleteUnit Then
                        winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    a_bResult = winInfo.CF_IsCompleteUnit
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    a_bResult = winInfo.CF_IsFoldingDoorOrWindow
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Fourth multi-point alternative: IsFoldingDoorOrWindow, IsLooseSash and IsSUAll all
            ' True, and IsVinyl False.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    a_bResult = winInfo.CF_IsFoldingDoorOrWindow
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    a_bResult = winInfo.CF_IsLooseSash
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsSUAll Then
                        winInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUAll = False
                    End If
                    a_bResult = winInfo.CF_IsSUAll
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Fifth multi-point alternative: the astragal answer must be neither "Yes" nor "No".
            ' Then IsFoldingDoorOrWindow and IsLooseSash must hold, with IsSUAll and IsVinyl
            ' False.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                a_bResult = (a_bResult AndAlso Not (winInfo.QV38_HardwareAccessories_WithAstragalAnswer = "Yes"))
                a_bResult = (a_bResult AndAlso Not (winInfo.QV38_HardwareAccessories_WithAstragalAnswer = "No"))
                If a_bResult Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    a_bResult = winInfo.CF_IsFoldingDoorOrWindow
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    a_bResult = winInfo.CF_IsLooseSash
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsSUAll Then
                        winInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUAll = False
                    End If
                    a_bResult = Not winInfo.CF_IsSUAll
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Sixth multi-point alternative: IsLooseSash and IsPivotDoor, with neither IsVinyl nor
            ' IsVistaLuxeAL.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    a_bResult = winInfo.CF_IsLooseSash
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsPivotDoor Then
                        winInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsPivotDoor = False
                    End If
                    a_bResult = winInfo.CF_IsPivotDoor
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVistaLuxeAL Then
                        winInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    a_bResult = Not winInfo.CF_IsVistaLuxeAL
                End If
            End If

            ' Seventh multi-point alternative: IsCompleteUnit and IsPivotDoor, with neither
            ' IsVinyl nor IsVistaLuxeAL.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsCompleteUnit Then
                        winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    a_bResult = winInfo.CF_IsCompleteUnit
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsCompleteUnit Then
                        winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    a_bResult = winInfo.CF_IsCompleteUnit
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsPivotDoor Then
                        winInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsPivotDoor = False
                    End If
                    a_bResult = winInfo.CF_IsPivotDoor
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVistaLuxeAL Then
                        winInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    a_bResult = Not winInfo.CF_IsVistaLuxeAL
                End If
            End If

            ' Adds the multi-point prep amount once if any of the seven alternatives passed.
            If a_bResult Then
                a_lookupAnswer = winInfo.QV16_Unit_PricingLookupAnswer
                a_partCode = String.Empty
                a_priceType = "Hardware - Swing Door Multi-Pt Prep Add 2017"
                a_fValue = DataAccess.LookupPricingAttr(a_priceType _
                         , "0" _
                         , a_lookupAnswer _
                         , a_partCode _
                         , m_iPriceBookID)

                a_fBaseValue = a_fValue
                ' Same accumulation as the single-point group. Example: a lookup of 30 on a
                ' container holding 15 gives 45.
                a_fValue = (a_fValue + pwcontainer.GetPriceModValue("Hardware"))
                pwcontainer.SetPriceModValue("Hardware", a_fValue)
                ' Logged with identifier 87344, so entries from this group differ from the
                ' single-point entries.
                AddPricingHistory("Hardware", a_fValue, lw, -1, -1, -1, "+", 87344, a_fBaseValue, False)
            End If

            ' Third group, again independent of earlier results: "Multi-Point Prep" visible on an
            ' IsCompleteUnit, IsExteriorDoor unit that is IsFrenchHinged, with IsRemodSize and
            ' IsVinyl False. The first multi-point rule requires IsFrenchHinged to be False, so a
            ' unit that passes this rule fails that one, though it may still pass the second group
            ' through another alternative.
            a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
            If a_bResult Then
                If winInfo.CFNotSet_IsCompleteUnit Then
                    winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsCompleteUnit = False
                End If
                a_bResult = winInfo.CF_IsCompleteUnit
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                a_bResult = winInfo.CF_IsExteriorDoor
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsFrenchHinged Then
                    winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsFrenchHinged = False
                End If
                a_bResult = winInfo.CF_IsFrenchHinged
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsRemodSize Then
                    winInfo.CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsRemodSize = False
                End If
                a_bResult = Not winInfo.CF_IsRemodSize
            End If
            If a_bResult Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                a_bResult = Not winInfo.CF_IsVinyl
            End If

            ' Second alternative of this group: IsExteriorDoor, IsFrenchHinged, IsLooseSash and
            ' IsSUAll all True, and IsVinyl False.
            If Not a_bResult Then
                a_bResult = (winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware))
                If a_bResult Then
                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    a_bResult = winInfo.CF_IsExteriorDoor
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsFrenchHinged Then
                        winInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    a_bResult = winInfo.CF_IsFrenchHinged
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    a_bResult = winInfo.CF_IsLooseSash
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsSUAll Then
                        winInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUAll = False
                    End If
                    a_bResult = winInfo.CF_IsSUAll
                End If
                If a_bResult Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pwcontainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    a_bResult = Not winInfo.CF_IsVinyl
                End If
            End If

            ' Uses the same price type as the second group, so a unit matching both groups is
            ' charged from that entry twice over.
            If a_bResult Then
                a_lookupAnswer = winInfo.QV16_Unit_PricingLookupAnswer
                a_partCode = String.Empty
                a_priceType = "Hardware - Swing Door Multi-Pt Prep Add 2017"
                a_fValue = DataAccess.LookupPricingAttr(a_priceType _
                         , "0" _
                         , a_lookupAnswer _
                         , a_partCode _
                         , m_iPriceBookID)

                ' The amount is doubled before it becomes the base value, so the history shows the
                ' doubled increment.
                a_fValue = (a_fValue * 2)
                a_fBaseValue = a_fValue
                ' The running total already includes any second-group amount. Continuing the
                ' example of 45, a lookup of 40 doubles to 80 and the new Hardware total is 125.
                a_fValue = (a_fValue + pwcontainer.GetPriceModValue("Hardware"))
                pwcontainer.SetPriceModValue("Hardware", a_fValue)
                ' Records the total 125 and the increment 80 from that example, with identifier
                ' 87345, so entries from the three groups carry different identifiers.
                AddPricingHistory("Hardware", a_fValue, lw, -1, -1, -1, "+", 87345, a_fBaseValue, False)
            End If
        Next

    End Sub

#End Region

End Class

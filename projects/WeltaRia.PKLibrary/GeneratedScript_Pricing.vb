' Applies per-window price modifiers for price book 7, and reports price book 8 from a constant
' function. GeneratePriceMods_PB7 first wraps every window in a WindowInfo_PB7 snapshot that holds
' its question answers and cached condition results. It then walks the windows in index order and
' pairs each one with the PriceModContainer at the same index of m_lUnitPriceMods. For every
' window, a fixed sequence of rules tests a question answer, the series id or a named custom
' condition. When a rule holds, it takes an amount from a named custom value, a lookup table or a
' constant, writes it under a modifier name and records a pricing history entry. The CFNotSet_/CF_
' field pairs make sure each named condition is asked at most once per window per run, even when
' several rules depend on it.
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.PKLibrary.NonCS_Pricing
Imports WeltaRia

''' <summary>
''' Derives from NonCS_Pricing. The info and grille classes below are private, so only this class
''' builds and reads them.
''' </summary>
Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing



    ''' <summary>
    ''' Works in two passes. The first builds info objects for every window set and window; the
    ''' second applies every rule to each window in turn. No rule can stop the ones after it, so
    ''' source order matters wherever rules share a modifier name. "Base Price" is written by the
    ''' marketing materials, no-charge and install assist rules. "Attachment Design" is written by
    ''' two lookup rules, and "Additional Charges" by install assist and on-site testing. For a
    ''' window where several of these hold, the rule lowest in the method makes the last
    ''' SetPriceModValue call.
    ''' </summary>
    <JitInPKCaching()> _
    Public Sub GeneratePriceMods_PB7()
        ' Returns before any info object is built or any modifier is touched when the
        ' configuration has no windows.
        If m_Common.Windows.Count = 0 Then Exit Sub

        ' Each firing rule gives these two Single variables the same amount. Both are passed to
        ' AddPricingHistory: one right after the modifier name, the other near the end of the
        ' argument list.
        Dim dCustomValue As Single, dCustomPriceOverrideValue As Single
        Dim oGrilleAppInfo As GrilleAppInfo_PB7
        ' Read once. Both passes and the array sizes use this count rather than rereading
        ' m_Common.Windows.Count.
        Dim iWindowCount As Integer = m_Common.Windows.Count
        Dim iMullCount As Integer = m_lMullPriceMods.Count
        ' Bounds the window set search in the rule pass, which indexes aoWindowSetInfos. That
        ' array is sized from m_Common.WindowSets, so this count must not exceed that one.
        Dim iWindowsetCount As Integer = m_lWindowsetPriceMods.Count

        Dim aoGrilleAppInfos() As GrilleAppInfo_PB7
        Dim aoWindowInfos() As WindowInfo_PB7
        ' Sized from the window set count at declaration. With zero sets the upper bound is -1 and
        ' the array is empty, so the search below finds nothing.
        Dim aoWindowSetInfos(m_Common.WindowSets.Count - 1) As WindowSetInfo_PB7

        Dim oWin As AWindow
        Dim sAO_AttributeNameString As String
        Dim sAOAttributeValueString As String
        Dim sListName As String

        Dim bCFValue As Boolean

        Dim oUnitPriceMod As PriceModContainer
        Dim oWindowInfo As WindowInfo_PB7
        Dim oWindowset As WindowSetInfo_PB7 = Nothing

        ' Builds one WindowSetInfo_PB7 per window set, at the same index as in
        ' m_Common.WindowSets.
        For i As Integer = 0 To m_Common.WindowSets.Count - 1
            aoWindowSetInfos(i) = New WindowSetInfo_PB7(m_Common.WindowSets(i))
        Next

        ' Both arrays are sized so that index iWinIndex lines up with m_Common.Windows(iWinIndex),
        ' and in the rule pass with m_lUnitPriceMods(iWinIndex). The unit modifier list must
        ' therefore hold at least one container per window.
        ReDim aoWindowInfos(iWindowCount - 1)
        ReDim aoGrilleAppInfos(iWindowCount - 1)
        ' First pass: every window and grille snapshot is created before the rule pass starts, so
        ' the rule loop only indexes into ready arrays.
        For iWinIndex As Integer = 0 To iWindowCount - 1

            'Get window
            oWin = CType(m_Common.Windows(iWinIndex), AWindow)

            'Create WindowInfo object
            aoWindowInfos(iWinIndex) = New WindowInfo_PB7(oWin)

            'Create GrilleAppInfo object
            aoGrilleAppInfos(iWinIndex) = New GrilleAppInfo_PB7(oWin.Grilleapp)

        Next iWinIndex

        'Loop through windows and process rules
        For iWinIndex As Integer = 0 To iWindowCount - 1

            'Get the UnitPriceMods
            oUnitPriceMod = CType(m_lUnitPriceMods(iWinIndex), PriceModContainer)

            'Get Window object
            oWindowInfo = aoWindowInfos(iWinIndex)

            'Get GrilleApp object
            oGrilleAppInfo = aoGrilleAppInfos(iWinIndex)

            ' Looks through the first iWindowsetCount set infos and stops at the first set whose
            ' Windows collection contains this window. A window belonging to two sets is bound
            ' only to the earlier one.
            For iWindowsetIndex As Integer = 0 To iWindowsetCount - 1
                If aoWindowSetInfos(iWindowsetIndex).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowset = aoWindowSetInfos(iWindowsetIndex) 'bind window to windowset....may be Nothing if not paned up.
                    Exit For
                End If
            Next


            'IsBaseCharge Window
            If oWindowInfo.CFNotSet_IsBaseCharge Then
                ' CFNotSet_IsBaseCharge starts True, so the condition is asked here once.
                ' CustomCondition receives a CustomPricingConditionParam built from this window's
                ' container and the current price book id. Its Boolean result is stored in
                ' CF_IsBaseCharge and the flag is cleared, so any later reader reuses the stored
                ' answer instead of asking again.
                oWindowInfo.CF_IsBaseCharge = CustomCondition("IsBaseCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsBaseCharge = False
            End If
            ' bCFValue is reused by every rule. Each rule assigns it fresh before testing, so one
            ' rule's result never leaks into the next.
            bCFValue = oWindowInfo.CF_IsBaseCharge
            If bCFValue Then
                ' CustomValue evaluates the value named "ReturnBaseChargePrice" against a
                ' CustomPricingValueParam over the same container and price book. Every
                ' CustomValue rule below passes only these two inputs, never the question answer
                ' that triggered it.
                dCustomPriceOverrideValue = CustomValue("ReturnBaseChargePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                ' Writes the amount into this window's container under "Base Charge", a name no
                ' other rule in this method writes.
                oUnitPriceMod.SetPriceModValue("Base Charge", dCustomPriceOverrideValue)
                ' The arguments are the modifier name, the applied amount, the window index, -1,
                ' SubUnitTypes.SubNone, -1, the "=" operator, an integer, the custom value and
                ' False. The integer differs for every history call in this method. All rules
                ' below use this same shape, changing only the name, the amount and the integer.
                Me.AddPricingHistory("Base Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1187, dCustomValue, False)
            End If


            'Marketing Materials
            bCFValue = (oWindowInfo.iSeriesID = 29)
            ' Decided by the series id alone, with no question or custom condition. iSeriesID is
            ' filled by InitOtherFields from the window's SeriesID.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnMarketingMaterialsPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                ' Writes "Base Price". The no-charge and install assist rules further down can
                ' write the same name for the same window.
                oUnitPriceMod.SetPriceModValue("Base Price", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Base Price", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1188, dCustomValue, False)
            End If


            'Offer at No Charge Turned Off
            bCFValue = (oWindowInfo.QV2_InternalUse_OfferatNoChargeAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q2_InternalUse_OfferatNoCharge))
            ' Uses a two-stage test. A visible "Offer at No Charge" question answered "Yes" makes
            ' bCFValue True, and that value is then replaced by the cached TurnedOff condition.
            ' TurnedOff is only asked when the first stage holds, so for a window answering "No"
            ' its cache flag stays set. Example: answer "Yes", question visible, TurnedOff False
            ' gives bCFValue False, so Base Price is left as it was.
            If bCFValue Then
                'IsTurnedOff Window
                If oWindowInfo.CFNotSet_TurnedOff Then
                    ' Cached like the other conditions, although only this rule reads it.
                    oWindowInfo.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_TurnedOff = False
                End If
                bCFValue = oWindowInfo.CF_TurnedOff
            End If
            ' Both stages held, so "Base Price" is forced to the constant 0 with no CustomValue
            ' call.
            If bCFValue Then

                ' The zero goes into both variables, so the history entry records 0 as both the
                ' applied and the custom value.
                dCustomPriceOverrideValue = 0
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Base Price", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Base Price", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1189, dCustomValue, False)
            End If


            'Price Catalog Request
            If oWindowInfo.CFNotSet_IsPriceCatalogs Then
                ' The price catalog condition gets the same one-time cache treatment as the base
                ' charge condition.
                oWindowInfo.CF_IsPriceCatalogs = CustomCondition("IsPriceCatalogs", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsPriceCatalogs = False
            End If
            bCFValue = oWindowInfo.CF_IsPriceCatalogs
            If bCFValue Then
                ' Writes the catalog shipping amount under "Shipping".
                dCustomPriceOverrideValue = CustomValue("ReturnCatalogShippingPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Shipping", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Shipping", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1190, dCustomValue, False)
            End If


            'job site delivery
            bCFValue = (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "1/2 Truck (1500 Cubes)" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge)) OrElse _
            (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "1/3 Truck (1000 Cubes)" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge)) OrElse _
            (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "1/4 Truck (750 Cubes)" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge)) OrElse _
            (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "Other" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge)) OrElse _
            (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "1/8 Truck (500 Cubes)" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge))

            ' Each of the five accepted answers requires the same question to be visible. The test
            ' therefore amounts to a visible question whose answer is one of the four truck sizes
            ' or "Other". Any other answer, or an answer left as Nothing, which never equals a
            ' non-empty literal under VB's = string comparison, leaves bCFValue False.
            If bCFValue Then
                ' The amount comes from ReturnJobSiteDeliveryPrice. The chosen truck size is not
                ' passed in, only the container and price book.
                dCustomPriceOverrideValue = CustomValue("ReturnJobSiteDeliveryPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Job Site Delivery", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Job Site Delivery", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1191, dCustomValue, False)
            End If


            'Residential delivery
            bCFValue = (oWindowInfo.QV4_InternalUse_ResidentialDeliveryChargeAnswer = "Standard Charge" AndAlso IsVisible(oWindowInfo.Q4_InternalUse_ResidentialDeliveryCharge)) OrElse _
            (oWindowInfo.QV4_InternalUse_ResidentialDeliveryChargeAnswer = "Other" AndAlso IsVisible(oWindowInfo.Q4_InternalUse_ResidentialDeliveryCharge))
            ' Fires for "Standard Charge" or "Other" on a visible residential delivery question.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnResidentialDeliveryPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Residential Delivery", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Residential Delivery", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1192, dCustomValue, False)
            End If


            'Outside of normal region
            bCFValue = (oWindowInfo.QV5_InternalUse_OutsideofNormalRegionChargeAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q5_InternalUse_OutsideofNormalRegionCharge))
            ' This same "Yes on a visible question" test is repeated further down for "Out of
            ' Route Delivery Charge", so one such answer produces two separate modifiers.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnMilesOutsideofNormalRegionPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Miles Outside of Normal Region", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Miles Outside of Normal Region", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1193, dCustomValue, False)
            End If


            'IsOrderChangetheCharge Window
            If oWindowInfo.CFNotSet_IsOrderChangeCharge Then
                ' The order change condition is asked once per window and stored.
                oWindowInfo.CF_IsOrderChangeCharge = CustomCondition("IsOrderChangeCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsOrderChangeCharge = False
            End If
            bCFValue = oWindowInfo.CF_IsOrderChangeCharge
            If bCFValue Then
                ' Writes "Order Change Charge" from ReturnOrderChangeChargePrice.
                dCustomPriceOverrideValue = CustomValue("ReturnOrderChangeChargePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Order Change Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Order Change Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1194, dCustomValue, False)
            End If


            'IsRMATheCharge Window
            If oWindowInfo.CFNotSet_IsRMA Then
                ' The RMA condition is cached the same way.
                oWindowInfo.CF_IsRMA = CustomCondition("IsRMA", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsRMA = False
            End If
            bCFValue = oWindowInfo.CF_IsRMA
            If bCFValue Then
                ' The amount from ReturnRMAPendingCredit is stored as returned under "RMA Pending
                ' Credit"; this code applies no sign change.
                dCustomPriceOverrideValue = CustomValue("ReturnRMAPendingCredit", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("RMA Pending Credit", dCustomPriceOverrideValue)
                Me.AddPricingHistory("RMA Pending Credit", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1195, dCustomValue, False)
            End If


            'IsCancellationCharge Window
            If oWindowInfo.CFNotSet_IsCancellationCharge Then
                ' First place IsCancellationCharge is asked for a window. The cancellation fee
                ' rule further down reads the stored result rather than asking again.
                oWindowInfo.CF_IsCancellationCharge = CustomCondition("IsCancellationCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCancellationCharge = False
            End If
            bCFValue = oWindowInfo.CF_IsCancellationCharge
            If bCFValue Then
                ' Writes "Cancellation Charge" from ReturnCancellationChargePrice.
                dCustomPriceOverrideValue = CustomValue("ReturnCancellationChargePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Cancellation Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Cancellation Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1196, dCustomValue, False)
            End If


            'IsDrawingCharge Window
            If oWindowInfo.CFNotSet_IsDrawingCharge Then
                ' The drawing charge condition is cached the same way.
                oWindowInfo.CF_IsDrawingCharge = CustomCondition("IsDrawingCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsDrawingCharge = False
            End If
            bCFValue = oWindowInfo.CF_IsDrawingCharge
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnDrawingChargePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Drawing Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Drawing Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1197, dCustomValue, False)
            End If


            'IsAdditionalCharge Window
            If oWindowInfo.CFNotSet_IsSpecialDeliveryForm Then
                ' Charged Amount is an OR of two cached conditions. IsSpecialDeliveryForm is asked
                ' first, and IsAdditionalCharge is asked only when that is False. So special form
                ' True means Charged Amount without asking the second condition; special form
                ' False with additional charge True still fires; both False skips it.
                oWindowInfo.CF_IsSpecialDeliveryForm = CustomCondition("IsSpecialDeliveryForm", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsSpecialDeliveryForm = False
            End If
            bCFValue = oWindowInfo.CF_IsSpecialDeliveryForm
            ' This short circuit means CFNotSet_IsAdditionalCharge can still be True after the run
            ' for windows whose special delivery form condition held.
            If Not bCFValue Then
                If oWindowInfo.CFNotSet_IsAdditionalCharge Then
                    oWindowInfo.CF_IsAdditionalCharge = CustomCondition("IsAdditionalCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsAdditionalCharge = False
                End If
                bCFValue = oWindowInfo.CF_IsAdditionalCharge
            End If
            ' Both paths lead to the same ReturnChargedAmountPrice value and "Charged Amount"
            ' modifier.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnChargedAmountPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Charged Amount", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Charged Amount", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1198, dCustomValue, False)
            End If


            'cancellation fee
            If oWindowInfo.CFNotSet_IsCancellationCharge Then
                ' CFNotSet_IsCancellationCharge was already cleared by the cancellation charge
                ' rule above, so this guard never asks again and CF_IsCancellationCharge is
                ' reused. "Total Parts Ordered - Charges" is therefore written for exactly the
                ' windows that got "Cancellation Charge".
                oWindowInfo.CF_IsCancellationCharge = CustomCondition("IsCancellationCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCancellationCharge = False
            End If
            bCFValue = oWindowInfo.CF_IsCancellationCharge
            If bCFValue Then
                ' Amount comes from the value named ReturnMilenixOrderChangeCosts.
                dCustomPriceOverrideValue = CustomValue("ReturnMilenixOrderChangeCosts", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Total Parts Ordered - Charges", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Total Parts Ordered - Charges", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1199, dCustomValue, False)
            End If


            'Attachment Design
            bCFValue = (oWindowInfo.QV7_TWallDisplayBoards_AttachmentDesignAnswer = "Hook" AndAlso IsVisible(oWindowInfo.Q7_TWallDisplayBoards_AttachmentDesign))
            ' Only the answer "Hook" passes, so the value string sent to the lookup is always
            ' "Hook".
            If bCFValue Then
                sAOAttributeValueString = oWindowInfo.QV7_TWallDisplayBoards_AttachmentDesignAnswer '[QID]
                sAO_AttributeNameString = String.Empty 'must always be left blank
                sListName = "Attachment Design Pricing"  '[Name of the table in LOOKUP_PRICING that contains this AO]
                ' The amount comes from DataAccess.LookupPricingAttr rather than CustomValue. It
                ' takes the list name, "0", the answer, the blank attribute name and the price
                ' book id.
                dCustomPriceOverrideValue = DataAccess.LookupPricingAttr(sListName, "0", sAOAttributeValueString, sAO_AttributeNameString, m_iPriceBookID)
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Attachment Design", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Attachment Design", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1200, dCustomValue, False)
            End If


            'Set of Wheels
            bCFValue = (oWindowInfo.QV8_TWallDisplayBoards_SetofWheelsAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q8_TWallDisplayBoards_SetofWheels))
            ' Set of Wheels fires only on a visible question answered "Yes", so "Yes" is the value
            ' looked up in the "Set of Wheels" list.
            If bCFValue Then
                sAOAttributeValueString = oWindowInfo.QV8_TWallDisplayBoards_SetofWheelsAnswer '[QID]
                sAO_AttributeNameString = String.Empty 'must always be left blank
                sListName = "Set of Wheels"  '[Name of the table in LOOKUP_PRICING that contains this AO]
                dCustomPriceOverrideValue = DataAccess.LookupPricingAttr(sListName, "0", sAOAttributeValueString, sAO_AttributeNameString, m_iPriceBookID)
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Set of Wheels", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Set of Wheels", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1201, dCustomValue, False)
            End If


            'Attachment Design
            bCFValue = (oWindowInfo.QV10_ColorStainSamples_AttachmentDesignAnswer = "Hook" AndAlso IsVisible(oWindowInfo.Q10_ColorStainSamples_AttachmentDesign))
            ' Same shape as the earlier attachment rule, but uses the color stain samples question
            ' and the list "Attachment Design". Both rules write the modifier "Attachment Design".
            ' When both questions are visible and answered "Hook", this rule's write comes last
            ' for the window.
            If bCFValue Then
                sAOAttributeValueString = oWindowInfo.QV10_ColorStainSamples_AttachmentDesignAnswer '[QID]
                sAO_AttributeNameString = String.Empty 'must always be left blank
                sListName = "Attachment Design"  '[Name of the table in LOOKUP_PRICING that contains this AO]
                dCustomPriceOverrideValue = DataAccess.LookupPricingAttr(sListName, "0", sAOAttributeValueString, sAO_AttributeNameString, m_iPriceBookID)
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Attachment Design", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Attachment Design", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1202, dCustomValue, False)
            End If


            'Total Toll Charge
            bCFValue = (oWindowInfo.QV12_JobSiteInformation_WillThereBeAnyTollsAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q12_JobSiteInformation_WillThereBeAnyTolls))
            ' The toll charge fires on a visible "Yes" and takes its amount from
            ' ReturnTotalTollCharge.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnTotalTollCharge", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Total Toll Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Total Toll Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1203, dCustomValue, False)
            End If


            'Total Ferry Charge
            bCFValue = (oWindowInfo.QV13_JobSiteInformation_WillThereBeAnyFerriesAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q13_JobSiteInformation_WillThereBeAnyFerries))
            ' The ferry charge has the same shape, using ReturnTotalFerryCharge.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnTotalFerryCharge", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Total Ferry Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Total Ferry Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1204, dCustomValue, False)
            End If


            ' Repeats the outside-of-normal-region test from above, this time producing "Out of
            ' Route Delivery Charge" from a different custom value.
            bCFValue = (oWindowInfo.QV5_InternalUse_OutsideofNormalRegionChargeAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q5_InternalUse_OutsideofNormalRegionCharge))
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnOutOfRouteDeliveryCharge", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Out of Route Delivery Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Out of Route Delivery Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1205, dCustomValue, False)
            End If


            'Install Assist
            If oWindowInfo.CFNotSet_IsInstallAssist Then
                ' The install assist condition is cached. When it holds, two modifiers are written
                ' in a row.
                oWindowInfo.CF_IsInstallAssist = CustomCondition("IsInstallAssist", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsInstallAssist = False
            End If
            bCFValue = oWindowInfo.CF_IsInstallAssist
            If bCFValue Then

                ' Base Price here is a constant: 0 plus 3500 gives 3500. It is written after the
                ' marketing materials and no-charge rules, so for a window meeting those as well,
                ' this is the last "Base Price" call.
                dCustomPriceOverrideValue = 0
                dCustomPriceOverrideValue += 3500
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Base Price", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Base Price", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1206, dCustomValue, False)

                ' The second write for install assist takes "Additional Charges" from
                ' ReturnAdditionalCharges.
                dCustomPriceOverrideValue = CustomValue("ReturnAdditionalCharges", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Additional Charges", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Additional Charges", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1207, dCustomValue, False)
            End If


            'on site performance testing
            If oWindowInfo.CFNotSet_IsOnSitePerformanceTesting Then
                ' On-site performance testing uses the same ReturnAdditionalCharges value and
                ' "Additional Charges" name as install assist. When both conditions hold,
                ' CustomValue is called twice with equal inputs and two history entries are
                ' recorded.
                oWindowInfo.CF_IsOnSitePerformanceTesting = CustomCondition("IsOnSitePerformanceTesting", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsOnSitePerformanceTesting = False
            End If
            bCFValue = oWindowInfo.CF_IsOnSitePerformanceTesting
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnAdditionalCharges", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Additional Charges", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Additional Charges", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1208, dCustomValue, False)
            End If


        Next 'for each

    End Sub


    'Overrides
    Public Function ChoosePriceBook_PB8() As Integer
        ' Returns the constant 8 without reading any state.
        Return 8
    End Function




    ''' <summary>
    ''' A per-window snapshot of question answers and cached condition results. Its fields are
    ''' public so the rule loop reads and updates them directly.
    ''' </summary>
    Private Class WindowInfo_PB7


        ''' <summary>
        ''' Every CFNotSet_ flag starts True, meaning its condition has not been asked yet. The CF_
        ''' partner holds a real answer only once the flag is False; before that it reads as the
        ''' Boolean default False. Any code filling a CF_ field must clear its flag in the same
        ''' step.
        ''' </summary>
        Public CFNotSet_IsBaseCharge As Boolean = True
        Public CF_IsBaseCharge As Boolean


        ''' <summary>
        ''' Read only by the price catalog rule.
        ''' </summary>
        Public CFNotSet_IsPriceCatalogs As Boolean = True
        Public CF_IsPriceCatalogs As Boolean

        Public CFNotSet_IsOrderChangeCharge As Boolean = True
        Public CF_IsOrderChangeCharge As Boolean

        Public CFNotSet_IsRMA As Boolean = True
        Public CF_IsRMA As Boolean

        ''' <summary>
        ''' Read by two rules, the cancellation charge and the cancellation fee. The cache means
        ''' CustomCondition is asked for it once per window.
        ''' </summary>
        Public CFNotSet_IsCancellationCharge As Boolean = True
        Public CF_IsCancellationCharge As Boolean

        Public CFNotSet_IsDrawingCharge As Boolean = True
        Public CF_IsDrawingCharge As Boolean

        ''' <summary>
        ''' Asked for every window before the additional charge condition. Its result decides
        ''' whether the additional charge condition is asked at all.
        ''' </summary>
        Public CFNotSet_IsSpecialDeliveryForm As Boolean = True
        Public CF_IsSpecialDeliveryForm As Boolean

        ''' <summary>
        ''' Filled only when the special delivery form condition is False, so it may stay unset
        ''' after a run.
        ''' </summary>
        Public CFNotSet_IsAdditionalCharge As Boolean = True
        Public CF_IsAdditionalCharge As Boolean

        ''' <summary>
        ''' When set, both "Base Price" and "Additional Charges" are written.
        ''' </summary>
        Public CFNotSet_IsInstallAssist As Boolean = True
        Public CF_IsInstallAssist As Boolean

        Public CFNotSet_IsOnSitePerformanceTesting As Boolean = True
        Public CF_IsOnSitePerformanceTesting As Boolean

        ''' <summary>
        ''' Each Qn field holds the Question found by its display name, and its QVn partner holds
        ''' the backend name of that question's current answer. A QVn field stays Nothing when its
        ''' question was never found.
        ''' </summary>
        Public Group1_InternalUse As QuestionGroup
        Public Q2_InternalUse_OfferatNoCharge As Question
        Public QV2_InternalUse_OfferatNoChargeAnswer As String
        Public Q3_InternalUse_JobSiteDeliveryCharge As Question
        Public QV3_InternalUse_JobSiteDeliveryChargeAnswer As String
        Public Q4_InternalUse_ResidentialDeliveryCharge As Question
        Public QV4_InternalUse_ResidentialDeliveryChargeAnswer As String
        Public Q5_InternalUse_OutsideofNormalRegionCharge As Question
        Public QV5_InternalUse_OutsideofNormalRegionChargeAnswer As String

        ''' <summary>
        ''' The rules compare these answers with "Hook" or "Yes".
        ''' </summary>
        Public Group6_TWallDisplayBoards As QuestionGroup
        Public Q7_TWallDisplayBoards_AttachmentDesign As Question
        Public QV7_TWallDisplayBoards_AttachmentDesignAnswer As String
        Public Q8_TWallDisplayBoards_SetofWheels As Question
        Public QV8_TWallDisplayBoards_SetofWheelsAnswer As String

        Public Group9_ColorStainSamples As QuestionGroup
        Public Q10_ColorStainSamples_AttachmentDesign As Question
        Public QV10_ColorStainSamples_AttachmentDesignAnswer As String

        ''' <summary>
        ''' The toll and ferry rules read these answers and compare each with "Yes".
        ''' </summary>
        Public Group11_JobSiteInformation As QuestionGroup
        Public Q12_JobSiteInformation_WillThereBeAnyTolls As Question
        Public QV12_JobSiteInformation_WillThereBeAnyTollsAnswer As String
        Public Q13_JobSiteInformation_WillThereBeAnyFerries As Question
        Public QV13_JobSiteInformation_WillThereBeAnyFerriesAnswer As String

        ''' <summary>
        ''' Copies the window's SeriesID into iSeriesID, which the marketing materials rule
        ''' compares. Without a window it exits and leaves iSeriesID unchanged.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitOtherFields()
            If oWindow Is Nothing Then Exit Sub
            iSeriesID = oWindow.SeriesID
        End Sub

        ''' <summary>
        ''' Resolves the four "Internal Use" questions in three steps. It first reads them from the
        ''' window's own group. Then, only for those still Nothing and only when a parent window
        ''' exists, it asks the parent's FindQuestion with the same group and question names. Last,
        ''' it copies each found question's CurrentAnswerBackendName. Because the parent step only
        ''' fills gaps, a question present on the window itself wins over one on the parent.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitQuestions1()
            If oWindow Is Nothing Then Exit Sub

            'Start with setting current part level
            Group1_InternalUse = oWindow.QuestionGroups("Internal Use")
            ' Is and = share precedence and are evaluated left to right, so this reads as
            ' (Group1_InternalUse Is Nothing) = False, which is true when the group exists.
            If Group1_InternalUse Is Nothing = False Then 'else part question is nothing

                ' Questions are matched by their exact display names.
                Q2_InternalUse_OfferatNoCharge = Group1_InternalUse.Questions("Offer at No Charge")

                Q3_InternalUse_JobSiteDeliveryCharge = Group1_InternalUse.Questions("Job Site Delivery Charge")

                Q4_InternalUse_ResidentialDeliveryCharge = Group1_InternalUse.Questions("Residential Delivery Charge")

                Q5_InternalUse_OutsideofNormalRegionCharge = Group1_InternalUse.Questions("Outside of Normal Region Charge")
            End If

            'Next try from grilleapp level..go up

            'Only bother with this one if we need to and have a parent to look up the chain from.
            If Not oWindow.ParentWindow Is Nothing Then
                'Just a var.  Not used for anything since at Unit level we do not have a parent.
                Dim oQG As QuestionGroup = Nothing

                'Only bother checking if needed
                If Q2_InternalUse_OfferatNoCharge Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Offer at No Charge", oQG, Q2_InternalUse_OfferatNoCharge)
                'Only bother checking if needed
                If Q3_InternalUse_JobSiteDeliveryCharge Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Job Site Delivery Charge", oQG, Q3_InternalUse_JobSiteDeliveryCharge)
                'Only bother checking if needed
                If Q4_InternalUse_ResidentialDeliveryCharge Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Residential Delivery Charge", oQG, Q4_InternalUse_ResidentialDeliveryCharge)
                'Only bother checking if needed
                If Q5_InternalUse_OutsideofNormalRegionCharge Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Outside of Normal Region Charge", oQG, Q5_InternalUse_OutsideofNormalRegionCharge)
            End If

            'Set answer backend names.

            If Not Q2_InternalUse_OfferatNoCharge Is Nothing Then
                ' Only questions resolved at either level get an answer copied. The others leave
                ' their QV field at Nothing, which makes every answer test in the rule loop fail
                ' for them.
                QV2_InternalUse_OfferatNoChargeAnswer = Q2_InternalUse_OfferatNoCharge.CurrentAnswerBackendName
            End If
            If Not Q3_InternalUse_JobSiteDeliveryCharge Is Nothing Then
                QV3_InternalUse_JobSiteDeliveryChargeAnswer = Q3_InternalUse_JobSiteDeliveryCharge.CurrentAnswerBackendName
            End If
            If Not Q4_InternalUse_ResidentialDeliveryCharge Is Nothing Then
                QV4_InternalUse_ResidentialDeliveryChargeAnswer = Q4_InternalUse_ResidentialDeliveryCharge.CurrentAnswerBackendName
            End If
            If Not Q5_InternalUse_OutsideofNormalRegionCharge Is Nothing Then
                QV5_InternalUse_OutsideofNormalRegionChargeAnswer = Q5_InternalUse_OutsideofNormalRegionCharge.CurrentAnswerBackendName
            End If


        End Sub





    End Class

    ''' <summary>
    ''' Declares no members, so the per-window instance built in the first pass holds no data the
    ''' rules can read.
    ''' </summary>
    Private Class GrilleAppInfo_PB7
    End Class


    ''' <summary>
    ''' Matches WindowInfo_PB7 field for field and method for method, plus one more cached pair for
    ''' IsInstallAssistSpecialPrice. Its question lookups are a copy of the PB7 ones, so a change to
    ''' either class's names or lookup order has to be made in both to keep them alike.
    ''' </summary>
    Private Class WindowInfo_PB8


        Public CFNotSet_IsBaseCharge As Boolean = True
        Public CF_IsBaseCharge As Boolean


        Public CFNotSet_IsPriceCatalogs As Boolean = True
        Public CF_IsPriceCatalogs As Boolean

        Public CFNotSet_IsOrderChangeCharge As Boolean = True
        Public CF_IsOrderChangeCharge As Boolean

        Public CFNotSet_IsRMA As Boolean = True
        Public CF_IsRMA As Boolean

        Public CFNotSet_IsCancellationCharge As Boolean = True
        Public CF_IsCancellationCharge As Boolean

        Public CFNotSet_IsDrawingCharge As Boolean = True
        Public CF_IsDrawingCharge As Boolean

        Public CFNotSet_IsSpecialDeliveryForm As Boolean = True
        Public CF_IsSpecialDeliveryForm As Boolean

        Public CFNotSet_IsAdditionalCharge As Boolean = True
        Public CF_IsAdditionalCharge As Boolean

        Public CFNotSet_IsInstallAssist As Boolean = True
        Public CF_IsInstallAssist As Boolean

        ''' <summary>
        ''' Follows the same convention: True until IsInstallAssistSpecialPrice has been asked, with
        ''' CF_IsInstallAssistSpecialPrice meaningful only after that.
        ''' </summary>
        Public CFNotSet_IsInstallAssistSpecialPrice As Boolean = True
        Public CF_IsInstallAssistSpecialPrice As Boolean

        Public CFNotSet_IsOnSitePerformanceTesting As Boolean = True
        Public CF_IsOnSitePerformanceTesting As Boolean

        Public Group1_InternalUse As QuestionGroup
        Public Q2_InternalUse_OfferatNoCharge As Question
        Public QV2_InternalUse_OfferatNoChargeAnswer As String
        Public Q3_InternalUse_JobSiteDeliveryCharge As Question
        Public QV3_InternalUse_JobSiteDeliveryChargeAnswer As String
        Public Q4_InternalUse_ResidentialDeliveryCharge As Question
        Public QV4_InternalUse_ResidentialDeliveryChargeAnswer As String
        Public Q5_InternalUse_OutsideofNormalRegionCharge As Question
        Public QV5_InternalUse_OutsideofNormalRegionChargeAnswer As String

        Public Group6_TWallDisplayBoards As QuestionGroup
        Public Q7_TWallDisplayBoards_AttachmentDesign As Question
        Public QV7_TWallDisplayBoards_AttachmentDesignAnswer As String
        Public Q8_TWallDisplayBoards_SetofWheels As Question
        Public QV8_TWallDisplayBoards_SetofWheelsAnswer As String

        Public Group9_ColorStainSamples As QuestionGroup
        Public Q10_ColorStainSamples_AttachmentDesign As Question
        Public QV10_ColorStainSamples_AttachmentDesignAnswer As String

        Public Group11_JobSiteInformation As QuestionGroup
        Public Q12_JobSiteInformation_WillThereBeAnyTolls As Question
        Public QV12_JobSiteInformation_WillThereBeAnyTollsAnswer As String
        Public Q13_JobSiteInformation_WillThereBeAnyFerries As Question
        Public QV13_JobSiteInformation_WillThereBeAnyFerriesAnswer As String

        ''' <summary>
        ''' Same behaviour as the PB7 version: copies SeriesID when a window is present and
        ''' otherwise leaves iSeriesID unchanged.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitOtherFields()
            If oWindow Is Nothing Then Exit Sub
            iSeriesID = oWindow.SeriesID
        End Sub

        ''' <summary>
        ''' Same lookup order as the PB7 version: the window's own "Internal Use" group first, the
        ''' parent window's FindQuestion only for questions still Nothing, then answer backend names
        ''' for whatever was found.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitQuestions1()
            If oWindow Is Nothing Then Exit Sub

            'Start with setting current part level
            Group1_InternalUse = oWindow.QuestionGroups("Internal Use")
            ' Parses as (Group1_InternalUse Is Nothing) = False, so the question reads run only
            ' when the group exists.
            If Group1_InternalUse Is Nothing = False Then 'else part question is nothing

                Q2_InternalUse_OfferatNoCharge = Group1_InternalUse.Questions("Offer at No Charge")

                Q3_InternalUse_JobSiteDeliveryCharge = Group1_InternalUse.Questions("Job Site Delivery Charge")

                Q4_InternalUse_ResidentialDeliveryCharge = Group1_InternalUse.Questions("Residential Delivery Charge")

                Q5_InternalUse_OutsideofNormalRegionCharge = Group1_InternalUse.Questions("Outside of Normal Region Charge")
            End If

            'Next try from grilleapp level..go up

            'Only bother with this one if we need to and have a parent to look up the chain from.
            If Not oWindow.ParentWindow Is Nothing Then
                'Just a var.  Not used for anything since at Unit level we do not have a parent.
                Dim oQG As QuestionGroup = Nothing

                'Only bother checking if needed
                If Q2_InternalUse_OfferatNoCharge Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Offer at No Charge", oQG, Q2_InternalUse_OfferatNoCharge)
                'Only bother checking if needed
                If Q3_InternalUse_JobSiteDeliveryCharge Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Job Site Delivery Charge", oQG, Q3_InternalUse_JobSiteDeliveryCharge)
                'Only bother checking if needed
                If Q4_InternalUse_ResidentialDeliveryCharge Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Residential Delivery Charge", oQG, Q4_InternalUse_ResidentialDeliveryCharge)
                'Only bother checking if needed
                If Q5_InternalUse_OutsideofNormalRegionCharge Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Outside of Normal Region Charge", oQG, Q5_InternalUse_OutsideofNormalRegionCharge)
            End If

            'Set answer backend names.

            If Not Q2_InternalUse_OfferatNoCharge Is Nothing Then
                ' Questions not found at either level keep a Nothing answer, which fails every
                ' literal comparison.
                QV2_InternalUse_OfferatNoChargeAnswer = Q2_InternalUse_OfferatNoCharge.CurrentAnswerBackendName
            End If
            If Not Q3_InternalUse_JobSiteDeliveryCharge Is Nothing Then
                QV3_InternalUse_JobSiteDeliveryChargeAnswer = Q3_InternalUse_JobSiteDeliveryCharge.CurrentAnswerBackendName
            End If
            If Not Q4_InternalUse_ResidentialDeliveryCharge Is Nothing Then
                QV4_InternalUse_ResidentialDeliveryChargeAnswer = Q4_InternalUse_ResidentialDeliveryCharge.CurrentAnswerBackendName
            End If
            If Not Q5_InternalUse_OutsideofNormalRegionCharge Is Nothing Then
                QV5_InternalUse_OutsideofNormalRegionChargeAnswer = Q5_InternalUse_OutsideofNormalRegionCharge.CurrentAnswerBackendName
            End If


        End Sub





    End Class

    ''' <summary>
    ''' Declares no members, like GrilleAppInfo_PB7.
    ''' </summary>
    Private Class GrilleAppInfo_PB8
    End Class


End Class

' Another version of members of GeneratedScript_Pricing that its built pieces also hold: those are built, these are not (see README).
Partial Public Class GeneratedScript_Pricing

    'Overrides
    Public Function ChoosePriceBook_PB7() As Integer
        ' The result is the fixed value 7; nothing about the order, its windows or any answer is
        ' read, so every call returns the same number.
        Return 7
    End Function

    ''' <summary>
    ''' Rebuilds the price-mod list of every container in m_lUnitPriceMods from scratch, replacing
    ''' whatever list it held, so values written by an earlier pricing pass do not survive. Each
    ''' container gets its own list, and all the lists have the same names in the same order. The
    ''' value pass passes these display names to SetPriceModValue as plain strings, so renaming an
    ''' entry here means renaming it there too.
    ''' </summary>
    Public Sub SetupPriceRules_PB7()

        'Reset price lists per UnitPriceMod for this PB
        For Each UnitPM As PriceModContainer In m_lUnitPriceMods
            ' The list is created with 19 as its argument, which matches the 19 entries added
            ' below. Adding or removing an entry means keeping this number in step.
            UnitPM.lPriceMods = New NonCS_Pricing.ScriptPriceModList(19)
            ' All entries share one shape: the display name, False, a number of their own, two
            ' Single arguments, -1, an empty string, category None and another empty string. The
            ' third argument runs from 1060 to 1078 in list order. Base Price is the only entry
            ' whose fourth argument is 0 rather than Single.MinValue.
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Base Price", False, 1060, 0, 999999, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            ' The fifth argument takes one of three values. It is 999999 for Shipping, Base Price
            ' and Base Charge, and 999998 for the parts, attachment, wheels, toll, ferry and
            ' out-of-route entries. Every other entry uses Single.MaxValue.
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Shipping", False, 1061, Single.MinValue, 999999, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Job Site Delivery", False, 1062, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Residential Delivery", False, 1063, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Miles Outside of Normal Region", False, 1064, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Site Visit", False, 1065, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Order Change Charge", False, 1066, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Drawing Charge", False, 1067, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Charged Amount", False, 1068, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Cancellation Charge", False, 1069, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            ' This is the first entry whose fifth argument is 999998 rather than 999999. Keep that
            ' split when copying an entry into another price book.
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Total Parts Ordered - Charges", False, 1070, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Base Charge", False, 1071, Single.MinValue, 999999, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Attachment Design", False, 1072, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Set of Wheels", False, 1073, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("RMA Pending Credit", False, 1074, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Total Toll Charge", False, 1075, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Total Ferry Charge", False, 1076, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Out of Route Delivery Charge", False, 1077, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Additional Charges", False, 1078, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
        Next
    End Sub

    ''' <summary>
    ''' Builds the same 19 names in the same order and with the same fourth and fifth arguments as
    ''' SetupPriceRules_PB7. The only difference is the third arguments, which run from 1079 to
    ''' 1097. Those numbers do not overlap with the ones used by PB7, so an entry can be told apart
    ''' by book even though its name repeats. GeneratePriceMods_PB8 writes into the lists made here.
    ''' </summary>
    Public Sub SetupPriceRules_PB8()

        'Reset price lists per UnitPriceMod for this PB
        For Each UnitPM As PriceModContainer In m_lUnitPriceMods
            UnitPM.lPriceMods = New NonCS_Pricing.ScriptPriceModList(19)
            ' As in the PB7 list, Base Price alone has 0 as its fourth argument; every other entry
            ' below starts from Single.MinValue.
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Base Price", False, 1079, 0, 999999, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Shipping", False, 1080, Single.MinValue, 999999, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Job Site Delivery", False, 1081, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Residential Delivery", False, 1082, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Miles Outside of Normal Region", False, 1083, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Site Visit", False, 1084, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Order Change Charge", False, 1085, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Drawing Charge", False, 1086, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Charged Amount", False, 1087, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Cancellation Charge", False, 1088, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Total Parts Ordered - Charges", False, 1089, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Base Charge", False, 1090, Single.MinValue, 999999, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Attachment Design", False, 1091, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Set of Wheels", False, 1092, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("RMA Pending Credit", False, 1093, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Total Toll Charge", False, 1094, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Total Ferry Charge", False, 1095, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Out of Route Delivery Charge", False, 1096, Single.MinValue, 999998, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
            UnitPM.lPriceMods.Add(New NonCS_Pricing.ScriptPriceMod("Additional Charges", False, 1097, Single.MinValue, Single.MaxValue, -1, "", NonCS_Pricing.ScriptPriceModCategory.None, ""))
        Next
    End Sub

    ''' <summary>
    ''' Prices each window of the order for this book. First it wraps every windowset, window and
    ''' grille app in a per-book info object. Then, for each window, it runs a fixed sequence of
    ''' rules against that window's unit price-mod container. Each rule that matches writes one
    ''' named price mod through SetPriceModValue and logs the same value through AddPricingHistory
    ''' with the "=" operator and its own code. Several rules write the same mod, so within one
    ''' window the last matching rule decides the final value.
    ''' </summary>
    <JitInPKCaching()> _
    Public Sub GeneratePriceMods_PB8()
        ' With no windows, nothing is built and no price mod changes, so each container keeps the
        ' list its setup method gave it.
        If m_Common.Windows.Count = 0 Then Exit Sub

        ' Every rule reuses these two variables and assigns both before reading them, so a value
        ' never carries over from one rule to the next. dCustomValue always mirrors the override,
        ' so the two value arguments passed to AddPricingHistory are equal in every rule below.
        Dim dCustomValue As Single, dCustomPriceOverrideValue As Single
        Dim oGrilleAppInfo As GrilleAppInfo_PB8
        Dim iWindowCount As Integer = m_Common.Windows.Count
        Dim iMullCount As Integer = m_lMullPriceMods.Count
        Dim iWindowsetCount As Integer = m_lWindowsetPriceMods.Count

        ' Both arrays are sized by ReDim once the window count is known. Index i in each array, in
        ' m_lUnitPriceMods and in m_Common.Windows all refer to the same window, so
        ' m_lUnitPriceMods needs at least as many entries as there are windows.
        Dim aoGrilleAppInfos() As GrilleAppInfo_PB8
        Dim aoWindowInfos() As WindowInfo_PB8
        ' Sized from WindowSets.Count minus one. With no windowsets this gives a zero-length
        ' array, so the wrapping loop below does not run.
        Dim aoWindowSetInfos(m_Common.WindowSets.Count - 1) As WindowSetInfo_PB8

        Dim oWin As AWindow
        Dim sAO_AttributeNameString As String
        Dim sAOAttributeValueString As String
        Dim sListName As String

        Dim bCFValue As Boolean

        Dim oUnitPriceMod As PriceModContainer
        Dim oWindowInfo As WindowInfo_PB8
        Dim oWindowset As WindowSetInfo_PB8 = Nothing

        ' Each windowset is wrapped once, before any window is priced, so the membership test in
        ' the main loop does not rebuild it for every window.
        For i As Integer = 0 To m_Common.WindowSets.Count - 1
            aoWindowSetInfos(i) = New WindowSetInfo_PB8(m_Common.WindowSets(i))
        Next

        ' Every window's info and grille-app info are built in a first full pass, before any rule
        ' runs. Their question answers are therefore read before any price mod is written.
        ReDim aoWindowInfos(iWindowCount - 1)
        ReDim aoGrilleAppInfos(iWindowCount - 1)
        ' The WindowInfo_PB8 constructor resolves the window's questions and answer names; its
        ' GrilleAppInfo_PB8 counterpart only keeps the grille app it is given.
        For iWinIndex As Integer = 0 To iWindowCount - 1

            'Get window
            oWin = CType(m_Common.Windows(iWinIndex), AWindow)

            'Create WindowInfo object
            aoWindowInfos(iWinIndex) = New WindowInfo_PB8(oWin)

            'Create GrilleAppInfo object
            aoGrilleAppInfos(iWinIndex) = New GrilleAppInfo_PB8(oWin.Grilleapp)

        Next iWinIndex

        'Loop through windows and process rules
        For iWinIndex As Integer = 0 To iWindowCount - 1

            'Get the UnitPriceMods
            oUnitPriceMod = CType(m_lUnitPriceMods(iWinIndex), PriceModContainer)

            'Get Window object
            oWindowInfo = aoWindowInfos(iWinIndex)

            'Get GrilleApp object
            oGrilleAppInfo = aoGrilleAppInfos(iWinIndex)

            ' Walks the windowset infos and stops at the first whose windowset holds this window.
            ' A window in two sets is bound only to the earlier one.
            For iWindowsetIndex As Integer = 0 To iWindowsetCount - 1
                ' Membership is tested by Contains on the windowset's own window collection, using
                ' the same AWindow reference the info object was built from.
                If aoWindowSetInfos(iWindowsetIndex).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowset = aoWindowSetInfos(iWindowsetIndex) 'bind window to windowset....may be Nothing if not paned up.
                    Exit For
                End If
            Next


            'IsBaseCharge Window
            If oWindowInfo.CFNotSet_IsBaseCharge Then
                ' The CFNotSet flag starts True, so the first rule that needs IsBaseCharge calls
                ' CustomCondition and stores the answer on the window info. The flag is then
                ' cleared, and any later read of CF_IsBaseCharge reuses the cached result instead
                ' of calling again.
                oWindowInfo.CF_IsBaseCharge = CustomCondition("IsBaseCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsBaseCharge = False
            End If
            bCFValue = oWindowInfo.CF_IsBaseCharge
            If bCFValue Then
                ' Base Charge takes whatever ReturnBaseChargePrice gives for this container and
                ' price book. No other rule below writes Base Charge, so this value stands.
                dCustomPriceOverrideValue = CustomValue("ReturnBaseChargePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Base Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Base Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1209, dCustomValue, False)
            End If


            'Marketing Materials
            bCFValue = (oWindowInfo.iSeriesID = 29)
            ' The Marketing Materials rule applies when the window's iSeriesID is 29. It is the
            ' first of up to four rules that write Base Price, and any later rule that matches
            ' replaces this value.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnMarketingMaterialsPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Base Price", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Base Price", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1210, dCustomValue, False)
            End If


            'Offer at No Charge Turned Off
            bCFValue = (oWindowInfo.QV2_InternalUse_OfferatNoChargeAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q2_InternalUse_OfferatNoCharge))
            ' Both parts must hold: the answer is "Yes" and the question is visible. Only then is
            ' TurnedOff evaluated and cached. When the answer check fails, bCFValue stays False
            ' and the TurnedOff condition is never called for this window.
            If bCFValue Then
                'IsTurnedOff Window
                If oWindowInfo.CFNotSet_TurnedOff Then
                    oWindowInfo.CF_TurnedOff = CustomCondition("TurnedOff", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_TurnedOff = False
                End If
                bCFValue = oWindowInfo.CF_TurnedOff
            End If
            If bCFValue Then

                ' Base Price is set to exactly 0 with no lookup. A window with series 29 that also
                ' passes this rule ends with Base Price 0, unless an Install Assist rule further
                ' down matches.
                dCustomPriceOverrideValue = 0
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Base Price", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Base Price", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1211, dCustomValue, False)
            End If


            'Price Catalog Request
            If oWindowInfo.CFNotSet_IsPriceCatalogs Then
                ' The IsPriceCatalogs result is cached like the others. A True result sets
                ' Shipping from ReturnCatalogShippingPrice; this is the only rule here that writes
                ' Shipping.
                oWindowInfo.CF_IsPriceCatalogs = CustomCondition("IsPriceCatalogs", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsPriceCatalogs = False
            End If
            bCFValue = oWindowInfo.CF_IsPriceCatalogs
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnCatalogShippingPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Shipping", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Shipping", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1212, dCustomValue, False)
            End If


            'job site delivery
            bCFValue = (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "1/2 Truck (1500 Cubes)" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge)) OrElse _
            (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "1/3 Truck (1000 Cubes)" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge)) OrElse _
            (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "1/4 Truck (750 Cubes)" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge)) OrElse _
            (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "Other" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge)) OrElse _
            (oWindowInfo.QV3_InternalUse_JobSiteDeliveryChargeAnswer = "1/8 Truck (500 Cubes)" AndAlso IsVisible(oWindowInfo.Q3_InternalUse_JobSiteDeliveryCharge))

            ' Matches when the visible job-site question holds any of five exact answer names. For
            ' example, a visible question answered "Other" passes, while a hidden one passes with
            ' no answer at all. Any answer spelled differently, including a different case, is not
            ' charged.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnJobSiteDeliveryPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Job Site Delivery", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Job Site Delivery", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1213, dCustomValue, False)
            End If


            'Residential delivery
            bCFValue = (oWindowInfo.QV4_InternalUse_ResidentialDeliveryChargeAnswer = "Standard Charge" AndAlso IsVisible(oWindowInfo.Q4_InternalUse_ResidentialDeliveryCharge)) OrElse _
            (oWindowInfo.QV4_InternalUse_ResidentialDeliveryChargeAnswer = "Other" AndAlso IsVisible(oWindowInfo.Q4_InternalUse_ResidentialDeliveryCharge))
            ' Matches only "Standard Charge" or "Other" on a visible question. As with job-site
            ' delivery, the answer text must match exactly.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnResidentialDeliveryPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Residential Delivery", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Residential Delivery", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1214, dCustomValue, False)
            End If


            'Outside of normal region
            bCFValue = (oWindowInfo.QV5_InternalUse_OutsideofNormalRegionChargeAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q5_InternalUse_OutsideofNormalRegionCharge))
            ' This answer check also drives the Out of Route Delivery Charge rule further down. A
            ' visible "Yes" therefore fills two separate mods, each from its own CustomValue name.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnMilesOutsideofNormalRegionPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Miles Outside of Normal Region", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Miles Outside of Normal Region", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1215, dCustomValue, False)
            End If


            'IsOrderChangetheCharge Window
            If oWindowInfo.CFNotSet_IsOrderChangeCharge Then
                ' IsOrderChangeCharge is cached on first use. When it holds, Order Change Charge
                ' takes ReturnOrderChangeChargePrice.
                oWindowInfo.CF_IsOrderChangeCharge = CustomCondition("IsOrderChangeCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsOrderChangeCharge = False
            End If
            bCFValue = oWindowInfo.CF_IsOrderChangeCharge
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnOrderChangeChargePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Order Change Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Order Change Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1216, dCustomValue, False)
            End If


            'IsRMATheCharge Window
            If oWindowInfo.CFNotSet_IsRMA Then
                ' IsRMA is cached on first use. When it holds, RMA Pending Credit is set from
                ' ReturnRMAPendingCredit, which is the only rule writing that mod.
                oWindowInfo.CF_IsRMA = CustomCondition("IsRMA", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsRMA = False
            End If
            bCFValue = oWindowInfo.CF_IsRMA
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnRMAPendingCredit", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("RMA Pending Credit", dCustomPriceOverrideValue)
                Me.AddPricingHistory("RMA Pending Credit", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1217, dCustomValue, False)
            End If


            'IsCancellationCharge Window
            If oWindowInfo.CFNotSet_IsCancellationCharge Then
                ' This is the first of two rules that read IsCancellationCharge. Whichever runs
                ' first calls CustomCondition and clears the flag.
                oWindowInfo.CF_IsCancellationCharge = CustomCondition("IsCancellationCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCancellationCharge = False
            End If
            bCFValue = oWindowInfo.CF_IsCancellationCharge
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnCancellationChargePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Cancellation Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Cancellation Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1218, dCustomValue, False)
            End If


            'IsDrawingCharge Window
            If oWindowInfo.CFNotSet_IsDrawingCharge Then
                oWindowInfo.CF_IsDrawingCharge = CustomCondition("IsDrawingCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsDrawingCharge = False
            End If
            bCFValue = oWindowInfo.CF_IsDrawingCharge
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnDrawingChargePrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Drawing Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Drawing Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1219, dCustomValue, False)
            End If


            'IsAdditionalCharge Window
            If oWindowInfo.CFNotSet_IsSpecialDeliveryForm Then
                ' The special-delivery condition is evaluated first. Only when it is False is
                ' IsAdditionalCharge evaluated and cached. This gives an OR that short-circuits: a
                ' special-delivery window never calls IsAdditionalCharge, and leaves
                ' CFNotSet_IsAdditionalCharge True.
                oWindowInfo.CF_IsSpecialDeliveryForm = CustomCondition("IsSpecialDeliveryForm", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsSpecialDeliveryForm = False
            End If
            bCFValue = oWindowInfo.CF_IsSpecialDeliveryForm
            If Not bCFValue Then
                If oWindowInfo.CFNotSet_IsAdditionalCharge Then
                    oWindowInfo.CF_IsAdditionalCharge = CustomCondition("IsAdditionalCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsAdditionalCharge = False
                End If
                bCFValue = oWindowInfo.CF_IsAdditionalCharge
            End If
            ' Charged Amount is set from ReturnChargedAmountPrice when either the special-delivery
            ' condition or the additional-charge condition holds.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnChargedAmountPrice", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Charged Amount", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Charged Amount", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1220, dCustomValue, False)
            End If


            'cancellation fee
            If oWindowInfo.CFNotSet_IsCancellationCharge Then
                ' The flag was already cleared by the Cancellation Charge rule above, so this
                ' block normally reuses the cached result. For example, one window with
                ' IsCancellationCharge True calls CustomCondition once, yet fills both
                ' Cancellation Charge and Total Parts Ordered - Charges.
                oWindowInfo.CF_IsCancellationCharge = CustomCondition("IsCancellationCharge", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCancellationCharge = False
            End If
            bCFValue = oWindowInfo.CF_IsCancellationCharge
            If bCFValue Then
                ' The value comes from a different CustomValue name than the Cancellation Charge
                ' rule uses, and it lands in Total Parts Ordered - Charges.
                dCustomPriceOverrideValue = CustomValue("ReturnMilenixOrderChangeCosts", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Total Parts Ordered - Charges", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Total Parts Ordered - Charges", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1221, dCustomValue, False)
            End If


            'Attachment Design
            bCFValue = (oWindowInfo.QV7_TWallDisplayBoards_AttachmentDesignAnswer = "Hook" AndAlso IsVisible(oWindowInfo.Q7_TWallDisplayBoards_AttachmentDesign))
            ' Only the answer "Hook" on a visible T-Wall Display Boards question reaches the
            ' lookup, so "Hook" is the only value ever passed to it from this rule.
            If bCFValue Then
                sAOAttributeValueString = oWindowInfo.QV7_TWallDisplayBoards_AttachmentDesignAnswer '[QID]
                sAO_AttributeNameString = String.Empty 'must always be left blank
                sListName = "Attachment Design Pricing"  '[Name of the table in LOOKUP_PRICING that contains this AO]
                ' The price comes from the named pricing list rather than from a CustomValue. The
                ' arguments are the list name, the fixed string "0", the answer value, an empty
                ' attribute name and this book's ID.
                dCustomPriceOverrideValue = DataAccess.LookupPricingAttr(sListName, "0", sAOAttributeValueString, sAO_AttributeNameString, m_iPriceBookID)
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Attachment Design", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Attachment Design", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1222, dCustomValue, False)
            End If


            'Set of Wheels
            bCFValue = (oWindowInfo.QV8_TWallDisplayBoards_SetofWheelsAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q8_TWallDisplayBoards_SetofWheels))
            ' Only "Yes" on a visible Set of Wheels question triggers the lookup, and the answer
            ' itself is used as the lookup value in the "Set of Wheels" list.
            If bCFValue Then
                sAOAttributeValueString = oWindowInfo.QV8_TWallDisplayBoards_SetofWheelsAnswer '[QID]
                sAO_AttributeNameString = String.Empty 'must always be left blank
                sListName = "Set of Wheels"  '[Name of the table in LOOKUP_PRICING that contains this AO]
                dCustomPriceOverrideValue = DataAccess.LookupPricingAttr(sListName, "0", sAOAttributeValueString, sAO_AttributeNameString, m_iPriceBookID)
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Set of Wheels", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Set of Wheels", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1223, dCustomValue, False)
            End If


            'Attachment Design
            bCFValue = (oWindowInfo.QV10_ColorStainSamples_AttachmentDesignAnswer = "Hook" AndAlso IsVisible(oWindowInfo.Q10_ColorStainSamples_AttachmentDesign))
            ' This rule writes the same Attachment Design mod as the T-Wall rule, but looks in the
            ' "Attachment Design" list. If both questions are visible and answered "Hook", this
            ' value replaces the earlier one, and the history holds both entries: first code 1222,
            ' then 1224.
            If bCFValue Then
                sAOAttributeValueString = oWindowInfo.QV10_ColorStainSamples_AttachmentDesignAnswer '[QID]
                sAO_AttributeNameString = String.Empty 'must always be left blank
                sListName = "Attachment Design"  '[Name of the table in LOOKUP_PRICING that contains this AO]
                dCustomPriceOverrideValue = DataAccess.LookupPricingAttr(sListName, "0", sAOAttributeValueString, sAO_AttributeNameString, m_iPriceBookID)
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Attachment Design", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Attachment Design", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1224, dCustomValue, False)
            End If


            'Total Toll Charge
            bCFValue = (oWindowInfo.QV12_JobSiteInformation_WillThereBeAnyTollsAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q12_JobSiteInformation_WillThereBeAnyTolls))
            ' Tolls and ferries each need a visible "Yes". Each one fills its own mod from its own
            ' CustomValue name, so one can be charged without the other.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnTotalTollCharge", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Total Toll Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Total Toll Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1225, dCustomValue, False)
            End If


            'Total Ferry Charge
            bCFValue = (oWindowInfo.QV13_JobSiteInformation_WillThereBeAnyFerriesAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q13_JobSiteInformation_WillThereBeAnyFerries))
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnTotalFerryCharge", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Total Ferry Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Total Ferry Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1226, dCustomValue, False)
            End If


            ' This repeats the outside-of-normal-region answer check from above. The same visible
            ' "Yes" that set Miles Outside of Normal Region also sets Out of Route Delivery Charge
            ' here.
            bCFValue = (oWindowInfo.QV5_InternalUse_OutsideofNormalRegionChargeAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q5_InternalUse_OutsideofNormalRegionCharge))
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnOutOfRouteDeliveryCharge", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Out of Route Delivery Charge", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Out of Route Delivery Charge", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1227, dCustomValue, False)
            End If


            'Install Assist
            If oWindowInfo.CFNotSet_IsInstallAssist Then
                ' This is the first of three rules keyed on IsInstallAssist. Only this one can
                ' call CustomCondition; the other two read the cached flag.
                oWindowInfo.CF_IsInstallAssist = CustomCondition("IsInstallAssist", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsInstallAssist = False
            End If
            bCFValue = oWindowInfo.CF_IsInstallAssist
            If bCFValue Then

                ' Starting at 0 and adding 4500 leaves Base Price at 4500. This replaces any
                ' earlier Base Price from the marketing or no-charge rules.
                dCustomPriceOverrideValue = 0
                dCustomPriceOverrideValue += 4500
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Base Price", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Base Price", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1228, dCustomValue, False)
            End If


            'Install Assist
            If oWindowInfo.CFNotSet_IsInstallAssist Then
                ' By this point the flag is already cleared, so this block normally just reads the
                ' cached IsInstallAssist result.
                oWindowInfo.CF_IsInstallAssist = CustomCondition("IsInstallAssist", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsInstallAssist = False
            End If
            bCFValue = oWindowInfo.CF_IsInstallAssist
            ' IsInstallAssistSpecialPrice is evaluated only for Install Assist windows, which
            ' makes this rule an AND. For a window that is not Install Assist, the special-price
            ' condition is never called.
            If bCFValue Then
                'Install at Special Price
                If oWindowInfo.CFNotSet_IsInstallAssistSpecialPrice Then
                    oWindowInfo.CF_IsInstallAssistSpecialPrice = CustomCondition("IsInstallAssistSpecialPrice", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsInstallAssistSpecialPrice = False
                End If
                bCFValue = oWindowInfo.CF_IsInstallAssistSpecialPrice
            End If
            ' When both conditions hold, Base Price becomes 3500. Worked through: an Install
            ' Assist window with the special price first gets 4500 under code 1228, then 3500
            ' under code 1231. It ends at 3500, with both steps in the history.
            If bCFValue Then
                dCustomPriceOverrideValue = 0
                dCustomPriceOverrideValue += 3500
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Base Price", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Base Price", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1231, dCustomValue, False)
            End If


            'Install Assist
            If oWindowInfo.CFNotSet_IsInstallAssist Then
                oWindowInfo.CF_IsInstallAssist = CustomCondition("IsInstallAssist", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsInstallAssist = False
            End If
            bCFValue = oWindowInfo.CF_IsInstallAssist
            ' Install Assist windows also get Additional Charges from ReturnAdditionalCharges,
            ' logged under code 1229.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnAdditionalCharges", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Additional Charges", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Additional Charges", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1229, dCustomValue, False)
            End If


            'on site performance testing
            If oWindowInfo.CFNotSet_IsOnSitePerformanceTesting Then
                oWindowInfo.CF_IsOnSitePerformanceTesting = CustomCondition("IsOnSitePerformanceTesting", New NonCS_Pricing.CustomPricingConditionParam(oUnitPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsOnSitePerformanceTesting = False
            End If
            bCFValue = oWindowInfo.CF_IsOnSitePerformanceTesting
            ' The on-site testing rule writes the same mod from the same CustomValue name, but
            ' logs code 1230. A window passing both rules calls ReturnAdditionalCharges twice, and
            ' this second result is the one kept.
            If bCFValue Then
                dCustomPriceOverrideValue = CustomValue("ReturnAdditionalCharges", New NonCS_Pricing.CustomPricingValueParam(oUnitPriceMod, m_iPriceBookID))
                dCustomValue = dCustomPriceOverrideValue
                oUnitPriceMod.SetPriceModValue("Additional Charges", dCustomPriceOverrideValue)
                Me.AddPricingHistory("Additional Charges", dCustomPriceOverrideValue, iWinIndex, -1, SubUnitTypes.SubNone, -1, "=", 1230, dCustomValue, False)
            End If


        Next 'for each

    End Sub

        ''' <summary>
        ''' This is the window the info object describes. The constructor sets it before any
        ''' question lookup, and GeneratePriceMods_PB8 compares it against windowset membership.
        ''' </summary>
        Public oWindow As AWindow

        ''' <summary>
        ''' The Marketing Materials rule compares this field with 29.
        ''' </summary>
        Public iSeriesID As Integer

        ''' <summary>
        ''' Starts True so the first rule that reads TurnedOff calls CustomCondition. After that
        ''' call, the rule sets it to False.
        ''' </summary>
        Public CFNotSet_TurnedOff As Boolean = True

        ''' <summary>
        ''' Holds the cached TurnedOff result. It is only meaningful once CFNotSet_TurnedOff is
        ''' False.
        ''' </summary>
        Public CF_TurnedOff As Boolean

        ''' <summary>
        ''' Resolves the T-Wall Display Boards questions and their answers. The lookup first tries
        ''' the window's own question group; for any question still unresolved, it asks the parent
        ''' window's FindQuestion. Finally it copies the backend name of each current answer that
        ''' was found into the matching QV field, which the pricing rules test.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitQuestions2()
            If oWindow Is Nothing Then Exit Sub

            'Start with setting current part level
            Group6_TWallDisplayBoards = oWindow.QuestionGroups("T-Wall Display Boards")
            ' When the window has no such group, both question fields are left as they were, and
            ' only the parent lookup below can fill them.
            If Group6_TWallDisplayBoards Is Nothing = False Then 'else part question is nothing

                ' Questions are looked up by their display name, so a renamed question in the
                ' configuration leaves this field unresolved at this level.
                Q7_TWallDisplayBoards_AttachmentDesign = Group6_TWallDisplayBoards.Questions("Attachment Design")

                Q8_TWallDisplayBoards_SetofWheels = Group6_TWallDisplayBoards.Questions("Set of Wheels")
            End If

            'Next try from grilleapp level..go up

            'Only bother with this one if we need to and have a parent to look up the chain from.
            If Not oWindow.ParentWindow Is Nothing Then
                'Just a var.  Not used for anything since at Unit level we do not have a parent.
                Dim oQG As QuestionGroup = Nothing

                'Only bother checking if needed
                If Q7_TWallDisplayBoards_AttachmentDesign Is Nothing Then oWindow.ParentWindow.FindQuestion("T-Wall Display Boards", "Attachment Design", oQG, Q7_TWallDisplayBoards_AttachmentDesign)
                'Only bother checking if needed
                If Q8_TWallDisplayBoards_SetofWheels Is Nothing Then oWindow.ParentWindow.FindQuestion("T-Wall Display Boards", "Set of Wheels", oQG, Q8_TWallDisplayBoards_SetofWheels)
            End If

            'Set answer backend names.

            If Not Q7_TWallDisplayBoards_AttachmentDesign Is Nothing Then
                ' The answer name is copied only for a resolved question. An unresolved question
                ' leaves its QV field unchanged, and the pricing rule that tests it also checks
                ' IsVisible on the question.
                QV7_TWallDisplayBoards_AttachmentDesignAnswer = Q7_TWallDisplayBoards_AttachmentDesign.CurrentAnswerBackendName
            End If
            If Not Q8_TWallDisplayBoards_SetofWheels Is Nothing Then
                QV8_TWallDisplayBoards_SetofWheelsAnswer = Q8_TWallDisplayBoards_SetofWheels.CurrentAnswerBackendName
            End If


        End Sub

        ''' <summary>
        ''' Follows the same window-then-parent order as InitQuestions2, but for the single
        ''' Attachment Design question of the Color &amp; Stain Samples group. The result feeds the
        ''' second Attachment Design rule.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitQuestions3()
            If oWindow Is Nothing Then Exit Sub

            'Start with setting current part level
            Group9_ColorStainSamples = oWindow.QuestionGroups("Color & Stain Samples")
            If Group9_ColorStainSamples Is Nothing = False Then 'else part question is nothing

                Q10_ColorStainSamples_AttachmentDesign = Group9_ColorStainSamples.Questions("Attachment Design")
            End If

            'Next try from grilleapp level..go up

            'Only bother with this one if we need to and have a parent to look up the chain from.
            If Not oWindow.ParentWindow Is Nothing Then
                'Just a var.  Not used for anything since at Unit level we do not have a parent.
                Dim oQG As QuestionGroup = Nothing

                'Only bother checking if needed
                If Q10_ColorStainSamples_AttachmentDesign Is Nothing Then oWindow.ParentWindow.FindQuestion("Color & Stain Samples", "Attachment Design", oQG, Q10_ColorStainSamples_AttachmentDesign)
            End If

            'Set answer backend names.

            If Not Q10_ColorStainSamples_AttachmentDesign Is Nothing Then
                ' This answer is tested against "Hook" and is passed as the lookup value in the
                ' "Attachment Design" pricing list.
                QV10_ColorStainSamples_AttachmentDesignAnswer = Q10_ColorStainSamples_AttachmentDesign.CurrentAnswerBackendName
            End If


        End Sub

        ''' <summary>
        ''' Resolves the two Job Site Information questions about tolls and ferries, first on the
        ''' window and then on its parent. It copies the answer names that the Total Toll Charge and
        ''' Total Ferry Charge rules compare with "Yes".
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitQuestions4()
            If oWindow Is Nothing Then Exit Sub

            'Start with setting current part level
            Group11_JobSiteInformation = oWindow.QuestionGroups("Job Site Information")
            If Group11_JobSiteInformation Is Nothing = False Then 'else part question is nothing

                Q12_JobSiteInformation_WillThereBeAnyTolls = Group11_JobSiteInformation.Questions("Will There Be Any Tolls")

                Q13_JobSiteInformation_WillThereBeAnyFerries = Group11_JobSiteInformation.Questions("Will There Be Any Ferries")
            End If

            'Next try from grilleapp level..go up

            'Only bother with this one if we need to and have a parent to look up the chain from.
            If Not oWindow.ParentWindow Is Nothing Then
                'Just a var.  Not used for anything since at Unit level we do not have a parent.
                Dim oQG As QuestionGroup = Nothing

                'Only bother checking if needed
                If Q12_JobSiteInformation_WillThereBeAnyTolls Is Nothing Then oWindow.ParentWindow.FindQuestion("Job Site Information", "Will There Be Any Tolls", oQG, Q12_JobSiteInformation_WillThereBeAnyTolls)
                'Only bother checking if needed
                If Q13_JobSiteInformation_WillThereBeAnyFerries Is Nothing Then oWindow.ParentWindow.FindQuestion("Job Site Information", "Will There Be Any Ferries", oQG, Q13_JobSiteInformation_WillThereBeAnyFerries)
            End If

            'Set answer backend names.

            If Not Q12_JobSiteInformation_WillThereBeAnyTolls Is Nothing Then
                QV12_JobSiteInformation_WillThereBeAnyTollsAnswer = Q12_JobSiteInformation_WillThereBeAnyTolls.CurrentAnswerBackendName
            End If
            If Not Q13_JobSiteInformation_WillThereBeAnyFerries Is Nothing Then
                ' The ferries answer is set independently of the tolls answer, so either can be
                ' resolved while the other stays unset.
                QV13_JobSiteInformation_WillThereBeAnyFerriesAnswer = Q13_JobSiteInformation_WillThereBeAnyFerries.CurrentAnswerBackendName
            End If


        End Sub

        ''' <summary>
        ''' oWindow is stored before the init calls because each of them reads it. With a Nothing
        ''' window, every InitQuestions method exits at once, and the question fields keep their
        ''' initial state.
        ''' </summary>
        <JitInPKCaching()> _
        Public Sub New(ByVal oWindow As AWindow)
            Me.oWindow = oWindow

            InitOtherFields()
            InitQuestions1()
            InitQuestions2()
            InitQuestions3()
            InitQuestions4()
        End Sub

        ''' <summary>
        ''' This is the grille app this info object wraps; GeneratePriceMods_PB8 builds one from
        ''' each window's Grilleapp.
        ''' </summary>
        Public ga As AGrilleApp

        ''' <summary>
        ''' This constructor only keeps the grille app reference and resolves nothing from it.
        ''' </summary>
        <JitInPKCaching()> _
        Public Sub New(ByVal ga As AGrilleApp)
            Me.ga = ga
        End Sub

    ''' <summary>
    ''' Pairs a windowset with the price book: it only keeps the windowset reference it is given,
    ''' which the binding loop reads through its windowSet field.
    ''' </summary>
    Private Class WindowSetInfo_PB7
        Public windowSet As AWindowset

        <JitInPKCaching()> _
        Public Sub New(ByVal windowSet As AWindowset)
            Me.windowSet = windowSet
        End Sub
    End Class

        ''' <summary>
        ''' This is the window this info object describes. It is assigned first in the constructor
        ''' because every question lookup reads it.
        ''' </summary>
        Public oWindow As AWindow

        Public iSeriesID As Integer

        ''' <summary>
        ''' Starts True, so the first read of TurnedOff triggers its single CustomCondition call.
        ''' </summary>
        Public CFNotSet_TurnedOff As Boolean = True

        Public CF_TurnedOff As Boolean

        ''' <summary>
        ''' Uses the same two-step search as the other InitQuestions methods: the window's own
        ''' T-Wall Display Boards group first, then the parent window for whichever questions are
        ''' still Nothing.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitQuestions2()
            If oWindow Is Nothing Then Exit Sub

            'Start with setting current part level
            Group6_TWallDisplayBoards = oWindow.QuestionGroups("T-Wall Display Boards")
            If Group6_TWallDisplayBoards Is Nothing = False Then 'else part question is nothing

                Q7_TWallDisplayBoards_AttachmentDesign = Group6_TWallDisplayBoards.Questions("Attachment Design")

                Q8_TWallDisplayBoards_SetofWheels = Group6_TWallDisplayBoards.Questions("Set of Wheels")
            End If

            'Next try from grilleapp level..go up

            'Only bother with this one if we need to and have a parent to look up the chain from.
            If Not oWindow.ParentWindow Is Nothing Then
                'Just a var.  Not used for anything since at Unit level we do not have a parent.
                Dim oQG As QuestionGroup = Nothing

                'Only bother checking if needed
                If Q7_TWallDisplayBoards_AttachmentDesign Is Nothing Then oWindow.ParentWindow.FindQuestion("T-Wall Display Boards", "Attachment Design", oQG, Q7_TWallDisplayBoards_AttachmentDesign)
                'Only bother checking if needed
                If Q8_TWallDisplayBoards_SetofWheels Is Nothing Then oWindow.ParentWindow.FindQuestion("T-Wall Display Boards", "Set of Wheels", oQG, Q8_TWallDisplayBoards_SetofWheels)
            End If

            'Set answer backend names.

            If Not Q7_TWallDisplayBoards_AttachmentDesign Is Nothing Then
                ' Copies the Attachment Design answer name, which the T-Wall rule compares with
                ' "Hook".
                QV7_TWallDisplayBoards_AttachmentDesignAnswer = Q7_TWallDisplayBoards_AttachmentDesign.CurrentAnswerBackendName
            End If
            If Not Q8_TWallDisplayBoards_SetofWheels Is Nothing Then
                QV8_TWallDisplayBoards_SetofWheelsAnswer = Q8_TWallDisplayBoards_SetofWheels.CurrentAnswerBackendName
            End If


        End Sub

        ''' <summary>
        ''' Resolves the Color &amp; Stain Samples Attachment Design question in the same
        ''' window-then-parent order.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitQuestions3()
            If oWindow Is Nothing Then Exit Sub

            'Start with setting current part level
            Group9_ColorStainSamples = oWindow.QuestionGroups("Color & Stain Samples")
            If Group9_ColorStainSamples Is Nothing = False Then 'else part question is nothing

                Q10_ColorStainSamples_AttachmentDesign = Group9_ColorStainSamples.Questions("Attachment Design")
            End If

            'Next try from grilleapp level..go up

            'Only bother with this one if we need to and have a parent to look up the chain from.
            If Not oWindow.ParentWindow Is Nothing Then
                'Just a var.  Not used for anything since at Unit level we do not have a parent.
                Dim oQG As QuestionGroup = Nothing

                'Only bother checking if needed
                If Q10_ColorStainSamples_AttachmentDesign Is Nothing Then oWindow.ParentWindow.FindQuestion("Color & Stain Samples", "Attachment Design", oQG, Q10_ColorStainSamples_AttachmentDesign)
            End If

            'Set answer backend names.

            If Not Q10_ColorStainSamples_AttachmentDesign Is Nothing Then
                QV10_ColorStainSamples_AttachmentDesignAnswer = Q10_ColorStainSamples_AttachmentDesign.CurrentAnswerBackendName
            End If


        End Sub

        ''' <summary>
        ''' Resolves the tolls and ferries questions; each falls back to the parent on its own.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitQuestions4()
            If oWindow Is Nothing Then Exit Sub

            'Start with setting current part level
            Group11_JobSiteInformation = oWindow.QuestionGroups("Job Site Information")
            If Group11_JobSiteInformation Is Nothing = False Then 'else part question is nothing

                Q12_JobSiteInformation_WillThereBeAnyTolls = Group11_JobSiteInformation.Questions("Will There Be Any Tolls")

                Q13_JobSiteInformation_WillThereBeAnyFerries = Group11_JobSiteInformation.Questions("Will There Be Any Ferries")
            End If

            'Next try from grilleapp level..go up

            'Only bother with this one if we need to and have a parent to look up the chain from.
            If Not oWindow.ParentWindow Is Nothing Then
                'Just a var.  Not used for anything since at Unit level we do not have a parent.
                Dim oQG As QuestionGroup = Nothing

                'Only bother checking if needed
                If Q12_JobSiteInformation_WillThereBeAnyTolls Is Nothing Then oWindow.ParentWindow.FindQuestion("Job Site Information", "Will There Be Any Tolls", oQG, Q12_JobSiteInformation_WillThereBeAnyTolls)
                'Only bother checking if needed
                If Q13_JobSiteInformation_WillThereBeAnyFerries Is Nothing Then oWindow.ParentWindow.FindQuestion("Job Site Information", "Will There Be Any Ferries", oQG, Q13_JobSiteInformation_WillThereBeAnyFerries)
            End If

            'Set answer backend names.

            If Not Q12_JobSiteInformation_WillThereBeAnyTolls Is Nothing Then
                QV12_JobSiteInformation_WillThereBeAnyTollsAnswer = Q12_JobSiteInformation_WillThereBeAnyTolls.CurrentAnswerBackendName
            End If
            If Not Q13_JobSiteInformation_WillThereBeAnyFerries Is Nothing Then
                QV13_JobSiteInformation_WillThereBeAnyFerriesAnswer = Q13_JobSiteInformation_WillThereBeAnyFerries.CurrentAnswerBackendName
            End If


        End Sub

        ''' <summary>
        ''' Assigns the window and then runs the init methods in a fixed order. InitOtherFields runs
        ''' first, ahead of the question lookups.
        ''' </summary>
        <JitInPKCaching()> _
        Public Sub New(ByVal oWindow As AWindow)
            Me.oWindow = oWindow

            InitOtherFields()
            InitQuestions1()
            InitQuestions2()
            InitQuestions3()
            InitQuestions4()
        End Sub

        ''' <summary>
        ''' This is the grille app wrapped by this info object, set only by the constructor below.
        ''' </summary>
        Public ga As AGrilleApp

        <JitInPKCaching()> _
        Public Sub New(ByVal ga As AGrilleApp)
            Me.ga = ga
        End Sub

    ''' <summary>
    ''' Wraps a windowset so GeneratePriceMods_PB8 can test, window by window, which set holds it.
    ''' It stores only the reference passed in.
    ''' </summary>
    Private Class WindowSetInfo_PB8
        Public windowSet As AWindowset

        <JitInPKCaching()> _
        Public Sub New(ByVal windowSet As AWindowset)
            Me.windowSet = windowSet
        End Sub
    End Class





End Class

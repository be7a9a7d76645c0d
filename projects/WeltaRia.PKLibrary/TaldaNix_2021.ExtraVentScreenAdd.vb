' Prices the screens that a casement, awning or bay/bow unit needs beyond what its own hinging
' covers. ExtraVentScreenAdd charges one screen price for each venting sash past two in a
' multi-wide, standard bow or standard bay group. ExtraStatScreenDeduct works out the screen price
' for stationary sashes. Both pick one of three price sources in the same order: the new-screen
' custom value, then the 2017 dimension table, or a formula price when formula-based pricing is
' on. The two 90-degree bay helpers count hinging answers across the top window's windowset, and
' they supply the vent and stationary counts those pricing rules compare against.
Imports ZALDETIA.Common
Imports ZALDETIA.Interfaces
Imports WeltaRia.Data
Imports ZALDETIA.DataAccessInterface
Imports TormeVex.GeneralMath
Imports ZALDETIA.ServicesInterface.Common
Imports ZALDETIA.UIInterface
Imports ZALDETIA.PricingInterface
Imports ZALDETIA.CommonInterface
Imports WeltaRia.VSACommon
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Returns zero, the default value of a Single, unless every gate below passes. Only the first
    ''' casement of a multi-wide, standard bow or standard bay group prices the extra screens, so
    ''' the group is charged once.
    ''' </summary>
    Private Function ExtraVentScreenAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single


        Dim ExtraVentScreeCost As Single
        Dim ReturnCode As PricingReturnCodes
        Dim ExtraVentWidth As Single

        Dim casementFrigText As String

        ' The vent and stationary counts are asked of the top-level window, so a sub-window sees
        ' the totals for its whole assembly rather than for itself.
        Dim topWindow As Window
        Dim bIsCasement As Boolean
        Dim bIsAwning As Boolean

        'this code will look at the top window not sub windows so that you will 
        'know how many screens really need to be added. 
        topWindow = oWindow
        ' Climbs ParentWindow links until a window has no parent. This assumes the chain ends and
        ' has no cycle.
        Do While Not topWindow.ParentWindow Is Nothing
            topWindow = topWindow.ParentWindow
        Loop

        Dim oResult As Object
        Dim oVents As Object


        Dim PriceBookID As Integer
        ' The price book ID is passed to every table lookup below so that prices come from the
        ' book tied to this window's library object.
        PriceBookID = GetPriceBookID(oWindow.LibraryObject)
        bIsCasement = CSSharedFunctions.CC_IsCasement(oWindow)
        bIsAwning = CSSharedFunctions.CC_IsAwning(oWindow)
        Dim bSpecialCaseMultiwideCS As Boolean
        ' Each multi-wide, bow and bay flag is evaluated once up front and combined in the gate
        ' below.
        bSpecialCaseMultiwideCS = CSSharedFunctions.CC_MultiWideCasementPricing(oWindow)

        Dim ofirstmultiwideCasement As Object
        ' This value and the bow/bay results are held as Object and compared to True through late
        ' binding, so any value that compares equal to True passes.
        ofirstmultiwideCasement = CSSharedFunctions.CC_IsFirstOfMultiWideCS(oWindow)
        Dim obow As Object
        obow = CSSharedFunctions.CC_IsStandardSizeBow(oWindow)
        Dim obay As Object
        obay = CSSharedFunctions.CC_IsStandardSizeBay(oWindow)
        Dim priceAsPicture As Boolean
        priceAsPicture = CSSharedFunctions.CC_IsOversizedCsPricedAsPicture(oWindow)
        Dim bIsFormulaBased As Boolean
        bIsFormulaBased = CSSharedFunctions.CC_UseFormulaBasedPricing(oWindow)

        Dim model As String
        model = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)

        ' The standard bay and bow cases also require the first-of-multi-wide flag, which keeps
        ' the charge on one window per group.
        If (bSpecialCaseMultiwideCS Or (obow = True) Or (obay = True)) And (ofirstmultiwideCasement = True) Then


            ' vents and stationary windows are summed up here then checked to see if the main window needs to get additional mods added to price.
            oResult = CSSharedFunctions.CustomValue("ReturnNumberStatCSMultiWide", oCommon, topWindow)
            ' These multi-wide totals are the defaults, and the bay branch below replaces them.
            oVents = CSSharedFunctions.CustomValue("ReturnNumberVentingCSMultiWide", oCommon, topWindow)

            If obay = True Then

                casementFrigText = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString


                If ofirstmultiwideCasement = True Then
                    ' For a standard bay, the counts come from the 90-degree bay counters instead,
                    ' which tally Hinging answers over the top window's windowset.
                    oResult = CSSharedFunctions.CustomValue("ReturnNumberStat90DegreeBay", oCommon, topWindow)
                    oVents = CSSharedFunctions.CustomValue("ReturnNumberVenting90DegreeBay", oCommon, topWindow)
                End If

            End If


            ' Only vents beyond two are charged. For example, 4 vents and 1 stationary pass the
            ' test, while exactly 2 vents return zero.
            If oVents + oResult >= 2 And oVents > 2 Then
                ExtraVentScreeCost = 0.0

                ' The new-screen price is chosen first when its condition holds on the top window.
                ' Otherwise, formula-based pricing decides between the table and the formula.
                If CSSharedFunctions.CustomCondition("RunNewScreen", topWindow) Then

                    ExtraVentScreeCost = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                Else
                    If Not bIsFormulaBased Then
                        ' Shape code "0" is used with the window's own width and height.
                        ' ReturnCode receives the lookup status, but it is not checked here.
                        ExtraVentScreeCost = DataAccess.LookupPricingDim("ScreenPricesCS 2017", "0", oWindow.Width, oWindow.Height, ReturnCode, PriceBookID)
                    Else
                        ExtraVentScreeCost = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", oCommon, oWindow)
                    End If


                End If

                ' One screen price is multiplied by the vents past two. For example, a screen
                ' price of 30 with 4 vents gives 30 × (4 − 2) = 60.
                ExtraVentWidth = ExtraVentScreeCost * (oVents - 2)
                ExtraVentScreenAdd = ExtraVentWidth
                Exit Function


            End If

        End If




    End Function


    ''' <summary>
    ''' Returns the screen price tied to a stationary sash, or zero when no rule applies. The first
    ''' matching branch of the ElseIf chain decides the price, and three final checks can force the
    ''' result to zero.
    ''' </summary>
    Private Function ExtraStatScreenDeduct(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim ExtraStatScreen As Single
        Dim ReturnCode As PricingReturnCodes

        Dim topWindow As Window
        Dim bIsAwning As Boolean
        Dim bIsCasement As Boolean
        Dim bIsInswingCasement As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsCasementBay As Boolean
        Dim bIsKVWPocketReplacement As Boolean
        Dim obay As Object
        Dim oBow As Object
        Dim StatInswgPriceAsPicture As Boolean
        Dim priceAsPicture As Boolean
        Dim bIsFormulaBased As Boolean
        Dim bIsSpecialRadius As Boolean

        Dim bIsVinyl As Boolean
        Dim OneWide As Boolean



        ' Unlike ExtraVentScreenAdd, this does not climb to the parent window, so counts and the
        ' LeftFlank test below use the window that was passed in.
        topWindow = oWindow
        Dim PriceBookID As Integer
        PriceBookID = GetPriceBookID(oWindow.LibraryObject)
        bIsCasement = CSSharedFunctions.CC_IsCasement(oWindow)
        bIsAwning = CSSharedFunctions.CC_IsAwning(oWindow)
        Dim bSpecialCaseMultiwideCS As Boolean
        bSpecialCaseMultiwideCS = CSSharedFunctions.CC_MultiWideCasementPricing(oWindow)
        bIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(oWindow)
        bIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oWindow)
        bIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oWindow)
        bIsCasementBow = CSSharedFunctions.CC_IsCasementBow(oWindow)
        bIsCasementBay = CSSharedFunctions.CC_IsCasementBay(oWindow)
        ' When this flag is set, it switches the vinyl branches to a per-size rate taken from the
        ' window's own attribute lookup.
        bIsKVWPocketReplacement = CSSharedFunctions.CC_KVWPocketReplacement(oWindow)
        obay = CSSharedFunctions.CC_IsStandardSizeBay(oWindow)
        oBow = CSSharedFunctions.CC_IsStandardSizeBow(oWindow)
        StatInswgPriceAsPicture = CSSharedFunctions.CC_IsStatInswgCSpricedAsPict(oWindow)
        priceAsPicture = CSSharedFunctions.CC_IsOversizedCsPricedAsPicture(oWindow)
        bIsFormulaBased = CSSharedFunctions.CC_UseFormulaBasedPricing(oWindow)
        bIsSpecialRadius = CSSharedFunctions.CC_IsSpecialRadius(oWindow)
        OneWide = CSSharedFunctions.CC_IsOneWide(oWindow) 'these ae mostly small window that cover too large of a screen need.
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        Dim ofirstmultiwideCasement As Boolean
        ofirstmultiwideCasement = CSSharedFunctions.CC_IsFirstOfMultiWideCS(oWindow)
        Dim UseNewScreenSizing As Boolean
        ' When set, new-screen sizing overrides the table, formula and vinyl lookups in every
        ' branch that checks it.
        UseNewScreenSizing = CSSharedFunctions.CC_RunNewScreen(oWindow)
        'determine the series of the window. This is used to set the price lookup tables.
        Dim sName As String = oWindow.SeriesName

        'get the lookup answers for the handle dimension
        'this allows for correct values to be retrieved from the spreadsheets.
        Dim modelang As String
        Dim model As String
        Dim Lookup As String
        model = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
        ' The Hinging back-end answer "S" or "SS" gates the stationary branches below. The nominal
        ' size in modelang is the key for the vinyl series tables.
        Lookup = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", False)
        modelang = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)

        Dim fullmodel As String
        fullmodel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

        Dim oResult As Single
        ' oVents and oResult start at zero, so a branch that is skipped leaves no stale count or
        ' size behind.
        Dim oVents As Single = 0.0
        Dim oLookupSecond As Object = " "
        Dim oLookupFirst As Object = " "
        Dim ProcessArea As Single
        Dim BuyoutStatScreen As Single
        oResult = 0.0
        BuyoutStatScreen = 0.0

        ' to fix bug #938 to broken window stationary screen calc 

        If bIsKVWPocketReplacement Then
            ' Adds half a unit to each side and sums them, then rounds to the nearest whole unit.
            ' For example, 23.7 and 35.6 give 24.2 + 36.1 = 60.3, which rounds to 60.
            oResult = oWindow.Width + 0.5 + (oWindow.Height + 0.5)
            oResult = SharedLibrary.MathHelpers.Round(oResult, 1.0F, RoundDirection.Nearest)
            ' figured out the mew area to provide for the new screen.
            oLookupSecond = fullmodel
            ' The product prefix "CS" or "AW" and the full model form the attribute key for the
            ' per-size rate used later. Any other unit keeps the single-space defaults.
            If bIsCasement Then
                oLookupFirst = "CS"
            ElseIf bIsAwning Then
                oLookupFirst = "AW"
            End If

        End If

        ' The vent count comes from the single-unit counter unless the window is multi-wide or a
        ' standard bow. A standard bay then overrides either choice.
        If (bSpecialCaseMultiwideCS = False) And (oBow <> True) Then
            oVents = CSSharedFunctions.CustomValue("ReturnNumberVenting", oCommon, topWindow)
        Else
            oVents = CSSharedFunctions.CustomValue("ReturnNumberVentingCSMultiWide", oCommon, topWindow)
        End If
        If obay = True Then
            oVents = CSSharedFunctions.CustomValue("ReturnNumberVenting90DegreeBay", oCommon, topWindow)
        End If

        ' And binds tighter than Or in VB, so priceAsPicture = False limits only the non-standard
        ' bay/bow part. A price-as-picture casement that enters here is zeroed by the 999999 check
        ' at the end.
        If (bIsCasement Or ((bIsCasementBay Or bIsCasementBow) And bIsVinyl)) And ((bSpecialCaseMultiwideCS = False) Or (OneWide = True) Or bIsVinyl = True) _
            Or ((bIsCasementBay = True And obay <> True) Or ((bIsCasementBow = True And oBow <> True))) And priceAsPicture = False Then

            ' Outside the checks at the end, only Hinging "S" gets a price here. Any other answer
            ' leaves ExtraStatScreen at its default of zero.
            If (Lookup = "S") Then ' one stationary is the only prep that might need a screen. 
                If UseNewScreenSizing Then
                    BuyoutStatScreen = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                    ExtraStatScreen = BuyoutStatScreen
                Else
                    ' Non-vinyl units price from the CS dimension table or the formula. Vinyl
                    ' units price by series and nominal size instead.
                    If Not bIsVinyl Then
                        'note the 0 is for the shape type so the squares this needs to be adjustable 
                        '  because we will encounter many different sizes.
                        If Not bIsFormulaBased Then
                            BuyoutStatScreen = DataAccess.LookupPricingDim("ScreenPricesCS 2017", "0", oWindow.Width, oWindow.Height, ReturnCode, PriceBookID)
                            ExtraStatScreen = BuyoutStatScreen
                        Else
                            BuyoutStatScreen = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", oCommon, oWindow)
                            ExtraStatScreen = BuyoutStatScreen
                        End If


                    Else

                        ' A vinyl unit that is neither of these two series and is not a pocket
                        ' replacement matches no case here and stays at zero.
                        If (sName = "Latitude Series") And bIsKVWPocketReplacement = False Then

                            Dim tempThing As Single
                            tempThing = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude CS Screen 2014", "0", modelang, "", PriceBookID)
                            ExtraStatScreen = tempThing
                        ElseIf (sName = "Windquest Series") And bIsKVWPocketReplacement = False Then
                            Dim tempThing As Single
                            tempThing = DataAccess.LookupPricingAttr("Screen - Vinyl Windquest CS Screen 2014", "0", modelang, "", PriceBookID)
                            ExtraStatScreen = tempThing
                        ElseIf bIsKVWPocketReplacement = True Then
                            ' The per-size rate is multiplied by the rounded size sum from above
                            ' and then rounded to the nearest 0.05. For example, a rate of 0.5 and
                            ' a size of 60 give 30.00.
                            BuyoutStatScreen = oWindow.LookupPricingAttr(oLookupFirst, "122 ", oLookupSecond, sName, PriceBookID)
                            Dim temp As Object
                            temp = BuyoutStatScreen * oResult
                            temp = SharedLibrary.MathHelpers.Round(temp, 0.05, RoundDirection.Nearest)

                            ExtraStatScreen = temp

                        End If


                    End If
                End If


            End If

        ElseIf bIsAwning And priceAsPicture = False Then

            ' This mirrors the casement branch but uses the AW tables. The pocket-replacement
            ' product here is not rounded to 0.05.
            If (Lookup = "S") Then
                If UseNewScreenSizing Then
                    BuyoutStatScreen = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                    ExtraStatScreen = BuyoutStatScreen
                Else
                    If Not bIsVinyl Then
                        'note the 0 is for the shape type so the squares this needs to be adjustable 
                        '  because we will encounter many different sizes.
                        If Not bIsFormulaBased Then
                            BuyoutStatScreen = DataAccess.LookupPricingDim("ScreenPricesAW 2017", "0", oWindow.Width, oWindow.Height, ReturnCode, PriceBookID)
                            ExtraStatScreen = BuyoutStatScreen
                        Else
                            BuyoutStatScreen = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", oCommon, oWindow)
                            ExtraStatScreen = BuyoutStatScreen
                        End If
                    Else
                        If (sName = "Latitude Series") And bIsKVWPocketReplacement = False Then

                            Dim tempThing As Single
                            tempThing = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude AW Screen 2014", "0", modelang, "", PriceBookID)
                            ExtraStatScreen = tempThing
                        ElseIf (sName = "Windquest Series") And bIsKVWPocketReplacement = False Then
                            Dim tempThing As Single
                            tempThing = DataAccess.LookupPricingAttr("Screen - Vinyl Windquest AW Screen 2014", "0", modelang, "", PriceBookID)
                            ExtraStatScreen = tempThing
                        ElseIf bIsKVWPocketReplacement = True Then
                            ' The per-size rate uses the "AW" or "CS" prefix chosen at the start
                            ' from the casement and awning flags.
                            BuyoutStatScreen = oWindow.LookupPricingAttr(oLookupFirst, "122 ", oLookupSecond, sName, PriceBookID)

                            Dim temp As Object
                            ' temp is an Object, so the product is converted back to Single when
                            ' it is assigned.
                            temp = BuyoutStatScreen * oResult


                            ExtraStatScreen = temp

                        End If

                    End If
                End If

            End If


        ElseIf (bIsInswingCasement = True) Then
            ' Inswing stationaries have no formula path. They use new-screen pricing or the
            ' inswing dimension table, and a separate price-as-picture flag can skip them.
            If Lookup = "S" And StatInswgPriceAsPicture = False Then

                If UseNewScreenSizing Then
                    BuyoutStatScreen = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                    ExtraStatScreen = BuyoutStatScreen
                Else
                    BuyoutStatScreen = DataAccess.LookupPricingDim("ScreenPricesInswingCasement 2017", "0", oWindow.Width, oWindow.Height, ReturnCode, PriceBookID)
                    ExtraStatScreen = BuyoutStatScreen
                End If

            End If
        ElseIf (bIsInswingFrenchCasement = True) Then

            ' French inswing units are priced only for the "SS" hinging answer.
            If Lookup = "SS" Then

                If UseNewScreenSizing Then
                    BuyoutStatScreen = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                    ExtraStatScreen = BuyoutStatScreen
                Else
                    BuyoutStatScreen = DataAccess.LookupPricingDim("ScreenPricesInswingFrenchCasement 2017", "0", oWindow.Width, oWindow.Height, ReturnCode, PriceBookID)
                    ExtraStatScreen = BuyoutStatScreen
                End If

            End If

        ElseIf (bIsFrenchCasement = True) Then

            If Lookup = "SS" Then

                ' Outswing French "SS" units always price by formula and ignore new-screen sizing
                ' and the table.
                BuyoutStatScreen = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", oCommon, oWindow)
                ExtraStatScreen = BuyoutStatScreen
            End If


        ElseIf (((bIsCasement = True) And ofirstmultiwideCasement) Or (CSSharedFunctions.CC_IsUserOnDevServer(oWindow) And CSSharedFunctions.CC_IsLastOfMultiWideCS(oWindow))) _
            And fullmodel.Contains("Push Out") = False Then
            ' Only groups with fewer than two vents get a stationary charge here, to fill the
            ' count up to two screens.
            If oVents < 2 Then
                ProcessArea = 0.0

                If UseNewScreenSizing Then
                    ProcessArea = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                Else
                    If Not bIsFormulaBased Then
                        ProcessArea = DataAccess.LookupPricingDim("ScreenPricesCS 2017", "0", oWindow.Width, oWindow.Height, ReturnCode, PriceBookID)
                    Else
                        ProcessArea = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", oCommon, oWindow)
                    End If


                End If

                ' For example, a price of 40 gives 80 with 0 vents and 40 with 1 vent.
                ExtraStatScreen = ProcessArea * (2 - oVents)

                'this is an override to allow dev server new logic to work
                If CSSharedFunctions.CC_IsUserOnDevServer(oWindow) Then

                    ' When the user is on the dev server, the charge is replaced by a single
                    ' screen price whatever the vent count.
                    ExtraStatScreen = ProcessArea

                End If
            End If

        ElseIf bIsCasement = True And ofirstmultiwideCasement = True And fullmodel.Contains("Push Out") = True Then

            ' Push Out models are charged only when there are no vents at all, and then for two
            ' screens.
            If oVents = 0 Then
                ProcessArea = 0.0

                If UseNewScreenSizing Then
                    ProcessArea = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                Else
                    If Not bIsFormulaBased Then
                        ProcessArea = DataAccess.LookupPricingDim("ScreenPricesCS 2017", "0", oWindow.Width, oWindow.Height, ReturnCode, PriceBookID)
                    Else
                        ProcessArea = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", oCommon, oWindow)
                    End If


                End If

                ' Because oVents is 0 here, this always equals ProcessArea × 2.
                ExtraStatScreen = ProcessArea * (2 - oVents)

            End If
        ElseIf (bIsCasementBow = True) And (oBow = True) And ofirstmultiwideCasement = True Then  'fix for bug#938 bows that are buy-out windows need screens 7/31/09
            'specific mods fo angle pricing rules for bows and bays.
            If oVents < 2 And bIsVinyl = False Then
                ' For a standard bow, the charge is the same fill-to-two rule but limited to
                ' non-vinyl units.
                ProcessArea = 0.0

                If UseNewScreenSizing Then
                    ProcessArea = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                Else
                    If Not bIsFormulaBased Then
                        ProcessArea = DataAccess.LookupPricingDim("ScreenPricesCS 2017", "0", oWindow.Width, oWindow.Height, ReturnCode, PriceBookID)
                    Else
                        ProcessArea = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", oCommon, oWindow)
                    End If


                End If

                ' For example, a price of 25 with 1 vent gives 25.
                ExtraStatScreen = ProcessArea * (2 - oVents)


            End If
        ElseIf (bIsCasementBay = True) And (obay = True) And ofirstmultiwideCasement = True Then
            ' For a standard bay, only the window whose location reads "LeftFlank" is charged,
            ' plus the same vinyl and vent limits as bows.
            If oVents < 2 And bIsVinyl = False And topWindow.WindowLocation.ToString = "LeftFlank" Then

                'specific mods fo angle pricing rules for bows and bays.
                ProcessArea = 0.0

                If UseNewScreenSizing Then
                    ProcessArea = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                Else
                    If Not bIsFormulaBased Then
                        ProcessArea = DataAccess.LookupPricingDim("ScreenPricesCS 2017", "0", oWindow.Width, oWindow.Height, ReturnCode, PriceBookID)
                    Else
                        ProcessArea = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", oCommon, oWindow)
                    End If


                End If

                ExtraStatScreen = ProcessArea * (2 - oVents)
            End If

        End If


        ' 999999 is a marker that the final check turns into zero. A price-as-picture "S" unit
        ' therefore never gets a screen price.
        If priceAsPicture And (Lookup = "S") Then
            ExtraStatScreen = 999999
        End If


        'here to remove large window screens in case some didn't get caught in Alerts
        If bIsSpecialRadius Or CSSharedFunctions.CC_IsXLCasement(oWindow) Then
            ' Special radius and XL casement windows are also marked, so any price found above is
            ' thrown away.
            ExtraStatScreen = 999999
        End If
        ' Any value above 999990, whether it is the marker or a huge table result, becomes zero.
        If (ExtraStatScreen > 999990) Then
            ExtraStatScreen = 0.0
        End If
        ' The value is returned as a positive amount, and any subtraction is left to the caller.
        ExtraStatScreenDeduct = ExtraStatScreen
    End Function


    ''' <summary>
    ''' Counts the venting sashes in the top window's windowset for a casement bay. It returns zero
    ''' for other units, and returns the default zero when the window or its windowset is Nothing.
    ''' </summary>
    Private Function NumberVenting90DegreeBay(ByVal ocommon As VSACommon, ByVal owindow As Window) As Single

        ' AndAlso short-circuits, so ParentWindowset is never read on a Nothing window.
        If (Not owindow Is Nothing) AndAlso (Not owindow.ParentWindowset Is Nothing) Then

            Dim ventWindows As Single = 0

            If CSSharedFunctions.CC_IsCasementBay(owindow) Then
                Dim tWindow As Window = owindow
                ' The count is taken over the outermost window's windowset, so any sub-window of
                ' the bay gets the same total.
                Do While Not tWindow.ParentWindow Is Nothing
                    tWindow = tWindow.ParentWindow
                Loop
                ' Each window in the set is checked once through its Hinging back-end answer.
                For i As Integer = 0 To tWindow.ParentWindowset.Windows.Count - 1
                    Dim testAnsver As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(tWindow.ParentWindowset.Windows.Item(i), "Unit", "Hinging", True)

                    ' Any non-empty answer other than "S" counts as a vent. Blank answers count as
                    ' neither a vent nor a stationary.
                    If testAnsver <> "S" And testAnsver <> "" Then    ' this includes a Left and Right on the same hinging row.

                        ventWindows = ventWindows + 1

                    End If


                Next i

            End If
            ' The result is the count as a Single, so it can be added to or compared with other
            ' Single counts without conversion.
            NumberVenting90DegreeBay = ventWindows

        End If

    End Function

    ''' <summary>
    ''' This is the stationary twin of NumberVenting90DegreeBay, with the same null guards and climb
    ''' to the top window.
    ''' </summary>
    Private Function NumberStat90DegreeBay(ByVal ocommon As VSACommon, ByVal owindow As Window) As Single

        If (Not owindow Is Nothing) AndAlso (Not owindow.ParentWindowset Is Nothing) Then

            Dim ventWindows As Single = 0

            If CSSharedFunctions.CC_IsCasementBay(owindow) Then
                Dim tWindow As Window = owindow
                Do While Not tWindow.ParentWindow Is Nothing
                    tWindow = tWindow.ParentWindow
                Loop
                For i As Integer = 0 To tWindow.ParentWindowset.Windows.Count - 1
                    Dim testAnsver As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(tWindow.ParentWindowset.Windows.Item(i), "Unit", "Hinging", True)
                    ' Only an exact "S" counts. For example, answers S, L, S and blank give 2 here
                    ' and 1 from the venting counter.
                    If testAnsver = "S" Then
                        ventWindows = ventWindows + 1

                    End If

                Next i

            End If
            ' Despite the variable's name, this returns the number of stationary windows.
            NumberStat90DegreeBay = ventWindows


        End If
    End Function

End Class

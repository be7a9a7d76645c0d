' Works out the price of individual window options: hardware accessories, fixed sash, balance
' cover, pass-through, and a set of custom, shipping, glass and trim add-ons. Hardware-style
' options read the current back-end answer to a question and, when it selects the option, fetch a
' price through DataLayer.DataAccess.LookupPricingAttr. The keys for that call are a lookup value,
' a numeric attribute code, two qualifiers ("-" meaning none) and the price book ID taken from the
' window's LibraryObject. Add-on methods instead read entered amounts through
' ReturnWindowAddonPrice, ReturnWrappingAddonPrice or ReturnGlassObjectAddonPrice and return them
' or their sum. Glass methods receive a sub-unit, walk up ParentWindow to the top window for the
' price book and vinyl check, and scale quoted costs by fixed divisors or a tiered factor. Each
' method reads only its arguments and inherited helpers, keeps no state between calls, and returns
' 0 when the option does not apply.
Imports System.Math
Imports ZALDETIA.DataLayer
Imports TormeVex
Imports ZALDETIA.Interface
Imports WeltaRia.VSA
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary
Imports System
Imports System.Data.SqlClient

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

#Region " NITE LATCH PRICE "
    ''' <summary>
    ''' Prices the night latch / fall protection option. The only thing that varies the price is
    ''' whether the unit is a single slider, which picks the lookup key.
    ''' </summary>
    Private Function NiteLatchPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fClassPrice As Single = 0.0
        Dim PriceBookID As Integer

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        Dim CurrentBackEndValue_NiteLatchFallProtection As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Nite Latch/Fall Protection")

        ' The test is an exact, case-sensitive match on "Yes". Any other answer, including an
        ' empty one, leaves the price at 0 without touching the pricing table.
        If CurrentBackEndValue_NiteLatchFallProtection = "Yes" Then
            Dim Is_SingleSlider As Boolean = CC_IsSingleSlider(oWindow)
            Dim ProductType As String = ""

            ' The answer itself is not passed to the lookup. The key is "SS" for a single slider
            ' and "Non-SS" for every other product, both under attribute 427.
            If Is_SingleSlider = False Then
                ProductType = "Non-SS"
            Else
                ProductType = "SS"
            End If

            fClassPrice = DataLayer.DataAccess.LookupPricingAttr(ProductType, "427", "-", "-", PriceBookID)

        End If

        Return fClassPrice
    End Function

#End Region


#Region " WINDOW OPENING CONTROL DEVICE "

    ''' <summary>
    ''' Prices the window opening control device. The CC_Is* checks pick the qualifier column, and
    ''' the triple- and quad-sliding checks decide whether the looked-up price is doubled.
    ''' </summary>
    Private Function WOCDPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single = 0.0
        Dim PriceBookID As Integer

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' Despite its name, IsNotStock is just the literal "Yes", used as the lookup key in two of
        ' the non-Forgent branches below.
        Dim IsNotStock As String = "Yes"
        Dim Is_Forgent As Boolean = CC_IsForgent(oWindow)
        Dim Is_Ultra As Boolean = CC_IsUltra(oWindow)
        Dim Is_DoubleHung As Boolean = CC_IsDoubleHung(oWindow)
        Dim Is_TripleSliding As Boolean = CC_IsTripleSliding(oWindow)
        Dim Is_QuadSliding As Boolean = CC_IsQuadSliding(oWindow)
        Dim Is_ForgentSlidingWin As Boolean = CC_IsForgentSlidingWindow(oWindow)
        Dim Is_ForgentTriSlidingWin As Boolean = CC_IsForgentTripleSlidingWindow(oWindow)
        Dim CurrentBackEndValueUnitModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim CurrentBackEndValue_WOCD As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Opening Control Device")

        ' Contains("Yes") admits any answer containing that text, such as "Yes" or "Yes, Applied".
        ' The other two accepted answers must match exactly. Anything else returns 0.
        If (CurrentBackEndValue_WOCD.Contains("Yes") _
                Or CurrentBackEndValue_WOCD = "Satin Nickel" _
                Or CurrentBackEndValue_WOCD = "Prep Only") Then
            ' On the Forgent path the raw answer, whatever variant it is, becomes the lookup key.
            ' Only the qualifier changes: double hung and the two sliding-window checks share one
            ' qualifier, and every other Forgent unit gets the other.
            If Is_Forgent Then
                If Is_DoubleHung Or Is_ForgentSlidingWin Or Is_ForgentTriSlidingWin Then
                    fClassPrice = DataLayer.DataAccess.LookupPricingAttr(CurrentBackEndValue_WOCD, "43", "Forgent DH/SL", "-", PriceBookID)
                Else
                    fClassPrice = DataLayer.DataAccess.LookupPricingAttr(CurrentBackEndValue_WOCD, "43", "Forgent CS/AW", "-", PriceBookID)
                End If
            Else
                ' Outside Forgent, each accepted answer maps to a fixed key and qualifier. "Yes,
                ' Applied" looks up "Yes" under "Ultra CO/PO", the two finish answers look up
                ' themselves under "WOCD", and any other "Yes" variant falls to the plain "Yes"
                ' row.
                If CurrentBackEndValue_WOCD = "Yes, Applied" Then
                    fClassPrice = DataLayer.DataAccess.LookupPricingAttr(IsNotStock, "43", "Ultra CO/PO", "-", PriceBookID)
                ElseIf CurrentBackEndValue_WOCD = "Satin Nickel" Then
                    fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Satin Nickel", "43", "WOCD", "-", PriceBookID)
                ElseIf CurrentBackEndValue_WOCD = "Prep Only" Then
                    fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Prep Only", "43", "WOCD", "-", PriceBookID)
                Else
                    fClassPrice = DataLayer.DataAccess.LookupPricingAttr(IsNotStock, "43", "-", "-", PriceBookID)
                End If
            End If

            ' Doubling is applied after the lookup, whichever branch produced the price. For
            ' example, a triple sliding unit whose row returns 14.5 ends at 29. The doubled flags
            ' are checked independently of the Forgent branch.
            If Is_ForgentTriSlidingWin Or Is_TripleSliding Or Is_QuadSliding Then
                fClassPrice *= 2.0
            End If
        End If

        Return fClassPrice

    End Function

#End Region


#Region " TOP SASH HANDLE PRICE "

    ''' <summary>
    ''' Prices the top sash handle under attribute 425. A base "Yes" lookup is done first and may
    ''' then be replaced by a more specific row.
    ''' </summary>
    Private Function TopSashHandlePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single = 0.0
        Dim PriceBookID As Integer

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        Dim Is_Forgent As Boolean = CC_IsForgent(oWindow)
        Dim CurrentBackEndValueUnitModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim CurrentBackEndValue_TopSashHandle As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Top Sash Handle")

        ' Only an exact "Yes" answer prices the handle. Without it both blocks below are skipped
        ' and the result stays 0.
        If CurrentBackEndValue_TopSashHandle = "Yes" Then
            fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Yes", "425", "-", "-", PriceBookID)
        End If

        ' For a Forgent unit whose Unit/Model answer equals the literal tested here, the "Forgent"
        ' qualifier row overwrites the base price rather than adding to it. Other Forgent models
        ' keep the base price.
        If Is_Forgent = True And CurrentBackEndValue_TopSashHandle = "Yes" Then
            If CurrentBackEndValueUnitModel = "Glastra" Then
                fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Yes", "425", "Forgent", "-", PriceBookID)

            End If


        End If

        Return fClassPrice
    End Function

#End Region


#Region " SASH LIMITER PRICE "

    ''' <summary>
    ''' Prices the sash limiter. Hung and slider units use attribute 426, casement and awning use
    ''' attribute 431, and the Forgent check picks the "Forgent" qualifier over "-".
    ''' </summary>
    Private Function SashLimiterPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fClassPrice As Single = 0.0
        Dim PriceBookID As Integer

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        Dim CurrentBackEndValue_SashLimiter As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Sash Limiter")
        Dim Is_Forgent As Boolean = CC_IsForgent(oWindow)

        Dim Is_DoubleHung As Boolean = CC_IsDoubleHung(oWindow)
        Dim Is_SingleHung As Boolean = CC_IsSingleHung(oWindow)
        Dim Is_DoubleSlider As Boolean = CC_IsDoubleSlider(oWindow)
        Dim Is_SingleSlider As Boolean = CC_IsSingleSlider(oWindow)
        Dim Is_Casement As Boolean = CC_IsCasement(oWindow)
        Dim Is_Awning As Boolean = CC_IsAwning(oWindow)


        ' Any answer containing "Yes" enters, so "Yes, Sent Loose" and "Yes, Applied" both qualify
        ' here. A unit that is none of the six checked types returns 0.
        If CurrentBackEndValue_SashLimiter.Contains("Yes") Then
            If Is_Forgent = True Then
                ' For hung and slider units the answer variant is ignored and the key is always
                ' "Yes". The first matching type group wins, so a unit passing both a hung/slider
                ' check and a casement/awning check is priced as hung/slider.
                If Is_DoubleHung = True Or Is_SingleHung = True Or Is_DoubleSlider = True Or Is_SingleSlider = True Then
                    fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Yes", "426", "Forgent", "-", PriceBookID)
                ElseIf Is_Casement = True Or Is_Awning Then
                    ' Forgent casement and awning units are keyed by the exact answer. A "Yes"
                    ' variant other than these two matches neither branch and returns 0.
                    If CurrentBackEndValue_SashLimiter = "Yes, Sent Loose" Then
                        fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Yes, Sent Loose", "431", "Forgent", "-", PriceBookID)
                    ElseIf CurrentBackEndValue_SashLimiter = "Yes, Applied" Then
                        fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Yes, Applied", "431", "Forgent", "-", PriceBookID)
                    End If

                End If
            Else
                ' Non-Forgent units always look up "Yes" with qualifier "-", so both "Sent Loose"
                ' and "Applied" cost the same.
                If Is_DoubleHung = True Or Is_SingleHung = True Or Is_DoubleSlider = True Or Is_SingleSlider = True Then
                    fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Yes", "426", "-", "-", PriceBookID)
                ElseIf Is_Casement = True Or Is_Awning = True Then
                    fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Yes", "431", "-", "-", PriceBookID)
                End If

            End If
        End If

        Return fClassPrice
    End Function

#End Region


#Region " FIXED SASH PRICE "

    ''' <summary>
    ''' Prices the fixed sash from two answers. The "Both Sash Stationary" row takes precedence over
    ''' the "Fixed Sash" row.
    ''' </summary>
    Private Function FixedSashPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fClassPrice As Single = 0.0
        Dim PriceBookID As Integer

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        Dim CurrentBackEndValue_FixedSash As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Fixed Sash")
        Dim CurrentBackEndValue_BothSashStationary As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Both Sash Stationary")


        ' This lookup runs for any Fixed Sash answer, including "No" or empty, under attribute 86.
        ' Whatever price that key carries in the table is used.
        fClassPrice = DataLayer.DataAccess.LookupPricingAttr(CurrentBackEndValue_FixedSash, "86", "-", "-", PriceBookID)

        ' When both sash are stationary the first result is discarded, and attribute 86 is looked
        ' up again with "Yes" as the key.
        If CurrentBackEndValue_BothSashStationary = "Yes" Then
            fClassPrice = DataLayer.DataAccess.LookupPricingAttr(CurrentBackEndValue_BothSashStationary, "86", "-", "-", PriceBookID)
        End If

        Return fClassPrice
    End Function
#End Region

#Region " BALANCED COVER PRICE "

    ''' <summary>
    ''' Prices the balance cover from the Species-Finish-Color answers under attribute 429, keyed by
    ''' the chosen cover answer.
    ''' </summary>
    Private Function BalanceCoverPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fClassPrice As Single = 0.0
        Dim PriceBookID As Integer

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        Dim CurrentBackEndValue_BalancedCover As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Balance Cover")
        Dim CurrentBackEndValue_InteriorFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish")

        ' The two accepted cover answers are priced only when the interior finish is not "Interior
        ' Laminate". With a laminate interior the cover adds nothing, even when selected.
        If (CurrentBackEndValue_BalancedCover = "Yes" Or CurrentBackEndValue_BalancedCover = "Balance Cover with Rail Filler") And (CurrentBackEndValue_InteriorFinish <> "Interior Laminate") Then
            fClassPrice = DataLayer.DataAccess.LookupPricingAttr(CurrentBackEndValue_BalancedCover, "429", "-", "-", PriceBookID)
        End If

        Return fClassPrice
    End Function

#End Region

#Region " PASS THRU OPTION PRICE "

    ''' <summary>
    ''' Prices the pass-through option as the attribute 430 "Yes" row, but only for an exact "Yes"
    ''' answer.
    ''' </summary>
    Private Function PassThruPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fClassPrice As Single = 0.0
        Dim PriceBookID As Integer

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        Dim CurrentBackEndValue_PassThru As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Pass Thru Option")

        If CurrentBackEndValue_PassThru = "Yes" Then
            fClassPrice = DataLayer.DataAccess.LookupPricingAttr("Yes", "430", "-", "-", PriceBookID)
        End If

        Return fClassPrice
    End Function

#End Region

#Region " DISPLAY UNIT ADD-ON "

    ''' <summary>
    ''' Returns the "Display Unit Add-on" amount entered under the Display group as is. Nothing is
    ''' converted or looked up in the pricing table.
    ''' </summary>
    Private Function DisplayUnitAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim sVGName As String = "Display"
        Dim sOptionName As String

        sOptionName = "Display Unit Add-on"
        fClassPrice = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM GLASS SPACER ADD-ON "

    ''' <summary>
    ''' Adds the custom glass spacer list add-on and its shipping/setup add-on, both read from the
    ''' Glass group of the sub-unit passed in.
    ''' </summary>
    Private Function CustomGlassSpacerAddon(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomGlassSpacerListPriceAddon As Single
        Dim fCustomGlassSpacerShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Glass"
        Dim sOptionName As String

        sOptionName = "Custom Glass Spacer List Add-on"
        fCustomGlassSpacerListPriceAddon = ReturnWindowAddonPrice(oGlassSU, sVGName, sOptionName)
        fCustomGlassSpacerShippingSetupListPriceAddon = ReturnWindowAddonPrice(oGlassSU, sVGName, "Custom Glass Spacer Shipping/Setup List Add-on")

        ' Returning Nothing from a Single function yields 0. This is the same value the sum below
        ' would give when both amounts are 0.
        If fCustomGlassSpacerListPriceAddon = 0 And fCustomGlassSpacerShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomGlassSpacerListPriceAddon + fCustomGlassSpacerShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " SHIP GLASS LOOSE ADD-ON "

    ''' <summary>
    ''' Returns the "Ship Glass Loose List Add-on" amount from the Glass group, or 0 when none was
    ''' entered.
    ''' </summary>
    Private Function ShipGlassLooseAddon(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim fClassPrice As Single
        Dim fShipGlassLooseAddon As Single
        Dim sVGName As String = "Glass"
        Dim sOptionName As String

        sOptionName = "Ship Glass Loose List Add-on"
        fShipGlassLooseAddon = ReturnWindowAddonPrice(oGlassSU, sVGName, sOptionName)

        If fShipGlassLooseAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fShipGlassLooseAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM GLAZING BEAD ADD-ON "

    ''' <summary>
    ''' Sums the custom glazing bead list and shipping/setup add-ons from the Glass group, returning
    ''' 0 when both are 0.
    ''' </summary>
    Private Function CustomGlazingBeadAddon(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomGlazingBeadListPriceAddon As Single
        Dim fCustomGlazingBeadShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Glass"
        Dim sOptionName As String

        sOptionName = "Custom Glazing Bead List Add-on"
        fCustomGlazingBeadListPriceAddon = ReturnWindowAddonPrice(oGlassSU, sVGName, sOptionName)
        fCustomGlazingBeadShippingSetupListPriceAddon = ReturnWindowAddonPrice(oGlassSU, sVGName, "Custom Glazing Bead Shipping/Setup List Add-on")

        If fCustomGlazingBeadListPriceAddon = 0 And fCustomGlazingBeadShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomGlazingBeadListPriceAddon + fCustomGlazingBeadShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM GLASS TYPE ADD-ON "

    ''' <summary>
    ''' Prices a custom glass type. A quoted glass cost is turned into a list price and added to a
    ''' converted shipping/setup cost. Non-vinyl units multiply the quoted cost by a tiered table
    ''' factor. Vinyl units divide it by 0.5 and then by 0.45.
    ''' </summary>
    Private Function CustomGlassTypeAddon(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim fClassPrice As Single
        Dim sVGName As String = ""
        Dim sOptionName As String = ""
        Dim bIsVinyl As Boolean
        Dim bIsSubUnitIncludedGlass As Boolean
        Dim fCustomGlassTypeQuotedCost As Single
        Dim fCustomGlassTypeListPriceAddon As Single
        Dim fCustomGlassTypeQuotedShippingSetupCost As Single
        Dim sCustomGlassType As String
        Dim oGrilleApp As AGrilleApp
        Dim oWindow As Window
        Dim iPriceBookID As Integer
        Dim PercentOfQuoted As String
        Dim fCustomGlassPrice As Single
        Dim PriceFactor As String = ""

        'find the price book id
        sVGName = ""
        sOptionName = ""
        sVGName = "Glass"
        sOptionName = "Custom Glass Type Quoted Cost"

        ' Climbing to the top-level window means the price book and the vinyl check come from the
        ' whole unit, while the add-on amounts and the glass type are still read from the
        ' sub-unit.
        oWindow = oGlassSU
        While (oWindow.ParentWindow IsNot Nothing)
            oWindow = oWindow.ParentWindow
        End While

        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        oGrilleApp = oGlassSU.Grilleapp

        bIsVinyl = CC_IsVinyl(oWindow)

        ' The list add-on read here only feeds the zero check below. Both material branches later
        ' overwrite it with a value computed from the quoted cost.
        fCustomGlassTypeQuotedCost = ReturnWindowAddonPrice(oGlassSU, sVGName, sOptionName)
        fCustomGlassTypeListPriceAddon = ReturnWindowAddonPrice(oGlassSU, sVGName, "Custom Glass Type List Add-on")
        fCustomGlassTypeQuotedShippingSetupCost = ReturnWindowAddonPrice(oGlassSU, sVGName, "Custom Glass Type Quoted Shipping/Setup Cost")

        sCustomGlassType = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Glass Type")

        Dim strGrilleMatl As String = ""

        If oWindow.Grilleapp.GAI = 0 Then
            strGrilleMatl = "None"
        ElseIf oWindow.Grilleapp.GAI = 5 Then
            strGrilleMatl = "Wood Removable Grille"
        ElseIf oWindow.Grilleapp.GAI = 15 Then
            strGrilleMatl = "PDL"
        ElseIf oWindow.Grilleapp.GAI = 10 Then
            strGrilleMatl = "GIA"
        ElseIf oWindow.Grilleapp.GAI = 20 Then
            strGrilleMatl = "TDL"
        End If

        ' Exit Function returns the function's default 0. When the glass type is not exactly
        ' "Custom", no cost is considered.
        If sCustomGlassType <> "Custom" Then Exit Function

        ' All three entered amounts must be 0 for an early exit. A single nonzero amount is enough
        ' to continue.
        If fCustomGlassTypeQuotedCost = 0 And fCustomGlassTypeQuotedShippingSetupCost = 0 And fCustomGlassTypeListPriceAddon = 0 Then Exit Function

        'check if glass is included
        bIsSubUnitIncludedGlass = CC_IsSubUnitIncludedGlass(oGlassSU)

        ' When the sub-unit's glass is not included, the result is 0 regardless of any quoted
        ' amounts.
        If bIsSubUnitIncludedGlass = False Then Return 0.0

        ' The quoted cost selects the tier key for attribute 501. For example, 8 gives "9.99", 30
        ' gives "49.99" and 75 gives "99999.99". The factor returned for that tier multiplies the
        ' cost.
        If bIsVinyl = False Then
            If fCustomGlassTypeQuotedCost < 10.0 Then
                PercentOfQuoted = "9.99"
            ElseIf fCustomGlassTypeQuotedCost < 50.0 Then
                PercentOfQuoted = "49.99"
            ElseIf fCustomGlassTypeQuotedCost >= 50.0 Then
                PercentOfQuoted = "99999.99"
            End If
            fCustomGlassPrice = DataLayer.DataAccess.LookupPricingAttr(PercentOfQuoted, "501", "-", "-", iPriceBookID)
            ' Here the non-vinyl product is not rounded, unlike the matching step in
            ' MilenixQuotedCost.
            fCustomGlassTypeListPriceAddon = fCustomGlassTypeQuotedCost * fCustomGlassPrice
        ElseIf bIsVinyl = True Then
            ' Dividing by 0.5 then 0.45 scales by about 4.44. A quoted cost of 45 becomes 90 and
            ' then 200 before MathHelpers.Round.
            fCustomGlassTypeListPriceAddon = CType(MathHelpers.Round(fCustomGlassTypeQuotedCost / 0.5 / 0.45, 1, 2), Single)
        End If

        ' Shipping/setup is divided by 0.48 for non-vinyl units (24 becomes 50) and by 0.45 for
        ' vinyl units (9 becomes 20), rounded, then added to the list price computed above.
        If bIsVinyl = False Then
            fClassPrice = fCustomGlassTypeListPriceAddon + CType(MathHelpers.Round(fCustomGlassTypeQuotedShippingSetupCost / 0.48, 1, 2), Single)
        ElseIf bIsVinyl Then
            fClassPrice = fCustomGlassTypeListPriceAddon + CType(MathHelpers.Round(fCustomGlassTypeQuotedShippingSetupCost / 0.45, 1, 2), Single)
        End If

invalidvalues:

        Return fClassPrice

    End Function

#End Region

#Region " MILENIX QUOTED COST "

    ''' <summary>
    ''' Prices quoted special glass in the same way as CustomGlassTypeAddon, with one difference.
    ''' The entered "Milenix Quoted List" amount is added on top of the converted quoted cost
    ''' instead of being replaced by it.
    ''' </summary>
    Private Function MilenixQuotedCost(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim fClassPrice As Single
        Dim sVGName As String = ""
        Dim sOptionName As String = ""
        Dim bIsVinyl As Boolean
        Dim bIsSubUnitIncludedGlass As Boolean
        Dim fMilenixQuotedCost As Single
        Dim fMilenixQuotedListPriceAddon As Single
        Dim fMilenixQuotedShippingCratingSetupCost As Single
        Dim strGlassType As String
        Dim strGlassPatt As String
        Dim oGrilleApp As AGrilleApp
        Dim oWindow As Window
        Dim iPriceBookID As Integer
        Dim PercentOfQuoted As String
        Dim fMilenixGlassPrice As Single
        Dim PriceFactor As String = ""

        'find the price book id
        sVGName = ""
        sOptionName = ""
        sVGName = "Glass"
        sOptionName = "Milenix Quoted Cost"

        ' As in CustomGlassTypeAddon, the price book and vinyl check come from the top-level
        ' window, and the amounts, pattern and type come from the glass sub-unit.
        oWindow = oGlassSU
        While (oWindow.ParentWindow IsNot Nothing)
            oWindow = oWindow.ParentWindow
        End While

        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        bIsVinyl = CC_IsVinyl(oWindow)

        fMilenixQuotedCost = ReturnWindowAddonPrice(oGlassSU, sVGName, sOptionName)
        fMilenixQuotedListPriceAddon = ReturnWindowAddonPrice(oGlassSU, sVGName, "Milenix Quoted List")
        fMilenixQuotedShippingCratingSetupCost = ReturnWindowAddonPrice(oGlassSU, sVGName, "Milenix Quoted Shipping/Crating/Setup Cost")
        strGlassPatt = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Glass Pattern")
        strGlassType = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Glass Type")

        ' The method exits with 0 only when the pattern is not "Custom" and the type is not "Art".
        ' Either answer alone is enough to price the glass.
        If strGlassPatt <> "Custom" And strGlassType <> "Art" Then Exit Function

        If fMilenixQuotedCost = 0 And fMilenixQuotedShippingCratingSetupCost = 0 And fMilenixQuotedListPriceAddon = 0 Then Exit Function

        'check if glass is included
        bIsSubUnitIncludedGlass = CC_IsSubUnitIncludedGlass(oGlassSU)

        ' Glass that the sub-unit does not include costs nothing, whatever was quoted.
        If bIsSubUnitIncludedGlass = False Then Return 0.0

        'Issue 5773 added code for grille application for divided lites 
        If GetGrilleAppBackEndValue(oWindow) = "True Divided Lites" Then
            ' When the top window's grille application answer is "True Divided Lites", the quoted
            ' cost and shipping are zeroed. Only the entered list amount survives into the total,
            ' and the tier below then resolves to "9.99" against a cost of 0.
            fMilenixQuotedCost = 0
            fMilenixQuotedShippingCratingSetupCost = 0
        End If

        ' The tier boundaries and the attribute 501 lookup are the same as in
        ' CustomGlassTypeAddon. A cost of 49.99 still uses the "49.99" tier, and 50 moves to the
        ' top tier.
        If bIsVinyl = False Then
            If fMilenixQuotedCost < 10.0 Then
                PercentOfQuoted = "9.99"
            ElseIf fMilenixQuotedCost < 50.0 Then
                PercentOfQuoted = "49.99"
            ElseIf fMilenixQuotedCost >= 50.0 Then
                PercentOfQuoted = "99999.99"
            End If
            fMilenixGlassPrice = DataLayer.DataAccess.LookupPricingAttr(PercentOfQuoted, "501", "-", "-", iPriceBookID)
            ' The product is rounded before the list and shipping parts are added. For example, a
            ' cost of 20 with factor 2.5 gives 50.
            fClassPrice = MathHelpers.Round(fMilenixQuotedCost * fMilenixGlassPrice, 1, 2)
        ElseIf bIsVinyl = True Then
            fClassPrice = CType(MathHelpers.Round(fMilenixQuotedCost / 0.5 / 0.45, 1, 2), Single)
        End If

        ' The total is the converted cost plus the entered list amount plus the rounded, converted
        ' shipping. For example, non-vinyl 50 + 10 + 48/0.48 gives 50 + 10 + 100 = 160.
        If bIsVinyl = False Then
            fClassPrice = fClassPrice + fMilenixQuotedListPriceAddon + CType(MathHelpers.Round(fMilenixQuotedShippingCratingSetupCost / 0.48, 1, 2), Single)
        ElseIf bIsVinyl Then
            fClassPrice = fClassPrice + fMilenixQuotedListPriceAddon + CType(MathHelpers.Round(fMilenixQuotedShippingCratingSetupCost / 0.45, 1, 2), Single)
        End If

invalidvalues:

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM SILL ADD-ON "

    ''' <summary>
    ''' Returns the custom species wood sill add-on from the Casing-Jambs-Trim group. It reads
    ''' through ReturnWrappingAddonPrice rather than the window add-on reader.
    ''' </summary>
    Private Function CustomSillAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomSillListPriceAddon As Single
        Dim sVGName As String = "Casing-Jambs-Trim"
        Dim sOptionName As String

        sOptionName = "Custom Species Wood Sill List Add-on"
        fCustomSillListPriceAddon = ReturnWrappingAddonPrice(oWindow, sVGName, sOptionName)

        If fCustomSillListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomSillListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM EXTERIOR CASING ADD-ON "

    ''' <summary>
    ''' Returns the custom exterior casing list add-on from the Casing-Jambs-Trim wrapping options,
    ''' giving 0 when nothing is entered.
    ''' </summary>
    Private Function CustomExteriorCasingAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomExteriorCasingListPriceAddon As Single
        Dim sVGName As String = "Casing-Jambs-Trim"
        Dim sOptionName As String

        sOptionName = "Custom Exterior Casing List Add-on"
        fCustomExteriorCasingListPriceAddon = ReturnWrappingAddonPrice(oWindow, sVGName, sOptionName)

        If fCustomExteriorCasingListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomExteriorCasingListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM BACK BAND ADD-ON "

    ''' <summary>
    ''' Returns the custom back band list add-on from the Casing-Jambs-Trim wrapping options, giving
    ''' 0 when nothing is entered.
    ''' </summary>
    Private Function CustomBackBandAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomBackBandListPriceAddon As Single
        Dim sVGName As String = "Casing-Jambs-Trim"
        Dim sOptionName As String

        sOptionName = "Custom Back Band List Add-on"
        fCustomBackBandListPriceAddon = ReturnWrappingAddonPrice(oWindow, sVGName, "Custom Back Band List Add-on")

        If fCustomBackBandListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomBackBandListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM SILL NOSING ADD-ON "

    ''' <summary>
    ''' Returns the custom sill nosing list add-on from the Casing-Jambs-Trim wrapping options,
    ''' giving 0 when nothing is entered.
    ''' </summary>
    Private Function CustomSillNosingAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomSillNosingListPriceAddon As Single
        Dim sVGName As String = "Casing-Jambs-Trim"
        Dim sOptionName As String

        sOptionName = "Custom Sill Nosing List Add-on"
        fCustomSillNosingListPriceAddon = ReturnWrappingAddonPrice(oWindow, sVGName, sOptionName)

        If fCustomSillNosingListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomSillNosingListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM INTERIOR CASING ADD-ON "

    ''' <summary>
    ''' Sums the custom interior casing list and shipping/setup add-ons, both read through
    ''' ReturnWrappingAddonPrice. Unlike the other trim add-ons, this one has a separate shipping
    ''' part.
    ''' </summary>
    Private Function CustomInteriorCasingAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomInteriorCasingListPriceAddon As Single
        Dim fCustomInteriorCasingShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Casing-Jambs-Trim"
        Dim sOptionName As String

        sOptionName = "Custom Interior Casing List Add-on"
        fCustomInteriorCasingListPriceAddon = ReturnWrappingAddonPrice(oWindow, sVGName, sOptionName)
        fCustomInteriorCasingShippingSetupListPriceAddon = ReturnWrappingAddonPrice(oWindow, sVGName, "Custom Interior Casing Shipping/Setup List Add-on")

        If fCustomInteriorCasingListPriceAddon = 0 And fCustomInteriorCasingShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomInteriorCasingListPriceAddon + fCustomInteriorCasingShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM GRID PATTERN ADD-ON "

    ''' <summary>
    ''' Returns the special grid pattern amount read from the glass object's option group, but only
    ''' when the first glass's "Grille Division Type" answer is "Custom".
    ''' </summary>
    Private Function CustomGridPatternAddon(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomGridPatternPriceAddon As Single
        Dim sOptionGroupName As String = "Additional Special Grid Pattern List"

        fCustomGridPatternPriceAddon = ReturnGlassObjectAddonPrice(oGlassSU, sOptionGroupName)

        ' A zero amount returns 0 straight away. This also skips indexing glass(0), so the
        ' question check below only runs when there is an amount.
        If fCustomGridPatternPriceAddon = 0 Then
            Return nothing
        ElseIf oGlassSU.glass(0).Questions("Grille Division Type") IsNot Nothing AndAlso oGlassSU.glass(0).Questions("Grille Division Type").CurrentAnswerBackendName = "Custom" Then
            fClassPrice = fCustomGridPatternPriceAddon
        End If

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM SPECIES ADD-ON "

    ''' <summary>
    ''' Sums the custom species list and shipping/setup add-ons from the Species-Finish-Color group,
    ''' returning 0 when both are 0.
    ''' </summary>
    Private Function CustomSpeciesAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomSpeciesListPriceAddon As Single
        Dim fCustomSpeciesShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Species-Finish-Color"
        Dim sOptionName As String

        sOptionName = "Custom Species List Add-on"
        fCustomSpeciesListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)
        fCustomSpeciesShippingSetupListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, "Custom Species Shipping/Setup List Add-on")

        If fCustomSpeciesListPriceAddon = 0 And fCustomSpeciesShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomSpeciesListPriceAddon + fCustomSpeciesShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " SIZE LIMITATION ADD-ON "

    ''' <summary>
    ''' Returns the size limitation list add-on entered under the "Internal Use" group, or 0 when it
    ''' is 0.
    ''' </summary>
    Private Function SizeLimitationAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fSizeLimitationListPriceAddon As Single
        Dim sVGName As String = "Internal Use"
        Dim sOptionName As String

        sOptionName = "Size Limitation List Add-on"
        fSizeLimitationListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)

        If fSizeLimitationListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fSizeLimitationListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM UNIT ADD-ON "

    ''' <summary>
    ''' Sums the custom unit list and shipping/setup add-ons from the "Internal Use" group,
    ''' returning 0 when both are 0.
    ''' </summary>
    Private Function CustomUnitAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomUnitListPriceAddon As Single
        Dim fCustomUnitShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Internal Use"
        Dim sOptionName As String

        sOptionName = "Custom Unit List Add-on"
        fCustomUnitListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)
        fCustomUnitShippingSetupListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, "Custom Unit Shipping/Setup List Add-on")

        If fCustomUnitListPriceAddon = 0 And fCustomUnitShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomUnitListPriceAddon + fCustomUnitShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " COPPER UNIT ADD-ON "

    ''' <summary>
    ''' Sums the copper unit list and shipping/setup add-ons from the "Internal Use" group,
    ''' returning 0 when both are 0.
    ''' </summary>
    Private Function CopperUnitAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCopperUnitListPriceAddon As Single
        Dim fCopperUnitShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Internal Use"
        Dim sOptionName As String

        sOptionName = "Copper Unit List Add-on"
        fCopperUnitListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)
        fCopperUnitShippingSetupListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, "Copper Unit Shipping/Setup List Add-on")

        If fCopperUnitListPriceAddon = 0 And fCopperUnitShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCopperUnitListPriceAddon + fCopperUnitShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM UNIT COLOR ADD-ON "

    ''' <summary>
    ''' Sums the custom unit color list and shipping/setup add-ons from the Species-Finish-Color
    ''' group, returning 0 when both are 0.
    ''' </summary>
    Private Function CustomUnitColorAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomUnitColorListPriceAddon As Single
        Dim fCustomUnitColorShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Species-Finish-Color"
        Dim sOptionName As String

        sOptionName = "Custom Unit Color List Add-on"
        fCustomUnitColorListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)
        fCustomUnitColorShippingSetupListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, "Custom Unit Color Shipping/Setup List Add-on")

        If fCustomUnitColorListPriceAddon = 0 And fCustomUnitColorShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomUnitColorListPriceAddon + fCustomUnitColorShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM EXTERIOR COLOR ADD-ON "

    ''' <summary>
    ''' Sums the custom exterior color list and shipping/setup add-ons from the Species-Finish-Color
    ''' group, returning 0 when both are 0.
    ''' </summary>
    Private Function CustomExteriorColorAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomExteriorColorListPriceAddon As Single
        Dim fCustomExteriorColorShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Species-Finish-Color"
        Dim sOptionName As String

        sOptionName = "Custom Exterior Color List Add-on"
        fCustomExteriorColorListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)
        fCustomExteriorColorShippingSetupListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, "Custom Exterior Color Shipping/Setup List Add-on")

        If fCustomExteriorColorListPriceAddon = 0 And fCustomExteriorColorShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomExteriorColorListPriceAddon + fCustomExteriorColorShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM INTERIOR COLOR ADD-ON "

    ''' <summary>
    ''' Sums the custom interior color list and shipping/setup add-ons from the Species-Finish-Color
    ''' group, returning 0 when both are 0.
    ''' </summary>
    Private Function CustomInteriorColorAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomInteriorColorListPriceAddon As Single
        Dim fCustomInteriorColorShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Species-Finish-Color"
        Dim sOptionName As String

        sOptionName = "Custom Interior Color List Add-on"
        fCustomInteriorColorListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)
        fCustomInteriorColorShippingSetupListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, "Custom Interior Color Shipping/Setup List Add-on")

        If fCustomInteriorColorListPriceAddon = 0 And fCustomInteriorColorShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomInteriorColorListPriceAddon + fCustomInteriorColorShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM SCREEN COLOR ADD-ON "

    ''' <summary>
    ''' Sums the custom screen color list and shipping/setup add-ons from the Species-Finish-Color
    ''' group, returning 0 when both are 0.
    ''' </summary>
    Private Function CustomScreenColorAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomScreenColorListPriceAddon As Single
        Dim fCustomScreenColorShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Species-Finish-Color"
        Dim sOptionName As String

        sOptionName = "Custom Screen Color List Add-on"
        fCustomScreenColorListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)
        fCustomScreenColorShippingSetupListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, "Custom Screen Color Shipping/Setup List Add-on")

        If fCustomScreenColorListPriceAddon = 0 And fCustomScreenColorShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomScreenColorListPriceAddon + fCustomScreenColorShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

#Region " CUSTOM GIA BAR COLOR ADD-ON "

    ''' <summary>
    ''' Sums the custom GIA bar color list and shipping/setup add-ons from the Species-Finish-Color
    ''' group, returning 0 when both are 0.
    ''' </summary>
    Private Function CustomGIABarColorAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim fClassPrice As Single
        Dim fCustomGIABarColorListPriceAddon As Single
        Dim fCustomGIABarColorShippingSetupListPriceAddon As Single
        Dim sVGName As String = "Species-Finish-Color"
        Dim sOptionName As String

        sOptionName = "Custom GIA Bar Color List Add-on"
        fCustomGIABarColorListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, sOptionName)
        fCustomGIABarColorShippingSetupListPriceAddon = ReturnWindowAddonPrice(oWindow, sVGName, "Custom GIA Bar Color Shipping/Setup List Add-on")

        If fCustomGIABarColorListPriceAddon = 0 And fCustomGIABarColorShippingSetupListPriceAddon = 0 Then
            Return nothing
        End If

        fClassPrice = fCustomGIABarColorListPriceAddon + fCustomGIABarColorShippingSetupListPriceAddon

        Return fClassPrice

    End Function

#End Region

End Class

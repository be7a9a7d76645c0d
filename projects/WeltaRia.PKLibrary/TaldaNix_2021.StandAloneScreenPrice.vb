' Computes list prices for stand-alone window component parts: screens, panel inserts, and custom
' wood insert and bead add-ons. Each pricing function reads the window's current question answers
' through CSSharedFunctions and derives area in square feet and perimeter in lineal feet from the
' window's width and height. It then combines price-book rates from DataAccess by adding,
' multiplying and rounding up. The price book ID is fetched first because every DataAccess lookup
' here passes it. StandAloneScreenPrice builds three figures in one pass and returns whichever one
' strReturn names.
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports WeltaRia
Imports WeltaRia.PK0_ExtendedData
Imports WeltaRia.Data
Imports TormeVex
Imports TormeVex.GeneralMath
Imports System.Collections.Generic
Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "New Pricing Code for Import 12/29/2005"
    ''' <summary>
    ''' Returns one of three figures chosen by strReturn: "Screen Price", "Anodized Screen Price" or
    ''' "Ultra Screen Price". Any other string reaches the final Return of Price, which the method
    ''' leaves at its default of 0.
    ''' </summary>
    Private Function StandAloneScreenPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single
        'need to know what unit part we are pricing
        Dim f1Screen As Boolean
        Dim isGothic As Boolean
        Dim f_isFoldingDoorOrWindow As Boolean
        Dim isRadiusHead As Boolean
        Dim ScreenPrice As Single = 0.0
        Dim RadiusPrice As Single = 0.0
        Dim AnoScreenPrice As Single = 0
        Dim PricingCode As Data.PricingReturnCodes
        Dim Price As Single
        Dim ScreenSqFt As Single
        Dim ScreenSegments As Single
        Dim ScreenPerimeter As Single
        Dim ComponentSeries As String
        Dim strSULeftandRight As Boolean
        Dim strSULeft As Boolean
        Dim strSURight As Boolean
        Dim strScreenSeries As String
        Dim strAraeScreenPanel As String
        Dim strScreenColor As String
        Dim f_IsVinyl As Boolean
        Dim F_isOversized As Boolean
        Dim UltraScreenPrice As Single = 0.0
        Dim WrapScreenPrice As Single = 0.0

        Dim UltraScreen As String = "Yes"
        Dim i_PriceBook As Integer

        Dim ComponentPartsComponentProducts As String
        Dim UltraScreenFromQuestion As String
        Dim NominalSize As String
        Dim ScreenColor As String

        'choose pricebook
        i_PriceBook = GetPriceBookID(oWindow.LibraryObject)
        'Form and unit - window type
        ComponentPartsComponentProducts = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
        UltraScreenFromQuestion = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Ultra Screen", True)
        NominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
        ScreenColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True)


        ComponentSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True)
        strScreenSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Species", True)

        strScreenColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Finish", True)

        strAraeScreenPanel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "#144 Screen", True)
        strSULeftandRight = CSSharedFunctions.CC_IsSULeftandRight(oWindow)
        strSULeft = CSSharedFunctions.CC_IsSULeft(oWindow)
        strSURight = CSSharedFunctions.CC_IsSURight(oWindow)
        f1Screen = CSSharedFunctions.CC_IsAnodizedScreen(oWindow)
        f_IsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        isGothic = CSSharedFunctions.CC_IsGothic(oWindow)

        f_isFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
        isRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        F_isOversized = CSSharedFunctions.CC_IsOversized(oWindow)

        ' Treats Width and Height as inches. For a 36 x 60 unit the area is 2160 / 144 = 15 sq ft
        ' and the perimeter is (36 + 60) * 2 / 12 = 16 lineal ft.
        ScreenSqFt = (oWindow.Width * oWindow.Height) / 144.0
        ScreenSegments = 2
        ScreenPerimeter = (oWindow.Width + oWindow.Height) * 2.0 / 12.0

        ' On the new-screen path, only the screen price comes from the "ReturnNewScreenPrice"
        ' custom value, and the rest of the method is skipped. The anodized and ultra figures keep
        ' their initial 0.
        If CSSharedFunctions.CC_RunNewScreen(oWindow) = True Then
            Select Case strReturn 'Screen Price, Anodized Screen Price, Ultra Screen Price
                Case "Screen Price"

                    ScreenPrice = CSSharedFunctions.CustomValue("ReturnNewScreenPrice", oCommon, oWindow)

                    Return ScreenPrice
                Case "Anodized Screen Price"
                    Return AnoScreenPrice
                Case "Ultra Screen Price"
                    Return UltraScreenPrice
            End Select
        Else

            ' Only the first matching product branch runs. Names matched with Contains catch any
            ' product containing that text, while names matched with = must match exactly. Every
            ' branch except the sliding-door one takes its base price from the
            ' "ReturnScreenPriceByFormula" custom value.
            If (ComponentPartsComponentProducts.Contains("Crank Out") Or ComponentPartsComponentProducts = "French Casement Screen" Or ComponentPartsComponentProducts = "Inswing Casement Screen" Or ComponentPartsComponentProducts = "Inswing French Casement Screen") And ComponentPartsComponentProducts.Contains("Swinging") = False Then
                ScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
            ElseIf ComponentPartsComponentProducts.Contains("Crank Out Swinging") Then
                ScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
            ElseIf ComponentPartsComponentProducts.Contains("Push Out") Then
                ScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)

                'Double Hung
            ElseIf ComponentPartsComponentProducts.Contains("Double Hung") Or ComponentPartsComponentProducts.Contains("Single Hung") Or ComponentPartsComponentProducts.Contains("Sliding Window") Then
                ScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)

                '  GardenAireScreen  
            ElseIf ComponentPartsComponentProducts = "Sliding Door Sliding Screen" Then


                If ScreenSegments = 2 And (F_isOversized = False) Then
                    ' Looks up a width-by-height price table in the chosen price book, passing
                    ' PricingCode along with the dimensions.
                    ScreenPrice = DataAccess.LookupPricingDim("ScreenPricesGardenAire2wd 2017", "0", oWindow.Width, oWindow.Height, PricingCode, i_PriceBook)
                ElseIf ScreenSegments = 3 And (F_isOversized = False) Then
                    ScreenPrice = DataAccess.LookupPricingDim("ScreenPricesGardenAire3wd 2017", "0", oWindow.Width, oWindow.Height, PricingCode, i_PriceBook)
                ElseIf ScreenSegments = 4 And (F_isOversized = False) Then
                    If strSULeftandRight Then
                        ' A four-segment door with SU on both sides takes the full table price.
                        ' With SU on one side only it takes half, so a table price of 300 gives
                        ' 150. With neither flag, ScreenPrice stays 0.
                        ScreenPrice = DataAccess.LookupPricingDim("ScreenPricesGardenAire4wd 2017", "0", CStr(oWindow.Width), CStr(oWindow.Height), PricingCode, i_PriceBook)
                    ElseIf strSULeft Or strSURight Then
                        ScreenPrice = DataAccess.LookupPricingDim("ScreenPricesGardenAire4wd 2017", "0", CStr(oWindow.Width), CStr(oWindow.Height), PricingCode, i_PriceBook) / 2.0F
                    End If
                Else

                    ' An oversized door is priced as area times a per-sq-ft rate plus a base
                    ' charge, rounded up to a step of 1. For example, 15 sq ft at 4.0 plus a base
                    ' of 25 gives 85.
                    If F_isOversized = True Then
                        ScreenPrice = ScreenSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Sq. Ft. 2017", "0", UltraScreen, "", i_PriceBook)
                        ScreenPrice = ScreenPrice + DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Base 2017", "0", UltraScreen, "", i_PriceBook)
                        ScreenPrice = Round(ScreenPrice, 1.0F, RoundDirection.Up)

                    End If
                End If

                ' Only the uplift is kept: price times multiplier, minus price. A price of 85 with
                ' a 1.2 multiplier gives 102 - 85 = 17, then rounded up to 0.1.
                If UltraScreenFromQuestion = "Yes" And F_isOversized = True Then
                    UltraScreenPrice = ((ScreenPrice * DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Mult. 2017", "0", UltraScreen, "", i_PriceBook))) - ScreenPrice
                    UltraScreenPrice = Round(UltraScreenPrice, 0.1, RoundDirection.Up)
                End If

                ' A "Yes" for "#144 Screen" replaces any ultra uplift computed just above with a
                ' direct lookup.
                If strAraeScreenPanel = "Yes" Then
                    UltraScreenPrice = DataAccess.LookupPricingAttr(UltraScreen, "277", "-", "-", i_PriceBook)
                End If

            End If


            ' The If blocks from here on run regardless of the chain above, in order. Each later
            ' block can overwrite or scale the ScreenPrice left by earlier ones, so reordering
            ' them changes results. This product uses the oversized GardenAire formula whether or
            ' not the unit is flagged oversized.
            If ComponentPartsComponentProducts = "Exterior Door Sliding Screen" Then

                ScreenPrice = ScreenSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Sq. Ft. 2017", "0", UltraScreen, "", i_PriceBook)
                ScreenPrice = ScreenPrice + DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Base 2017", "0", UltraScreen, "", i_PriceBook)
                ScreenPrice = Round(ScreenPrice, 1.0F, RoundDirection.Up)
            End If

            If ComponentPartsComponentProducts = "Exterior Door Swinging Screen" Then
                ScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
            End If

            ' Pocket windows are priced by area alone, with no base charge. The result is rounded
            ' up to a step of 1/20, that is 0.05.
            If ComponentPartsComponentProducts = "Pocket Window Full Screen" Then

                ScreenPrice = ScreenSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", UltraScreen, "", i_PriceBook)
                ScreenPrice = Round(ScreenPrice, 1 / 20.0, RoundDirection.Up)

            End If

            ' Area times the tilt-turn rate, rounded up to 0.1. For a plain Tilt Turn Screen in
            ' Teutonic Series, this area price is then replaced by a fixed lookup.
            If ComponentPartsComponentProducts = "Tilt Turn Screen" Or ComponentPartsComponentProducts = "Tilt Turn Retractable Screen" Then

                ScreenPrice = ScreenSqFt * DataAccess.LookupPricingAttr("Screen - Tilt-Turn per Sq. Ft. 2017", "0", UltraScreen, "", i_PriceBook)
                ScreenPrice = Round(ScreenPrice, 1.0 / 10.0, RoundDirection.Up)
                'This may need to change to a Teutonic lookup in Tilt Turn Pricing.
                If ComponentSeries = "Teutonic Series" And ComponentPartsComponentProducts = "Tilt Turn Screen" Then
                    ScreenPrice = DataAccess.LookupPricingAttr("Screen - 4500 Tilt Turn 2014", "0", "Screen", "", i_PriceBook)
                End If

            End If

            ' A fixed lookup keyed on "Retractable Screen" replaces whatever price earlier steps
            ' set.
            If ComponentPartsComponentProducts = "Tilt Slide Door Retractable Screen" Then

                ScreenPrice = DataAccess.LookupPricingAttr("Screen - 4500 Tilt Slide 2014", "0", "Retractable Screen", "", i_PriceBook)
            End If


            ' A folding door or window takes its price from the "ReturnFoldingDoorScreenPrice"
            ' custom value, discarding every price set above.
            If f_isFoldingDoorOrWindow Then
                ScreenPrice = CSSharedFunctions.CustomValue("ReturnFoldingDoorScreenPrice", Nothing, oWindow)
            End If

            ' The radius add is applied before the multiplier, so it is scaled too: (100 + 20) *
            ' 1.1 = 132. For Teutonic Series, the whole result, radius add included, is replaced
            ' by a fixed retractable-screen lookup.
            If ComponentPartsComponentProducts.Contains("Retractable Screen") Then
                If isRadiusHead Then
                    ScreenPrice = ScreenPrice + DataAccess.LookupPricingAttr("Screen - CS-AW Wood Wrap Radius Screen Add 2017", "0", UltraScreen, "", i_PriceBook)
                End If
                Dim ValueToLookup As String = "Retractable Screen"
                ScreenPrice = ScreenPrice * DataAccess.LookupPricingAttr("Screen - Push Out Screen Multiplier 2017", "0", ValueToLookup, "", i_PriceBook)

                If ComponentSeries = "Teutonic Series" Then
                    ScreenPrice = DataAccess.LookupPricingAttr("Screen - 4500 Tilt Turn 2014", "0", "Retractable Screen", "", i_PriceBook)
                End If

            End If

            If ComponentPartsComponentProducts.Contains("Swinging") And ComponentPartsComponentProducts <> "Exterior Door Swinging Screen" Then
                Dim ValueToLookup As String = "Swinging Screen"
                If isRadiusHead Then
                    ScreenPrice = ScreenPrice + DataAccess.LookupPricingAttr("Screen - CS-AW Wood Wrap Radius Screen Add 2017", "0", UltraScreen, "", i_PriceBook)
                End If
                ScreenPrice = ScreenPrice * DataAccess.LookupPricingAttr("Screen - Push Out Screen Multiplier 2017", "0", ValueToLookup, "", i_PriceBook)

            End If


            ' The species is the first name in this order that the product contains. If none
            ' matches, WindowType stays empty and that value is still looked up. The wrap price,
            ' plus any radius add, is added on top of the price built so far.
            If ComponentPartsComponentProducts.Contains("Wrap Screen") Then

                Dim WindowType As String = ""

                If ComponentPartsComponentProducts.Contains("Alder Wrap") Then
                    WindowType = "Alder Wrap Screen"
                ElseIf ComponentPartsComponentProducts.Contains("Mahogany Wrap") Then
                    WindowType = "Mahogany Wrap Screen"
                ElseIf ComponentPartsComponentProducts.Contains("Pine Wrap") Then
                    WindowType = "Pine Wrap Screen"
                ElseIf ComponentPartsComponentProducts.Contains("Oak Wrap") Then
                    WindowType = "Oak Wrap Screen"
                ElseIf ComponentPartsComponentProducts.Contains("Fir Wrap") Then
                    WindowType = "Fir Wrap Screen"
                ElseIf ComponentPartsComponentProducts.Contains("Maple Wrap") Then
                    WindowType = "Maple Wrap Screen"
                End If

                WrapScreenPrice = DataAccess.LookupPricingAttr("", "1784", WindowType, "", i_PriceBook)
                If isRadiusHead Then
                    WrapScreenPrice = WrapScreenPrice + DataAccess.LookupPricingAttr("Screen - CS-AW Wood Wrap Radius Screen Add 2017", "0", UltraScreen, "", i_PriceBook)
                End If
                ScreenPrice = ScreenPrice + WrapScreenPrice
            End If

            If f1Screen Then
                If ComponentPartsComponentProducts = "Sliding Door Sliding Screen" Or ComponentPartsComponentProducts = "Exterior Door Sliding Screen" Then
                    '* Screen - Door Sliding Screen Anodized Add (A) 2017
                    AnoScreenPrice = DataAccess.LookupPricingAttr("Screen - Door Sliding Screen Anodized Add (A) 2017", "0", ScreenColor, "", i_PriceBook)
                ElseIf ComponentPartsComponentProducts = "Exterior Door Swinging Screen" Then
                    '* Screen - Door Swinging Screen Anodized Mult. 2017
                    AnoScreenPrice = ((ScreenPrice * DataAccess.LookupPricingAttr("Screen - Door Swinging Screen Anodized Mult. 2017", "0", UltraScreen, "", i_PriceBook))) - ScreenPrice
                Else
                    AnoScreenPrice = ScreenPrice
                End If
                AnoScreenPrice = Round(AnoScreenPrice, 0.1, RoundDirection.Up)
            End If

            ' Radius or gothic adds apply only to non-vinyl radius-head units. Hung full screens
            ' always qualify. Casements and awnings qualify only in the listed shapes, and
            ' otherwise fall back to the gothic add when the unit is gothic. The exact name
            ' "French Casement Push Out Swinging Screen" passes only through the shape test, since
            ' it contains "Casement", and it takes the add twice.
            If f_IsVinyl = False Then
                If isRadiusHead Then
                    If ComponentPartsComponentProducts.Contains("Double Hung Full Screen") Or ComponentPartsComponentProducts.Contains("Single Hung Full Screen") Or ((ComponentPartsComponentProducts.Contains("Casement") Or ComponentPartsComponentProducts.Contains("Awning")) And (oWindow.Shape = WindowTypes.Hexagon Or oWindow.Shape = WindowTypes.Quarter_Round Or oWindow.Shape = WindowTypes.Gothic_Bottom_Octagon Or oWindow.Shape = WindowTypes.Segmental)) Then
                        RadiusPrice = DataAccess.LookupPricingAttr("Screen - Non-Vinyl Radius Screen Add 2017", "0", UltraScreen, "", i_PriceBook)
                        If ComponentPartsComponentProducts = "French Casement Push Out Swinging Screen" Then
                            RadiusPrice = RadiusPrice * 2
                        End If
                    ElseIf (ComponentPartsComponentProducts.Contains("Casement") Or ComponentPartsComponentProducts.Contains("Awning")) And isGothic Then
                        RadiusPrice = DataAccess.LookupPricingAttr("Screen - Non-Vinyl Gothic Screen Add 2017", "0", UltraScreen, "", i_PriceBook)

                    End If
                End If
            End If

            ' A zero or negative RadiusPrice leaves ScreenPrice unchanged.
            If RadiusPrice > 0 Then
                ScreenPrice = ScreenPrice + RadiusPrice
            End If


            ' All three figures are complete at this point. The caller gets one per call, so
            ' fetching all three repeats every lookup above.
            Select Case strReturn 'Screen Price, Anodized Screen Price, Ultra Screen Price
                Case "Screen Price"
                    Return ScreenPrice
                Case "Anodized Screen Price"
                    Return AnoScreenPrice
                Case "Ultra Screen Price"
                    Return UltraScreenPrice
            End Select
        End If

        Return Price
    End Function


    ''' <summary>
    ''' Returns 0 unless the window is a stand-alone component-parts panel insert. Otherwise it
    ''' returns a metal part plus a wood part, with the sum rounded up to 0.05.
    ''' </summary>
    Private Function StandAlonePanelInsertPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single
        'need to know what unit part we are pricing

        Dim StandAlonePanelInsert As Boolean

        Dim ScreenRadius As Single


        Dim PanelInsertPrice As Single = 0
        Dim YesOrNo As String


        Dim PanelInsertPrice1 As Single
        Dim PanelInsertPrice2 As Single
        Dim PanelInsertMaterialType As String

        Dim i_PriceBook As Integer

        YesOrNo = "Yes"
        'choose pricebook
        i_PriceBook = GetPriceBookID(oWindow.LibraryObject)

        StandAlonePanelInsert = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(oWindow)

        If StandAlonePanelInsert Then

            Dim BaseCode As String
            Dim LinealFTG As Single


            Dim PanelInsertMaterial As String
            Dim MetalPanelInsertProfile As String
            Dim WoodPanelInsertProfile As String
            Dim ExteriorFinishType As String
            Dim ChangeSpecies As String
            Dim InteriorFinishType As String
            Dim PanelSpecies As String

            PanelInsertMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Insert Material", True)
            MetalPanelInsertProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Metal Panel Insert Profile", True)
            WoodPanelInsertProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Wood Panel Insert Profile", True)
            ChangeSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True)
            PanelSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species", True)
            ExteriorFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Finish Type", True)
            InteriorFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish Type", True)

            ' Despite its name, ScreenRadius holds the area in sq ft. LinealFTG holds the
            ' perimeter in lineal ft, with the same inch-based arithmetic as the screen method.
            ScreenRadius = (oWindow.Width * oWindow.Height) / 144.0
            LinealFTG = (oWindow.Width + oWindow.Height) * 2.0 / 12.0
            BaseCode = ""
            If CSSharedFunctions.CC_IsOtherShape(oWindow) = False Then
                Select Case oWindow.Shape
                    Case WindowTypes.Oval_Ellipse
                        BaseCode = "OV"
                    Case WindowTypes.Eyebrow_Radius, WindowTypes.Eyebrow_Ellipse, WindowTypes.Eyebrow_Octagon, WindowTypes.Eyebrow_Half_Circle
                        BaseCode = "EH"
                    Case WindowTypes.Trapezoid, WindowTypes.Octagon_Trapazoid
                        BaseCode = "GT"
                    Case WindowTypes.Fanlight_Circle_Top
                        BaseCode = "FC"
                    Case WindowTypes.Half_Circle, WindowTypes.Octagon
                        BaseCode = "HC"
                    Case WindowTypes.Quarter_Round, WindowTypes.Hexagon
                        BaseCode = "QTR"
                    Case WindowTypes.Segmental, WindowTypes.Circle_Top_Octagon, WindowTypes.Gothic_Bottom_Octagon, WindowTypes.Octagon_Bottom_Octagon
                        BaseCode = "SEG"

                    Case Else
                        If CSSharedFunctions.CC_IsGeometric(oWindow) Then
                            BaseCode = "GEO"
                        Else
                            BaseCode = "RECT"
                        End If
                End Select
            End If

            ' The metal part applies only to "Metal Exterior/Wood Interior". It is a base charge,
            ' plus a template charge for a raised profile, plus area times a finish rate for the
            ' two listed finishes only.
            PanelInsertPrice1 = 0
            If PanelInsertMaterial = "Metal Exterior/Wood Interior" Then
                PanelInsertPrice1 = PanelInsertPrice1 + DataAccess.LookupPricingAttr("Metal", "1717", "Base", "-", i_PriceBook)
                If MetalPanelInsertProfile.Contains("Raised") Then
                    PanelInsertPrice1 = PanelInsertPrice1 + DataAccess.LookupPricingAttr("Metal", "1717", "Template", "-", i_PriceBook)
                End If
                If ExteriorFinishType = "Anodized" Or ExteriorFinishType = "Mica 70% Fluoropolymer" Then
                    PanelInsertPrice1 = PanelInsertPrice1 + (ScreenRadius * DataAccess.LookupPricingAttr("Metal", "1717", "Finish", ExteriorFinishType, i_PriceBook))
                End If
            End If
            PanelInsertPrice2 = 0
            ' The wood part applies to both materials. Its profile is "Flat" when the wood profile
            ' contains "Flat", and "Raised" otherwise.
            If PanelInsertMaterial = "Metal Exterior/Wood Interior" Or PanelInsertMaterial = "Wood Exterior/Interior" Then
                PanelInsertMaterialType = "Raised"
                If WoodPanelInsertProfile.Contains("Flat") Then
                    PanelInsertMaterialType = "Flat"
                End If
                PanelInsertPrice2 = PanelInsertPrice2 + (ScreenRadius * DataAccess.LookupPricingAttr("Wood", "1717", "Base", PanelInsertMaterialType, i_PriceBook))
                ' The species multiplier is applied as a fraction added on top and scales only the
                ' area-based wood base. A base of 50 with a multiplier of 0.3 gives 65. It is
                ' skipped when the species is left as pine or is blank.
                If ChangeSpecies <> "Leave All Pine" And PanelSpecies <> "" Then
                    PanelInsertPrice2 = PanelInsertPrice2 + (PanelInsertPrice2 * DataAccess.LookupPricingAttr("Rasied Panel Species Multiplier (MAT45)", "0", PanelSpecies, "", i_PriceBook))
                End If

                If BaseCode <> "" Then
                    PanelInsertPrice2 = PanelInsertPrice2 + DataAccess.LookupPricingAttr("Wood", "1717", "Shape", BaseCode, i_PriceBook)
                End If

                If PanelInsertMaterial = "Wood Exterior/Interior" AndAlso (ExteriorFinishType <> "Unfinished" And ExteriorFinishType <> "") Then
                    PanelInsertPrice2 = PanelInsertPrice2 + (LinealFTG * DataAccess.LookupPricingAttr(ExteriorFinishType, "26", "-", "-", i_PriceBook))
                End If

                If InteriorFinishType <> "Unfinished" And InteriorFinishType <> "" Then
                    PanelInsertPrice2 = PanelInsertPrice2 + (LinealFTG * DataAccess.LookupPricingAttr(InteriorFinishType, "26", "-", "-", i_PriceBook))
                End If

            End If
            ' For example, metal 40.00 plus wood 62.32 gives 102.32, which rounds up to 102.35.
            PanelInsertPrice = PanelInsertPrice1 + PanelInsertPrice2
            PanelInsertPrice = Round(PanelInsertPrice, 0.05, RoundDirection.Up)
        End If

        Return PanelInsertPrice
    End Function

#End Region

    ''' <summary>
    ''' Sums the list add-on and the shipping/setup add-on read from the window's Component Parts
    ''' answers.
    ''' </summary>
    Private Function CustomWoodInsertAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim CustomWoodInsertListPrice As Single
        Dim ShippingPrice As Single
        Dim TotalListPrice As Single

        CustomWoodInsertListPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Component Parts", "Custom Wood Insert List Add-on", False)
        ShippingPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Component Parts", "Custom Wood Insert Shipping/Setup List Add-on", False)

        TotalListPrice = CustomWoodInsertListPrice + ShippingPrice

        Return TotalListPrice
    End Function

    ''' <summary>
    ''' Same pattern as the wood insert add-on, but reading the Custom Insert Bead add-on questions.
    ''' </summary>
    Private Function CustomInsertBeadAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim CustomInsertBeadListPrice As Single
        Dim ShippingPrice As Single
        Dim TotalListPrice As Single

        CustomInsertBeadListPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Component Parts", "Custom Insert Bead List Add-on", False)
        ShippingPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Component Parts", "Custom Insert Bead Shipping/Setup List Add-on", False)

        TotalListPrice = CustomInsertBeadListPrice + ShippingPrice

        Return TotalListPrice
    End Function

End Class

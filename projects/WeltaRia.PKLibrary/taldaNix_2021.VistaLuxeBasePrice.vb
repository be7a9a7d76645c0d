' Computes Vista Luxe selling prices for a glass subunit: a base price for awning, casement and
' direct-set units, and a frame price for XD swinging units. Both functions climb from the subunit
' to the topmost window, take the price book ID, and read configuration answers. They then combine
' attribute lookups (table "611" or "612") and dimension lookups (LookupPricingDim) into a cost.
' That cost is grossed up for SGA, marked up, grossed up again for the dealer discount, given flat
' adders and rounded. The base-price function can replace its result with the shared casement
' price for radius shapes. It can also replace it with a formula price scaled by a multiplier for
' sliding-door and composite units.
#Region "Imports"
Imports System
Imports WeltaRia.Data
Imports WeltaRia
Imports TormeVex
#End Region

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "Vista Luxe"
    ''' <summary>
    ''' Returns the salable base price of oGlassSU. A product type ("DirectSet", "VentAW", "VentCS",
    ''' "StatCS", possibly with a "Geo" suffix) picks the rows in table 611. A product line built
    ''' from the shape decides whether the radius pricing and the shape and curve adders apply. If
    ''' none of the product checks match, the result stays 0 unless the composite path below sets
    ''' it.
    ''' </summary>
    Private Function VistaLuxeBasePrice(ByVal ocommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim iRetCode As PricingReturnCodes
        Dim isCustomSizeUnit As Boolean
        Dim isCasementProduct As Boolean
        Dim isAwning As Boolean
        Dim isDirectSet As Boolean
        Dim isSWDoorTransom As Boolean
        Dim isLooseFrame As Boolean
        Dim isLooseScreen As Boolean
        Dim isSegmentWithLegs As Boolean
        Dim isSegmentNoLegs As Boolean
        Dim isQuarterEyebrowLegs As Boolean
        Dim isQuarterEyebrowNoLegs As Boolean
        Dim isVistaLuxeProduct As Boolean
        Dim PriceBookID As Integer
        Dim WindowToUse As Window
        Dim VistaLuxeBaseC As Single = 0
        Dim VistaLuxeCProductAddon As Single = 0
        Dim VistaLuxeCProduct As Single = 0
        Dim VistaLuxeBaseC1Test As Single = 0
        Dim VistaLuxeBaseC1 As Single = 0
        Dim VistaLuxeBaseCFinal As Single = 0
        Dim VistaLuxeDiscount As Single = 0
        Dim VistaLuxeScreen As Single = 0
        Dim VistaLuxeScreenSGA As Single = 0
        Dim VistaLuxeScreenMarkup As Single = 0
        Dim VistaLuxeScreenFinal As Single = 0
        Dim VistaLuxeFrameAdjPrice As Single = 0
        Dim VistaLuxePerimeter As Single = 0
        Dim VistaLuxeBase As Single = 0
        Dim VistaLuxeAddon1 As Single
        Dim VistaLuxeAddon2 As Single
        Dim VistaLuxeAddon1Screen As Single
        Dim VistaLuxeBase1 As Single
        Dim VistaLuxePerimeterIncrement As Single = 0
        Dim dteEulersConstant As Single
        Dim dteWidth As Double
        Dim dteExponent3 As Double
        Dim dteExponent2 As Double
        Dim dteWidthCubed As Double
        Dim dteWidthSquared As Double
        Dim dteHeight As Double
        Dim dteHeightCubed As Double
        Dim dteHeightSquared As Double
        Dim sVentType As String
        Dim sglass As String
        Dim isEyebrow As Boolean
        Dim isEllipse As Boolean
        Dim isGothic As Boolean
        Dim sPanelThickness As String
        Dim sHanding As String
        Dim sProductType As String
        Dim sScreen As String
        Dim sGlassType As String
        Dim sProductLine As String
        Dim sProductLineAdd As String
        Dim sProductLineRelation As String
        Dim sKeyProduct As String
        Dim VistaLuxeGlass As Single = 0
        Dim VistaLuxeSalableNew As Single = 0
        Dim VistaLuxeUnitMarkupNew As Single = 0
        Dim VistaLuxeSalablePerim As Single
        Dim VistaLuxeHscreen As Single
        Dim VistaLuxeBaseAddonTotal As Single = 0
        Dim VistaLuxeBaseSalableTotal As Single = 0
        Dim VistaLuxeGlassMarkupNew As Single = 0
        Dim VistaLuxeJambBase As String
        Dim VistaLuxeJambDepth As String
        Dim isSlidingDoor As Boolean
        Dim sProductSubLine As String
        Dim sngFrameWidth As Single
        Dim isRevised2017 As Boolean
        Dim isSlidingDoorTransom As Boolean
        Dim totalHeightWidth As Single = 0
        Dim oWindows As WindowList

        ' Slider product compatibility variables
        Dim CompositeBaseNew As Single = 0


        ' Starts at the glass subunit and walks ParentWindow links until a window has no parent.
        ' WindowToUse then holds the whole unit, whose width, height and answers drive the
        ' pricing.
        WindowToUse = oGlassSU

        ' Get the topmost Window
        Do While Not WindowToUse.ParentWindow Is Nothing
            WindowToUse = WindowToUse.ParentWindow
        Loop
        ' The price book is resolved from the glass subunit's own library object. Every lookup in
        ' this function receives this ID.
        PriceBookID = GetPriceBookID(oGlassSU.LibraryObject())

        ' ScreenProfile_CurveUncommon add is based on the width of the Glass which exists in the Unit level
        ' in later versions of ParadigmPlus so this needs to be stored
        oWindows = New WindowList()
        ' Only direct subunits of the top window are scanned. The test is a substring match on
        ' SubUnitName, so any name containing "Glass" is included.
        For Each oWindow As Window In WindowToUse.SubUnits
            If (oWindow.SubUnitName.Contains("Glass")) Then
                oWindows.Add(oWindow)
            End If
        Next
        ' Shape and product-kind flags are read from the top unit. Door, loose-part and
        ' custom-size flags are read from the glass subunit itself.
        isCasementProduct = CSSharedFunctions.CC_IsCasementProduct(WindowToUse)
        isAwning = CSSharedFunctions.CC_IsAwning(WindowToUse)
        isDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(WindowToUse)
        isSWDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oGlassSU)
        isCustomSizeUnit = CSSharedFunctions.CC_IsCustomSizeUnit(oGlassSU)
        isLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oGlassSU)
        isLooseScreen = CSSharedFunctions.CC_IsLooseScreen(oGlassSU)
        isSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oGlassSU)
        isSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oGlassSU)
        sHanding = CSSharedFunctions.GetQuestionCurrentBackEndValue(WindowToUse, "Unit", "Hinging", True)
        sProductSubLine = CSSharedFunctions.GetQuestionCurrentBackEndValue(WindowToUse, "Unit", "Frame Type", True)
        sScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(WindowToUse, "Hardware-Accessories", "Screen", True)
        ' Fixed key for the pre-2017 frame-adder lookup in table 79.
        sGlassType = "YES"
        sPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(WindowToUse, "Unit", "Panel Thickness", True)
        sglass = ""
        sProductType = ""
        sProductLine = ""
        sProductLineAdd = ""
        sKeyProduct = ""
        sProductLineRelation = ""
        isEyebrow = CSSharedFunctions.CC_IsEyebrow(WindowToUse)
        isEllipse = CSSharedFunctions.CC_IsEllipse(WindowToUse)
        isGothic = CSSharedFunctions.CC_IsGothic(WindowToUse)
        isSegmentWithLegs = CSSharedFunctions.CC_IsSegmentWithLegs(WindowToUse)
        isSegmentNoLegs = CSSharedFunctions.CC_IsSegmentNoLegs(WindowToUse)
        isQuarterEyebrowLegs = CSSharedFunctions.CC_IsQuarterEyebrowLegs(WindowToUse)
        isQuarterEyebrowNoLegs = CSSharedFunctions.CC_IsQuarterEyebrowNoLegs(WindowToUse)
        ' Both jamb answers come from the wrapping of the first window in the parent common.
        ' Comparing them later picks the "Xjb" or "NoXjb" line suffix for eyebrow, ellipse and
        ' half-circle shapes.
        VistaLuxeJambBase = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oGlassSU.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False)
        VistaLuxeJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oGlassSU.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True)
        isVistaLuxeProduct = False
        isRevised2017 = CSSharedFunctions.CC_UseRevised2017VistaLuxePricing(WindowToUse)
        ' Width plus height of the top unit, e.g. 30 wide and 50 high gives 80. This sum is the
        ' multiplier for the per-inch rates and the dimension used by the table 79 and table 80
        ' lookups.
        totalHeightWidth = (WindowToUse.Width + WindowToUse.Height)
        sngFrameWidth = WindowToUse.Width

        ' Calculate base price based on product line then call Step II
        If (isDirectSet) Or (isSWDoorTransom And sProductSubLine = "Direct Set") Then
            ' Branch order sets priority. A direct set, or a swinging door transom answered
            ' "Direct Set", is priced as DirectSet even if it is also an awning or casement.
            ' Otherwise hinging other than "S" makes a vent, with awning checked before casement.
            ' "S" hinging on either makes StatCS. For example, an awning with hinging "S" becomes
            ' StatCS.
            sProductType = "DirectSet"
            sProductLine = "DirectSet"
        ElseIf (isAwning) And (sHanding <> "S") Then
            sProductType = "VentAW"
        ElseIf (isCasementProduct) And (sHanding <> "S") Then
            sProductType = "VentCS"
        ElseIf (isAwning = True) Or (isCasementProduct = True) Then
            sProductType = "StatCS"
        End If
        ' Only a non-empty product type makes the unit a Vista Luxe product. Everything else skips
        ' the pricing block below.
        If sProductType <> "" Then isVistaLuxeProduct = True

        ' Sash set swinging door transoms in a loose frame do not use Vista Luxe pricing
        If (isSWDoorTransom) And (sProductSubLine = "Sash Set") And (isLooseFrame = True) Then
            ' Standard pricing applies
        Else
            ' Sliding door transoms never take the Vista Luxe block. Because isVistaLuxeProduct is
            ' now False, they always satisfy the composite condition further down.
            If isSlidingDoorTransom Then
                isVistaLuxeProduct = False
            End If

            If isVistaLuxeProduct = True Then
                ' Determine what product is being priced within the Vista Luxe product line
                ' Direct Set
                If sProductType = "DirectSet" Then

                    ' Geometric shapes extend the type, e.g. a triangle gives "DirectSetGeo3". The
                    ' extended type becomes the row key for every table 611 lookup. It also sends
                    ' the vent-type selection to the Contains("Geo") branch.
                    Select Case oGlassSU.Shape
                        Case WindowTypes.Trapezoid, WindowTypes.Pentagon, WindowTypes.Hexagon, WindowTypes.Octagon
                            sProductType = sProductType & "Geo2"
                        Case WindowTypes.Triangle
                            sProductType = sProductType & "Geo3"
                        Case WindowTypes.Rhombus, WindowTypes.Trapezoid2, WindowTypes.Trapezoid3
                            sProductType = sProductType & "Geo4"
                        Case WindowTypes.EggShape
                            sProductType = sProductType & "Geo8"
                    End Select

                    ' Eyebrows append to the "DirectSet" line, giving "DirectSetXjbRadSeg1" or
                    ' "DirectSetNoXjbRadSeg1" depending on whether the jamb base equals the jamb
                    ' depth.
                    If isEyebrow Then
                        If VistaLuxeJambBase <> VistaLuxeJambDepth Then
                            'Direct set rad segment products when the jamb base differs from the jamb depth
                            sProductLine = sProductLine & "XjbRadSeg1"
                        Else
                            'Direct set rad segment products when the jamb base depth = jamb depth
                            sProductLine = sProductLine & "NoXjbRadSeg1"
                        End If
                    End If
                    ' These four checks replace the line rather than append to it. If several
                    ' flags are set, the last matching check wins.
                    If isSegmentWithLegs = True Then
                        sProductLine = "DirectSetRadSegmentLegs"
                    End If
                    If isSegmentNoLegs = True Then
                        sProductLine = "DirectSetRadSegmentNoLegs"
                    End If
                    If isQuarterEyebrowLegs = True Then
                        sProductLine = "DirectSetRadQuarterLegs"
                    End If
                    If isQuarterEyebrowNoLegs Then
                        sProductLine = "DirectSetRadQuartertNoLegs"
                    End If
                    If isEllipse = True Then
                        If VistaLuxeJambBase <> VistaLuxeJambDepth Then
                            'Direct set rad ellipse products when the jamb base differs from the jamb depth
                            sProductLine = sProductLine & "XjbRadEllipse1"
                        Else
                            'Direct set rad ellipse products when the jamb base depth = jamb depth
                            sProductLine = sProductLine & "NoXjbRadEllipse1"
                        End If
                    End If
                    ' Ellipse_W_Leg2 matches both this test and the next one, so it ends as
                    ' "DirectSetRadEllipseLeg". Only Ellipse1 keeps "NoLeg".
                    If oGlassSU.Shape = WindowTypes.Ellipse1 Or oGlassSU.Shape = WindowTypes.Ellipse_W_Leg2 Then
                        sProductLine = "DirectSetRadEllipseNoLeg"
                    End If
                    If oGlassSU.Shape = WindowTypes.Ellipse_W_Leg2 Then
                        sProductLine = "DirectSetRadEllipseLeg"
                    End If
                    If isGothic = True Then
                        sProductLine = sProductLine & "RadGoth1"
                    End If
                    'VLB 8199 Adding check to support Circle Windows
                    If oGlassSU.Shape = WindowTypes.Circle Then
                        sProductLine = sProductLine & "RadCircle1"
                    End If
                    ' The half-circle family, including the pentagon and hexagon half-circle
                    ' shapes, shares one suffix chosen by the jamb comparison.
                    Select Case oGlassSU.Shape
                        Case WindowTypes.HalfCircle, WindowTypes.Pentagon_Half_Circle_2, WindowTypes.Pentagon_Half_Circle_1, WindowTypes.Hexagon_Half_Circle_1
                            If VistaLuxeJambBase <> VistaLuxeJambDepth Then
                                sProductLine = sProductLine & "XjbRadHC1"
                            Else
                                sProductLine = sProductLine & "NoXjbRadHC1"
                            End If
                    End Select

                    If oGlassSU.Shape = WindowTypes.Oval_Lite_Generic Then
                        sProductLine = sProductLine & "RadOval1"
                    End If
                End If
                If sProductType = "SashSet" Then
                    If oGlassSU.Shape = WindowTypes.Ellipse1 Then
                        sProductLine = sProductLine & "XjbRadEllipse1"
                        sProductLineAdd = sProductLine & "RadEllipseAdd"
                    End If
                    If oGlassSU.Shape = WindowTypes.Gothic1 Then
                        sProductLine = sProductLine & "RadGoth1"
                    End If
                    'VLB 8199 Adding check to support Circle Windows
                    If oGlassSU.Shape = WindowTypes.Circle Then
                        sProductLine = sProductLine & "RadCircle1"
                    End If
                    If oGlassSU.Shape = WindowTypes.Oval_Lite_Generic Then
                        sProductLine = sProductLine & "RadOval1"
                        sProductLineAdd = sProductLine
                    End If
                    Select Case oGlassSU.Shape
                        Case WindowTypes.HalfCircle
                            sProductLine = sProductLine & "RadHalfCircle1"
                        Case WindowTypes.Pentagon_Half_Circle_1
                            sProductLine = sProductLine & "SetRadHalfCircle1"
                    End Select
                End If

                ' Sliding doors skip the whole Vista Luxe calculation. Their price comes only from
                ' the composite block.
                If Not isSlidingDoor Then

                    ' Get add on amounts
                    sProductLineRelation = "-"
                    sKeyProduct = "AddonAmount1"
                    VistaLuxeBaseC = WindowToUse.LookupPricingAttr(sProductType, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                    sKeyProduct = "AddonAmount2"
                    ' AddonAmount1 is multiplied by width plus height and AddonAmount2 is added
                    ' flat. With a sum of 80, a rate of 2 and a flat 10, the product cost is 80 ×
                    ' 2 + 10 = 170.
                    VistaLuxeCProductAddon = WindowToUse.LookupPricingAttr(sProductType, "611", sKeyProduct, sProductLineRelation, PriceBookID)

                    ' Addon pricing
                    VistaLuxeCProduct = totalHeightWidth * VistaLuxeBaseC + VistaLuxeCProductAddon

                    ' Direct sets in a loose frame skip the glass cost, so VistaLuxeGlass stays 0
                    ' and adds no glass markup.
                    If Not (isDirectSet And isLooseFrame) Then
                        For Each WindowToUse In oWindows
                            If WindowToUse.glass.Count <> 0 AndAlso
                       WindowToUse.glass(0) IsNot Nothing Then
                                'VLB 8100 - Use the glass base cost for the unit directly
                                VistaLuxeGlass = CSSharedFunctions.CustomValue("CalculateGlassBaseCost", ocommon, WindowToUse)
                            End If
                        Next
                    End If

                    ' Screen cost applies only to vents whose screen answer is neither of the two
                    ' "No Screen" values. The marked-up screen is cost × (1 + ScreenMarkup), e.g.
                    ' a cost of 40 at 0.5 gives 60.
                    If (sProductType = "VentCS" Or sProductType = "VentAW") And Not (sScreen = "No Screen" Or sScreen = "No Screen - No Prep") Then
                        ' Screen Price
                        sKeyProduct = "ScreenMarkup"
                        VistaLuxeScreen = CSSharedFunctions.CustomValue("CalculateScreenCost", ocommon, oGlassSU)
                        VistaLuxeScreenSGA = WindowToUse.LookupPricingAttr(sProductType, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                        VistaLuxeScreenMarkup = VistaLuxeScreen * VistaLuxeScreenSGA
                        VistaLuxeScreenFinal = VistaLuxeScreen + VistaLuxeScreenMarkup
                    End If

                    ' Base Price 
                    ' Adding SGA
                    VistaLuxeBaseCFinal = VistaLuxeCProduct + VistaLuxeGlass
                    sKeyProduct = "SGA"
                    ' SGA is taken as a share of the selling price, so cost is divided by (1 −
                    ' SGA). A cost of 100 at SGA 0.2 gives 125, and the 25 difference is kept as
                    ' the salable amount.
                    VistaLuxeBaseC1Test = WindowToUse.LookupPricingAttr(sProductType, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                    VistaLuxeBaseC1 = VistaLuxeBaseCFinal / (1 - VistaLuxeBaseC1Test)
                    VistaLuxeSalableNew = VistaLuxeBaseC1 - VistaLuxeBaseCFinal

                    sKeyProduct = "UnitMarkup"
                    VistaLuxeBaseC1Test = WindowToUse.LookupPricingAttr(sProductType, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                    ' The unit markup applies to the product cost only. The glass is marked up
                    ' separately on the next lookup.
                    VistaLuxeUnitMarkupNew = VistaLuxeCProduct * VistaLuxeBaseC1Test

                    sKeyProduct = "GlassMarkup"
                    sProductLineRelation = "-"
                    VistaLuxeBaseC1Test = WindowToUse.LookupPricingAttr(sProductType, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                    VistaLuxeGlassMarkupNew = VistaLuxeGlass * VistaLuxeBaseC1Test


                    ' set vent type
                    sVentType = "VENT"
                    ' Picks the row key for the table 80 perimeter lookup. Revised 2017 pricing
                    ' splits vents into "VENTCS" and "VENTAW", while older pricing uses one "VENT"
                    ' row.
                    If sProductType = "DirectSet" Then
                        sVentType = "DS"
                    ElseIf sProductType.Contains("Geo") Then
                        sVentType = sProductType
                    ElseIf sProductType = "StatCS" Then
                        sVentType = "STAT"
                    Else
                        If isRevised2017 = False And (sProductType = "VentCS" Or sProductType = "VentAW") Then
                            sVentType = "VENT"
                        ElseIf isRevised2017 = True And (sProductType = "VentCS") Then
                            sVentType = "VENTCS"
                        ElseIf isRevised2017 = True And (sProductType = "VentAW") Then
                            sVentType = "VENTAW"
                        End If
                    End If

                    ' The table 80 value, looked up by width plus height, is used as a factor on
                    ' the product cost. For example, a factor of 0.1 on a product cost of 170
                    ' gives a perimeter charge of 17.
                    VistaLuxePerimeterIncrement = DataAccess.LookupPricingDim(sVentType, "80", totalHeightWidth, 0, iRetCode, PriceBookID)

                    VistaLuxePerimeter = VistaLuxePerimeterIncrement * VistaLuxeCProduct


                    ' Perimeter Price
                    ' Screen Frame Price
                    If Not isLooseScreen Then
                        ' Base is the cost plus the SGA amount, both markups, the marked-up screen
                        ' and the perimeter charge.
                        VistaLuxeBase = VistaLuxeBaseCFinal + VistaLuxeSalableNew + VistaLuxeUnitMarkupNew + VistaLuxeGlassMarkupNew + VistaLuxeScreenFinal + VistaLuxePerimeter
                    Else
                        ' A loose screen is priced by its screen alone. If the unit is not a vent
                        ' with a screen, this is 0.
                        VistaLuxeBase = VistaLuxeScreenFinal
                    End If
                    VistaLuxeDiscount = WindowToUse.LookupPricingAttr("DealerDiscount", "611", "-", "-", PriceBookID)
                    ' Grosses the base up for the dealer discount, e.g. 200 at 0.25 becomes 200 /
                    ' 0.75 ≈ 266.67. The discount value must stay below 1 for a positive result.
                    VistaLuxeBaseSalableTotal = VistaLuxeBase / (1 - VistaLuxeDiscount)

                    ' Check for VentAW and adjust with height>=42" add 
                    If sProductType = "VentAW" AndAlso oGlassSU.Height >= 42 Then
                        Dim vaRes As Object = 0
                        ' The 42-inch test uses the glass subunit's height, not the unit's. The
                        ' amount is added after the discount gross-up, so it is not itself grossed
                        ' up.
                        vaRes = WindowToUse.LookupPricingAttr(sProductType, "611", "Height42", "-", PriceBookID)
                        VistaLuxeBaseSalableTotal += vaRes
                    End If

                    ' calculate Frame Adder on Unit
                    If isCustomSizeUnit And Not isDirectSet And Not (isSWDoorTransom And sProductSubLine = "Direct Set") Then
                        ' The frame adder applies only to custom-size units that are not priced as
                        ' direct sets. Pre-2017 pricing uses the fixed "YES" row. Revised pricing
                        ' uses a row per product type and falls back to "YES" for other types.
                        If Not isRevised2017 Then
                            VistaLuxeFrameAdjPrice = DataAccess.LookupPricingDim(sGlassType, "79", totalHeightWidth, 0, iRetCode, PriceBookID)
                        ElseIf isRevised2017 Then
                            sVentType = "YES"
                            If sProductType = "StatCS" Then
                                sVentType = "STATCS"
                            ElseIf sProductType = "VentCS" Then
                                sVentType = "VENTCS"
                            ElseIf sProductType = "VentAW" Then
                                sVentType = "VENTAW"
                            End If
                            VistaLuxeFrameAdjPrice = DataAccess.LookupPricingDim(sVentType, "79", totalHeightWidth, 0, iRetCode, PriceBookID)
                        End If
                        ' Added after the dealer-discount division, like the 42-inch add.
                        VistaLuxeBaseSalableTotal += VistaLuxeFrameAdjPrice
                    End If

                    ' Round result
                    VistaLuxeBaseSalableTotal = SharedLibrary.MathHelpers.Round(VistaLuxeBaseSalableTotal, 1, GeneralMath.RoundDirection.Nearest)

                    ' Radius products use the casement base price
                    If sProductLine.Contains("Rad") Then
                        ' For any line containing "Rad", everything computed above is replaced by
                        ' the shared casement base price. The shape and curve adders below are
                        ' still added on top.
                        VistaLuxeBaseSalableTotal = CSSharedFunctions.Pricing_NewCSBasePrice(ocommon, oGlassSU, PriceBookID)
                    End If

                    ' Zeroing these means non-radius products add exactly 0 at the final sum.
                    VistaLuxeAddon1 = 0
                    VistaLuxeAddon2 = 0
                    VistaLuxeAddon1Screen = 0
                    VistaLuxeHscreen = 0
                    VistaLuxeBase1 = 0
                    VistaLuxeSalablePerim = 0


                    If sProductLine.Contains("Rad") Then
                        If isSegmentWithLegs = True Then
                            ' Renames segment, quarter and ellipse lines to names without "Rad"
                            ' for the AddAmountShape lookup. Other radius lines keep their name,
                            ' e.g. "DirectSetXjbRadEllipse1" or a gothic line.
                            sProductLine = "DirectSetSegmentLegs"
                        End If
                        If isSegmentNoLegs = True Then
                            sProductLine = "DirectSetSegmentNoLegs"
                        End If
                        If isQuarterEyebrowLegs = True Then
                            sProductLine = "DirectSetQuarterLegs"
                        End If
                        If isQuarterEyebrowNoLegs Then
                            sProductLine = "DirectSetQuarterNoLegs"
                        End If
                        If oGlassSU.Shape = WindowTypes.Ellipse1 Then
                            sProductLine = "DirectSetEllipseNoLeg"
                        End If
                        If oGlassSU.Shape = WindowTypes.Ellipse_W_Leg2 Then
                            sProductLine = "DirectSetEllipseLeg"
                        End If
                        sKeyProduct = "AddAmountShape"
                        VistaLuxeSalablePerim = WindowToUse.LookupPricingAttr(sProductLine, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                        sProductLineRelation = "-"
                        ' Screen Profile_Curve 
                        sProductLine = "DSRadius"
                        sKeyProduct = "UIcharge1"
                        ' All four curve coefficients come from the single "DSRadius" row,
                        ' whatever the shape.
                        VistaLuxeAddon1 = WindowToUse.LookupPricingAttr(sProductLine, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                        sKeyProduct = "UIcharge2"
                        VistaLuxeAddon2 = WindowToUse.LookupPricingAttr(sProductLine, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                        sKeyProduct = "Adjustment"
                        VistaLuxeHscreen = WindowToUse.LookupPricingAttr(sProductLine, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                        sKeyProduct = "Adjustment1"
                        VistaLuxeBase1 = WindowToUse.LookupPricingAttr(sProductLine, "611", sKeyProduct, sProductLineRelation, PriceBookID)
                    End If

                    dteEulersConstant = 2.71828F

                    ' Convert variables to doubles for multiplication
                    dteWidth = sngFrameWidth
                    dteExponent3 = 3
                    dteExponent2 = 2

                    dteWidthCubed = dteWidth ^ dteExponent3
                    dteWidthSquared = dteWidth ^ dteExponent2

                    ' dteHeight holds width plus height, not the height alone.
                    dteHeight = totalHeightWidth
                    dteHeightCubed = dteHeight ^ dteExponent3
                    dteHeightSquared = dteHeight ^ dteExponent2

                    ' Calculate Add for Screen Profile_Curve
                    VistaLuxeBaseAddonTotal = (VistaLuxeBase1 * (VistaLuxeAddon1 * dteHeightSquared + VistaLuxeAddon2 * totalHeightWidth + VistaLuxeHscreen))

                    ' Format Vista Luxe pricing
                    VistaLuxeBaseAddonTotal = SharedLibrary.MathHelpers.Round(VistaLuxeBaseAddonTotal, 1, GeneralMath.RoundDirection.Nearest)
                    ' The curve add is Adjustment1 × (UIcharge1 × S² + UIcharge2 × S +
                    ' Adjustment), where S is width plus height, rounded before it is added. With
                    ' S = 80, UIcharge1 0.01, UIcharge2 0.5, Adjustment 5 and Adjustment1 1, the
                    ' add is 64 + 40 + 5 = 109, plus the shape amount.
                    VistaLuxeBaseSalableTotal = VistaLuxeBaseSalableTotal + VistaLuxeBaseAddonTotal + VistaLuxeSalablePerim
                End If
            End If

            ' Slider Product Compatibility / Composite Product Compatibility
            If isSlidingDoor And Not isLooseFrame Or isSlidingDoorTransom And Not isVistaLuxeProduct Then

                'Composite pricing
                VistaLuxeBaseSalableTotal = CSSharedFunctions.CustomValue("ReturnBasePriceByFormula", ocommon, oGlassSU)
                sProductType = "VistaLuxeComp"
                sProductLineRelation = "-"
                If isSlidingDoor Then
                    ' The panel thickness answer picks the multiplier key in table 1682. Doors and
                    ' transoms use the same two keys.
                    If sPanelThickness = "1 3/4""" Then
                        sKeyProduct = "1.75"
                    ElseIf sPanelThickness = "2 1/4""" Then
                        sKeyProduct = "2.25"
                    End If
                ElseIf isSlidingDoorTransom Then
                    If sPanelThickness = "1 3/4""" Then
                        sKeyProduct = "1.75"
                    ElseIf sPanelThickness = "2 1/4""" Then
                        sKeyProduct = "2.25"
                    End If
                End If
                CompositeBaseNew = WindowToUse.LookupPricingAttr(sProductType, "1682", sKeyProduct, sProductLineRelation, PriceBookID)
                ' The multiplier is applied only when strictly between 0 and 999. For example, 1.1
                ' turns a formula price of 500 into 550, while 0 or 999 leaves the formula price
                ' unchanged.
                If CompositeBaseNew > 0 And CompositeBaseNew < 999 Then
                    VistaLuxeBaseSalableTotal = VistaLuxeBaseSalableTotal * CompositeBaseNew
                    VistaLuxeBaseSalableTotal = SharedLibrary.MathHelpers.Round(VistaLuxeBaseSalableTotal, 1, GeneralMath.RoundDirection.Nearest)
                End If
            End If

            ' This return sits in the Else branch. For a sash-set swinging door transom in a loose
            ' frame, execution reaches End Function and the function yields Single's default, 0.
            Return VistaLuxeBaseSalableTotal
        End If

    End Function


    ''' <summary>
    ''' Returns the XD frame price. A width band from the unit's "Operation" answer picks the row in
    ''' table 612, whose frame amounts are grossed up for SGA and the dealer discount. Special width
    ''' and height adds follow, and the total is rounded through Double.
    ''' </summary>
    Private Function VistaLuxeXDFramePrice(ByVal ocommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim PriceBookID As Integer
        Dim WindowToUse As Window
        Dim VistaLuxeFinal As Single = 0
        Dim VistaLuxeDiscount As Single = 0
        Dim VistaLuxeScreenSGA As Single = 0
        Dim VistaLuxeScreenMarkup As Single = 0
        Dim VistaLuxeFrameWidthAdd As Single = 0
        Dim VistaLuxeFrameHeightAdd As Single = 0
        Dim VistaLuxeBase As Single = 0
        Dim sglass As String
        Dim isSWDoorTransom As Boolean
        Dim VistaLuxeFrame As Single = 0
        Dim sFrameCode As String
        Dim VistaLuxeFCproduct As Single = 0
        Dim VistaLuxeSalableNew As Single = 0
        Dim VistaLuxeUnitMarkupNew As Single = 0
        Dim VistaLuxeGlassMarkupNew As Single = 0
        Dim VistaLuxeCprodPlusMarkup As Single = 0
        Dim VistaLuxeBaseSalableTotal As Single = 0
        Dim VistaLuxeCprodSalable As Single = 0
        Dim VistaLuxeScreenNew As Single = 0
        Dim VistaLuxeBaseSGANew As Single = 0
        Dim VistaLuxeSalableArea As Single = 0
        Dim isCustomWidthUnit As Boolean
        Dim isCustomHeightUnit As Boolean
        Dim totalHeightWidth As Single = 0
        Dim oWindows As WindowList
        Dim frameHeight As Single
        Dim frameWidth As Single
        Dim operation As String
        Dim [variant] As String
        Dim removal As String

        WindowToUse = oGlassSU

        ' Get the topmost Window in order to find the PriceBookID to use for our LookupPricingAttr call
        Do While Not WindowToUse.ParentWindow Is Nothing
            WindowToUse = WindowToUse.ParentWindow
        Loop
        ' Unlike the base-price function, the price book is resolved from the top window's library
        ' object.
        PriceBookID = GetPriceBookID(WindowToUse.LibraryObject())

        oWindows = New WindowList()
        For Each oWindow As Window In WindowToUse.SubUnits
            If (oWindow.SubUnitName.Contains("Glass")) Then
                oWindows.Add(oWindow)
            End If
        Next

        ' All three flags are read from the top unit rather than from the glass subunit.
        isSWDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(WindowToUse)
        isCustomWidthUnit = CSSharedFunctions.CC_IsCustomWidthUnit(WindowToUse)
        isCustomHeightUnit = CSSharedFunctions.CC_IsCustomHeightUnit(WindowToUse)

        operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(WindowToUse, "Unit", "Operation", True)

        sglass = ""
        [variant] = ""
        sFrameCode = ""
        removal = ""

        totalHeightWidth = (WindowToUse.Width + WindowToUse.Height)
        frameWidth = WindowToUse.Width
        frameHeight = WindowToUse.Height

        If (isSWDoorTransom) Then
            ' For a swinging door transom wider than it is tall, the sides are swapped, so the
            ' band is chosen on the shorter side. For example, 60 × 20 is banded at 20, giving
            ' band A.
            If WindowToUse.Width > WindowToUse.Height Then
                frameWidth = WindowToUse.Height
                frameHeight = WindowToUse.Width
            End If
        End If


        '***************************************
        ' Start Vista Luxe XD Frame Calculations
        '***************************************

        If operation = "Inswing" Then
            ' Upper bounds are inclusive. A width of 29 gives band A, 34 gives C, and anything
            ' over 69 gives H. Outswing uses the same cut points.
            If frameWidth <= 29 Then
                [variant] = "InswingA"
            ElseIf frameWidth <= 33 Then
                [variant] = "InswingB"
            ElseIf frameWidth <= 36 Then
                [variant] = "InswingC"
            ElseIf frameWidth <= 44 Then
                [variant] = "InswingD"
            ElseIf frameWidth <= 56 Then
                [variant] = "InswingE"
            ElseIf frameWidth <= 65 Then
                [variant] = "InswingF"
            ElseIf frameWidth <= 69 Then
                [variant] = "InswingG"
            Else
                [variant] = "InswingH"
            End If
        ElseIf operation = "Outswing" Then
            If frameWidth <= 29 Then
                [variant] = "OutswingA"
            ElseIf frameWidth <= 33 Then
                [variant] = "OutswingB"
            ElseIf frameWidth <= 36 Then
                [variant] = "OutswingC"
            ElseIf frameWidth <= 44 Then
                [variant] = "OutswingD"
            ElseIf frameWidth <= 56 Then
                [variant] = "OutswingE"
            ElseIf frameWidth <= 65 Then
                [variant] = "OutswingF"
            ElseIf frameWidth <= 69 Then
                [variant] = "OutswingG"
            Else
                [variant] = "OutswingH"
            End If
        End If

        ' set the frame code
        sFrameCode = "Frame"
        removal = "-"

        removal = "AddonAmount1"
        ' The row is the width variant and the third argument is always "Frame". The fourth
        ' argument names which amount to return.
        VistaLuxeFrame = WindowToUse.LookupPricingAttr([variant], "612", sFrameCode, removal, PriceBookID)
        removal = "AddonAmount2"

        VistaLuxeFCproduct = WindowToUse.LookupPricingAttr([variant], "612", sFrameCode, removal, PriceBookID)
        ' Frame cost is width plus height times the AddonAmount1 rate, plus the flat AddonAmount2.
        VistaLuxeFinal = totalHeightWidth * VistaLuxeFrame + VistaLuxeFCproduct

        If [variant] = "VentCS" Or [variant] = "VentAW" Then
            removal = "ScreenMarkup"
            VistaLuxeScreenSGA = 20
            VistaLuxeScreenMarkup = WindowToUse.LookupPricingAttr([variant], "612", sFrameCode, removal, PriceBookID)
            VistaLuxeScreenNew = VistaLuxeScreenSGA * VistaLuxeScreenMarkup
        End If

        VistaLuxeCprodPlusMarkup = VistaLuxeFinal + VistaLuxeSalableNew

        removal = "SGA"
        VistaLuxeBaseSGANew = WindowToUse.LookupPricingAttr([variant], "612", sFrameCode, removal, PriceBookID)
        ' Same SGA gross-up as the base price: for example, 150 at SGA 0.25 gives 200, and the 50
        ' difference is the salable amount.
        VistaLuxeSalableArea = VistaLuxeCprodPlusMarkup / (1 - VistaLuxeBaseSGANew)
        VistaLuxeCprodSalable = VistaLuxeSalableArea - VistaLuxeCprodPlusMarkup

        removal = "UnitMarkup"
        VistaLuxeBaseSGANew = WindowToUse.LookupPricingAttr([variant], "612", sFrameCode, removal, PriceBookID)
        ' The unit markup applies to the frame cost before SGA.
        VistaLuxeUnitMarkupNew = VistaLuxeFinal * VistaLuxeBaseSGANew

        VistaLuxeBase = VistaLuxeCprodPlusMarkup + VistaLuxeCprodSalable + VistaLuxeUnitMarkupNew + VistaLuxeGlassMarkupNew

        VistaLuxeDiscount = WindowToUse.LookupPricingAttr("DealerDiscount", "612", "-", "-", PriceBookID)
        ' The dealer discount is read from table 612 and applied as a division by (1 − discount),
        ' so it must stay below 1.
        VistaLuxeBaseSalableTotal = VistaLuxeBase / (1 - VistaLuxeDiscount)


        ' 2D Vista Luxe pricing: special frame size adds
        If isCustomWidthUnit Then
            ' Custom-width units get a flat special-width add.
            VistaLuxeFrameWidthAdd = WindowToUse.LookupPricingAttr("SpecialFrameWidthAdd", "612", "-", "-", PriceBookID)
        End If


        If isCustomHeightUnit Then
            VistaLuxeFrameHeightAdd = WindowToUse.LookupPricingAttr("SpecialFrameHeightAdd", "612", "-", "-", PriceBookID)
        End If

        ' Both special adds are applied after the discount gross-up, so they are not grossed up
        ' themselves.
        VistaLuxeBaseSalableTotal = VistaLuxeBaseSalableTotal + VistaLuxeFrameWidthAdd + VistaLuxeFrameHeightAdd
        ' Rounding is done in Double with a step argument of 0.05, where the base-price function
        ' passes 1, and the result is converted back to Single.
        VistaLuxeBaseSalableTotal = CSng(SharedLibrary.MathHelpers.Round(CDbl(VistaLuxeBaseSalableTotal), 0.05, GeneralMath.RoundDirection.Nearest))

        Return VistaLuxeBaseSalableTotal

    End Function


#End Region

End Class

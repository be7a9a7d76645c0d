' Computes the price of one exterior door panel slab, or zero when the unit's panel style contains
' "Custom" or its sash material is "Fiberglass". Configuration answers and every pricebook lookup
' come from the topmost parent window, while sizes and sub-units come from the slab itself. A
' cubic curve in the slab's width plus height gives a base, which is grossed up for margin and
' discount and may be replaced by a nominal-size override. Adders for wood panels, intermediate
' stiles and rails, custom stiles and rails, oversizing and glass are layered on, with thickness,
' three-stile and series multipliers applied in between. The total is rounded up at the end.
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary

    ''' <summary>
    ''' oCommon is used only for the glass thickness call. The result is a Single built up in fPrice
    ''' step by step, so the order of adders and multipliers below decides which charges get scaled.
    ''' </summary>
    Private Function NewExteriorDoorPanelPrice(ByVal oCommon As VSACommon, ByVal oSlabSU As WeltaRia.Window) As Single

        Dim fPrice As Single = 0.0

        Dim sSeries As String
        Dim sSeriesName As String
        Dim sFactor As String

        Dim sHingingAnswer As String
        Dim sPanelStyleAnswer As String
        Dim sPanelThicknessAnswer As String
        Dim sSashMaterialAnswer As String
        Dim sNominalSizeAnswer As String
        Dim bWidthBreach As Boolean
        Dim bHeightBreach As Boolean
        Dim bVistaLuxe As Boolean

        Dim oParentSU As WeltaRia.Window
        Dim ProductID As Integer

        Dim o3StileFrameStiles As WindowList
        Dim oStiles As WindowList
        Dim oRails As WindowList

        Dim sPattern As String
        Dim sPanelSeries As String
        Dim sLinealPattern As String
        Dim fOpeningAdder As Single
        Dim fPanelMultiplier As Single
        Dim fCRorVMBaseAdder As Single
        Dim fCRorVMMultiplier As Single
        Dim fPanelStyleAdd As Single
        '9/11/14 PMP - 12710 added bool into improve 3 stile calculation.  
        Dim bIs3StileFrameStile As Boolean
        '9/19/14 PMP -12786 added breakout for custom stile/rail. 
        Dim bIsCustomStileRail As Boolean

        Dim fHeadRailWidth As Single
        Dim fSillRailWidth As Single
        Dim fLeftStileWidth As Single
        Dim fRightStileWidth As Single
        Dim fNumberOfCustomRails As Single

        Dim tempObj As Object
        Dim fOversizedAdder As Single
        Dim fGlassOpeningAdder As Single
        Dim f214Multiplier As Single
        Dim f3StileHeightMultiplier As Single
        Dim fClassicMultiplier As Single
        Dim fPriceMatrixLookup As String
        Dim fAdjuster As Single
        Dim fDiscount As Single
        Dim fOffsetAdd As Single = 0.0
        Dim fOffsetAdd2 As Single = 0.0
        Dim fOffsetAdd3 As Single = 0.0

        Dim dWidthValue As Double
        Dim dHeightValue As Double
        Dim dWidthCubePower As Double
        Dim dWidthSquarePower As Double
        Dim dHeightCubePower As Double
        Dim dHeightSquarePower As Double
        Dim dWidthCubed As Double
        Dim dWidthSquared As Double
        Dim dHeightCubed As Double
        Dim dHeightSquared As Double

        '10/12/16 - code added bc case 22429
        Dim oGlassSUs As WindowList
        Dim bGlassRetVal As Object
        Dim fUnitPanelSqft As Single
        Dim vGlassRetVal As Object
        Dim fWidth As Single
        Dim fHeight As Single
        'end 10/12/16
        Dim vSizeAttribute As Object
        Dim fOverridePrice As Single
        Dim fGlassWidth As Single
        Dim fGlassHeight As Single
        Dim sGlassPrice As Object


        ' move to top
        fAdjuster = 0.0
        Dim fMargin As Single = 0.0
        fDiscount = 0.0
        fClassicMultiplier = 0.0

        ' Climb to the root window so questions, series name and price book come from the whole
        ' unit, not the slab sub-unit.
        oParentSU = oSlabSU
        While (Not oParentSU.ParentWindow Is Nothing)
            oParentSU = oParentSU.ParentWindow
        End While


        'Figure out the product/pricebook to use
        ProductID = GetPriceBookID(oParentSU.LibraryObject)
        sHingingAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentSU, "Unit", "Hinging", True, "")
        sPanelStyleAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentSU, "Unit", "Panel Style", True, "")
        sPanelThicknessAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentSU, "Unit", "Panel Thickness", True, "")
        sSashMaterialAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentSU, "Unit", "Sash Material", True, "")
        sNominalSizeAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentSU, "Unit", "Nominal Size", False, "")
        '2/18/16 case 21104 PMP
        bVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(oParentSU)

        bIs3StileFrameStile = False

        ' Leaves early with the initial zero, so none of the lookups below run for these units.
        If sPanelStyleAnswer.Contains("Custom") Or sSashMaterialAnswer = "Fiberglass" Then Return fPrice

        '7/22/20 PMP-35217 
        sSeries = "Ultra"
        ' The series is the row key for the opening, panel, lineal, panel style, oversized and
        ' glass-opening lookups; it is "Ultra" unless the sash is wood, or extruded on a VistaLuxe
        ' unit.
        If sSashMaterialAnswer = "Wood" Then
            sSeries = "Heritage"
        ElseIf sSashMaterialAnswer = "Extruded" And bVistaLuxe Then
            sSeries = "VistaLuxe"
        End If
        'End 7/22/20 PMP-35217

        fWidth = 0.0
        fHeight = 0.0
        sSeriesName = oParentSU.SeriesName
        sFactor = "-"
        sPattern = "-"
        fPriceMatrixLookup = "-"
        ' fWidth is the sum of the slab's width and height, not its width. For a 36 by 80 slab it
        ' is 116, so its cube is 1,560,896 and its square is 13,456.
        fWidth = oSlabSU.Width + oSlabSU.Height
        sFactor = sSashMaterialAnswer
        dWidthValue = fWidth
        dWidthCubePower = 3
        dWidthSquarePower = 2
        dWidthCubed = dWidthValue ^ dWidthCubePower
        dWidthSquared = dWidthValue ^ dWidthSquarePower
        dHeightValue = fHeight
        dHeightCubePower = 3
        dHeightSquarePower = 2
        dHeightCubed = dHeightValue ^ dHeightCubePower
        dHeightSquared = dHeightValue ^ dHeightSquarePower


        ' Lookups that pass fPriceMatrixLookup use the "SDLT" column for SDLT hinging and "-"
        ' otherwise.
        If sHingingAnswer = "SDLT" Then
            fPriceMatrixLookup = "SDLT"
        End If
        sPattern = "UIcharge1"
        fOffsetAdd = oParentSU.LookupPricingAttr(sFactor, "1806", sPattern, fPriceMatrixLookup, ProductID)
        sPattern = "UIcharge2"
        fOffsetAdd2 = oParentSU.LookupPricingAttr(sFactor, "1806", sPattern, fPriceMatrixLookup, ProductID)
        sPattern = "UIcharge3"
        fOffsetAdd3 = oParentSU.LookupPricingAttr(sFactor, "1806", sPattern, fPriceMatrixLookup, ProductID)
        sPattern = "Adjustment"
        fAdjuster = oParentSU.LookupPricingAttr(sFactor, "1806", sPattern, fPriceMatrixLookup, ProductID)

        ' Base price is a cubic polynomial in width plus height, with coefficients UIcharge1 to
        ' UIcharge3 and a constant Adjustment read for the sash material. It is computed in Double
        ' and stored as Single.
        fPrice = fOffsetAdd * dWidthCubed + fOffsetAdd2 * dWidthSquared + fOffsetAdd3 * fWidth + fAdjuster

        '**Margin percent adder-will only look at height
        If oSlabSU.Height <= 82 Then
            sPattern = "Margin1"
        ElseIf oSlabSU.Height <= 86 Then
            sPattern = "Margin2"
        ElseIf oSlabSU.Height <= 98 Then
            sPattern = "Margin3"
        ElseIf oSlabSU.Height <= 110 Then
            sPattern = "Margin4"
        Else
            sPattern = "Margin5"
        End If
        fMargin = oParentSU.LookupPricingAttr(sFactor, "1806", sPattern, fPriceMatrixLookup, ProductID)
        ' The margin rate comes from one of five height bands: up to 82, 86, 98, 110, then above.
        ' Dividing by one minus the rate turns a cost into a price, so 100 at a 0.2 margin becomes
        ' 125.
        fPrice = fPrice / (1 - fMargin)

        '**Discount
        sPattern = "Discount"
        ' Discount is read with "-" regardless of hinging and grossed up the same way, so 125 at a
        ' 0.1 discount becomes about 138.89.
        fDiscount = oParentSU.LookupPricingAttr(sFactor, "1806", sPattern, "-", ProductID)
        fPrice = fPrice / (1 - fDiscount)

        'Oversized Check
        bWidthBreach = CSSharedFunctions.CC_IsCustomWidthUnit(oParentSU)
        bHeightBreach = CSSharedFunctions.CC_IsCustomHeightUnit(oParentSU)

        'Size override
        If Not bWidthBreach And Not bHeightBreach Then
            ' Only standard-size units can take an override. The nominal size answer is mapped
            ' through attribute 209 to the key for the Override lookup.
            vSizeAttribute = CommonConstants.PK_LookupAttribute(oParentSU, "209", sNominalSizeAnswer, "-", "-")
            fOverridePrice = oParentSU.LookupPricingAttr(sFactor, "1806", "Override", CStr(vSizeAttribute), ProductID)

            ' 999999 means no override. Any other value replaces the whole price computed so far,
            ' but the adders below still apply.
            If fOverridePrice <> 999999 Then
                fPrice = fOverridePrice
            End If
        End If

        'If the panel style isn't full lite or custom, then do the rails/stiles
        'now we can get the framestack and all the side units.
        If Not sPanelStyleAnswer = "Full Lite" And Not sPanelStyleAnswer.Contains("Custom") Then

            'for bug 7249 & 6892 lets just clear and just work off of originals
            'all the unique stile/rail types in this window.
            o3StileFrameStiles = New WindowList()
            ' Each "Wood Panel" sub-unit is a priced panel opening. The list name does not limit
            ' it to three-stile doors.
            o3StileFrameStiles.AddRange(CommonConstants.FindSubUnits(oSlabSU, "Wood Panel"))
            oStiles = New WindowList()
            oStiles.AddRange(CommonConstants.FindSubUnits(oSlabSU, "Intermediate Stile"))
            oRails = New WindowList()
            oRails.AddRange(CommonConstants.FindSubUnits(oSlabSU, "Intermediate Rail"))

            sPanelSeries = "-"
            '09/02/2021  Case 53054  
            If sPanelStyleAnswer = "Full Panel" Then
                ' The panel multiplier is read from the "FULL" column only for full panel doors,
                ' otherwise from "-".
                sPanelSeries = "FULL"
            End If
            '09/02/2021  end  Case 53054 
            sLinealPattern = "LINEAL"

            ' These styles take the LINEAL-AP stile and rail rate instead of LINEAL.
            If sPanelStyleAnswer = "6 Panels" Or sPanelStyleAnswer = "8 Panels" Or sPanelStyleAnswer = "2 Panels Over 2 Panels" _
            Or sPanelStyleAnswer = "Full Panel" Then
                sLinealPattern = "LINEAL-AP"
            End If

            ' The four rates are read once and shared by the three loops that follow.
            fOpeningAdder = oParentSU.LookupPricingAttr(sSeries, "1806", "Opening", "-", ProductID)
            fPanelMultiplier = oParentSU.LookupPricingAttr(sSeries, "1806", "Panel", sPanelSeries, ProductID)
            fCRorVMBaseAdder = oParentSU.LookupPricingAttr(sSeries, "1806", "CRorVM", "BASE", ProductID)
            fCRorVMMultiplier = oParentSU.LookupPricingAttr(sSeries, "1806", "CRorVM", sLinealPattern, ProductID)

            For Each oAWindow As WeltaRia.AWindow In o3StileFrameStiles
                fPrice += fOpeningAdder
                ' Each panel adds the opening adder plus width plus height times the panel rate,
                ' rounded up to the next 0.05. A 20 by 30 panel at 0.3325 gives 16.625, charged as
                ' 16.65.
                fPrice += MathHelpers.Round(((oAWindow.Width + oAWindow.Height) * fPanelMultiplier), 0.05, GeneralMath.RoundDirection.Up)
            Next

            For Each oAWindow As WeltaRia.AWindow In oStiles
                fPrice += fCRorVMBaseAdder
                ' Each intermediate stile adds the base adder plus its height, rounded up to a
                ' whole unit, times the lineal rate. A height of 41.3 is charged as 42.
                fPrice += MathHelpers.Round(oAWindow.Height, 1, GeneralMath.RoundDirection.Up) * fCRorVMMultiplier
            Next


            For Each oAWindow As WeltaRia.AWindow In oRails
                fPrice += fCRorVMBaseAdder
                ' Rails are charged the same way as stiles, but by width.
                fPrice += MathHelpers.Round(oAWindow.Width, 1, GeneralMath.RoundDirection.Up) * fCRorVMMultiplier
            Next

            '5/7/15: PMP-19466 Adding extra charge for 3 stile framestiles for Masterpiece. 
            fPanelStyleAdd = oParentSU.LookupPricingAttr(sSeries, "1806", "PanelStyle", sPanelStyleAnswer, ProductID)

            'add the extra price for 3 panel stiles. special check for masterpiece
            If fPanelStyleAdd <> 999999 Then
                ' 999999 means the panel style has no extra charge.
                fPrice += fPanelStyleAdd
            End If
        End If

        '9/19/14 PMP-12786-added breakout for custom stiles.
        'We used the rail size for the amount of adders incurred in a custom stile rail. 
        bIsCustomStileRail = False
        'Modify Stiles and Rails question
        Dim od As Dimension = oParentSU.Dimensions("Modify Stiles and Rails")
        ' A visible "Yes" turns on the custom stile and rail charge. A visible "No" on a VistaLuxe
        ' unit marks it as three-stile for the tall-door multiplier. Other answers, or a hidden
        ' question, leave both flags false.
        If od IsNot Nothing AndAlso od.CurrentAnswer IsNot Nothing Then
            If od.CurrentAnswer.ToString() = "Yes" AndAlso od.Visible Then
                bIsCustomStileRail = True
            ElseIf od.CurrentAnswer.ToString() = "No" AndAlso od.Visible And bVistaLuxe Then
                bIs3StileFrameStile = True
            End If
        End If

        If bIsCustomStileRail Then

            '3/27/15: PMP-19308 Adding a calculation of how many rails were changed instead of adding per question. 
            fHeadRailWidth = 0.0
            fSillRailWidth = 0.0
            fLeftStileWidth = 0.0
            fRightStileWidth = 0.0
            fNumberOfCustomRails = 0.0

            'get the pricing from a special variable in the 1806 pricebook
            tempObj = oParentSU.LookupPricingAttr("CustomStileRail", "1806", "-", "-", ProductID)
            ' Each sub-unit adds at most one piece, because the dimension loop exits right after
            ' counting.
            For Each oSub As Window In oSlabSU.SubUnits
                Select Case oSub.SubUnitName
                    Case "Head Rail"
                        For Each oDim As WeltaRia.Dimension In oSub.Dimensions
                            If oDim.DisplayName = "Rail Width" Then
                                fHeadRailWidth = oDim.Value
                                ' A head rail counts when its width is positive and its answer
                                ' neither contains "Standard" nor starts with "3".
                                If fHeadRailWidth > 0 AndAlso oDim.DisplayName IsNot Nothing AndAlso oDim.CurrentAnswer IsNot Nothing AndAlso _
                                   (Not oDim.CurrentAnswer.DisplayName.Contains("Standard") And Not oDim.CurrentAnswer.DisplayName.StartsWith("3")) Then
                                    fNumberOfCustomRails += 1
                                    Exit For
                                End If
                            End If
                        Next
                    Case "Sill Rail"
                        For Each oDim As WeltaRia.Dimension In oSub.Dimensions
                            If oDim.DisplayName = "Rail Width" Then
                                fSillRailWidth = oDim.Value
                                ' Unlike the head rail, a sill rail whose answer starts with "3"
                                ' still counts as custom.
                                If fSillRailWidth > 0 AndAlso oDim.DisplayName IsNot Nothing AndAlso oDim.CurrentAnswer IsNot Nothing AndAlso _
                                   (Not oDim.CurrentAnswer.DisplayName.Contains("Standard")) Then
                                    fNumberOfCustomRails += 1
                                    Exit For
                                End If
                            End If
                        Next
                    Case "Left Stile"
                        For Each oDim As WeltaRia.Dimension In oSub.Dimensions
                            If oDim.DisplayName = "Stile Width" Then
                                fLeftStileWidth = oDim.Value
                                If fLeftStileWidth > 0 AndAlso oDim.DisplayName IsNot Nothing AndAlso oDim.CurrentAnswer IsNot Nothing Then
                                    ' A stile answer starting with "3" is not charged as custom.
                                    ' It instead marks the door as three-stile, which can trigger
                                    ' the tall-door multiplier.
                                    If (Not oDim.CurrentAnswer.DisplayName.Contains("Standard") And Not oDim.CurrentAnswer.DisplayName.StartsWith("3")) Then
                                        fNumberOfCustomRails += 1
                                        Exit For
                                    ElseIf oDim.CurrentAnswer.DisplayName.StartsWith("3") Then
                                        bIs3StileFrameStile = True
                                    End If
                                End If
                            End If
                        Next
                    Case "Right Stile"
                        For Each oDim As WeltaRia.Dimension In oSub.Dimensions
                            If oDim.DisplayName = "Stile Width" Then
                                fRightStileWidth = oDim.Value
                                If fRightStileWidth > 0 AndAlso oDim.DisplayName IsNot Nothing AndAlso oDim.CurrentAnswer IsNot Nothing Then
                                    If (Not oDim.CurrentAnswer.DisplayName.Contains("Standard") And Not oDim.CurrentAnswer.DisplayName.StartsWith("3")) Then
                                        ' The right stile follows the same rules as the left.
                                        fNumberOfCustomRails += 1
                                        Exit For
                                    ElseIf oDim.CurrentAnswer.DisplayName.StartsWith("3") Then
                                        bIs3StileFrameStile = True
                                    End If
                                End If
                            End If
                        Next
                End Select
            Next

            'now that we have the stile/rail adder in tempObj, not we add to the fprice times the number of custom rails found.
            fPrice += fNumberOfCustomRails * tempObj
        End If

        '09/02/2021 PMP-56220 Moved charge up to just after panel style adjustment
        If sNominalSizeAnswer = "Oversized" Then
            ' The oversized adder is keyed by series and added before the multipliers, so the
            ' thickness, three-stile and series factors below scale it.
            fOversizedAdder = oParentSU.LookupPricingAttr("Oversized", "1806", sSeries, "-", ProductID)
            fPrice += fOversizedAdder
        End If
        '09/02/2021 End PMP-56220

        If sPanelThicknessAnswer = "2 1/4""" And sSeriesName <> "VistaLuxe Collection" Then
            ' Doors 2 1/4 inches thick are multiplied up, except in the VistaLuxe Collection
            ' series.
            f214Multiplier = oParentSU.LookupPricingAttr("214Multiplier", "1806", "-", "-", ProductID)
            fPrice = fPrice * f214Multiplier
        End If

        ' The three-stile multiplier applies only to 1 3/4 inch doors taller than 96. The flag can
        ' come from the Modify Stiles and Rails answer or from a stile answer starting with "3".
        If sPanelThicknessAnswer = "1 3/4""" And bIs3StileFrameStile And oSlabSU.Height > 96 Then
            f3StileHeightMultiplier = oParentSU.LookupPricingAttr("3StileHeightMultiplier", "1806", "-", "-", ProductID)
            fPrice = fPrice * f3StileHeightMultiplier
        End If

        If sSeriesName = "Classic Series" Or sSeriesName = "VistaLuxe Collection" Then
            If oSlabSU.Height <= 82 Then
                sPattern = "Factor1"
            ElseIf oSlabSU.Height <= 86 Then
                sPattern = "Factor2"
            ElseIf oSlabSU.Height <= 98 Then
                sPattern = "Factor3"
            ElseIf oSlabSU.Height <= 110 Then
                sPattern = "Factor4"
            Else
                sPattern = "Factor5"
            End If
            ' Classic and VistaLuxe Collection prices are scaled by a factor for the same five
            ' height bands used for margin. It is looked up by series name and the SDLT column.
            fClassicMultiplier = oParentSU.LookupPricingAttr(sSeriesName, "1806", sPattern, fPriceMatrixLookup, ProductID)
            fPrice *= fClassicMultiplier
        End If

        '7/31/15 PMP-20865 updated how glass pricing was calculated for classic and contemporary units. 
        oGlassSUs = New WindowList()
        ' Glass is priced on the price after all multipliers, so glass charges are never scaled.
        oGlassSUs.AddRange(CommonConstants.FindSubUnits(oSlabSU, "Glass"))

        For Each oGlassSU As WeltaRia.Window In oGlassSUs
            bGlassRetVal = False
            fUnitPanelSqft = 0.01

            ' The thickness string keys the glass price. These branches fold variant values onto
            ' shared keys, mapping 3.1 and 3 to 3.0, 4.7 to 5.7 and 8 to 8.0.
            vGlassRetVal = CSSharedFunctions.CustomString("CalculateStandardUnitGlassBaseThickness", oCommon, oGlassSU)
            fGlassWidth = CSng(MathHelpers.Round(oGlassSU.Width, 0.0001))
            fGlassHeight = CSng(MathHelpers.Round(oGlassSU.Height, 0.0001))
            If vGlassRetVal = "3.1" Or vGlassRetVal = "3" Then
                vGlassRetVal = "3.0"
            ElseIf vGlassRetVal = "4.7" Then
                vGlassRetVal = "5.7"
            ElseIf vGlassRetVal = "8" Then
                vGlassRetVal = "8.0"
            End If


            Select Case vGlassRetVal
                Case "4.7", "5.7", "8.0"
                    bGlassRetVal = True
            End Select

            ' Glass keyed 5.7 or 8.0 rounds each side up with a step of 2, other glass with a step
            ' of 1, before dividing square inches by 144.
            If Not bGlassRetVal Then
                fUnitPanelSqft = CSng(GeneralMath.Round(fGlassWidth, 1, GeneralMath.RoundDirection.Up) * GeneralMath.Round(fGlassHeight, 1, GeneralMath.RoundDirection.Up)) / 144
            Else
                fUnitPanelSqft = CSng(GeneralMath.Round(fGlassWidth, 2, GeneralMath.RoundDirection.Up) * GeneralMath.Round(fGlassHeight, 2, GeneralMath.RoundDirection.Up)) / 144
            End If

            ' Lites above 0.01 but under 3 square feet are billed as 3. A computed area of 0.01 or
            ' less is left as is.
            If fUnitPanelSqft < 3.0 And fUnitPanelSqft > 0.01 Then fUnitPanelSqft = 3

            fUnitPanelSqft = GeneralMath.Round(fUnitPanelSqft, 0.001, GeneralMath.RoundDirection.Down)

            'now glass lookup
            sGlassPrice = oParentSU.LookupPricingAttr("Glass", "1806", CStr(vGlassRetVal), "-", ProductID)
            ' Square feet times the per-square-foot glass rate, rounded up to the next 0.05. For
            ' example, 4.52 at 10.00 adds 45.20.
            fPrice += MathHelpers.Round(CDbl(fUnitPanelSqft * sGlassPrice), 0.05, GeneralMath.RoundDirection.Up)

            'now regular unit pricing, not full lite and custom stiles
            '09/02/2021 PMP-56220 Removing oversize charge and moving
            If Not sPanelStyleAnswer = "Full Lite" And Not sPanelStyleAnswer.Contains("Custom") Then
                '09/02/2021 PMP-56220 
                fGlassOpeningAdder = oParentSU.LookupPricingAttr(sSeries, "1806", "Opening", "-", ProductID)
                ' Each glass lite in a non-full-lite door also adds the series opening adder, the
                ' same rate each wood panel added.
                fPrice += fGlassOpeningAdder
            End If


        Next

        ' The final price is rounded up to a whole unit, so 612.05 becomes 613.
        fPrice = MathHelpers.Round(fPrice, 1, GeneralMath.RoundDirection.Up)

        Return fPrice
    End Function

End Class

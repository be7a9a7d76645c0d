' Prices a fiberglass door unit from its configuration answers and pricing tables, starting from
' the selected sub-unit and climbing to its top-level parent. The parent supplies most answers,
' while the starting unit supplies size, series and the price-group and inclusion flags. When a
' panel style is chosen, a group 359 attribute row gives the panel, saddle and glass costs, which
' are scaled by purchasing factor, SGA and a group markup. A frame price comes from a
' series/handing/height attribute name and is combined with the panel cost according to what the
' unit includes. The sum is then divided by a discount, rounded, and joined by any new-frame price
' and per-pane glass cost.
Imports TormeVex

Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary

#Region "Door Component Xtreme HH"

    Private Function FiberglassDoorBasePriceByFormula(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim bGlassDealer As Boolean, bFinishDoor As Boolean

        Dim bCustomSize As Boolean, bSashKit As Boolean, bNewXDoor As Boolean, bNewXDoorFrame As Boolean, bStrap As Boolean, bAccessory As Boolean
        Dim bMilenixDoor As Boolean, bFiberglassDoor As Boolean, bAluminumClad As Boolean, bSteelEntry As Boolean, bRakedUnit As Boolean, bND_FB_Series As Boolean
        Dim bNewKDoorPriceA As Boolean, bNewKDoorPriceB As Boolean, bNewKDoorPriceC As Boolean, bSubUnitIncludedSash As Boolean, bSubUnitIncludedFrame As Boolean, bCompleteUnit As Boolean, bLooseGlass As Boolean, bLooseSash As Boolean, bSUAll As Boolean
        Dim iMulionIndex As Integer, iAccIndex As Integer
        Dim dCustomValue As Single, dPanelPriceByRatio As Single, dNewXDoorFrame As Single
        Dim sBom() As String
        Dim stBomNum As String, stBom As String, stBomTemp As String, stBomItem As String, stRet As String
        Dim siBom As Single
        dPanelPriceByRatio = 0 : dNewXDoorFrame = 0
        Dim dExtraPrice As Single

        Dim dWidth As Single, dHeight As Single, dSqFt As Single, dInchPerimeter As Single
        Dim dPriceBom As Single
        Dim dLowPanelSillPrice As Single, dPanelPrice As Single, dFrameSillPrice As Single, dFrameAndSillPrice As Single
        Dim dPanelSillPrice As Single, dKIncludedFrameSillPrice As Single, dKIncludedPanelSillPrice As Single, dPanelSillPriceAdder As Single
        Dim sCustomValue As String

        Dim sGlassType As String, sAHinge As String, sASashMat As String, sDecorativeGlassDesign As String, sPanelStyle As String, sTypeAttr() As String, sHardwareAccessories As String
        Dim sOrigSize As String, sSize As String, sArr() As String
        Dim sNewXDoorFrame As String

        Dim dTotalSqFt As Single, dTotalInchPerimeter As Single
        Dim dFormulaPrice As Single, dMarkup As Single, dVirtualPrice As Single
        Dim dFireLabel As Single, dSillPreHung As Single, dTrimKit As Single, dFrameSillExtraPreHung As Single, dPurchasingFactor As Single, dDiscount As Single, dSGA As Single, dFinalPrice As Single
        Dim iHingePrice As Single, iStopPrice As Single
        Dim dSillPriceCalculated As Single, dGlassCostByRatio As Single, dAdderPrice As Single, dExtraFrameAdder As Single
        Dim sMarkupType As String

        Dim sGlassLine As String, stGlassType As String, sStop As String, stBomMat As String
        Dim sBOMGlassType As String, stBOMGlassItem As String, stBOMTypeItem As String, stBOMType As String, sBOMSaddleMatItem As String, sBOMSaddleMat As String
        Dim iUseID As Integer
        Dim dFloatOpener As Single
        Dim oPanel As Window, bPanel As Boolean, sTemp As String

        Dim sTestAttr As String
        Dim sTypePriceCol As String

        Dim dNewXDoorPrice As Single
        Dim sNewXDoorFrameName As String

        Dim sGlassList As String
        Dim sDecorativeGlassDesignPrice As String
        Dim dDecorativeGlassDesignPrice As Single

        Dim sStrap As String
        Dim dStrapPrice As Single
        Dim dFrameAndSillPriceByRatio As Single, dTotalPriceByRatio As Single

        Dim dFinalPriceWithoutFrame As Single, dFinalPriceDoorOnly As Single

        Dim bIsBareSashOnly As Boolean

        Dim sSeriesName As String, sSeriesID As String, sSeriesName1 As String
        Dim sUnitHanding As String, sPanelMaterial As String, sPanelGrain As String, sPanelThickness As String, sPanelType As String, sPanelStyle1 As String
        Dim sCrossuppWidth As String, sCrossuppHeight As String, sTempSill As String
        Dim iSubUnits As Object, iSubUnit As Window
        Dim oSubUnitList As WindowList, bIsSubUnitAdded As Boolean
        Dim sSpeceis As String, sStone As String
        Dim sDecorativeGlass As String, sGlassThickness As String
        Dim dTotalDimension As Single, dOrigHeight As Single, dOrigWidth As Single

        Dim bCIs40Classic As Boolean
        Dim bIsSeries3000 As Boolean
        Dim bIsTrim As Boolean
        Dim bIsTrimWithAttachedFrame As Boolean
        Dim dDimensionDiff As Single

        Dim dSingleGlassThickness As Single
        Dim dSingleGlassHeight As Single
        Dim dSingleGlassWidth As Single
        Dim dSingleGlassSqFt As Single
        Dim oSubGlass As Window
        Dim sSubGlassThickness As String
        Dim sPanelTypeNotThickness As String
        Dim sGlassThickness_PTNT As String

        Dim oBomRow As DataRow, oBomTable As DataTable
        Dim sLabor As String, sBomNum As String, sBomLine As String
        Dim sComponentPartType As String, sPanelWithGlass As String, sGlassSize As String
        Dim bCheckCrossupp As Boolean, bIsDoubleSize As Boolean
        Dim dCrossuppPrice As Single, dSubGlassPrice As Single
        Dim dSingleWidth As Single, dSingleHeight As Single
        Dim bIsSubUnitDone As Object, dStandardBaseThickNess As Object, dSingleGlassPrice As Object


        Dim dFrameAndSillPriceNoSubSill As Single
        Dim iTempDecimal As Integer

        Dim dCheckFiberboardRate As Double, iCount As Integer

        dFinalPriceWithoutFrame = 0
        dTotalSqFt = 0 : dTotalInchPerimeter = 0
        Dim oComplexSU As Window, oTempSU As Window
        Dim iPriceBookID As Integer
        Dim sGlassPattern As String


        dSingleGlassThickness = 0
        dSingleGlassHeight = 0
        dSingleGlassWidth = 0
        dSingleGlassSqFt = 0
        dFrameAndSillPriceNoSubSill = 0
        dPurchasingFactor = 0


        ' oTempSU keeps the unit that was passed in, and oComplexSU climbs ParentWindow links
        ' until it reaches the root. Later reads depend on which of the two units they use.
        oComplexSU = oGlassSU
        oTempSU = oComplexSU
        Do Until oComplexSU.ParentWindow Is Nothing
            oComplexSU = oComplexSU.ParentWindow
        Loop

        iPriceBookID = GetPriceBookID(oComplexSU.LibraryObject)
        sGlassType = "" : sGlassPattern = ""


        oSubUnitList = New WindowList
        ' Every sub-unit whose name contains "Glass" is collected for the per-pane pricing loop.
        ' When several match, sGlassType and sGlassPattern keep the answers of the last one.
        For Each iSubUnit In oComplexSU.SubUnits
            If iSubUnit.SubUnitName.Contains("Glass") Then
                oSubUnitList.Add(iSubUnit)

                sGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(iSubUnit, "Glass", "Glass Type", True)
                sGlassPattern = CSSharedFunctions.GetQuestionCurrentBackEndValue(iSubUnit, "Glass", "Glass Pattern", True)

            End If
        Next iSubUnit

        sSeriesName = oTempSU.SeriesName
        sSeriesID = oTempSU.SeriesID
        bCustomSize = CSSharedFunctions.CC_IsCustomSizeUnit(oTempSU)
        bSashKit = CSSharedFunctions.CC_IsSashKit(oTempSU)
        bNewXDoor = CSSharedFunctions.CC_RunNewXDPanel(oTempSU)
        bNewXDoorFrame = CSSharedFunctions.CC_RunNewXDFrame(oTempSU)
        sSeriesName1 = sSeriesName

        sUnitHanding = "" : sPanelMaterial = "" : stBom = ""

        dWidth = oTempSU.Width
        dHeight = oTempSU.Height


        dTotalDimension = dWidth + dHeight
        dPanelSillPriceAdder = 0
        dCustomValue = 0 : dGlassCostByRatio = 0 : dSubGlassPrice = 0
        dPriceBom = 0 : dMarkup = 0 : dNewXDoorFrame = 0
        dPanelPrice = 0 : dFrameAndSillPrice = 0 : dFrameSillPrice = 0
        dPurchasingFactor = 0 : dSGA = 0 : dDiscount = 0
        dFireLabel = 0 : dCrossuppPrice = 0

        ' Configuration answers are read from the root unit. The nominal size is read from the
        ' starting unit with the final argument False, unlike most other reads.
        sUnitHanding = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Unit", "Hinging", True)
        sPanelMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Unit", "Sash Material", True)
        sPanelGrain = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Unit", "Panel Grain", True)
        sPanelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Unit", "Panel Type", True)
        sPanelWithGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Unit", "Panel with Glass", True)
        sDecorativeGlassDesign = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Unit", "Decorative Glass Design", True)
        sPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Unit", "Panel Style", True)
        sSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTempSU, "Unit", "Nominal Size", False)
        sGlassList = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Glass", "Available Glass", True)
        sGlassSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Glass", "Glass Size", True)
        sGlassThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Glass", "Glass Number", True)

        sDecorativeGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Unit", "Panel Cost", False)

        stBomMat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Species-Finish-Color", "Saddle Material", True)

        sComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Unit", "Component Part Type", True)

        sHardwareAccessories = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComplexSU, "Hardware-Accessories", "Door Hardware", True)

        ' Exactly which of the A/B/C groups is set decides which markup table is used further
        ' down. The inclusion flags decide how frame and panel prices are combined.
        bNewKDoorPriceA = CSSharedFunctions.CC_NewKDoorPriceGroupA(oTempSU)
        bNewKDoorPriceB = CSSharedFunctions.CC_NewKDoorPriceGroupB(oTempSU)
        bNewKDoorPriceC = CSSharedFunctions.CC_NewKDoorPriceGroupC(oTempSU)
        bSubUnitIncludedSash = CSSharedFunctions.CC_IsSubUnitIncludedSash(oTempSU)
        bSubUnitIncludedFrame = CSSharedFunctions.CC_IsSubUnitIncludedFrame(oTempSU)
        bCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oTempSU)
        bLooseGlass = CSSharedFunctions.CC_IsLooseGlass(oTempSU)
        bLooseSash = CSSharedFunctions.CC_IsLooseSash(oTempSU)
        bSUAll = CSSharedFunctions.CC_IsSUAll(oTempSU)

        sPanelThickness = ""
        sNewXDoorFrameName = ""
        ' Nominal size is parsed as "WxH" with no spaces: the width is everything except the last
        ' four characters, and the height is three characters after the "x". For example,
        ' "2-8x7-0" gives "2-8" and "7-0", and "2-10x6-8" shifts the height start to index 5. A
        ' value shorter than seven characters makes Substring throw.
        If sSize.Contains("2-10") = False Then
            sPanelThickness = sSize.Substring(0, sSize.Length - 4)
            sNewXDoorFrameName = sSize.Substring(4, 3)
        Else
            sPanelThickness = sSize.Substring(0, sSize.Length - 4)
            sNewXDoorFrameName = sSize.Substring(5, 3)
        End If

        ' Fire-rated steel always uses group C markup, whatever the group C check above returned.
        If sPanelMaterial = "Steel (Fire Rated)" Then
            bNewKDoorPriceC = True
        End If


        ' Each double-width size is rewritten to its single-leaf width so the attribute lookup
        ' matches single-leaf rows. bIsDoubleSize then doubles the panel cost later. The height in
        ' sNewXDoorFrameName was already parsed above and stays unchanged, so "5-9x8-0" becomes
        ' width "2-10" with height "8-0".
        bIsDoubleSize = False
        If sSize = "5-0x6-8" Then
            sSize = "2-6 x 6-8"
            sPanelThickness = "2-6"
            bIsDoubleSize = True
        ElseIf sSize = "5-0x7-0" Then
            sSize = "2-6 x 7-0"
            sPanelThickness = "2-6"
            bIsDoubleSize = True
        ElseIf sSize = "5-0x8-0" Then
            sSize = "2-6 x 8-0"
            sPanelThickness = "2-6"
            bIsDoubleSize = True
        ElseIf sSize = "5-4x6-8" Then
            sSize = "2-8 x 6-8"
            sPanelThickness = "2-8"
            bIsDoubleSize = True
        ElseIf sSize = "5-4x7-0" Then
            sSize = "2-8 x 7-0"
            sPanelThickness = "2-8"
            bIsDoubleSize = True
        ElseIf sSize = "5-4x8-0" Then
            sSize = "2-8 x 8-0"
            sPanelThickness = "2-8"
            bIsDoubleSize = True
        ElseIf sSize = "5-9x6-8" Then
            sSize = "2-10 x 6-8"
            sPanelThickness = "2-10"
            bIsDoubleSize = True
        ElseIf sSize = "5-9x7-0" Then
            sSize = "2-10 x 7-0"
            sPanelThickness = "2-10"
            bIsDoubleSize = True
        ElseIf sSize = "5-9x8-0" Then
            sSize = "2-10 x 8-0"
            sPanelThickness = "2-10"
            bIsDoubleSize = True
        ElseIf sSize = "5-8x6-8" Then
            sSize = "2-10 x 6-8"
            sPanelThickness = "2-10"
            bIsDoubleSize = True
        ElseIf sSize = "5-8x7-0" Then
            sSize = "2-10 x 7-0"
            sPanelThickness = "2-10"
            bIsDoubleSize = True
        ElseIf sSize = "5-8x8-0" Then
            sSize = "2-10 x 8-0"
            sPanelThickness = "2-10"
            bIsDoubleSize = True
        ElseIf sSize = "6-0x6-8" Then
            sSize = "3-0 x 6-8"
            sPanelThickness = "3-0"
            bIsDoubleSize = True
        ElseIf sSize = "6-0x7-0" Then
            sSize = "3-0 x 7-0"
            sPanelThickness = "3-0"
            bIsDoubleSize = True
        ElseIf sSize = "6-0x8-0" Then
            sSize = "3-0 x 8-0"
            sPanelThickness = "3-0"
            bIsDoubleSize = True
        End If

        ' Panel, saddle, glass and markup costs are only computed for a real, non-custom style.
        ' Otherwise dPriceBom and dMarkup stay 0, and only frame, cross-support and sub-glass
        ' prices can reach the final result.
        If sPanelStyle <> "Undecided" And sPanelStyle.Contains("Custom") = False Then
            sNewXDoorFrame = ""
            oBomTable = Nothing
            oBomRow = Nothing
            ' Each answer is escaped for quotes and matched with LIKE against "::"-joined
            ' attribute columns. If several rows match, the last one read wins. If none match,
            ' stBom stays empty, so Split returns a single empty element and none of the index
            ' checks below pass.
            stBomTemp = "SELECT Attr3 FROM Attributes WHERE "
            stBomTemp &= "Attr1 like '%" & Replace(sPanelMaterial, "'", "''") & "::" & Replace(sPanelGrain, "'", "''") & "%'"
            stBomTemp &= " AND Attr2 like '%" & Replace(sPanelType, "'", "''") & "::" & Replace(sPanelThickness, "'", "''") & "%'"
            stBomTemp &= " AND Attr3 like '%" & Replace(sPanelWithGlass, "'", "''") & "::" & Replace(sGlassSize, "'", "''") & "%::" & Replace(sNewXDoorFrameName, "'", "''") & "%'"
            stBomTemp &= " AND AttrValue like '%" & Replace(sPanelStyle, "'", "''") & "::%'"
            stBomTemp &= " AND GroupID = " & "359"
            FillAttributeDataset(stBomTemp, oBomTable)
            For Each oBomRow In oBomTable.Rows
                stBom = oBomRow("Attr3").ToString
            Next oBomRow
            sBom = Split(stBom, "::")
            sLabor = "0"

            ' Field 4 of the row replaces the "Panel Cost" answer read earlier, and field 2
            ' becomes the frame multiplier tested later.
            If UBound(sBom) >= 4 Then
                sDecorativeGlass = sBom(4)
            End If
            If UBound(sBom) >= 2 Then
                sNewXDoorFrame = sBom(2)
            End If

            ' A missing or unparsable panel cost gives 0, which is replaced by 999998. That value
            ' then flows into dPriceBom for panel and complete pricing.
            dPanelSillPriceAdder = CommonConstants.Frac2Num(sDecorativeGlass)
            If dPanelSillPriceAdder = 0 Then
                dPanelSillPriceAdder = 999998
            End If


            If UBound(sBom) > 1 Then
                sLabor = sBom(1)
            End If
            ' A plastic saddle repeats the same filtered lookup against AttrValue, and field 2 of
            ' that value becomes the saddle cost dCustomValue. For any other saddle material,
            ' dCustomValue stays 0.
            If stBomMat = "Plastic" Then

                stBomTemp = "SELECT AttrValue FROM Attributes WHERE "
                stBomTemp &= "Attr1 like '%" & Replace(sPanelMaterial, "'", "''") & "::" & Replace(sPanelGrain, "'", "''") & "%'"
                stBomTemp &= " AND Attr2 like '%" & Replace(sPanelType, "'", "''") & "::" & Replace(sPanelThickness, "'", "''") & "%'"
                stBomTemp &= " AND Attr3 like '%" & Replace(sPanelWithGlass, "'", "''") & "::" & Replace(sGlassSize, "'", "''") & "%::" & Replace(sNewXDoorFrameName, "'", "''") & "%'"
                stBomTemp &= " AND AttrValue like '%" & Replace(sPanelStyle, "'", "''") & "::%'"
                stBomTemp &= " AND GroupID = " & "359"
                stBomItem = ""
                FillAttributeDataset(stBomTemp, oBomTable)
                For Each oBomRow In oBomTable.Rows
                    stBomItem = oBomRow("AttrValue").ToString
                Next oBomRow
                sBom = Split(stBomItem, "::")
                If UBound(sBom) >= 2 Then
                    sLabor = sBom(2)
                End If
                dCustomValue = CommonConstants.Frac2Num(sLabor)
            End If


            bCheckCrossupp = False

            ' Cross-support pricing applies only to these three panel types with multi-point or
            ' single-point hardware. It reads field 4 of sBom, which at this point holds the
            ' AttrValue split if the plastic branch ran.
            If sPanelType = "Standard" Or sPanelType = "Rustic" Or sPanelType = "Craftsman" Then
                If (sHardwareAccessories.Contains("Multi-Point")) Or (sHardwareAccessories.Contains("Single Point")) Then
                    bCheckCrossupp = True
                End If
                If bCheckCrossupp = True Then
                    If UBound(sBom) >= 4 Then
                        If sBom(4) = "No" Then
                            bCheckCrossupp = True
                            ' A "No" in that field adds the "No Edge Prep" charge from table 635
                            ' to the frame-and-sill total later.
                            dCrossuppPrice = oComplexSU.LookupPricingAttr("No Edge Prep", "635", "-", "-", iPriceBookID)
                        Else
                            dCrossuppPrice = 0
                        End If
                    End If
                End If
            End If

            sBomNum = sGlassSize

            ' The glass size answer is the key into attribute group 360, and its parsed value is
            ' the glass cost. A result of 0 on a "Milenix Glass" size triggers the fallback
            ' pricing below.
            sBomLine = CommonConstants.PK_LookupAttribute(oTempSU, "360", sBomNum, "-", "-")

            dGlassCostByRatio = CommonConstants.Frac2Num(sBomLine)
            If dGlassCostByRatio = 0 And sBomNum.Contains("Milenix Glass") Then
                If Not bNewXDoor Then

                    If bLooseGlass = True Then
                        ' Without the new panel rule, only loose glass gets a fallback cost, and
                        ' it comes from the shared custom value routine.
                        dGlassCostByRatio = CSSharedFunctions.CustomValue("CalculateActualGlassCost", oCommon, oComplexSU)
                    End If

                Else
                    ' With the new panel rule, each collected glass sub-unit is priced on its own
                    ' and added to dSubGlassPrice. That total bypasses every factor, markup and
                    ' discount and is added only at the very end.
                    For Each oSubGlass In oSubUnitList
                        bIsSubUnitDone = False
                        dSingleGlassThickness = 0.01

                        dStandardBaseThickNess = CSSharedFunctions.CustomString("CalculateStandardUnitGlassBaseThickness", oCommon, oSubGlass)

                        dSingleWidth = SharedLibrary.MathHelpers.Round(CDbl(oSubGlass.Width), 0.0001, GeneralMath.RoundDirection.Up)
                        dSingleHeight = SharedLibrary.MathHelpers.Round(CDbl(oSubGlass.Height), 0.0001, GeneralMath.RoundDirection.Up)

                        ' Base thickness strings are normalised before the table 1806 lookup:
                        ' "3.1" and "3" become "3.0", "4.7" becomes "5.7", and "8" becomes "8.0".
                        ' After this mapping, only "5.7" and "8.0" set bIsSubUnitDone, which
                        ' switches the rounding precision used for the area.
                        If dStandardBaseThickNess = "3.1" Or dStandardBaseThickNess = "3" Then
                            dStandardBaseThickNess = "3.0"
                        ElseIf dStandardBaseThickNess = "4.7" Then
                            dStandardBaseThickNess = "5.7"
                        ElseIf dStandardBaseThickNess = "8" Then
                            dStandardBaseThickNess = "8.0"
                        End If
                        Select Case dStandardBaseThickNess
                            Case "4.7", "5.7", "8.0"
                                bIsSubUnitDone = True
                        End Select

                        If Not bIsSubUnitDone Then
                            ' Area is the rounded width times height divided by 144, giving square
                            ' feet from inch dimensions.
                            dSingleGlassThickness = GeneralMath.Round(dSingleWidth, 1, GeneralMath.RoundDirection.Nearest) * GeneralMath.Round(dSingleHeight, 1, GeneralMath.RoundDirection.Nearest) / 144
                        Else
                            dSingleGlassThickness = GeneralMath.Round(dSingleWidth, 2, GeneralMath.RoundDirection.Nearest) * GeneralMath.Round(dSingleHeight, 2, GeneralMath.RoundDirection.Nearest) / 144
                        End If


                        ' Any positive area under 3 square feet is charged as 3, so a 1.5 sq ft
                        ' pane is priced as 3. An area that stays at 0.01 or below keeps its own
                        ' value.
                        If dSingleGlassThickness < 3 And dSingleGlassThickness > 0.01 Then
                            dSingleGlassThickness = 3
                        End If
                        dSingleGlassThickness = GeneralMath.Round(dSingleGlassThickness, 0.001, GeneralMath.RoundDirection.Up)
                        dSingleGlassPrice = oComplexSU.LookupPricingAttr("Glass", "1806", dStandardBaseThickNess, "-", iPriceBookID)
                        ' Each pane's area times its thickness price is rounded to the nearest
                        ' 0.05 before being added to the running total.
                        dSubGlassPrice = dSubGlassPrice + SharedLibrary.MathHelpers.Round(dSingleGlassThickness * dSingleGlassPrice, 0.05, GeneralMath.RoundDirection.Nearest)
                    Next
                End If

            End If
            ' Custom glass type or pattern drops only the ratio-based glass cost. The per-pane
            ' total in dSubGlassPrice is kept.
            If sGlassType = "Custom" Or sGlassPattern = "Custom" Then
                dGlassCostByRatio = 0
            End If




            'patch for double 
            If sNewXDoorFrame = "2" Then

                ' A frame multiplier field of "2" doubles both the glass cost and the saddle cost.
                ' For example, glass 40 with saddle 10 becomes 100.
                dGlassCostByRatio = (dGlassCostByRatio + dCustomValue) * 2
            End If

            ' The base cost depends on the kind of part. Panel or complete parts add panel cost,
            ' saddle and glass. Loose glass takes the glass cost plus the saddle when the saddle
            ' material isn't "None". Saddle-only parts take the saddle cost alone.
            If bLooseGlass = False And sComponentPartType <> "Saddle Only" Then
                dPriceBom = dPanelSillPriceAdder + dCustomValue + dGlassCostByRatio
            ElseIf bLooseGlass = True Then
                dPriceBom = dGlassCostByRatio
                If stBomMat <> "None" Then
                    dPriceBom = dPriceBom + dCustomValue
                End If
            ElseIf sComponentPartType = "Saddle Only" Then
                dPriceBom = dCustomValue
            End If

            If sPanelMaterial = "Steel (Fire Rated)" Then
                ' The fire label charge counts twice on a complete unit.
                dFireLabel = oComplexSU.LookupPricingAttr("Fire Label", "635", "-", "-", iPriceBookID)
                If bCompleteUnit = True Then
                    dFireLabel *= 2
                End If
                dPriceBom += dFireLabel
            End If


            ' Doubling applies to double-width complete units and saddle-only parts, and to loose
            ' sash or glass when every sub-unit is included. In the loose glass case, the cost is
            ' rebuilt from the glass cost alone, which drops any saddle amount and fire label
            ' added above.
            If bCompleteUnit = True Then
                If bIsDoubleSize = True Then
                    dPriceBom *= 2
                End If
            ElseIf bLooseSash = True Then
                If bSUAll = True Then
                    dPriceBom *= 2
                End If
            ElseIf bLooseGlass = True Then
                If bSUAll = True Then
                    dPriceBom = dGlassCostByRatio * 2
                End If
            ElseIf sComponentPartType = "Saddle Only" Then
                If bIsDoubleSize = True Then
                    dPriceBom = dCustomValue * 2
                End If
            End If

            dPurchasingFactor = oComplexSU.LookupPricingAttr("PurchasingFactor", "635", "-", "-", iPriceBookID)

            ' The cost is multiplied by the purchasing factor and divided by SGA, both from table
            ' 635. Single division by a zero SGA yields infinity or NaN rather than an error.
            dPriceBom = dPriceBom * dPurchasingFactor

            dSGA = oComplexSU.LookupPricingAttr("SGA", "635", "-", "-", iPriceBookID)

            dPriceBom = dPriceBom / dSGA

            ' Each markup is an amount, the rate times the scaled cost, not a total. When several
            ' groups are set, C overrides A and B overrides both, because each check overwrites
            ' dMarkup.
            If bNewKDoorPriceA = True Then
                sMarkupType = ""

                If sPanelGrain = "Smooth" Then

                    ' Group A markup is keyed by panel style plus "S" for smooth grain or "W" for
                    ' any other grain.
                    sMarkupType = "S"
                Else
                    sMarkupType = "W"
                End If

                dMarkup = oComplexSU.LookupPricingAttr("Markup", "635", sPanelStyle, sMarkupType, iPriceBookID)
                dMarkup = dPriceBom * dMarkup
            End If

            If bNewKDoorPriceC = True Then
                dMarkup = oComplexSU.LookupPricingAttr("MarkupC", "635", "-", "-", iPriceBookID)
                dMarkup = dPriceBom * dMarkup
            End If

            If bNewKDoorPriceB = True Then
                dMarkup = oComplexSU.LookupPricingAttr("MarkupB", "635", "-", "-", iPriceBookID)
                dMarkup = dPriceBom * dMarkup
            End If

        End If

        ' Without the new frame rule, the frame price attribute name is built from series, handing
        ' and height. "6-8", "7-0" and "8-0" map to the suffixes 80, 84 and 96. Other series or
        ' heights leave the name empty, and the lookup below is still made with that empty name.
        If bNewXDoorFrame = False Then

            sTestAttr = ""
            If sSeriesName = "Ultra Series" Then
                ' Ultra series sends "SL" and "SDLT" to the Sdlt names, while Heritage sends only
                ' "SDLT" there. In both series, L, R and S use the single-frame names, and any
                ' other handing uses the "2" names.
                If sUnitHanding = "SL" Or sUnitHanding = "SDLT" Then
                    If sNewXDoorFrameName = "6-8" Then
                        sTestAttr = "SdltUltraFrame80"
                    ElseIf sNewXDoorFrameName = "7-0" Then
                        sTestAttr = "SdltUltraFrame84"
                    ElseIf sNewXDoorFrameName = "8-0" Then
                        sTestAttr = "SdltUltraFrame96"
                    End If
                ElseIf sUnitHanding = "L" Or sUnitHanding = "R" Or sUnitHanding = "S" Then
                    If sNewXDoorFrameName = "6-8" Then
                        sTestAttr = "UltraFrame80"
                    ElseIf sNewXDoorFrameName = "7-0" Then
                        sTestAttr = "UltraFrame84"
                    ElseIf sNewXDoorFrameName = "8-0" Then
                        sTestAttr = "UltraFrame96"
                    End If
                Else
                    If sNewXDoorFrameName = "6-8" Then
                        sTestAttr = "Ultra2Frame80"
                    ElseIf sNewXDoorFrameName = "7-0" Then
                        sTestAttr = "Ultra2Frame84"
                    ElseIf sNewXDoorFrameName = "8-0" Then
                        sTestAttr = "Ultra2Frame96"
                    End If

                End If
            ElseIf sSeriesName = "Heritage Series" Then
                If sUnitHanding = "SDLT" Then
                    If sNewXDoorFrameName = "6-8" Then
                        sTestAttr = "SdltWoodFrame80"
                    ElseIf sNewXDoorFrameName = "7-0" Then
                        sTestAttr = "SdltWoodFrame84"
                    ElseIf sNewXDoorFrameName = "8-0" Then
                        sTestAttr = "SdltWoodFrame96"
                    End If
                ElseIf sUnitHanding = "L" Or sUnitHanding = "R" Or sUnitHanding = "S" Then
                    If sNewXDoorFrameName = "6-8" Then
                        sTestAttr = "WoodFrame80"
                    ElseIf sNewXDoorFrameName = "7-0" Then
                        sTestAttr = "WoodFrame84"
                    ElseIf sNewXDoorFrameName = "8-0" Then
                        sTestAttr = "WoodFrame96"
                    End If
                Else
                    If sNewXDoorFrameName = "6-8" Then
                        sTestAttr = "Wood2Frame80"
                    ElseIf sNewXDoorFrameName = "7-0" Then
                        sTestAttr = "Wood2Frame84"
                    ElseIf sNewXDoorFrameName = "8-0" Then
                        sTestAttr = "Wood2Frame96"
                    End If
                End If
            End If

            dNewXDoorFrame = oComplexSU.LookupPricingAttr(sTestAttr, "635", "-", "-", iPriceBookID)
        End If

        ' The frame and panel amounts are combined according to what the unit includes. A unit
        ' with neither, which is also not loose glass or saddle-only, leaves dFrameAndSillPrice at
        ' 0.
        If bSubUnitIncludedFrame = True And bSubUnitIncludedSash = True Then
            dFrameAndSillPrice = dNewXDoorFrame + dPriceBom + dMarkup
        ElseIf bSubUnitIncludedFrame = True And bSubUnitIncludedSash = False Then
            dFrameAndSillPrice = dNewXDoorFrame
        ElseIf bSubUnitIncludedSash = True And bSubUnitIncludedFrame = False Then
            dFrameAndSillPrice = dPriceBom + dMarkup
        ElseIf bLooseGlass = True Or sComponentPartType = "Saddle Only" Then
            dFrameAndSillPrice = dPriceBom
        End If

        ' A cross-support charge is added regardless of which inclusion branch was taken.
        If dCrossuppPrice <> 0 Then
            dFrameAndSillPrice = dFrameAndSillPrice + dCrossuppPrice
        End If


        dDiscount = oComplexSU.LookupPricingAttr("Discount", "635", "-", "-", iPriceBookID)
        ' Dividing by the table 635 discount turns cost into price, which is then rounded with a
        ' step of 1. For example, 412.6 / 0.5 gives 825.2, which rounds to 825.
        dFinalPrice = dFrameAndSillPrice / dDiscount
        dFinalPrice = SharedLibrary.MathHelpers.Round(dFinalPrice, 1, GeneralMath.RoundDirection.Nearest)


        ' Under the new frame rule, the frame is priced by NewExteriorDoorFramePrice after
        ' rounding, so the discount is not applied to it here.
        If bNewXDoorFrame = True And bSubUnitIncludedFrame = True Then
            dFinalPrice = dFinalPrice + NewExteriorDoorFramePrice(oCommon, oTempSU)
        End If


        dFinalPrice = dFinalPrice + dSubGlassPrice

        Return dFinalPrice
    End Function

#End Region

End Class

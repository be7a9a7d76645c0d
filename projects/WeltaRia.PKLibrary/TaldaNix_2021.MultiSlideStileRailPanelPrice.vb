' Prices one sash panel of a multi-slide door from the answers on its parent unit and on the first
' glass sub-unit beneath it. The starting price comes from the exterior door panel routine or from
' the 4-0 panel table. When rails or stiles are specified, the door is Oversized, or the starting
' price is above 999997, the price is instead built up from separate parts: rail and stile prices
' by size key, a perimeter-based PF stile charge, extruded add-ons and glass by area. Later steps
' may apply a wide-stile surcharge or a panel-thickness multiplier, or replace the total with the
' standard or custom stile-and-rail door price.
Imports WeltaRia.PKLibrary.SharedLibrary
Imports ZALDETIA.Services
#Region " Imports "

Imports WeltaRia
Imports WeltaRia.Support.Convert
Imports TormeVex
Imports System.Math
Imports CalcConstants = WeltaRia.PKLibrary.CommonConstants


#End Region

#Region " Pricing Class "

Partial Public Class TaldaNix_2021

    Inherits VSAPKLibrary
#Region " MultiSlideStileRailPanelPrice "
    ''' <summary>
    ''' Takes the panel sub-unit as oSlabSU and returns its price as a Single. Every question about
    ''' the product is read from the parent window, and every pricing lookup uses that parent's
    ''' price book ID, so the panel must sit under a Prompt-type parent.
    ''' </summary>
    Private Function MultiSlideStileRailPanelPrice(ByVal ocommon As VSACommon, ByVal oSlabSU As Window) As Single
        Dim Use6inchBottomRails As Boolean
        Dim LeftStileIsCurved As Boolean
        Dim RightStileIsCurved As Boolean
        Dim BottomRailIsCurved As Boolean
        Dim IsCustomStileRailDoor As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsVistaLuxe As Boolean
        Dim BottomRailIsCustom As Boolean
        Dim LeftStileIsCustom As Boolean
        Dim RightStileIsCustom As Boolean
        Dim TopRailIsCustom As Boolean
        Dim UseLengthMultiplier As Boolean
        Dim MultiSlide4_0Panel As Boolean
        Dim Use258BottomRail As Boolean
        Dim Use258TopRail As Boolean
        Dim Use12inchBottomRail As Boolean
        Dim Use6inchLeftStiles As Boolean
        Dim Use6inchRightStiles As Boolean
        Dim Use6inchTopRails As Boolean
        Dim IsEqualRail As Boolean
        Dim IsEqualStile As Boolean
        Dim TopRailIsCurved As Boolean
        Dim IsCustomCurve As Boolean
        ' Holds the "Glass" sub-units of this panel; only the first entry is ever read, for glass
        ' size and for the custom rail and stile answers.
        Dim CurrentMultiSlideVLGlasses As WindowList
        Dim LibraryID As Integer
        Dim ParentStile As AWindow
        Dim ocurrpanel As Window
        Dim AluminumRightStilesPrice As Single
        Dim AluminumLeftStilesPrice As Single
        Dim PanelTopPrice As Single
        Dim BottomRailPrice As Single
        Dim ExtrudedBottomRailPrice As Single
        Dim PanelBottomPrice As Single
        Dim MiteredLitePrice As Single
        Dim AluminumTopPrice As Single
        Dim CustomBottomRail As Single
        Dim AluminumBottomPrice As Single
        Dim CustomLeftStile As Single
        Dim LeftXProfilePrice As Single
        Dim CustomRightStile As Single
        Dim xProfilePrice As Single
        Dim CustomTopRail As Single
        Dim ParentHgt As Single
        Dim ParentWdt As Single
        Dim CornerKeystoneHeight As Single
        Dim LeftStilePrice As Single
        Dim ExtrudedLeftStilePrice As Single
        Dim CornerKeystoneWidth As Single
        Dim LeftStileCutHeight As Single
        Dim UnitMultiplier As Single
        Dim SashHgt As Single
        Dim SashWdt As Single
        Dim PFStilesPrice As Single
        Dim ExtrudedPFStilesPrice As Single
        Dim BottomRailFeet As Single
        Dim SashUnitPerimeterTotalFeet As Single
        Dim TopRailCornerKeystonePrice As Single
        Dim RightStilePrice As Single
        Dim ExtrudedRightStilePrice As Single
        Dim BottomRailCornerKeystonePrice As Single
        Dim RightStileCutHeight As Single
        Dim CutHgt As Single
        Dim CutWdt As Single
        Dim CutPerimeterTotalFeet As Single
        Dim SashOSMHeight As Single
        Dim SashOSMWidth As Single
        Dim CalcPanelPrice As Single
        Dim ParentWdtCalc As Single
        Dim ExtrudedTopPrice As Single
        Dim TopRailPrice As Single
        Dim ExtrudedTopRailPrice As Single
        Dim ExtrudedBottomPrice As Single
        Dim TopRailCutWidth As Single
        Dim TR_GlassQuestionAnswer As String
        Dim NominalSizeAnswer As String
        Dim TR_PanelStyleAnswer As String
        Dim SashThickness As String
        Dim PricingLookupSize As String
        Dim TR_SashMaterialAnswer As String
        Dim ParentSeriesCostID As String
        Dim ParentSeries As String
        Dim VL_BottomRailAnswer As String
        Dim VL_LeftStileAnswer As String
        Dim VL_RightStileAnswer As String
        Dim VL_TopRailAnswer As String
        Dim ComboXDOpsUnit As String
        Dim TopRailLengthMultiplier As Single
        Dim ExtrudedTopRailFeet As Single
        Dim BottomRailLengthMultiplier As Single
        Dim ExtrudedBottomRailFeet As Single
        Dim LeftStileLengthMultiplier As Single
        Dim ExtrudedLeftStileFeet As Single
        Dim RightStileLengthMultiplier As Single
        Dim ExtrudedRightStileFeet As Single
        Dim GlassPrice As Single
        Dim GlassHeight As Single
        Dim GlassWidth As Single
        Dim GlassArea As Single
        Dim GlassType As String
        Dim GlassConstruction As String
        Dim ExtrudedStileFeet As Single
        Dim ExtrudedTopRail258Feet As Single
        Dim TopRail258Price As Single
        Dim BottomRailExtrusionFeet As Single
        Dim ExtrudedTotal As Single
        Dim WideStilePrice As Single
        Dim TopRailSeriesParentSize As Single = 0
        Dim BottomRailSeriesParentSize As Single = 0
        Dim ParentStilePricing As Single = 0
        Dim TopRailQuote As Single = 0
        Dim TotalPanelPrice As Single = 0
        Dim BottomRailQuote As Single = 0
        Dim CuttingMarginFee As Single = 0
        Dim MSVLGlassTotalUnitsArea As Single = 0

        ' The parent found here supplies every unit-level question, the series, and the object
        ' that performs the part lookups below.
        ParentStile = CSSharedFunctions.GetParentWindow(oSlabSU, SubUnitTypes.Prompt)
        LibraryID = GetPriceBookID(ParentStile.LibraryObject)

        NominalSizeAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentStile, "Unit", "Nominal Size", False, "")
        TR_SashMaterialAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentStile, "Unit", "Sash Material", True, "")
        TR_PanelStyleAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentStile, "Unit", "Panel Style", True, "")
        TR_GlassQuestionAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentStile, "Glass", "Glass", True, "")
        ' When the glass answer is "Other", the free-entry "Other Glass" answer is used instead,
        ' so the H-K/Solar test further down sees the specific glass name.
        If TR_GlassQuestionAnswer = "Other" Then
            TR_GlassQuestionAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentStile, "Glass", "Other Glass", True, "")
        End If
        PricingLookupSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentStile, "Unit", "Pricing Lookup", False, "")
        SashThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentStile, "Unit", "Panel Thickness", True, "")

        IsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(ParentStile)
        IsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(ParentStile)
        IsCustomStileRailDoor = CSSharedFunctions.CC_IsCustomStileRailDoor(ParentStile)

        ParentWdt = 0
        ParentHgt = 0
        ParentWdtCalc = 0
        UnitMultiplier = 0
        CustomTopRail = 0
        CustomBottomRail = 0
        CustomLeftStile = 0
        CustomRightStile = 0

        CurrentMultiSlideVLGlasses = New WindowList
        ' The glass sub-units are copied into a WindowList so the first one can be reached by
        ' index.
        For Each ocurrpanel In CalcConstants.FindSubUnits(oSlabSU, "Glass")
            CurrentMultiSlideVLGlasses.Add(ocurrpanel)
        Next

        ' With no glass sub-unit, the glass dimensions and the four custom sizes stay 0, and the
        ' glass area later falls to its 2 sq ft minimum.
        If CurrentMultiSlideVLGlasses.Count > 0 Then
            ParentWdt = CurrentMultiSlideVLGlasses(0).Width
            ParentHgt = CurrentMultiSlideVLGlasses(0).Height
            ' ParentWdtCalc is the glass area in square feet; for example, 24 x 36 inches gives
            ' 864 / 144 = 6.
            ParentWdtCalc = ParentWdt * ParentHgt / 144
            If CurrentMultiSlideVLGlasses(0).QuestionGroups("Unit") Is Nothing = False Then
                ' Only the presence of the "Custom Top Rail" question is checked; the bottom rail,
                ' left stile and right stile questions are then read from the same group as well.
                If CurrentMultiSlideVLGlasses(0).QuestionGroups("Unit").Questions("Custom Top Rail") Is Nothing = False Then
                    CustomTopRail = CurrentMultiSlideVLGlasses(0).QuestionGroups("Unit").Questions("Custom Top Rail").CurrentFloatValue
                    CustomBottomRail = CurrentMultiSlideVLGlasses(0).QuestionGroups("Unit").Questions("Custom Bottom Rail").CurrentFloatValue
                    CustomLeftStile = CurrentMultiSlideVLGlasses(0).QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue
                    CustomRightStile = CurrentMultiSlideVLGlasses(0).QuestionGroups("Unit").Questions("Custom Right Stile").CurrentFloatValue
                End If
            End If
        End If

        ' These answers stay empty when there is no glass sub-unit. Under a "Specify" panel style,
        ' empty answers pass every custom test below, yet match no size key, so their part prices
        ' stay 0.
        VL_TopRailAnswer = ""
        VL_BottomRailAnswer = ""
        VL_LeftStileAnswer = ""
        VL_RightStileAnswer = ""

        If CurrentMultiSlideVLGlasses.Count > 0 Then
            VL_TopRailAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurrentMultiSlideVLGlasses(0), "Unit", "Specify Top Rail", True, "")
            VL_BottomRailAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurrentMultiSlideVLGlasses(0), "Unit", "Specify Bottom Rail", True, "")
            VL_LeftStileAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurrentMultiSlideVLGlasses(0), "Unit", "Specify Left Stile", True, "")
            VL_RightStileAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurrentMultiSlideVLGlasses(0), "Unit", "Specify Right Stile", True, "")
        End If

        'Retrieve the series costid for the details
        ParentSeries = ParentStile.SeriesName
        ParentSeriesCostID = ParentStile.SeriesID

        TopRailPrice = 0
        BottomRailPrice = 0
        LeftStilePrice = 0
        RightStilePrice = 0
        ExtrudedTopRailPrice = 0
        ExtrudedBottomRailPrice = 0
        ExtrudedLeftStilePrice = 0
        ExtrudedRightStilePrice = 0
        PanelTopPrice = 0
        PanelBottomPrice = 0
        MiteredLitePrice = 0
        ExtrudedTopPrice = 0
        ExtrudedBottomPrice = 0
        TopRailCutWidth = 0
        CornerKeystoneHeight = 0
        CornerKeystoneWidth = 0
        LeftStileCutHeight = 0
        TopRailCornerKeystonePrice = 0
        BottomRailCornerKeystonePrice = 0
        RightStileCutHeight = 0
        xProfilePrice = 0
        AluminumTopPrice = 0
        AluminumBottomPrice = 0
        LeftXProfilePrice = 0
        PFStilesPrice = 0
        ExtrudedPFStilesPrice = 0
        AluminumLeftStilesPrice = 0
        AluminumRightStilesPrice = 0
        BottomRailIsCurved = False
        Use6inchBottomRails = False
        LeftStileIsCurved = False
        RightStileIsCurved = False
        TopRailIsCustom = False
        BottomRailIsCustom = False
        LeftStileIsCustom = False
        RightStileIsCustom = False
        Use258TopRail = False
        Use258BottomRail = False
        Use6inchLeftStiles = False
        Use6inchRightStiles = False
        Use6inchTopRails = False
        Use12inchBottomRail = False
        MultiSlide4_0Panel = False
        IsCustomCurve = False
        IsEqualRail = False
        IsEqualStile = False
        TopRailIsCurved = False
        UseLengthMultiplier = False

        ' The OSM width and height set the rail and stile lengths below. The cut perimeter uses
        ' the sub-unit's own Width and Height instead.
        SashOSMWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", ocommon, oSlabSU)
        SashOSMHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", ocommon, oSlabSU)

        SashHgt = 0
        SashWdt = 0
        BottomRailFeet = 0

        SashHgt = oSlabSU.Height
        SashWdt = oSlabSU.Width
        ComboXDOpsUnit = ""

        CutHgt = MathHelpers.Round(SashHgt, 2, GeneralMath.RoundDirection.Nearest)
        CutWdt = MathHelpers.Round(SashWdt, 2, GeneralMath.RoundDirection.Nearest)
        ' The perimeter in feet from both sides and both ends; for example, 36 x 80 inches gives
        ' (36 + 80) * 2 / 12 = 19.33 feet.
        CutPerimeterTotalFeet = (CutWdt + CutHgt) * 2 / 12
        SashUnitPerimeterTotalFeet = (SashWdt + SashHgt) * 2 / 12
        CalcPanelPrice = 0

        If IsMultiSlide And NominalSizeAnswer.Contains("4-0") Then
            MultiSlide4_0Panel = True
        End If

        ' VistaLuxe units are always treated as extruded, which changes the 4-0 table column below
        ' and turns on every extruded add-on.
        If IsVistaLuxe Then
            TR_SashMaterialAnswer = "Extruded"
        End If

        ' Standard sizes take the exterior door panel routine and 4-0 sizes take the table keyed
        ' by nominal size and sash material. "Oversized" matches neither branch, so its starting
        ' price stays 0 and it is itemized below.
        If NominalSizeAnswer <> "Oversized" And Not NominalSizeAnswer.Contains("4-0") Then
            CalcPanelPrice = CSSharedFunctions.CustomValue("ReturnExteriorDoorPanelPrice", Nothing, oSlabSU)
            TotalPanelPrice = CalcPanelPrice
        ElseIf NominalSizeAnswer.Contains("4-0") Then
            CalcPanelPrice = DataAccess.LookupPricingAttr("XD MultiSlide 4-0 Panel Prices 2017", "0", NominalSizeAnswer, TR_SashMaterialAnswer, LibraryID)
            TotalPanelPrice = CalcPanelPrice
        End If

        ' The custom flags are set only inside this block. The left and right stile blocks further
        ' down sit outside it, but they can still run only when the panel style contains
        ' "Specify".
        If TR_PanelStyleAnswer.Contains("Specify") Then
            ' A rail or stile counts as custom unless its answer contains "Standard" or is exactly
            ' 3 inches. For the bottom rail, any answer that starts with "4" also counts as
            ' standard.
            If Not VL_TopRailAnswer.Contains("Standard") And VL_TopRailAnswer <> "3""" Then
                TopRailIsCustom = True
            End If

            If Not VL_BottomRailAnswer.Contains("Standard") And Not VL_BottomRailAnswer.StartsWith("4") Then
                BottomRailIsCustom = True
                If VL_BottomRailAnswer = "6""" Then
                    Use6inchBottomRails = True
                End If
            End If

            If Not VL_LeftStileAnswer.Contains("Standard") And VL_LeftStileAnswer <> "3""" Then
                LeftStileIsCustom = True
            End If

            If Not VL_RightStileAnswer.Contains("Standard") And VL_RightStileAnswer <> "3""" Then
                RightStileIsCustom = True
            End If

            'TOP RAIL
            If TopRailIsCustom Then
                ComboXDOpsUnit = ""
                UseLengthMultiplier = False
                ' VB And binds tighter than Or, so this matches a 6-inch answer, or a 5-inch
                ' answer on VistaLuxe. Both are priced as TopRail6.
                If VL_TopRailAnswer = "6""" Or IsVistaLuxe And VL_TopRailAnswer = "5""" Then
                    ComboXDOpsUnit = "TopRail6"
                    UseLengthMultiplier = True
                    ' Use6inchTopRails feeds the wide-stile surcharge further down, which is never
                    ' applied to Oversized units; that is why the flag is left off for them.
                    If NominalSizeAnswer <> "Oversized" Then
                        Use6inchTopRails = True
                    End If
                ElseIf VL_TopRailAnswer = "Custom Top Rail" AndAlso CustomTopRail > 0 AndAlso CustomTopRail <> 3 Then
                    If CustomTopRail <= 6 Then
                        ComboXDOpsUnit = "TopRail6"
                        UseLengthMultiplier = True
                    ElseIf CustomTopRail <= 9 Then
                        ComboXDOpsUnit = "TopRail9"
                        UseLengthMultiplier = True
                    ElseIf CustomTopRail <= 13.25 Then
                        ComboXDOpsUnit = "BottomRail13"
                    ElseIf CustomTopRail <= 18 Then
                        ComboXDOpsUnit = "BottomRail18"
                    ElseIf CustomTopRail <= 24 Then
                        ComboXDOpsUnit = "BottomRail24"
                    End If
                End If

                ' The multiplier is the rounded OSM width in feet, so the TopRail keys are priced
                ' per foot. The BottomRail keys reused for deep top rails are not scaled.
                TopRailLengthMultiplier = 1
                TopRailCutWidth = MathHelpers.Round(SashOSMWidth, 2, GeneralMath.RoundDirection.Nearest)
                TopRailLengthMultiplier = TopRailCutWidth / 12

                If ComboXDOpsUnit <> "" Then
                    ' Code "175" gives the part price for the chosen key; the matching "176"
                    ' lookups below give the extruded add-on for the same key.
                    TopRailPrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "175", "-", "-", LibraryID)
                    If UseLengthMultiplier AndAlso ComboXDOpsUnit.Contains("TopRail") Then
                        TopRailPrice *= TopRailLengthMultiplier
                    End If
                    If TR_SashMaterialAnswer = "Extruded" Then
                        ExtrudedTopRailFeet = 1
                        ' The extruded length is the OSM width in feet, rounded at 0.5, with a
                        ' 2-foot floor; for example, an 18-inch width gives 1.5 feet, which the
                        ' floor raises to 2.
                        ExtrudedTopRailFeet = SashOSMWidth / 12
                        ExtrudedTopRailFeet = MathHelpers.Round(ExtrudedTopRailFeet, 0.5, GeneralMath.RoundDirection.Nearest)
                        If ExtrudedTopRailFeet < 2 Then
                            ExtrudedTopRailFeet = 2
                        End If
                        ExtrudedTopRailPrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "176", "-", "-", LibraryID)
                        ' Only the TopRail keys are multiplied by length. Extruded prices for the
                        ' BottomRail13/18/24 keys used here stay flat.
                        If ComboXDOpsUnit.Contains("TopRail") Then
                            ExtrudedTopRailPrice *= ExtrudedTopRailFeet
                        End If
                    End If
                End If
            End If

            'BOTTOM RAIL
            If BottomRailIsCustom Then
                ' UseLengthMultiplier stays False and BottomRailLengthMultiplier stays 1 in this
                ' block, so the base bottom rail price is the flat price for its key.
                UseLengthMultiplier = False
                ComboXDOpsUnit = ""
                If VL_BottomRailAnswer = "6""" Then
                    ComboXDOpsUnit = "BottomRail6"
                ElseIf VL_BottomRailAnswer = "4 9/16""" Then
                    ComboXDOpsUnit = "BottomRail4"
                ElseIf VL_BottomRailAnswer = "12 5/8""" Then
                    ComboXDOpsUnit = "BottomRail13"
                    Use12inchBottomRail = True
                ElseIf VL_BottomRailAnswer = "10""" And IsVistaLuxe Then
                    ComboXDOpsUnit = "BottomRail13"
                    Use12inchBottomRail = True
                ElseIf VL_BottomRailAnswer = "Custom Bottom Rail" AndAlso CustomBottomRail > 0 AndAlso CustomBottomRail <> 3 Then
                    ' A typed bottom rail size is mapped by upper bound: up to 13.25 inches gives
                    ' BottomRail13, up to 18 gives BottomRail18, and up to 24 gives BottomRail24.
                    ' Larger sizes, and exactly 3, get no key.
                    If CustomBottomRail <= 13.25 Then
                        ComboXDOpsUnit = "BottomRail13"
                    ElseIf CustomBottomRail <= 18 Then
                        ComboXDOpsUnit = "BottomRail18"
                    ElseIf CustomBottomRail <= 24 Then
                        ComboXDOpsUnit = "BottomRail24"
                    End If
                End If

                BottomRailLengthMultiplier = 1

                If ComboXDOpsUnit <> "" Then
                    BottomRailPrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "175", "-", "-", LibraryID)
                    If UseLengthMultiplier AndAlso ComboXDOpsUnit.Contains("BottomRail") Then
                        BottomRailPrice *= BottomRailLengthMultiplier
                    End If
                    If TR_SashMaterialAnswer = "Extruded" Then
                        ExtrudedBottomRailFeet = 1
                        ' Every bottom rail key contains "BottomRail", so the extruded bottom rail
                        ' price is always scaled by the width in feet, with a 2-foot floor; for
                        ' example, 36 inches gives 3 feet.
                        ExtrudedBottomRailFeet = SashOSMWidth / 12
                        ExtrudedBottomRailFeet = MathHelpers.Round(ExtrudedBottomRailFeet, 0.5, GeneralMath.RoundDirection.Nearest)
                        If ExtrudedBottomRailFeet < 2 Then
                            ExtrudedBottomRailFeet = 2
                        End If
                        ExtrudedBottomRailPrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "176", "-", "-", LibraryID)
                        If ComboXDOpsUnit.Contains("BottomRail") Then
                            ExtrudedBottomRailPrice *= ExtrudedBottomRailFeet
                        End If
                    End If
                End If
            End If
        End If

        'LEFT STILE
        If LeftStileIsCustom Then
            ComboXDOpsUnit = ""
            LeftStileLengthMultiplier = 1
            UseLengthMultiplier = False
            ' The stile multiplier is the rounded OSM height in feet; an 84-inch height gives 7,
            ' so a Stiles6 price per foot is multiplied by 7.
            LeftStileCutHeight = MathHelpers.Round(SashOSMHeight, 2, GeneralMath.RoundDirection.Nearest)
            LeftStileLengthMultiplier = LeftStileCutHeight / 12
            ' The 4 9/16 inch stile is priced flat as Stiles4. Any answer starting with "6", or
            ' "5" on VistaLuxe, is priced per foot as Stiles6.
            If VL_LeftStileAnswer.Contains("4 9/16""") Then
                ComboXDOpsUnit = "Stiles4"
            ElseIf VL_LeftStileAnswer.StartsWith("6") Or IsVistaLuxe And VL_LeftStileAnswer = "5""" Then
                Use6inchLeftStiles = True
                ComboXDOpsUnit = "Stiles6"
                UseLengthMultiplier = True
            ElseIf VL_LeftStileAnswer = "Custom Left Stile" AndAlso CustomLeftStile > 0 AndAlso CustomLeftStile <> 3 Then
                ' A typed width below 4.5625 inches gives the flat WideStiles4 price. Up to 6
                ' inches gives Stiles6 and up to 9 gives Stiles9, both per foot. Wider stiles, and
                ' exactly 3, get no key.
                If CustomLeftStile < 4.5625 Then
                    ComboXDOpsUnit = "WideStiles4"
                ElseIf CustomLeftStile <= 6 Then
                    ComboXDOpsUnit = "Stiles6"
                    UseLengthMultiplier = True
                ElseIf CustomLeftStile <= 9 Then
                    ComboXDOpsUnit = "Stiles9"
                    UseLengthMultiplier = True
                End If
            End If

            If ComboXDOpsUnit <> "" Then
                LeftStilePrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "175", "-", "-", LibraryID)
                If UseLengthMultiplier AndAlso ComboXDOpsUnit.Contains("Stile") Then
                    LeftStilePrice *= LeftStileLengthMultiplier
                End If
                If TR_SashMaterialAnswer = "Extruded" Then
                    ExtrudedLeftStileFeet = 1
                    ' The extruded stile length is the OSM height in feet, rounded at 0.5, with a
                    ' 2-foot floor. Every stile key contains "Stile", so this length is always
                    ' applied.
                    ExtrudedLeftStileFeet = SashOSMHeight / 12
                    ExtrudedLeftStileFeet = MathHelpers.Round(ExtrudedLeftStileFeet, 0.5, GeneralMath.RoundDirection.Nearest)
                    If ExtrudedLeftStileFeet < 2 Then
                        ExtrudedLeftStileFeet = 2
                    End If
                    ExtrudedLeftStilePrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "176", "-", "-", LibraryID)
                    If ComboXDOpsUnit.Contains("Stile") Then
                        ExtrudedLeftStilePrice *= ExtrudedLeftStileFeet
                    End If
                End If
            End If
        End If

        'RIGHT STILE
        If RightStileIsCustom Then
            ComboXDOpsUnit = ""
            RightStileLengthMultiplier = 1
            UseLengthMultiplier = False
            ' The right stile follows the same rules and size bounds as the left stile, using the
            ' same OSM height.
            RightStileCutHeight = MathHelpers.Round(SashOSMHeight, 2, GeneralMath.RoundDirection.Nearest)
            RightStileLengthMultiplier = RightStileCutHeight / 12
            If VL_RightStileAnswer.Contains("4 9/16""") Then
                ComboXDOpsUnit = "Stiles4"
            ElseIf VL_RightStileAnswer.StartsWith("6") Or IsVistaLuxe And VL_RightStileAnswer = "5""" Then
                Use6inchRightStiles = True
                ComboXDOpsUnit = "Stiles6"
                UseLengthMultiplier = True
            ElseIf VL_RightStileAnswer = "Custom Right Stile" AndAlso CustomRightStile > 0 AndAlso CustomRightStile <> 3 Then
                If CustomRightStile < 4.5625 Then
                    ComboXDOpsUnit = "WideStiles4"
                ElseIf CustomRightStile <= 6 Then
                    ComboXDOpsUnit = "Stiles6"
                    UseLengthMultiplier = True
                ElseIf CustomRightStile <= 9 Then
                    ComboXDOpsUnit = "Stiles9"
                    UseLengthMultiplier = True
                End If
            End If

            If ComboXDOpsUnit <> "" Then
                RightStilePrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "175", "-", "-", LibraryID)
                If UseLengthMultiplier AndAlso ComboXDOpsUnit.Contains("Stile") Then
                    RightStilePrice *= RightStileLengthMultiplier
                End If
                If TR_SashMaterialAnswer = "Extruded" Then
                    ExtrudedRightStileFeet = 1
                    ExtrudedRightStileFeet = SashOSMHeight / 12
                    ExtrudedRightStileFeet = MathHelpers.Round(ExtrudedRightStileFeet, 0.5, GeneralMath.RoundDirection.Nearest)
                    If ExtrudedRightStileFeet < 2 Then
                        ExtrudedRightStileFeet = 2
                    End If
                    ExtrudedRightStilePrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "176", "-", "-", LibraryID)
                    If ComboXDOpsUnit.Contains("Stile") Then
                        ExtrudedRightStilePrice *= ExtrudedRightStileFeet
                    End If
                End If
            End If
        End If

        ' Any custom part, a starting price above 999997, or an Oversized unit switches to the
        ' itemized total built in this block, which replaces the starting price.
        If TopRailIsCustom Or BottomRailIsCustom Or LeftStileIsCustom Or RightStileIsCustom Or CalcPanelPrice > 999997 Or NominalSizeAnswer = "Oversized" Then
            ComboXDOpsUnit = "PFStiles"
            PFStilesPrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "175", "-", "-", LibraryID)
            ' The PF stile rate is applied to the whole cut perimeter, whether or not any side is
            ' custom; for example, 19.33 feet times the rate per foot.
            PFStilesPrice *= CutPerimeterTotalFeet
            PFStilesPrice = MathHelpers.Round(PFStilesPrice, 1, GeneralMath.RoundDirection.Nearest)

            If TR_SashMaterialAnswer = "Extruded" Then
                ExtrudedStileFeet = 0
                ExtrudedTopRail258Feet = 0
                ' The extruded PF length adds the raw sash height for each non-custom stile, and
                ' the width for a non-custom top rail, in inches. For a 36 x 80 sash with only the
                ' top rail custom, that is 160 inches.
                If Not LeftStileIsCustom Then
                    ExtrudedStileFeet = SashHgt
                End If
                If Not RightStileIsCustom Then
                    ExtrudedStileFeet += SashHgt
                End If
                If Not TopRailIsCustom Then
                    If Not Use258TopRail Then
                        ExtrudedStileFeet += SashWdt
                    Else
                        ExtrudedTopRail258Feet = SashWdt
                    End If
                End If

                ' Under a "Specify" style with a custom bottom rail, BottomRailFeet stays 0.
                ' Otherwise it is the width in feet, which is set again below before use.
                If TR_PanelStyleAnswer.Contains("Specify") Then
                    If Not BottomRailIsCustom Then
                        BottomRailFeet = SashWdt / 12
                    End If
                Else
                    BottomRailFeet = SashWdt / 12
                End If

                If ExtrudedStileFeet > 0 Then
                    ' The inches are converted to feet and given a 2-foot floor; for example, 160
                    ' inches becomes 13.33 feet.
                    ExtrudedStileFeet /= 12
                    If ExtrudedStileFeet > 0 And ExtrudedStileFeet < 2 Then
                        ExtrudedStileFeet = 2
                    End If
                    If ExtrudedStileFeet > 0 Then
                        ExtrudedPFStilesPrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "176", "-", "-", LibraryID)
                        ExtrudedPFStilesPrice *= ExtrudedStileFeet
                        ExtrudedPFStilesPrice = MathHelpers.Round(ExtrudedPFStilesPrice, 1, GeneralMath.RoundDirection.Nearest)
                    End If
                End If

                If ExtrudedTopRail258Feet > 0 Then
                    TopRail258Price = 0
                    ExtrudedTopRail258Feet /= 12
                    If ExtrudedTopRail258Feet > 0 And ExtrudedTopRail258Feet < 2 Then
                        ExtrudedTopRail258Feet = 2
                    End If
                    If ExtrudedTopRail258Feet > 0 Then
                        ComboXDOpsUnit = "TopRail258"
                        TopRail258Price = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "176", "-", "-", LibraryID)
                        TopRail258Price *= ExtrudedTopRail258Feet
                        TopRail258Price = MathHelpers.Round(TopRail258Price, 1, GeneralMath.RoundDirection.Nearest)
                        ExtrudedPFStilesPrice += TopRail258Price
                    End If
                End If

                ' A non-custom bottom rail gets its extruded price here, from BottomRail7 (or
                ' BottomRail258) over the width in feet with a 2-foot floor. A custom bottom rail
                ' keeps the price from its own block above.
                If Not BottomRailIsCustom Then
                    BottomRailFeet = SashWdt / 12
                    If Not Use258BottomRail Then
                        ComboXDOpsUnit = "BottomRail7"
                    Else
                        ComboXDOpsUnit = "BottomRail258"
                    End If
                    BottomRailExtrusionFeet = BottomRailFeet
                    If BottomRailExtrusionFeet > 0 And BottomRailExtrusionFeet < 2 Then
                        BottomRailExtrusionFeet = 2
                    End If
                    ExtrudedBottomRailPrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "176", "-", "-", LibraryID)
                    ExtrudedBottomRailPrice *= BottomRailExtrusionFeet
                    ExtrudedBottomRailPrice = MathHelpers.Round(ExtrudedBottomRailPrice, 1, GeneralMath.RoundDirection.Nearest)
                End If
            End If

            GlassPrice = 0
            GlassType = ""
            GlassConstruction = "TE"
            ' Glass is priced with construction "TE" under key HK for H-K or Solar answers, and
            ' under SGL for anything else.
            If TR_GlassQuestionAnswer.Contains("H-K") Or TR_GlassQuestionAnswer.Contains("Solar") Then
                GlassType = "HK"
            Else
                GlassType = "SGL"
            End If
            GlassWidth = MathHelpers.Round(ParentWdt, 2, GeneralMath.RoundDirection.Nearest)
            GlassHeight = MathHelpers.Round(ParentHgt, 2, GeneralMath.RoundDirection.Nearest)
            ' The area in square feet is taken from the first glass sub-unit. A 10 x 20 inch lite
            ' gives 1.39, which the 2 sq ft minimum below raises to 2.
            GlassArea = GlassWidth * GlassHeight / 144
            GlassPrice = ParentStile.LookupPricingAttr(GlassType, "186", GlassConstruction, "-", LibraryID)
            If GlassArea < 2 Then
                GlassArea = 2
            End If
            ' The minimum area is applied after the rate lookup but before the multiplication, so
            ' small lites are charged as 2 sq ft.
            GlassPrice = GlassArea * GlassPrice
            GlassPrice = MathHelpers.Round(GlassPrice, 1, GeneralMath.RoundDirection.Nearest)

            ' The itemized total is the four part prices, PF stiles and glass. Extruded add-ons
            ' are included only when the material is extruded, and the result is rounded at 0.05.
            TotalPanelPrice = TopRailPrice + BottomRailPrice + LeftStilePrice + RightStilePrice + PFStilesPrice + GlassPrice
            If TR_SashMaterialAnswer = "Extruded" Then
                ExtrudedTotal = 0
                ExtrudedTotal = ExtrudedTopRailPrice + ExtrudedBottomRailPrice + ExtrudedLeftStilePrice + ExtrudedRightStilePrice + ExtrudedPFStilesPrice
                TotalPanelPrice += ExtrudedTotal
            End If
            TotalPanelPrice = MathHelpers.Round(TotalPanelPrice, 0.05, GeneralMath.RoundDirection.Nearest)
        End If

        ' In this test, both 6-inch stiles, a 12-inch bottom rail or a 6-inch top rail qualifies,
        ' unless a 6-inch bottom rail is specified or the bottom rail is curved. The result
        ' replaces any itemized total with the starting price plus the surcharge.
        If NominalSizeAnswer <> "Oversized" AndAlso ((Use6inchLeftStiles And Use6inchRightStiles Or Use12inchBottomRail Or Use6inchTopRails) And Not Use6inchBottomRails And Not BottomRailIsCurved) Then
            WideStilePrice = 0
            ' A 6-inch top rail alone, or two 6-inch stiles, uses WideStiles6Both. A 12-inch
            ' bottom rail with either 6-inch stile uses WideStiles6and12, and the 12-inch rail
            ' alone uses BottomRail12.
            If Not Use12inchBottomRail Then
                ComboXDOpsUnit = "WideStiles6Both"
            ElseIf Use12inchBottomRail And (Use6inchLeftStiles Or Use6inchRightStiles) Then
                ComboXDOpsUnit = "WideStiles6and12"
            ElseIf Use12inchBottomRail Then
                ComboXDOpsUnit = "BottomRail12"
            End If
            ' Extruded sashes take the surcharge from code 176, and other materials from 175.
            If TR_SashMaterialAnswer = "Extruded" Then
                WideStilePrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "176", "-", "-", LibraryID)
            Else
                WideStilePrice = ParentStile.LookupPricingAttr(ComboXDOpsUnit, "175", "-", "-", LibraryID)
            End If
            TotalPanelPrice = CalcPanelPrice + WideStilePrice
        End If

        ' Panels 2 1/4 inches thick are scaled by a multiplier keyed by the pricing lookup size,
        ' then rounded.
        If SashThickness = "2 1/4""" Then
            UnitMultiplier = DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", PricingLookupSize, "", LibraryID)
            TotalPanelPrice *= UnitMultiplier
            TotalPanelPrice = MathHelpers.Round(TotalPanelPrice, 1, GeneralMath.RoundDirection.Nearest)
        End If

        ' For doors that are not custom stile-and-rail, the total computed above is replaced. Any
        ' panel style other than "Full Lite", or any size that is neither Oversized nor 4-0, takes
        ' the exterior door panel price, without the thickness multiplier applied above.
        If Not IsCustomStileRailDoor Then
            If TR_PanelStyleAnswer <> "Full Lite" Or NominalSizeAnswer <> "Oversized" And Not NominalSizeAnswer.Contains("4-0") Then
                CalcPanelPrice = CSSharedFunctions.CustomValue("ReturnExteriorDoorPanelPrice", Nothing, oSlabSU)
                TotalPanelPrice = CalcPanelPrice
            ElseIf NominalSizeAnswer.Contains("4-0") Then
                CalcPanelPrice = DataAccess.LookupPricingAttr("XD MultiSlide 4-0 Panel Prices 2017", "0", NominalSizeAnswer, TR_SashMaterialAnswer, LibraryID)
                If SashThickness = "2 1/4""" Then
                    UnitMultiplier = DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", PricingLookupSize, "", LibraryID)
                    CalcPanelPrice *= UnitMultiplier
                    CalcPanelPrice = MathHelpers.Round(CalcPanelPrice, 1, GeneralMath.RoundDirection.Nearest)
                End If
                TotalPanelPrice = CalcPanelPrice
            End If
        End If

        ' Custom stile-and-rail doors that are multi-slide stile-and-rail overlap products are
        ' priced by the custom door routine, which replaces everything computed above.
        If IsCustomStileRailDoor AndAlso (CSSharedFunctions.CC_IsMultiSlide(ParentStile) And CSSharedFunctions.IsStileAndRailOverlapProduct(ParentStile)) Then
            TotalPanelPrice = CSSharedFunctions.CustomValue("ReturnCustomStileRailDoorPrice", ocommon, oSlabSU)
        End If

        ' The returned price is whichever total was set last in the steps above.
        Return TotalPanelPrice
    End Function
#End Region

End Class

#End Region

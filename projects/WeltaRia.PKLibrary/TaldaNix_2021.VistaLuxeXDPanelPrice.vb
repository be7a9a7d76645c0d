' Prices two kinds of VistaLuxe units for this partial library class, each returned as a Single
' gross sell. The panel routine reads the unit's answers about operation, stile and rail widths,
' panel style and thickness. From these it picks a pricing key such as "Inswing 3/5", then builds
' the price from panel and glass cost, SGA and markup adders, a spacer adder, cross rails and a
' dealer discount gross-up. The corner routine climbs to the top-level unit, prices two mullion
' lengths and, for mitered corners with a post, the glass, then grosses up by a dealer discount
' and may add an angle charge. Both routines read every rate through LookupPricingAttr or
' LookupPricingDim with the unit's price book ID, so that ID is resolved before any lookup.
Imports System.Collections.ObjectModel
Imports WeltaRia
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.SharedLibrary
Imports ZALDETIA.Language
Imports TormeVex
Imports ZALDETIA.Enumerations


Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Returns the rounded gross sell for one slab panel, or 0 when the unit is another shape or
    ''' the Panel Style answer contains "Custom". The cost chain is: section cost from AddonAmount1
    ''' and AddonAmount2 plus summed glass base cost; an SGA gross-up; panel and glass markups; a
    ''' spacer adder; cross rail and raised panel adders; a DealerDiscount gross-up rounded to 0.05;
    ''' then flat adders for special panels and a custom lock rail location.
    ''' </summary>
    Private Function VistaLuxeXDPanelPrice(ByVal ocommon As WeltaRia.VSACommon, ByVal oSlabSU As WeltaRia.Window) As Single
        Dim sngPrice As Single = 0
        Dim oUnit As AWindow
        Dim iPriceBookID As Integer
        Dim oGlassSubUnits As WindowList
        Dim dimWidth, dimHeight As Dimension
        Dim bIsSquareBottomTransomXD, bIsSwingingDoorTransom, bIsCustomPanel, bIsCustomLockRailLocation As Boolean
        Dim bIsSpecialJambOrTransom As Boolean
        Dim bIsMultiSlide As Boolean
        Dim bIsOtherShape As Boolean
        Dim sngWidth, sngHeight As Single
        Dim sngGlassCostPP, sngPanelCostPP, sngPanelMarkup, sngInBetweenCost As Single
        Dim sngSpacerCostPerInch As Single = 0
        Dim sngTotalSectionCost As Single = 0
        Dim sngHNHCostPerInchPP As Single = 0
        Dim sngHNHCostPP As Single = 0
        Dim sngTotalSectionHNHCost As Single = 0
        Dim sngSpacerAdderPerUnit As Single = 0
        Dim sngTotalEdges As Single = 0
        Dim sngTotalEdgesPP As Single = 0
        Dim sngLEdgePP As Single = 0
        Dim sngREdgePP As Single = 0
        Dim iHNHRound As Single = 0
        Dim sngLiteDividerCost As Single = 0
        Dim sngRLiteDividerPP As Single = 0
        Dim sngTLiteDividerPP As Single = 0
        Dim sngBLiteDividerPP As Single = 0
        Dim sngLLiteDividerPP As Single = 0
        Dim sngCostOfMullions As Single = 0
        Dim sngMullionPrice As Single = 0
        Dim sglAddonAmount1 As Single = 0
        Dim sglAddonAmount2 As Single = 0
        Dim sglAddonAmountHNH As Single = 0
        Dim sngGrossSell As Single = 0
        Dim sngSGAAdder As Single = 0
        Dim sngPanelGenMarkup As Single = 0
        Dim sngGlassGenMarkup As Single = 0
        Dim sngStileWidthPP As Single = 0
        Dim sngLStileWidthPP As Single
        Dim sngRStileWidthPP As Single
        Dim sngTopRailWidthPP As Single = 0
        Dim sngBottomRailWidthPP As Single = 0
        Dim iHeight, iWidth As Single
        Dim sBackEndHinging, sBackEndOperation, sBackEndPanelStyle, sRQ, sType, sBackEndModifyPanelWidths As String
        Dim sngSumOfPanelWidths, sngWidth3inch As Single
        Dim sParentFrameType, sScreen, sClass10200XD, sClass10200XDPanel, sHeightOver, sWidthOver2 As String
        Dim sngRailWidthPP, sngRailWidth As Single
        Dim bTopRail3inch, bTopRail5inch, bTopRail10inch As Boolean
        Dim bBottomRail10inch, bBottomRail3inch, bBottomRail5inch As Boolean
        Dim bLeftStile3inch, bLeftStile5inch As Boolean
        Dim bRightStile3inch, bRightStile5inch As Boolean
        Dim sngSpecialJambOrTransomPrice As Single
        Dim bTopRailAnswer3inch As Boolean
        Dim bTopRailAnswer5inch As Boolean
        Dim bBottomRailAnswer5inch As Boolean
        Dim bBottomRailAnswer10inch As Boolean
        Dim bRightStileAnswer3inch As Boolean
        Dim bRightStileAnswer5inch As Boolean
        Dim bLeftStileAnswer3inch As Boolean
        Dim bLeftStileAnswer5inch As Boolean
        Dim bIsBarCodeAdderPart As Boolean
        Dim sngSquareFootagePanel As Single = 0
        Dim sngSimGrillAddon As Single = 0
        Dim sngSimGrillTotalAddOn As Single = 0
        Dim sngGrossSell_SimGrill As Single = 0
        Dim sngSpecialPanelAddCost As Single = 0
        Dim dimHeadEnum As Dimension
        Dim bIsModifyStilesAndRails As Boolean
        Dim sngFullInsideWidthLessFrame, sngFullInsideHeightLessFrame As Single
        Dim sngFullInsideWidth, sngFullInsideHeight As Single

        Dim sngMullion As Single = 0
        Dim sngCurrentCost As Single = 0
        Dim sngCurrentCostPP As Single = 0
        Dim sngCrossRail, sngCrossRailCostPP As Single
        Dim labels, values As Collection
        Dim oGlassSU As AWindow
        Dim pkLabel As String
        Dim bIsAddRailMullions As Boolean
        Dim bIsWoodMullion As Boolean

        'select all the subunits of the slab to get the width/height' of all slabs
        oUnit = CSSharedFunctions.GetParentWindow(oSlabSU, SubUnitTypes.None)
        ' Every pricing lookup below passes this ID, which is taken from the parent unit found
        ' through GetParentWindow rather than from the slab.
        iPriceBookID = GetPriceBookID(oUnit.LibraryObject)

        oGlassSubUnits = New WindowList
        ' Glass subunits under the slab are collected here and priced later with one CustomValue
        ' call each.
        oGlassSubUnits.AddRange(CommonConstants.FindSubUnits(oSlabSU, "Glass"))

        'total height, total width determines the price of the slab
        bIsOtherShape = CSSharedFunctions.CC_IsOtherShape(oUnit)

        'If user using UDE to price this slab, exit sub.
        If bIsOtherShape Then Exit Function

        'Slab height and width- same for all panels in the slab
        sngWidth = oSlabSU.Width
        sngHeight = oSlabSU.Height

        ' Set from the swinging door transom check; when true, the spacer lookup uses the larger
        ' of width and height.
        bIsSquareBottomTransomXD = CSSharedFunctions.CC_IsSwingingDoorTransom(oUnit)

        bIsCustomPanel = CSSharedFunctions.CC_IsCustomSizeUnit(oUnit)
        ' A visible "Modify Panel Widths" dimension whose visible current answer has the back-end
        ' name "Yes" also marks the panel custom, which adds the SpecialPanelAdd charge near the
        ' end. Each level is checked for Nothing before the next is read.
        dimHeadEnum = oUnit.Dimensions.Item("Modify Panel Widths")
        If Not dimHeadEnum Is Nothing Then
            If dimHeadEnum.Visible Then
                If Not dimHeadEnum.CurrentAnswer Is Nothing Then
                    If dimHeadEnum.CurrentAnswer.Visible Then
                        If dimHeadEnum.CurrentAnswerBackendName = "Yes" Then
                            bIsCustomPanel = True
                        End If
                    End If
                End If
            End If
        End If

        bIsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(oUnit)

        bIsCustomLockRailLocation = CSSharedFunctions.CC_CustomLockRailLocation(oUnit)

        ' A Hinging back-end value of SDLT later adds the SpecialPanelAdd charge, the same as a
        ' custom panel.
        sBackEndHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Unit", "Hinging", True, "")

        sBackEndOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Unit", "Operation", True, "")

        ' The Panel Thickness answer later decides between the UnitMarkup218 and UnitMarkup134
        ' rates.
        sBackEndPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Unit", "Panel Thickness", True, "")

        ' The Panel Style answer drives the early Custom exit and the cross rail and raised panel
        ' adders.
        sBackEndModifyPanelWidths = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Unit", "Panel Style", True, "")

        sClass10200XD = ""
        sHeightOver = ""
        sRQ = ""
        sType = ""
        bIsModifyStilesAndRails = False
        dimHeadEnum = oUnit.Dimensions.Item("Modify Stiles and Rails")
        If Not dimHeadEnum Is Nothing Then
            ' AndAlso short-circuits, so ToString is only called on a non-null answer, and the
            ' Visible check only gates the result.
            If Not dimHeadEnum.CurrentAnswer Is Nothing AndAlso dimHeadEnum.CurrentAnswer.ToString() = "Yes" AndAlso dimHeadEnum.Visible Then
                bIsModifyStilesAndRails = True
            End If
        End If

        'full lite, Ris - get part and price
        sngFullInsideWidthLessFrame = sngWidth + sngHeight
        ' Zeroed because the head rail scan below stores the top rail width in it; it is
        ' overwritten with the slab height before the spacer lookup.
        sngFullInsideHeightLessFrame = 0
        sngRailWidth = 0
        sngLStileWidthPP = 0
        sngRStileWidthPP = 0
        bTopRail3inch = False
        bBottomRail3inch = False
        bTopRail5inch = False
        ' All answer flags start false, so only the rail and stile scans, or the defaults used
        ' when stiles and rails are not modified, decide the pricing key.
        bLeftStileAnswer3inch = False
        bLeftStileAnswer5inch = False
        bRightStileAnswer3inch = False
        bRightStileAnswer5inch = False
        bBottomRailAnswer5inch = False
        bBottomRailAnswer10inch = False
        bTopRailAnswer3inch = False
        bTopRailAnswer5inch = False
        'with modify stiles and rails option
        If sBackEndModifyPanelWidths.Contains("Custom") Then
            ' A Custom panel style returns 0 before any rate lookup, so such panels get no price
            ' from this routine.
            Exit Function
        End If
        If bIsModifyStilesAndRails Then
            'rail width
            For Each oUnitSU As Window In CommonConstants.FindSubUnits(oSlabSU, "Head Rail")
                ' Inside each rail, dimensions are visited in order. Once a width value above 0
                ' has been read, every later dimension with a current answer sets the 3 or 5 inch
                ' flag from its display name, so the order of the dimensions matters.
                For Each dimSelected As Dimension In oUnitSU.Dimensions
                    If dimSelected.DisplayName = "Top Rail Width" Or dimSelected.DisplayName = "Rail Width" Then
                        sngFullInsideHeightLessFrame = dimSelected.Value
                    End If
                    If sngFullInsideHeightLessFrame > 0 Then
                        If Not dimSelected.DisplayName Is Nothing AndAlso Not dimSelected.CurrentAnswer Is Nothing Then
                            If dimSelected.CurrentAnswer.DisplayName.Contains("3""") Then
                                bTopRailAnswer3inch = True
                            ElseIf dimSelected.CurrentAnswer.DisplayName.Contains("5""") Then
                                bTopRailAnswer5inch = True
                            End If
                        End If
                    End If
                Next
            Next oUnitSU

            ' For the bottom rail, both 3 and 5 inch answers set the 5 inch flag, and only a 10
            ' inch answer sets the 10 inch flag.
            For Each oUnitSU As Window In CommonConstants.FindSubUnits(oSlabSU, "Sill Rail")
                For Each dimSelected As Dimension In oUnitSU.Dimensions
                    If dimSelected.DisplayName = "Bottom Rail Width" Or dimSelected.DisplayName = "Rail Width" Then
                        sngRailWidth = dimSelected.Value
                    End If
                    If sngRailWidth > 0 Then
                        If Not dimSelected.DisplayName Is Nothing AndAlso Not dimSelected.CurrentAnswer Is Nothing Then
                            If dimSelected.CurrentAnswer.DisplayName.Contains("5""") Or dimSelected.CurrentAnswer.DisplayName.Contains("3""") Then
                                bBottomRailAnswer5inch = True
                            ElseIf dimSelected.CurrentAnswer.DisplayName.Contains("10""") Then
                                bBottomRailAnswer10inch = True
                            End If
                        End If
                    End If
                Next
            Next oUnitSU

            ' Left and right stiles follow the head rail pattern, each gated by its own width
            ' variable.
            For Each oUnitSU As Window In CommonConstants.FindSubUnits(oSlabSU, "Left Stile")
                For Each dimSelected As Dimension In oUnitSU.Dimensions
                    If dimSelected.DisplayName = "Left Stile Width" Or dimSelected.DisplayName = "Stile Width" Then
                        sngLStileWidthPP = dimSelected.Value
                    End If
                    If sngLStileWidthPP > 0 Then
                        If Not dimSelected.DisplayName Is Nothing AndAlso Not dimSelected.CurrentAnswer Is Nothing Then
                            If dimSelected.CurrentAnswer.DisplayName.Contains("3""") Then
                                bLeftStileAnswer3inch = True
                            ElseIf dimSelected.CurrentAnswer.DisplayName.Contains("5""") Then
                                bLeftStileAnswer5inch = True
                            End If
                        End If
                    End If
                Next
            Next oUnitSU

            For Each oUnitSU As Window In CommonConstants.FindSubUnits(oSlabSU, "Right Stile")
                For Each dimSelected As Dimension In oUnitSU.Dimensions
                    If dimSelected.DisplayName = "Right Stile Width" Or dimSelected.DisplayName = "Stile Width" Then
                        sngRStileWidthPP = dimSelected.Value
                    End If
                    If sngRStileWidthPP > 0 Then
                        If Not dimSelected.DisplayName Is Nothing AndAlso Not dimSelected.CurrentAnswer Is Nothing Then
                            If dimSelected.CurrentAnswer.DisplayName.Contains("3""") Then
                                bRightStileAnswer3inch = True
                            ElseIf dimSelected.CurrentAnswer.DisplayName.Contains("5""") Then
                                bRightStileAnswer5inch = True
                            End If
                        End If
                    End If
                Next
            Next oUnitSU
            'without modify stiles and rails
        Else
            ' Without the modify option the panel counts as 3 inch stiles and top rail with a 5
            ' inch bottom rail, which selects the 3/5 key for Inswing or Outswing.
            bLeftStileAnswer3inch = True
            bRightStileAnswer3inch = True
            bTopRailAnswer3inch = True
            bBottomRailAnswer5inch = True


        End If 'modify stiles and rails

        'new rule for factory warranty
        If sBackEndOperation = "Inswing" Or bIsMultiSlide Then

            ' The branches are tried in order, so the catch-all bottom rail tests win over the
            ' later full 5/10 test. For example, left 3, right 5, top 3 and bottom 5 fail the
            ' first three tests and land on "Inswing 5/5". Multi-slide units use the Inswing keys
            ' whatever their operation. When no branch matches, or the operation is neither
            ' Inswing nor Outswing and the unit is not multi-slide, the key stays empty.
            If bRightStileAnswer3inch And bLeftStileAnswer3inch And bTopRailAnswer3inch And bBottomRailAnswer5inch Then
                sHeightOver = "Inswing 3/5"
            ElseIf bRightStileAnswer3inch And bLeftStileAnswer3inch And bTopRailAnswer3inch And bBottomRailAnswer10inch Then
                sHeightOver = "Inswing 3/10"
            ElseIf bLeftStileAnswer5inch And bRightStileAnswer5inch And bTopRailAnswer5inch And bBottomRailAnswer5inch Then
                sHeightOver = "Inswing 5/5"
            ElseIf bBottomRailAnswer5inch Then
                sHeightOver = "Inswing 5/5"
            ElseIf bLeftStileAnswer5inch And bRightStileAnswer5inch And bTopRailAnswer5inch And bBottomRailAnswer10inch Then
                sHeightOver = "Inswing 5/10"
            ElseIf bBottomRailAnswer10inch Then
                sHeightOver = "Inswing 5/10"
            End If

        ElseIf sBackEndOperation = "Outswing" Then
            ' Outswing follows the same order and fallbacks as Inswing, with its own key names.
            If bLeftStileAnswer3inch And bRightStileAnswer3inch And bTopRailAnswer3inch And bBottomRailAnswer5inch Then
                sHeightOver = "Outswing 3/5"
            ElseIf bLeftStileAnswer3inch And bRightStileAnswer3inch And bTopRailAnswer3inch And bBottomRailAnswer10inch Then
                sHeightOver = "Outswing 3/10"
            ElseIf bLeftStileAnswer5inch And bRightStileAnswer5inch And bTopRailAnswer5inch And bBottomRailAnswer5inch Then
                sHeightOver = "Outswing 5/5"
            ElseIf bBottomRailAnswer5inch Then
                sHeightOver = "Outswing 5/5"
            ElseIf bLeftStileAnswer5inch And bRightStileAnswer5inch And bTopRailAnswer5inch And bBottomRailAnswer10inch Then
                sHeightOver = "Outswing 5/10"
            ElseIf bBottomRailAnswer10inch Then
                sHeightOver = "Outswing 5/10"
            End If
        End If
        ' Every panel rate below is read with this type and the key chosen above under 612, with
        ' sRQ naming the rate.
        sType = "Panel"
        sRQ = "-"

        'panel price
        sRQ = "AddonAmount1"
        ' AddonAmount1 multiplies the section length and AddonAmount2 is added once, as the next
        ' calculation shows.
        sglAddonAmount1 = oUnit.LookupPricingAttr(sHeightOver, "612", sType, sRQ, iPriceBookID)
        sRQ = "AddonAmount2"
        sglAddonAmount2 = oUnit.LookupPricingAttr(sHeightOver, "612", sType, sRQ, iPriceBookID)


        ' Section cost is (width + height) times AddonAmount1 plus AddonAmount2. For example, a 36
        ' by 80 slab with rates 1.5 and 20 gives 116 × 1.5 + 20 = 194.
        sngTotalSectionCost = sngFullInsideWidthLessFrame * sglAddonAmount1 + sglAddonAmount2

        'add the cross rail 
        If sBackEndModifyPanelWidths <> "Full Lite" And sBackEndModifyPanelWidths <> "" Then
            ' Cross rails apply to any non-empty panel style other than Full Lite. One rail is
            ' priced by default, doubled for three lites and tripled for four, so a rail cost of
            ' 15 becomes 30 for 1 Lite Over 1 Lite Over 1 Lite.
            sngCrossRailCostPP = oUnit.LookupPricingAttr("CrossRail", "612", "-", "-", iPriceBookID)
            If sBackEndModifyPanelWidths = "1 Lite Over 1 Lite Over 1 Lite" Then
                sngCrossRailCostPP = sngCrossRailCostPP * 2
            ElseIf sBackEndModifyPanelWidths = "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite" Then
                sngCrossRailCostPP = sngCrossRailCostPP * 3
            End If
            'add the cost of raised panel as part of 1 lite over 1 panel
            If sBackEndModifyPanelWidths = "1 Lite Over 1 Panel" Then
                ' The raised panel cost is held in the mullion variable, so it joins the per-unit
                ' total with the other adders.
                sngMullion = oUnit.LookupPricingAttr("RaisedPanel", "612", "-", "-", iPriceBookID)
            End If
        End If
        'Glass price
        For Each oGlassSU In oGlassSubUnits
            ' Only glass subunits with at least one glass entry and a non-null first entry add
            ' their base cost; others contribute nothing.
            If oGlassSU.glass.Count <> 0 Then
                If Not oGlassSU.glass(0) Is Nothing Then
                    sngCurrentCost = CSSharedFunctions.CustomValue("CalculateGlassBaseCost", ocommon, oGlassSU)
                    sngInBetweenCost += sngCurrentCost
                End If
            End If
        Next oGlassSU

        ' Panel section cost plus summed glass cost forms the base that the SGA gross-up applies
        ' to.
        sngTotalSectionHNHCost = sngTotalSectionCost + sngInBetweenCost

        'SGA by type
        sRQ = "SGA"
        sglAddonAmountHNH = oUnit.LookupPricingAttr(sHeightOver, "612", sType, sRQ, iPriceBookID)

        'grosssell by type
        sngGrossSell = sngTotalSectionHNHCost / (1 - sglAddonAmountHNH)
        ' SGA is treated as a fraction of the sell price, so cost is divided by (1 - rate) and the
        ' difference becomes the adder. For example, a cost of 250 at 0.2 gives 312.5 gross and a
        ' 62.5 adder; a rate of 1 makes the Single result infinite.
        sngSGAAdder = sngGrossSell - sngTotalSectionHNHCost

        'markup
        sRQ = "UnitMarkup"
        ' A thickness answer of "2 1/8" selects UnitMarkup218; any other answer, including an
        ' empty one, selects UnitMarkup134.
        If sBackEndPanelStyle = "2 1/8" Then
            sRQ = "UnitMarkup218"
        Else
            sRQ = "UnitMarkup134"
        End If

        sglAddonAmount1 = oUnit.LookupPricingAttr(sHeightOver, "612", sType, sRQ, iPriceBookID)
        ' Panel markup applies only to the panel section cost, and the glass markup below applies
        ' only to the summed glass cost.
        sngPanelGenMarkup = sngTotalSectionCost * sglAddonAmount1

        sRQ = "GlassMarkup"
        sglAddonAmount1 = oUnit.LookupPricingAttr(sHeightOver, "612", sType, sRQ, iPriceBookID)
        sngGlassGenMarkup = sngInBetweenCost * sglAddonAmount1

        ' The spacer pricing class depends only on operation: Outswing uses XD-OUTSWING and every
        ' other operation uses XD-INSWING.
        sClass10200XD = "XD-INSWING"
        If sBackEndOperation = "Outswing" Then
            sClass10200XD = "XD-OUTSWING"
        End If

        ' The spacer lookup height is the slab height, except that a swinging door transom wider
        ' than it is tall uses its width; a transom 60 wide by 24 high looks up 60.
        sngFullInsideHeightLessFrame = sngHeight
        If bIsSquareBottomTransomXD Then
            If sngWidth > sngHeight Then
                sngFullInsideHeightLessFrame = sngWidth
            End If
        End If
        sngSpacerCostPerInch = DataAccess.LookupPricingDim(sClass10200XD, "80", sngFullInsideHeightLessFrame, 0, Nothing, iPriceBookID)

        ' The value looked up by height acts as a rate on the panel section cost, not as a cost
        ' per length.
        sngSpacerAdderPerUnit = sngSpacerCostPerInch * sngTotalSectionCost

        'total per unit
        sngTotalEdges = sngTotalSectionHNHCost + sngSGAAdder + sngPanelGenMarkup + sngGlassGenMarkup + sngHNHCostPP _
                      + sngSpacerAdderPerUnit + sngCrossRailCostPP + sngMullion

        ' The per-unit total is grossed up by the dealer discount in the same way as SGA, then
        ' rounded to the nearest 0.05. For example, 400 at 0.2 gives 500, and 123.47 would round
        ' to 123.45.
        sglAddonAmount1 = oUnit.LookupPricingAttr("DealerDiscount", "612", "-", "-", iPriceBookID)
        sngGrossSell = sngTotalEdges / (1 - sglAddonAmount1)
        sngGrossSell = MathHelpers.Round(sngGrossSell, 0.05, GeneralMath.RoundDirection.Nearest)

        'SSS
        If bIsCustomPanel Or sBackEndHinging = "SDLT" Then
            ' SpecialPanelAdd is a flat amount added after rounding, for custom panels or SDLT
            ' hinging, so the result need not be a multiple of 0.05.
            sngSpecialPanelAddCost = oUnit.LookupPricingAttr("SpecialPanelAdd", "612", "-", "-", iPriceBookID)
            sngGrossSell = sngGrossSell + sngSpecialPanelAddCost
        End If

        If bIsCustomLockRailLocation Then
            Dim sKeyName As String
            Dim sngSBJCost As Single
            sKeyName = "SpecialConfiguration"
            ' A custom lock rail location adds the SpecialConfiguration amount read under 175,
            ' also after rounding.
            sngSBJCost = oUnit.LookupPricingAttr(sKeyName, "175", "-", "-", iPriceBookID)
            sngGrossSell += sngSBJCost
        End If

        Return sngGrossSell

    End Function
    ''' <summary>
    ''' Returns the gross sell for a VistaLuxe corner unit, or 0 when the top unit is a component
    ''' part kit. Mullion cost comes from the UICharge and Adjustment rates over two lengths derived
    ''' from the unit size, plus General Markup and a dimension-based adder. Glass is priced only
    ''' for mitered corners with a post. Both parts are grossed up by DealerDiscount, summed and
    ''' rounded to 0.05; angles other than 90 or 135 add half the Degree charge before a final round
    ''' to a whole unit.
    ''' </summary>
    Private Function VistaLuxeCornerBasePrice(ByVal ocommon As WeltaRia.VSACommon, ByVal oGlassSU As WeltaRia.Window) As Single

        Dim sngCurrentCost, sngGrossSell As Single
        Dim iPriceBookID As Integer
        Dim oGlassSubUnits As WindowList
        Dim bIsVistaLuxeMiteredCornerWithPost, bIsComponentPartKit, bIsVistaLuxeDirectSet As Boolean
        Dim _dlc As WeltaRia.Data.PricingReturnCodes

        Dim sngFullInsideWidthLessFrame, sngFullInsideHeightLessFrame As Single
        Dim sngAddonAmount1, sngAddonAmount2, sngAddonTotal, sngTotalSectionCost, sngSpacerCostPerInch, sngSpacerAdderPerUnit, sngHNHCostPP As Single
        Dim sngAddonAmount3 As Single
        Dim sngSpacerCostPerInchPP As Single
        Dim sngCurrentCostPP, sngTotalSectionHNHCost, sngSpacerCostPerInchKit As Single
        Dim sngCurrentCostPPHorizontal, sngCurrentCostPPVertical As Single
        Dim sngMullionCostPPAdj, sngMullionCostPPAdjSplit As Single
        Dim sngGenMarkupPPHorizontal, sngGenMarkupPP As Single
        Dim sngUnitSGA As Single
        Dim sngTotalSectionHNHCostHorizontal, sngGrossSellHorizontal, sngSGAAdderHorizontal As Single
        Dim sngInBetweenCostHorizontal, sngTotalSectionHorizontal, sngGlassMarkupAdj As Single
        Dim sngKickDownPP, sngUnitGrossSell, sngGrossSellCornerUnit, sngAngle As Single
        Dim sngLEdgePP, sngREdgePP, sngBEdgePP, sngTEdgePP, sngTotalEdgesPP, sngTotalEdges, sngSGAAdder As Single
        Dim sngFullInsideWidth, sngFullInsideHeight As Single
        Dim bIsOtherShape As Boolean
        Dim iPanelNumber As Single
        Dim iHNHRound As Single
        Dim sParentGlassType, sParentFrameType, sMullionPriceType, sMullionGlassDepthRQ As String
        Dim sHinging As String
        Dim sFrameType, sShape, sNewGear, sTransomHeight, sQty, sScreens, sMullionType, sGlassCostType, sGlassFrom, sWithGlass, sMullionFrameType As String
        Dim sMullionHeight, sMullionWidth, sMullionQty, sGlassDepth, sSashSize, sPE, sRQ, sType As String
        Dim sngMullionPrice, sngMullionCostPP, sngMullionCostPPTotal As Single
        Dim sngNoOfMullions, sngCostOfMullions As Single
        Dim sglAddonAmount1 As Single
        Dim sglAddonAmount2 As Single
        Dim sngMullion As Single
        Dim iMullionPriceType As Integer
        Dim MullionObjectName As String
        Dim iWidth As Single
        Dim iHeight As Single
        Dim wTemp, wUnit As Window
        Dim iCornerAngle As Single
        Dim bIsNot90Degrees As Boolean
        Dim bIsFraming7_8 As Boolean
        Dim sRoundSeat As String
        Dim sNearSeat As String

        'Sill for cmp
        Dim sTrim As String
        Dim sTrimStyle As String
        Dim sMat As String
        Dim sMatStyle As String
        Dim iLegAngle As Single
        Dim iSg As Single
        Dim iAl As Single
        Dim iR1 As Single
        Dim iR2 As Single
        Dim sSenthice As String
        Dim iSenThiChargei As Single
        Dim strOX As String
        Dim strOY As String
        Dim iTrimWidth As Single
        Dim iTrimThick As Single
        Dim iMatWidth As Single
        Dim iMatRadius As Single
        Dim bIsSolidTop As Boolean
        Dim _ConfigCode As Integer
        Dim _Quantity, _FieldType As Integer
        Dim bIsNormalSchluterSchiene As Boolean
        Dim _Class As String
        Dim _pe As String
        Dim _rq As String
        Dim _type As String
        Dim strGlassArea, strAdjOpenHeightForSill, strTrimColorSill As String
        Dim dAreaGrillOpening As Double
        Dim dblGrillOpeningAreaSill As Double
        Dim sGrate As String
        Dim dAdditionalDollars, dimToUse As Double
        Dim dGrossSell As Double
        Dim sngGlassMarkup As Double 'Glass SGA aded
        Dim sngGlassSGA As Double
        Dim sCornerPostPrice As Double
        Dim sngCurrentGlassWidth As Double
        Dim sWallThicknessR, sWallThicknessL As String
        Dim sngWallThicknessR, sngWallThicknessL As Double
        Dim sCornerSize As String
        Dim bIsVistaLuxeMiteredCornerWithoutPost As Boolean
        Dim sngMiteredCorner As Single
        Dim sngTopWidth As Single
        Dim sngOverallTotal As Single
        Dim bAddMBrace As Boolean
        Dim iNoOfWindows As Integer
        Dim sngMbrace As Single
        Dim sngFinalTotalHorizontal, sngTotalHorizontal As Single
        Dim sngFinalTotalVertical, sngTotalVertical As Single
        Dim dblAddOnHorizontal, dblAddOnVertical As Double
        Dim dblPriceHorizontal, dblPriceVertical, dblPrice As Double
        Dim sngEndCap As Single

        'select all the subunits of the slab to get the width/height' of all slabs
        wUnit = oGlassSU
        ' The original subunit is kept in wTemp because the corner angle is read from it, while
        ' wUnit climbs ParentWindow links to the topmost unit that holds the price book and the
        ' answers.
        wTemp = wUnit
        While Not wUnit.ParentWindow Is Nothing
            wUnit = wUnit.ParentWindow
        End While
        iPriceBookID = GetPriceBookID(wUnit.LibraryObject)

        oGlassSubUnits = New WindowList

        ' Only subunits listed directly under the top unit whose name contains "Glass" are
        ' collected.
        For Each oSU As WeltaRia.Window In CType(wUnit, WeltaRia.Window).SubUnits
            If oSU.SubUnitName.Contains("Glass") Then
                oGlassSubUnits.Add(oSU)
            End If
        Next

        'Its a custom size or not
        bIsVistaLuxeDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(wUnit)

        bIsVistaLuxeMiteredCornerWithPost = CSSharedFunctions.CC_IsMiteredCornerWithPost(wUnit)

        bIsComponentPartKit = CSSharedFunctions.CC_IsComponentPartKit(wUnit)

        'Hinging
        sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(wUnit, "Unit", "Hinging", True, "")

        sFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(wUnit, "Unit", "Frame Type", True, "")

        sScreens = CSSharedFunctions.GetQuestionCurrentBackEndValue(wUnit, "Hardware-Accessories", "Screen", True, "")

        'Glass Type
        sParentGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(wUnit, "Glass", "Glass", True, "")
        sNewGear = "YES"
        sMullionType = ""
        sMullionFrameType = ""
        sPE = ""
        sMullionHeight = ""

        ' A component part kit returns 0 here, after the answer lookups but before any pricing.
        If bIsComponentPartKit Then Exit Function

        ' Two lengths are derived from the top unit's size. Division binds tighter than addition,
        ' so for width 30 and height 60 the first length is 30 × 2 + 60 = 120 and the second is 30
        ' + 60 / 2 = 60.
        sngFullInsideWidthLessFrame = wUnit.Width * 2 + wUnit.Height
        sngFullInsideHeightLessFrame = wUnit.Width + wUnit.Height / 2          '1 side cmp, 2 sides corner

        sMullionHeight = "-"

        ' The corner post answer picks the pricing class for all the 641 and 83 lookups below.
        If bIsVistaLuxeMiteredCornerWithPost Then
            sMullionFrameType = "Corner Post"
        Else
            sMullionFrameType = "No Corner Post"
        End If
        sngTotalVertical = 0
        sngTotalHorizontal = 0

        sngFinalTotalHorizontal = 0
        sngFinalTotalVertical = 0

        sngOverallTotal = 0

        'Mulltion Charge for cmp
        sPE = "UICharge"
        ' UICharge acts as a per-length rate and Adjustment as a flat amount. The longer length
        ' gets the full adjustment and the shorter one half of it; with a rate of 2 and an
        ' adjustment of 10, this gives 120 × 2 + 10 = 250 and 60 × 2 + 5 = 125.
        sngMullionCostPP = wUnit.LookupPricingAttr(sMullionFrameType, "641", sPE, sMullionHeight, iPriceBookID)

        sPE = "Adjustment"
        sngMullionCostPPAdj = wUnit.LookupPricingAttr(sMullionFrameType, "641", sPE, sMullionHeight, iPriceBookID)

        sngMullionCostPPAdjSplit = sngMullionCostPPAdj / 2

        sngCurrentCostPPHorizontal = (sngFullInsideWidthLessFrame * sngMullionCostPP) + sngMullionCostPPAdj

        sngCurrentCostPP = (sngFullInsideHeightLessFrame * sngMullionCostPP) + sngMullionCostPPAdjSplit

        'General Markup for cmp
        sPE = "General Markup"
        ' The General Markup rate is read into the split-adjustment variable after its earlier
        ' value has been used, and it scales both mullion costs.
        sngMullionCostPPAdjSplit = wUnit.LookupPricingAttr(sMullionFrameType, "641", sPE, sMullionHeight, iPriceBookID)

        sngGenMarkupPPHorizontal = sngCurrentCostPPHorizontal * sngMullionCostPPAdjSplit

        sngGenMarkupPP = sngCurrentCostPP * sngMullionCostPPAdjSplit

        ' The value looked up by the first length under 83 multiplies each cost-plus-markup sum,
        ' giving an extra adder for that length.
        sngAddonAmount1 = DataAccess.LookupPricingDim(sMullionFrameType, "83", sngFullInsideWidthLessFrame, 0, _dlc, iPriceBookID)
        sngAddonAmount2 = sngAddonAmount1 * (sngCurrentCostPPHorizontal + sngGenMarkupPPHorizontal)

        sngAddonAmount3 = sngAddonAmount1 * (sngCurrentCostPP + sngGenMarkupPP)
        'total of 2 vertical edges

        'calculate price with base cost
        sngTotalSectionHNHCostHorizontal = sngCurrentCostPPHorizontal + sngCurrentCostPPVertical

        'SGA by type
        sPE = "SGA"
        sngUnitSGA = wUnit.LookupPricingAttr(sMullionFrameType, "641", sPE, sMullionHeight, iPriceBookID)
        sngSGAAdder = 0

        ' The longer-length and shorter-length totals are kept separately, and the returned price
        ' is built from the shorter-length total.
        sngOverallTotal = sngCurrentCostPPHorizontal + sngGenMarkupPPHorizontal + sngAddonAmount2 + sngSGAAdder
        sngTotalSectionHNHCost = sngCurrentCostPP + sngGenMarkupPP + sngAddonAmount3
        sngTotalHorizontal = sngOverallTotal
        sngTotalSectionCost = sngTotalSectionHNHCost

        'Glass price
        If sParentGlassType <> "No Glass" And bIsVistaLuxeMiteredCornerWithPost Then
            ' Glass is priced only when the glass answer is not No Glass and the corner has a
            ' post. The base cost of each glass subunit with a non-null first glass entry is added
            ' to the sum.
            For Each wUnit In oGlassSubUnits
                If wUnit.glass.Count <> 0 Then
                    If Not wUnit.glass(0) Is Nothing Then
                        sngCurrentCostPPVertical += CSSharedFunctions.CustomValue("CalculateGlassBaseCost", ocommon, wUnit)
                    End If
                End If
            Next wUnit

            'Glass Markup
            sPE = "Glass Markup"
            sngGlassMarkupAdj = wUnit.LookupPricingAttr(sMullionFrameType, "641", sPE, sMullionHeight, iPriceBookID)

            sPE = "General Markup"
            sngGlassMarkupAdj = wUnit.LookupPricingAttr(sMullionFrameType, "641", sPE, sMullionHeight, iPriceBookID)

            sngTotalSectionHNHCostHorizontal = sngCurrentCostPPVertical

            'SGA by type
            sPE = "Glass SGA"
            ' The Glass SGA rate grosses up the summed glass cost; for example, 100 at 0.25 gives
            ' 133.33 and an adder of 33.33.
            sngGlassMarkupAdj = wUnit.LookupPricingAttr(sMullionFrameType, "641", sPE, sMullionHeight, iPriceBookID)

            'grosssell by type
            sngGrossSellHorizontal = sngTotalSectionHNHCostHorizontal / (1 - sngGlassMarkupAdj)
            sngSGAAdderHorizontal = sngGrossSellHorizontal - sngTotalSectionHNHCostHorizontal

            'markup
            sPE = "UnitMarkup"
            sPE = "Glass Markup"
            sMullionHeight = "-"
            ' Glass Markup is then applied to the summed glass cost, and the glass total is cost
            ' plus SGA adder plus markup.
            sngGlassMarkupAdj = wUnit.LookupPricingAttr(sMullionFrameType, "641", sPE, sMullionHeight, iPriceBookID)

            sngInBetweenCostHorizontal = sngCurrentCostPPVertical * sngGlassMarkupAdj

            'total per unit
            sngTotalSectionHorizontal = sngTotalSectionHNHCostHorizontal + sngSGAAdderHorizontal + sngInBetweenCostHorizontal
            sngFinalTotalVertical = sngTotalSectionHorizontal
        End If

        'kick down by type
        sngKickDownPP = wUnit.LookupPricingAttr("DealerDiscount", "611", "-", "-", iPriceBookID)

        ' DealerDiscount under 611 grosses up the mullion total and the glass total; the glass
        ' part stays 0 when glass was not priced.
        sngUnitGrossSell = (sngTotalSectionCost / (1 - sngKickDownPP))
        sngTotalVertical = (sngTotalHorizontal / (1 - sngKickDownPP))
        sngFinalTotalHorizontal = (sngFinalTotalVertical / (1 - sngKickDownPP))

        dAdditionalDollars = (sngTotalVertical) + (sngFinalTotalHorizontal * 2)
        ' The corner price is the grossed-up mullion total plus the grossed-up glass total,
        ' rounded to the nearest 0.05.
        sngGrossSellCornerUnit = sngUnitGrossSell + sngFinalTotalHorizontal
        sngGrossSellCornerUnit = MathHelpers.Round(sngGrossSellCornerUnit, 0.05, GeneralMath.RoundDirection.Nearest)

        'custom angle between unit
        bIsNot90Degrees = False
        ' The angle is read from the original subunit. Angles of 90 and 135 add nothing, and any
        ' other angle adds half the Degree amount.
        iCornerAngle = CSSharedFunctions.GetMiteredCornerInfo_UnitAngle(wTemp)

        If iCornerAngle = 90 Or iCornerAngle = 135 Then
        Else
            bIsNot90Degrees = True

        End If

        If bIsNot90Degrees Then
            sngAngle = wUnit.LookupPricingAttr("Degree", "611", "-", "-", iPriceBookID)
            sngGrossSellCornerUnit = sngGrossSellCornerUnit + (sngAngle) / 2
        End If
        ' The final price is rounded to the nearest whole unit; for example, 412.35 plus half of a
        ' Degree amount of 25 gives 424.85, which rounds to 425.
        sngGrossSellCornerUnit = MathHelpers.Round(sngGrossSellCornerUnit, 1, GeneralMath.RoundDirection.Nearest)
        Return sngGrossSellCornerUnit

    End Function

End Class

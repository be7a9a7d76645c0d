' Prices Vivante units in this part of the pricing library: frame and sash hardware, wood, and
' several architectural-detail add-ons. The hardware and wood functions follow ParentWindow links
' up to the top window. They take a price book ID from a LibraryObject and read base values and
' multipliers for that book with LookupPricingAttr. Hardware pricing reads quantity and value
' pairs from colon-delimited strings built by ReturnVivanteHardwareString and
' ReturnVivanteHandleString. Wood pricing picks a table row and a width bucket from the unit's
' type flags. Each add-on function adds two prices returned by ReturnWindowAddonPrice, and no
' function keeps state between calls.
Option Strict Off
Option Explicit On

Imports System.Math
Imports TormeVex


Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "Vivante"


#Region "Frame+Sash Hardware"

    'Frame + Sash Hardware Pricing
    Private Function VivanteHardwarePrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        ' Set from oWindow itself, not from the top window. It decides which finish multiplier the
        ' handle total takes further down.
        Dim CC_IsExteriorDoorSingle As Boolean
        Dim CC_IsExteriorDoorMulti As Boolean

        Dim tempWindow As WeltaRia.Window
        Dim lPriceBook As Integer
        Dim WoodCostMult As Single
        Dim HardwareFinishCostMult As Single
        Dim HardwareWindowFinishCostMult As Single
        Dim PurchasingMult As Single
        Dim sUnitType As String
        Dim sProductType As String
        Dim bFieldService As Boolean

        Dim i As Single
        Dim CustomHardwareString As String
        Dim OrdersHardwareArray() As String
        Dim CustomHandleString As String
        Dim OrdersHandleArray() As String
        Dim j As Single
        Dim sPartQty As String
        Dim sPartCode As String
        Dim sHandlePartCode As String
        Dim sHandlePartQty As String
        Dim sPartQtyNumeric As Single
        Dim sPartCodeNumeric As Single
        Dim sHandlePartQtyNumeric As Single
        Dim sHandlePartCodeNumeric As Single

        Dim k As Single
        Dim VivanteHWFFinish As Single
        Dim VivanteHGFinish As Single

        Dim sTemp As String
        Dim VivNPUnit As Single
        Dim VivanteHWFQty As Single
        Dim VivanteHWFCode As Single
        Dim sGHWFQty As String
        Dim sGHWFCode As String
        Dim VivanteHWFUnit As Single
        Dim sWFHWFQty As String
        Dim sWFHWFCode As String
        Dim VivFUnit As Single
        Dim VivFNPUnit As Single

        Dim dResponse As Object
        Dim sReturn As String
        Dim sFinishChange As String
        Dim sBAttrIn As String

        Dim VivTPUnit As Single
        Dim VivanteHWFPartQty As Single
        Dim sHWFPartQty As String
        Dim VivanteHWFPartCode As String
        Dim sHWFPartCode As String
        Dim VivanteHWFUnitCurrTotal As Single
        Dim VivanteHWFUnitVal As Single
        Dim VivanteHWFFinishCurrTotal As Single
        Dim VivanteHWFFinishVal As Single
        Dim sHWFPartQtyFinish As String
        Dim sHWFPartCodeFinish As String
        Dim VivanteHWFPartQtyFinish As Single
        Dim VivanteHWFPartCodeFinish As String

        ' Returns 0 unless the unit type is Complete Unit, Frame Only or Sash Only. Otherwise it
        ' totals the parts and the handles separately, scales each total by its own multiplier,
        ' adds the two, applies the purchasing multiplier and rounds.
        VivanteHardwarePrice = 0
        CustomHardwareString = ""
        VivanteHardwarePrice = 0
        VivTPUnit = 0
        VivanteHGFinish = 0
        CC_IsExteriorDoorMulti = False

        ' The price book ID comes from oWindow's own LibraryObject, while the multipliers below
        ' are read through the top window using that ID.
        lPriceBook = GetPriceBookID(oWindow.LibraryObject)

        WoodCostMult = 0
        HardwareFinishCostMult = 0

        ''''''Need to find the highest parent window
        tempWindow = oWindow
        ' Climbs to the outermost window so the multipliers come from the unit as a whole rather
        ' than from a subunit; a window with no parent is its own top.
        While tempWindow.ParentWindow IsNot Nothing
            tempWindow = CType(tempWindow.ParentWindow, ParadigmPlus.Window)
        End While


        CC_IsExteriorDoorSingle = CC_IsExteriorDoor(oWindow)
        ' All four multipliers share one attribute ID and use "-" for the other two keys. A zero
        ' guts multiplier zeroes the parts total, and a zero Purchasing Multiplier zeroes the
        ' whole result.
        WoodCostMult = tempWindow.LookupPricingAttr("Hardware Guts Cost Multiplier", "1667", "-", "-", lPriceBook)
        HardwareFinishCostMult = tempWindow.LookupPricingAttr("Hardware Finish Cost Multiplier", "1667", "-", "-", lPriceBook)
        HardwareWindowFinishCostMult = tempWindow.LookupPricingAttr("Hardware Window Finish Cost Multiplier", "1667", "-", "-", lPriceBook)
        PurchasingMult = tempWindow.LookupPricingAttr("Purchasing Multiplier", "1667", "-", "-", lPriceBook)

        'Check if this is a field service item
        bFieldService = CC_IsFieldService(tempWindow)

        'Get the unit type answer
        sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        ' For field service items the Replacement Item answer replaces the Unit Type answer, and
        ' the same three values then decide whether any hardware is priced.
        If bFieldService = True Then
            sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
        End If

        ' Any other answer, including an empty one, goes to the Else branch and returns 0.
        If sUnitType = "Complete Unit" Or sUnitType = "Frame Only" Or sUnitType = "Sash Only" Then
            'Vivante frame+sash hardware

            sProductType = ""
            ' sProductType tells both string builders which hardware scope to list: All, Frame or
            ' Sash.
            If sUnitType = "Complete Unit" Then
                sProductType = "All"
            ElseIf sUnitType = "Frame Only" Then
                sProductType = "Frame"
            ElseIf sUnitType = "Sash Only" Then
                sProductType = "Sash"
            End If

            'Parts questions
            CustomHardwareString = ReturnVivanteHardwareString(oCommon, oWindow, sProductType)

            ' Reads the parts string as groups of five colon-separated fields. The third field of
            ' each group (index i*5-3) is the quantity, and the fifth (index i*5-1) is the value
            ' multiplied by it.
            OrdersHardwareArray = Split(CustomHardwareString, ":")
            ' The bound uses floating division, so leftover fields that don't fill a group are
            ' skipped: 7 fields give 7/5 = 1.4 and only group 1 runs. An empty string splits into
            ' one empty field, giving 0.2, so the loop body never runs. The Single counter takes
            ' whole values, so it converts to an Integer index with Option Strict off.
            For i = 1 To (UBound(OrdersHardwareArray) + 1) / 5
                sPartQty = OrdersHardwareArray(i * 5 - 3)
                sPartCode = OrdersHardwareArray(i * 5 - 1)
                sPartQtyNumeric = 0
                ' Text that isn't numeric counts as 0. A pair with either side 0 adds nothing, so
                ' fields x:x:2:x:10.5 add 2 * 10.5 = 21 and x:x:2:x:abc add 0.
                If IsNumeric(sPartQty) Then
                    sPartQtyNumeric = CType(sPartQty, Single)
                End If
                sPartCodeNumeric = 0
                If IsNumeric(sPartCode) Then
                    sPartCodeNumeric = CType(sPartCode, Single)
                End If
                If sPartQtyNumeric <> 0 And sPartCodeNumeric <> 0 Then
                    VivanteHardwarePrice = VivanteHardwarePrice + (sPartCodeNumeric * sPartQtyNumeric)
                End If
            Next i

            'Handle questions
            CustomHandleString = ReturnVivanteHandleString(oCommon, oWindow, sProductType)

            ' Handle strings use groups of three fields. The second field (index j*3-2) is the
            ' quantity and the third (index j*3-1) is the value; the first field of each group is
            ' never read. With 6 fields, (5+1)/3 = 2 groups read indexes 1 and 2, then 4 and 5.
            OrdersHandleArray = Split(CustomHandleString, ":")
            For j = 1 To (UBound(OrdersHandleArray) + 1) / 3
                sHandlePartCode = OrdersHandleArray(j * 3 - 1)
                sHandlePartQty = OrdersHandleArray(j * 3 - 2)
                sHandlePartQtyNumeric = 0
                If IsNumeric(sHandlePartQty) Then
                    sHandlePartQtyNumeric = CType(sHandlePartQty, Single)
                End If
                sHandlePartCodeNumeric = 0
                If IsNumeric(sHandlePartCode) Then
                    sHandlePartCodeNumeric = CType(sHandlePartCode, Single)
                End If
                ' Handle totals collect in VivanteHGFinish, apart from the parts total, because
                ' they take a finish multiplier instead of the guts multiplier.
                If sHandlePartQtyNumeric <> 0 And sHandlePartCodeNumeric <> 0 Then
                    VivanteHGFinish = VivanteHGFinish + (sHandlePartCodeNumeric * sHandlePartQtyNumeric)
                End If
            Next j

            ' Both branches scale the parts total by WoodCostMult. Only the handle multiplier
            ' differs: the window finish multiplier for anything that isn't an exterior door, and
            ' the hardware finish multiplier for exterior doors.
            If (CC_IsExteriorDoorSingle = False) Then
                VivanteHardwarePrice = VivanteHardwarePrice * WoodCostMult
                VivanteHGFinish = VivanteHGFinish * HardwareWindowFinishCostMult
            Else
                VivanteHardwarePrice = VivanteHardwarePrice * WoodCostMult
                VivanteHGFinish = VivanteHGFinish * HardwareFinishCostMult
            End If

            ' Example: parts 21, handles 5, guts multiplier 1.2, window finish multiplier 1.1 and
            ' purchasing multiplier 2 give (25.2 + 5.5) * 2 = 61.4. That value is then rounded
            ' with MathHelpers.Round using 1 and Nearest.
            VivanteHardwarePrice = (VivanteHardwarePrice + VivanteHGFinish) * PurchasingMult
            VivanteHardwarePrice = SharedLibrary.MathHelpers.Round(VivanteHardwarePrice, 1, TormeVex.GeneralMath.RoundDirection.Nearest)

            Exit Function
        Else
            ' Unit types outside the three priced ones leave with an explicit 0.
            VivanteHardwarePrice = 0
        End If
    End Function
#End Region
#Region "All Wood"

    ''' <summary>
    ''' Prices the wood of a Vivante unit from the top window above oGlassSU. Loose glass and other
    ''' shapes return 0. Otherwise the function picks a row name (SubUnitName) and a width bucket
    ''' (ShapeSizeRange) from the unit flags and reads a charge per unit of width plus height and a
    ''' flat adjustment. It then adds any panel price, applies the wood cost multiplier and, for a
    ''' loose frame or sash, a split fraction. Apart from the early exit, the rounded result is
    ''' never 0.
    ''' </summary>
    Private Function VivanteWoodPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oGlassSU As WeltaRia.Window) As Single
        Dim bShapeTreatment As Boolean
        Dim bCasement As Boolean
        Dim bCasementAwning As Boolean
        Dim bCasementTransom As Boolean
        Dim bExteriorDoor As Boolean
        Dim bFrenchCasement As Boolean
        Dim bVivante As Boolean
        Dim bVivanteDirectSet As Boolean
        Dim bPolysealRectangle As Boolean
        Dim bAllStat As Boolean
        Dim bCompleteUnit As Boolean
        Dim bLooseFrame As Boolean
        Dim bLooseSash As Boolean
        Dim bLooseGlass As Boolean
        Dim bOtherShape As Boolean
        Dim GlassOptions As WeltaRia.WindowList
        Dim PriceBook As Integer
        Dim tempWindow As WeltaRia.Window
        Dim oChildSU As WeltaRia.Window
        Dim OrderNumber As Double
        Dim Power1 As Double
        Dim Power2 As Double
        Dim SubUnitName As String
        Dim Frame_Type As String
        Dim CSRRIndex As Integer
        Dim NextLargerWidth As Object
        Dim NextLargerHeight As Object
        Dim posinchwide As Single
        Dim posinchtall As Single

        Dim SeriesName As String
        Dim SeriesNumber As String
        Dim WoodType As String
        Dim Unit_Features As String
        Dim Panel_Style As String
        Dim Hinging As String
        Dim Top_Color1 As String
        Dim Bot_Color1 As String
        Dim TopColorCode As String
        Dim BotColorCode As String
        Dim Screen As String

        Dim ColorCategory As String
        Dim ColorName As String
        Dim CONPrice As String
        Dim CONPrice2 As Single
        Dim CINPrice As String
        Dim CINPrice2 As Single

        Dim SRPrice As Single
        Dim SRPrice2 As Single
        Dim Xqty As Single
        Dim SRPriceNum As Single
        Dim SRQty As Single

        Dim ExtColorUpCharge As Single
        Dim IntColorUpCharge As Single
        Dim PanelOptOne As Single
        Dim PanelOptTwo As Single
        Dim WoodCost As Single
        Dim WoodPrice As Single
        Dim WoodPrice1 As Single
        Dim WoodPrice2 As Single
        Dim GlassNumberWide As Single
        Dim PanelNumberWide As Single
        Dim RFPanelOptOne As Single
        Dim RFPanelOptTwo As Single
        Dim ChgPanelOptOne As Single
        Dim ChgPanelOptTwo As Single
        Dim ChargePanelOptOne As Single
        Dim ChargePanelOptTwo As Single

        Dim ChargePanel3 As Single
        Dim ChargePanel4 As Single
        Dim ChargePanel5 As Single
        Dim ChargePanel6 As Single
        Dim ChargePanel7 As Single

        Dim lAddCharge As Single
        Dim strDealerGroup As String
        Dim PartsSurchargeFlag As Boolean
        Dim PostStatQty As Object
        Dim NumberVentingLites As Object
        Dim AnyLiteStiles As Boolean
        Dim ConstructionCode As Object
        Dim Inside_Color1 As String
        Dim CSRRCode As String

        Dim ProdName As String
        Dim ShapeSizeRange As String
        Dim CSPO_CurrentValue As String
        Dim GlassWidth As Single
        Dim GlassHeight As Single
        Dim tempSU As WeltaRia.Window
        Dim MinExtGlassWidth As Single
        Dim MinExtGlassHeight As Single
        Dim MinIntGlassWidth As Single
        Dim MinIntGlassHeight As Single
        Dim MinChildSUWidth As Single
        Dim MinChildSUHeight As Single
        Dim MinChildExtGlassWidth As Single
        Dim MinChildExtGlassHeight As Single
        Dim MinChildIntGlassWidth As Single
        Dim MinChildIntGlassHeight As Single
        Dim UpchargePercent As Single
        Dim PercentageEaWallRemoved As Single
        Dim NewSU As AWindow
        Dim NewSashSU As AWindow
        Dim NewGlassSU As AWindow
        Dim WoodThickness As Single
        Dim GlassThickness As Single
        Dim GlassWidthStartPos As Single
        Dim GlassHeightStartPos As Single
        Dim GlassHeightEndPos As Single
        Dim FrameWidth As Single
        Dim FrameHeight As Single
        Dim SashMinimumWood As Single
        Dim tempFloat As Single
        Dim GlassSpacer As Single
        Dim tempSashSU As AWindow
        Dim RightHingeHalftone As Single
        Dim LeftHingeHalftone As Single
        Dim FixedHCHalftone As Single
        Dim FixedVCHalftone As Single
        Dim GlassWidthEndPos As Single
        Dim FrameHCHalftone As Single
        Dim FrameVCHalftone As Single
        Dim oWindowSet As WeltaRia.WindowSet
        Dim ScreenGrain As String
        Dim FrameAndSashSU As AWindow
        Dim CS_CurrentValue As String
        Dim SashGlassStartPos As Single
        Dim SashThickness As Single
        Dim WoodLockRailHeight As Single
        Dim BottomRailHalftone As Single
        Dim WoodLockStileWidth As Single
        Dim SashSU As WeltaRia.Window
        Dim FrameSU As WeltaRia.Window
        Dim SashLeftHalftone As Single
        Dim SashRightHalftone As Single
        Dim SashTopHCHalftone As Single
        Dim SashBottomHCHalftone As Single
        Dim SSUSuffix As String
        Dim SashSUID As String
        Dim BottomRailHeight As Single
        Dim GlassHeight1 As Single
        Dim GlassHeight2 As Single
        Dim StartHeight As Single
        Dim TransomRailHalftone As Single
        Dim TransomGlassHeight As Single
        Dim TRHalftone As Single
        Dim BRHalftone As Single
        Dim OSFrameRailWidth As Single
        Dim MinimumExteriorDoorSashWidth As Single
        Dim seriesstileThicknessframe As Single
        Dim SashLeft As Single
        Dim SashTop As Single
        Dim SashRight As Single
        Dim SashBottom As Single
        Dim FrameBottom As Single

        Dim tempCollection As WeltaRia.SubUnitList
        Dim sTemp As String

        Dim VivanteHWUnit As Single
        Dim HardwareWood As Single
        Dim HardwareGlass As Single
        Dim VivanteHWNPUnit As Single
        Dim VivFUnit As Single
        Dim VivFNPUnit As Single
        Dim VivanteSRTotal As Single
        Dim VivanteCust As Single
        Dim CustUnit As Single
        Dim CustVal As Single
        Dim RFInteriorFULLBottomChg As Single
        Dim RFexteriorFULLBottomChg As Single

        Dim bAllWoodGlassUnit As Boolean
        Dim bCustomGlass As String
        Dim ColorChange As Single
        Dim UnitAdders As Single
        Dim UnitDiscountsAndUpcharge As Single
        Dim AdjustWoodPriceFinish As Single
        Dim SashWidth As Single
        Dim SashHeight As Single
        Dim ChildSU As WeltaRia.Window
        Dim TempLib As Boolean

        WoodPrice = 0
        WoodPrice2 = 0
        WoodCost = 0
        Hinging = Nothing
        NumberVentingLites = 0
        PostStatQty = 0
        lAddCharge = 0
        ExtColorUpCharge = 0
        IntColorUpCharge = 0
        PanelOptOne = 0
        PanelOptTwo = 0
        RFexteriorFULLBottomChg = 0
        RFInteriorFULLBottomChg = 0
        ChargePanelOptOne = 0
        ChargePanelOptTwo = 0
        ChgPanelOptOne = 0
        ChgPanelOptTwo = 0
        ChargePanel5 = 0
        ChargePanel6 = 0
        ChargePanel3 = 0
        ChargePanel4 = 0
        NextLargerWidth = 0
        NextLargerHeight = 0
        VivanteSRTotal = 0
        VivanteCust = 0
        CustUnit = 0
        CustVal = 0
        UnitAdders = 0
        UnitDiscountsAndUpcharge = 0
        AdjustWoodPriceFinish = 0
        GlassWidth = 0
        GlassHeight = 0
        MinExtGlassWidth = 0
        MinExtGlassHeight = 0
        MinIntGlassWidth = 0
        MinIntGlassHeight = 0
        MinChildSUWidth = 0
        MinChildSUHeight = 0
        MinChildExtGlassWidth = 0
        MinChildExtGlassHeight = 0
        MinChildIntGlassWidth = 0
        MinChildIntGlassHeight = 0
        WoodType = ""
        UpchargePercent = 1
        WoodThickness = 0
        GlassThickness = 0
        GlassWidthStartPos = 0
        GlassHeightStartPos = 0
        GlassHeightEndPos = 0
        FrameWidth = 0
        FrameHeight = 0
        SashMinimumWood = 0
        tempFloat = 0
        GlassSpacer = 0
        RightHingeHalftone = 0
        LeftHingeHalftone = 0
        FixedHCHalftone = 0
        FixedVCHalftone = 0
        FrameHCHalftone = 0
        FrameVCHalftone = 0
        ScreenGrain = ""
        Screen = ""
        CSRRCode = ""
        Frame_Type = ""
        CS_CurrentValue = ""
        SashGlassStartPos = 0
        SashThickness = 0
        WoodLockRailHeight = 0
        BottomRailHalftone = 0
        WoodLockStileWidth = 0
        SashLeftHalftone = 0
        SashRightHalftone = 0
        SashTopHCHalftone = 0
        SashBottomHCHalftone = 0
        SSUSuffix = ""
        SashSUID = ""
        BottomRailHeight = 0
        GlassHeight1 = 0
        GlassHeight2 = 0
        StartHeight = 0
        TransomRailHalftone = 0
        TransomGlassHeight = 0
        TRHalftone = 0
        BRHalftone = 0
        OSFrameRailWidth = 0
        MinimumExteriorDoorSashWidth = 0
        seriesstileThicknessframe = 0
        SashLeft = 0
        SashTop = 0
        SashRight = 0
        SashBottom = 0
        FrameBottom = 0
        PercentageEaWallRemoved = 0
        sTemp = ""

        '******* Get Power 1 and Power 2  values from the Order Number *******
        '
        'Need to find the highest parent window
        tempWindow = oGlassSU
        ' Unlike the hardware function, the price book here comes from the top window's
        ' LibraryObject, so all lookups below share that window's book.
        While tempWindow.ParentWindow IsNot Nothing
            tempWindow = CType(tempWindow.ParentWindow, WeltaRia.Window)
        End While
        PriceBook = GetPriceBookID(tempWindow.LibraryObject)
        '
        'Filter all subunits that are not Glass SUs out of the WindowList.
        GlassOptions = New WeltaRia.WindowList
        ' Keeps only direct subunits of the top window whose SubUnitName contains "Glass",
        ' matching case-sensitively. Every table lookup below goes through GlassOptions.Item(1),
        ' so pricing depends on the list holding that item.
        For Each oChildSU In tempWindow.SubUnits
            If oChildSU.SubUnitName.Contains("Glass") Then
                GlassOptions.Add(CType(oChildSU, Object))
            End If
        Next


        '***************************************************************
        SeriesName = tempWindow.SeriesName
        SeriesNumber = tempWindow.SeriesID

        ' All type flags are read from the top window and more than one can be true. The size
        ' logic below lets the exterior door branch overwrite a row and bucket chosen earlier.
        bFrenchCasement = CC_IsFrenchCasement(tempWindow)
        bCasement = CC_IsCasement(tempWindow)
        bCasementAwning = CC_IsCasementAwningPicture(tempWindow)
        bCasementTransom = CC_IsCasementAwningTransom(tempWindow)
        bExteriorDoor = CC_IsExteriorDoor(tempWindow)
        bVivante = CC_IsVivante(tempWindow)
        bVivanteDirectSet = CC_IsVivanteDirectSet(tempWindow)
        bPolysealRectangle = CC_IsRectangle(tempWindow)
        bAllStat = CC_IsAllStat(tempWindow)
        bCompleteUnit = CC_IsCompleteUnit(tempWindow)
        bLooseFrame = CC_IsLooseFrame(tempWindow)
        bLooseSash = CC_IsLooseSash(tempWindow)
        bLooseGlass = CC_IsLooseGlass(tempWindow)
        bOtherShape = CC_IsOtherShape(tempWindow)

        ' Loose glass and other shapes leave before any lookup, returning the Single default of 0.
        If bLooseGlass = True Or bOtherShape = True Then
            Exit Function
        End If

        Hinging = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Hinging", True, "")

        Frame_Type = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Frame Type", True, "")
        Screen = GetQuestionCurrentBackEndValue(tempWindow, "Hardware-Accessories", "Screen", True, "")
        ' Panel_Style decides which panel price, if any, is added to the wood price below.
        Panel_Style = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Panel Style", False, "")


        AnyLiteStiles = True
        ScreenGrain = "YES"
        Unit_Features = ""
        SubUnitName = ""
        Bot_Color1 = ""
        Inside_Color1 = ""
        Top_Color1 = ""
        ShapeSizeRange = ""
        Power1 = 0
        Power2 = 0
        OrderNumber = 0
        CSPO_CurrentValue = ""
        CS_CurrentValue = ""

        PostStatQty = CSSharedFunctions.CustomValue("ReturnNumberStatCSMultiWide", oCommon, tempWindow)
        NumberVentingLites = CSSharedFunctions.CustomValue("ReturnNumberVentingCSMultiWide", oCommon, tempWindow)

        'loop thru geometries to locate windowset to discover panel amounts

        PartsSurchargeFlag = False

        Do While Not tempWindow.ParentWindow Is Nothing
            tempWindow = CType(tempWindow.ParentWindow, WeltaRia.Window)
        Loop

        ' PanelNumberWide and RFPanelOptOne are set only when the parent window set has those
        ' layout questions; otherwise they stay 0. RFPanelOptOne picks the single or double door
        ' row and the door split fraction for a loose frame or sash.
        If tempWindow.ParentWindowset IsNot Nothing Then
            If tempWindow.ParentWindowset.LayoutQuestions.Item("Number Wide") IsNot Nothing Then
                PanelNumberWide = tempWindow.ParentWindowset.LayoutQuestions.Item("Number Wide").CurrentFloatValue
            End If
        End If

        If tempWindow.ParentWindowset IsNot Nothing Then
            If tempWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                RFPanelOptOne = tempWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
        End If


        NextLargerWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", Nothing, tempWindow)
        NextLargerHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", Nothing, tempWindow)

        posinchwide = tempWindow.Width
        posinchtall = tempWindow.Height

        OrderNumber = posinchwide + posinchtall
        'New we need to compute number to the power to find the Order Number
        Power1 = CType(3, Double)
        Power2 = CType(2, Double)
        Power1 = OrderNumber ^ Power1
        Power2 = OrderNumber ^ Power2

        ' ******* Set Value for Wood Related Die *************
        If bCasement = True Or bCasementAwning = True Or bCasementTransom = True Then

            SubUnitName = "Csmt Wood Cost"

            ' Casement, casement awning and casement transom units share one row. Rectangles use a
            ' single Rectangle bucket, and shapes are bucketed by width with inclusive upper
            ' bounds, so width 30 gives ShapeSize2 and 30.5 gives ShapeSize3.
            If bPolysealRectangle = True Then
                ShapeSizeRange = "Rectangle"
            Else
                If tempWindow.Width <= 24 Then
                    ShapeSizeRange = "ShapeSize1"
                ElseIf tempWindow.Width <= 30 Then
                    ShapeSizeRange = "ShapeSize2"
                ElseIf tempWindow.Width <= 36 Then
                    ShapeSizeRange = "ShapeSize3"
                ElseIf tempWindow.Width <= 42 Then
                    ShapeSizeRange = "ShapeSize4"
                ElseIf tempWindow.Width > 42 Then
                    ShapeSizeRange = "ShapeSize5"
                End If
            End If

        ElseIf bFrenchCasement = True Then

            SubUnitName = "French Csmt Wood Cost"

            ' French casement buckets step by 12 from 48 to 84, for rectangles and for shapes
            ' alike; width 65 gives FrenchCsmtC or FrenchCsmtShape3.
            If bPolysealRectangle = True Then
                If tempWindow.Width <= 48 Then
                    ShapeSizeRange = "FrenchCsmtA"
                ElseIf tempWindow.Width <= 60 Then
                    ShapeSizeRange = "FrenchCsmtB"
                ElseIf tempWindow.Width <= 72 Then
                    ShapeSizeRange = "FrenchCsmtC"
                ElseIf tempWindow.Width <= 84 Then
                    ShapeSizeRange = "FrenchCsmtD"
                ElseIf tempWindow.Width > 84 Then
                    ShapeSizeRange = "FrenchCsmtE"
                End If
            Else
                If tempWindow.Width <= 48 Then
                    ShapeSizeRange = "FrenchCsmtShape1"
                ElseIf tempWindow.Width <= 60 Then
                    ShapeSizeRange = "FrenchCsmtShape2"
                ElseIf tempWindow.Width <= 72 Then
                    ShapeSizeRange = "FrenchCsmtShape3"
                ElseIf tempWindow.Width <= 84 Then
                    ShapeSizeRange = "FrenchCsmtShape4"
                ElseIf tempWindow.Width > 84 Then
                    ShapeSizeRange = "FrenchCsmtShape5"
                End If
            End If

        ElseIf bVivanteDirectSet = True Then

            SubUnitName = "DS Wood Cost"

            ' Direct-set units use the same width thresholds as casements under their own row
            ' name.
            If bPolysealRectangle = True Then
                ShapeSizeRange = "Rectangle"
            Else
                If tempWindow.Width <= 24 Then
                    ShapeSizeRange = "ShapeSize1"
                ElseIf tempWindow.Width <= 30 Then
                    ShapeSizeRange = "ShapeSize2"
                ElseIf tempWindow.Width <= 36 Then
                    ShapeSizeRange = "ShapeSize3"
                ElseIf tempWindow.Width <= 42 Then
                    ShapeSizeRange = "ShapeSize4"
                ElseIf tempWindow.Width > 42 Then
                    ShapeSizeRange = "ShapeSize5"
                End If
            End If

        End If
        ' These checks run after the If chain above, so for a one- or two-panel door they replace
        ' the row and bucket set there. When RFPanelOptOne is neither 1 nor 2, the earlier values
        ' pass to the lookup unchanged, and they are empty strings if no branch above matched.
        If bExteriorDoor = True Then
            If RFPanelOptOne = 1 Then
                SubUnitName = "OS Door Wood Cost"
                If bPolysealRectangle = True Then
                    If tempWindow.Width <= 36 Then
                        ShapeSizeRange = "OSDoorA"
                    ElseIf tempWindow.Width <= 42 Then
                        ShapeSizeRange = "OSDoorB"
                    ElseIf tempWindow.Width <= 48 Then
                        ShapeSizeRange = "OSDoorC"
                    ElseIf tempWindow.Width > 48 Then
                        ShapeSizeRange = "OSDoorD"
                    End If
                End If
                If bPolysealRectangle = False Then
                    If tempWindow.Width <= 36 Then
                        ShapeSizeRange = "OSDoorShape1"
                    ElseIf tempWindow.Width <= 42 Then
                        ShapeSizeRange = "OSDoorShape2"
                    ElseIf tempWindow.Width <= 48 Then
                        ShapeSizeRange = "OSDoorShape3"
                    ElseIf tempWindow.Width > 48 Then
                        ShapeSizeRange = "OSDoorShape4"
                    End If
                End If
            End If

            ' Two-wide doors are bucketed at 72, 84 and 96, so width 90 gives OSDoor2WideC or
            ' OSDoor2WideShape3.
            If RFPanelOptOne = 2 Then

                SubUnitName = "OS Door 2 Wide Wood Cost"
                If bPolysealRectangle = True Then
                    If tempWindow.Width <= 72 Then
                        ShapeSizeRange = "OSDoor2WideA"
                    ElseIf tempWindow.Width <= 84 Then
                        ShapeSizeRange = "OSDoor2WideB"
                    ElseIf tempWindow.Width <= 96 Then
                        ShapeSizeRange = "OSDoor2WideC"
                    ElseIf tempWindow.Width > 96 Then
                        ShapeSizeRange = "OSDoor2WideD"
                    End If

                End If
                If bPolysealRectangle = False Then

                    If tempWindow.Width <= 72 Then
                        ShapeSizeRange = "OSDoor2WideShape1"
                    ElseIf tempWindow.Width <= 84 Then
                        ShapeSizeRange = "OSDoor2WideShape2"
                    ElseIf tempWindow.Width <= 96 Then
                        ShapeSizeRange = "OSDoor2WideShape3"
                    ElseIf tempWindow.Width > 96 Then
                        ShapeSizeRange = "OSDoor2WideShape4"
                    End If

                End If

            End If
        End If

        sTemp = "UIcharge1"

        ' Both lookups use the chosen row and bucket and differ only in the last key. UIcharge1 is
        ' used as a rate times width plus height, and Adjustment is added as a flat amount.
        ColorChange = CType(GlassOptions.Item(1).LookupPricingAttr(SubUnitName, "1659", ShapeSizeRange, sTemp, PriceBook), Single)

        sTemp = "Adjustment"

        UnitAdders = CType(GlassOptions.Item(1).LookupPricingAttr(SubUnitName, "1659", ShapeSizeRange, sTemp, PriceBook), Single)

        ' Example: width 30, height 60, UIcharge1 2 and Adjustment 15 give 2 * 90 + 15 = 195.
        AdjustWoodPriceFinish = (ColorChange * (posinchwide + posinchtall)) + UnitAdders

        PanelOptOne = 0

        ' Styles in this list add the All Wood panel price and styles in the next list add the 1/2
        ' Wood price. The two lists share no value, so at most one panel price applies, and any
        ' other style adds nothing.
        If Panel_Style = "Full Panel" Or Panel_Style = "6 Panels" Or Panel_Style = "8Panels" Or Panel_Style = "1 Panel Over 2 Panels" Or Panel_Style = "2 Panels Over 2 Panels" Then
            'CurExteriorFullPanelPrice

            PanelOptOne = GlassOptions.Item(1).LookupPricingAttr("All Wood", "1675", "-", "-", PriceBook)

        End If

        If Panel_Style = "1 Lite Over 1 Panel" Or Panel_Style = "1 Lite Over 2 Panels" Or Panel_Style = "2 Lites Over 2 Panels" Then
            'CurExteriorHalfPanelPrice
            PanelOptOne = GlassOptions.Item(1).LookupPricingAttr("1/2 Wood", "1675", "-", "-", PriceBook)

        End If

        WoodPrice1 = PanelOptOne

        WoodPrice = 0

        WoodPrice = AdjustWoodPriceFinish + PanelOptOne

        UnitDiscountsAndUpcharge = 0

        SubUnitName = "Wood Cost Multiplier"
        Frame_Type = "-"
        sTemp = "-"
        ' The multiplier is read by its own name with "-" keys. Continuing the example, 195 with a
        ' multiplier of 1.5 gives a WoodCost of 292.5.
        UnitDiscountsAndUpcharge = GlassOptions.Item(1).LookupPricingAttr("Wood Cost Multiplier", "1667", "-", "-", PriceBook)

        WoodCost = WoodPrice * UnitDiscountsAndUpcharge

        ' A loose frame keeps a fixed fraction of the full wood cost, and the loose sash block
        ' below keeps the complement. A frame and sash priced apart therefore add up to the
        ' complete unit before rounding: a casement at 200 gives 124 for the frame and 76 for the
        ' sash. The door fractions apply only when RFPanelOptOne is exactly 1 or 2.
        If bLooseFrame = True Then

            If bCasement = True Then
                WoodCost = WoodCost * 0.62 '.38
            End If
            If bFrenchCasement = True Then
                WoodCost = WoodCost * 0.26 '.74
            End If
            If bExteriorDoor = True And RFPanelOptOne = 1 Then
                WoodCost = WoodCost * 0.68 '.32
            End If
            If bExteriorDoor = True And RFPanelOptOne = 2 Then
                WoodCost = WoodCost * 0.61 '.39
            End If
        End If

        If bLooseSash = True Then


            If bCasement = True Then
                WoodCost = WoodCost * (1 - 0.62)  '.38
            End If
            If bFrenchCasement = True Then
                WoodCost = WoodCost * (1 - 0.26) '.74
            End If
            If bExteriorDoor = True And RFPanelOptOne = 1 Then
                WoodCost = WoodCost * (1 - 0.68) '.32
            End If
            If bExteriorDoor = True And RFPanelOptOne = 2 Then
                WoodCost = WoodCost * (1 - 0.61) '.39
            End If
        End If
        WoodCost = SharedLibrary.MathHelpers.Round(WoodCost, 1, TormeVex.GeneralMath.RoundDirection.Nearest)
        ' A zero after rounding is replaced with 999998, so this path never returns 0; only the
        ' early exit for loose glass or other shapes does.
        If WoodCost = 0 Then
            WoodCost = 999998
        End If
        WoodPrice = WoodCost


        VivanteWoodPrice = WoodPrice

    End Function

#End Region

#End Region

#Region "Casement/Stops Architectural Detail List Add-on"


#Region "Custom Ext Sticking Architect Detail List Add-on"

    ''' <summary>
    ''' Adds the unit list add-on and the ship/set list add-on for custom exterior sticking from the
    ''' Unit library, so 40 and 15 give 55. When both are 0 it exits early with the Single default
    ''' of 0, the same value the sum would give.
    ''' </summary>
    Private Function CustomExtStickArchitDetailAddonPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim dunitPrice As Single
        Dim dwinsetPrice As Single
        ' Assigning Nothing to a Single sets it to 0.
        Dim TotalPrice As Single = Nothing
        Dim sAttribute As String
        Dim sLibName As String

        sLibName = "Unit"
        sAttribute = "Custom Ext Sticking Architect Detail List Add-on"
        dunitPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        sAttribute = "Cust Ext Stick Archit Detail Ship/Set List Add-on"
        dwinsetPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        If dunitPrice = 0 And dwinsetPrice = 0 Then
            Exit Function
        End If

        TotalPrice = dunitPrice + dwinsetPrice

        Return TotalPrice
    End Function

#End Region
#Region "Custom Glazing Bead Architect Detail List Add-on"
    ''' <summary>
    ''' Works like the exterior sticking add-on but reads the custom glazing bead unit and ship/set
    ''' attributes. It returns their sum, or 0 through the early exit when both are 0.
    ''' </summary>
    Private Function CustGlazingBeadArchitectDetailListAddonPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim dunitPrice As Single
        Dim dwinsetPrice As Single
        Dim TotalPrice As Single = Nothing
        Dim sAttribute As String
        Dim sLibName As String

        sLibName = "Unit"
        sAttribute = "Custom Glazing Bead Architect Detail List Add-on"
        dunitPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        sAttribute = "Cust Glaz Bead Archit Detail Ship/Set List Add-on"
        dwinsetPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        If dunitPrice = 0 And dwinsetPrice = 0 Then
            Exit Function
        End If

        TotalPrice = dunitPrice + dwinsetPrice

        Return TotalPrice


    End Function

#End Region
#Region "Cust Interior Stops Architect Detail List Add-on"

    ''' <summary>
    ''' Adds the unit and ship/set list add-ons for custom interior stops. Because the early exit
    ''' returns 0 only when both prices are 0, a single nonzero price still returns that price
    ''' alone.
    ''' </summary>
    Private Function CustIntStopsArchitectDetailListAddonPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim dunitPrice As Single
        Dim dwinsetPrice As Single
        Dim TotalPrice As Single = Nothing
        Dim sAttribute As String
        Dim sLibName As String

        sLibName = "Unit"
        sAttribute = "Cust Interior Stops Architect Detail List Add-on"
        dunitPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        sAttribute = "Cust Int Stop Architect Detail Ship/Set List Addon"
        dwinsetPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        If dunitPrice = 0 And dwinsetPrice = 0 Then
            Exit Function
        End If

        TotalPrice = dunitPrice + dwinsetPrice

        Return TotalPrice


    End Function

#End Region
#Region "Custom Interior Mull Architect Detail List Add-on"

    ''' <summary>
    ''' Adds the interior mull unit and ship/set list add-ons. The sum is kept in dunitPrice and
    ''' returned from there, and both prices at 0 return the default 0.
    ''' </summary>
    Private Function CustIntMullArchitecturalDetailListAddPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim dunitPrice As Single
        Dim dwinsetPrice As Single
        Dim TotalPrice As Single = Nothing
        Dim sAttribute As String
        Dim sLibName As String

        sLibName = "Unit"
        sAttribute = "Cust Interior Mull Architect Detail List Add-on"
        dunitPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        sAttribute = "Cust Int Mull Architect Detail Ship/Set List Addon"
        dwinsetPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        If dunitPrice = 0 And dwinsetPrice = 0 Then
            Exit Function
        End If

        dunitPrice = dunitPrice + dwinsetPrice

        Return dunitPrice

    End Function

#End Region
#Region "Custom Astragal Architectural Detail List Add-on"

    ''' <summary>
    ''' Adds the custom astragal unit and ship/set list add-ons from the Unit library and returns
    ''' the sum through dunitPrice. If both prices are 0 it exits early and returns 0.
    ''' </summary>
    Private Function CustomAstragalArchitecturalDetailPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim dunitPrice As Single
        Dim dwinsetPrice As Single
        Dim TotalPrice As Single = Nothing
        Dim sAttribute As String
        Dim sLibName As String

        sLibName = "Unit"
        sAttribute = "Custom Astragal Architectural Detail List Add-on"
        dunitPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        sAttribute = "Cust Astragal Architect Detail Ship/Set List Addon"
        dwinsetPrice = CType(ReturnWindowAddonPrice(oWindow, sLibName, sAttribute, False), Single)
        If dunitPrice = 0 And dwinsetPrice = 0 Then
            Exit Function
        End If

        dunitPrice = dunitPrice + dwinsetPrice

        Return dunitPrice

    End Function
#End Region
#End Region

End Class

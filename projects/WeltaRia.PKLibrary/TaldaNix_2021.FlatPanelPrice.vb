' Prices three parts of a multi-panel unit, each as a Single from the window passed in: a flat
' wood panel, a three-wide unit's panels and frame, and non-standard stiles and rails.
' FlatPanelPrice walks a fixed chain of named sub-units (Slab, Opening, Row 1, then columns) to
' read panel dimensions, turns them into square feet and multiplies by a per-square-foot rate.
' GardenAire3WideBasePrice prices a side panel and a center panel from the unit's glass sub-units,
' adds base and frame charges, then sums the parts that the unit's scope flags select.
' GardenAireStileRailPrice sorts every panel's rails and stiles by their overall widths and adds
' wide-stile and custom-stile charges when any of them is not standard. Every function gets its
' price book ID from GetPriceBookID on the window's library object and reads answers through
' CSSharedFunctions. The functions share no state and need no call order.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "Private Pricing Functions"

    ''' <summary>
    ''' Returns the per-square-foot rate times the panel area, doubled when a Column 2 wood panel is
    ''' found. The area is computed only when a Column 1 width was found and the sash material is
    ''' not Extruded; otherwise it stays 0 and the price is 0.
    ''' </summary>
    Private Function FlatPanelPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim lPriceBookID As Integer
        Dim fFlatPanelPrice As Single = 0
        Dim fFlatPanelPricePerSq As Single = 0
        Dim fFlatPanelUnitPrice As Single = 0
        ' The price book ID is passed to the rate lookup further down, so the rate comes from the
        ' book attached to this window's library object.
        lPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        Dim NominalSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        Dim CustomWidthLite As String = ""

        Dim CustomWidth As Boolean = CSSharedFunctions.CC_IsCustomWidthUnit(oWindow)
        Dim LooseSash As Boolean = CSSharedFunctions.CC_IsCustomSizeUnit(oWindow)
        Dim ForcedWalkBack As Boolean = CSSharedFunctions.CC_CustomLockRailLocation(oWindow)
        Dim SashGlassWidth As Single = 0
        Dim SashGlassHeight As Single = 0
        Dim FlatPanelWidth As Single = 0
        Dim FlatPanelSqFt As Single = 0
        Dim SashGlassSqFt As Single = 0
        Dim FlatPanel2Height As Single = 0
        Dim strPanelKey As String = " "
        Dim oSlab As WeltaRia.Window
        Dim oOpening1 As WeltaRia.Window
        Dim oRow As WeltaRia.Window
        Dim oColumn As WeltaRia.Window
        Dim oColumnPanel As WeltaRia.Window
        Dim oColumnDim As WeltaRia.Dimension
        Dim oGlassPanel As WeltaRia.Window
        Dim oGlassDim As WeltaRia.Dimension
        Dim lstSlabs As WeltaRia.WindowList
        Dim blnCol1 As Boolean = False
        Dim blnCol2 As Boolean = False
        Dim blnRow1 As Boolean = False

        ' Needs at least one Panel sub-unit, because Item(0) is read without a count check.
        lstSlabs = oWindow.SubUnits.GetByType(SubUnitTypes.Panel)
        SashGlassWidth = lstSlabs.Item(0).Width

        ' Only sub-units named exactly "Slab", then "Opening", then "Row 1" are entered. If
        ' several match, later ones overwrite values read from earlier ones.
        For Each oSlab In oWindow.SubUnits
            If oSlab.SubUnitName = "Slab" Then
                For Each oOpening1 In oSlab.SubUnits
                    If oOpening1.SubUnitName = "Opening" Then
                        For Each oRow In oOpening1.SubUnits
                            If oRow.SubUnitName = "Row 1" Then
                                For Each oColumn In oRow.SubUnits
                                    If oColumn.SubUnitName = "Column 1" Then
                                        ' The width and height come from the column's own
                                        ' dimensions, not the wood panel's. They are read once for
                                        ' each Wood Panel child, and a Column 1 with no Wood Panel
                                        ' child contributes nothing.
                                        For Each oColumnPanel In oColumn.SubUnits
                                            If oColumnPanel.SubUnitName = "Wood Panel" Then
                                                For Each oColumnDim In oColumn.Dimensions
                                                    If oColumnDim.DisplayName = "Container Width" Then
                                                        FlatPanelWidth = oColumnDim.Value
                                                        blnCol1 = True
                                                    ElseIf oColumnDim.DisplayName = "Container Height" Then
                                                        SashGlassHeight = oColumnDim.Value
                                                    End If
                                                Next
                                            End If
                                        Next
                                    ElseIf oColumn.SubUnitName = "Column 2" Then
                                        ' For Column 2 only the Container Width dimension affects
                                        ' the result: it sets blnCol2, which doubles the Column 1
                                        ' price. The area itself always comes from Column 1
                                        ' values.
                                        For Each oGlassPanel In oColumn.SubUnits
                                            If oGlassPanel.SubUnitName = "Wood Panel" Then
                                                For Each oGlassDim In oColumn.Dimensions
                                                    If oGlassDim.DisplayName = "Container Width" Then
                                                        SashGlassSqFt = oGlassDim.Value
                                                        blnCol2 = True
                                                    ElseIf oGlassDim.DisplayName = "Container Height" Then
                                                        FlatPanel2Height = oGlassDim.Value
                                                    End If
                                                Next
                                            End If
                                        Next
                                    ElseIf oColumn.SubUnitName = "Wood Panel" Then
                                        ' A Wood Panel placed directly under Row 1, with no column
                                        ' in between, stands in for Column 1 and uses its own Wood
                                        ' Panel Width and Height dimensions.
                                        For Each oColumnDim In oColumn.Dimensions
                                            If oColumnDim.DisplayName = "Wood Panel Width" Then
                                                FlatPanelWidth = oColumnDim.Value
                                                blnCol1 = True
                                            ElseIf oColumnDim.DisplayName = "Wood Panel Height" Then
                                                SashGlassHeight = oColumnDim.Value
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Both sides are rounded up to two decimals before use. Dividing by 144 turns square
        ' inches into square feet: 20.125 by 30.5 inches gives 613.8125 / 144, about 4.2626 sq ft.
        If blnCol1 = True AndAlso SashMaterial <> "Extruded" Then
            FlatPanelWidth = SharedLibrary.MathHelpers.Round(FlatPanelWidth, 2, GeneralMath.RoundDirection.Up)
            SashGlassHeight = SharedLibrary.MathHelpers.Round(SashGlassHeight, 2, GeneralMath.RoundDirection.Up)
            ' Uses the non-short-circuit And, so both sides must be positive; a zero or missing
            ' height leaves the area at 0.
            If FlatPanelWidth > 0 And SashGlassHeight > 0 Then
                FlatPanelSqFt = (FlatPanelWidth * SashGlassHeight) / 144
            End If
        End If
        CustomWidthLite = "FlatPanel"
        ' The rate is looked up even when no area was computed, so a zero area simply gives a zero
        ' price.
        fFlatPanelPricePerSq = oWindow.LookupPricingAttr(CustomWidthLite, "175", "-", "-", lPriceBookID)
        fFlatPanelUnitPrice = fFlatPanelPricePerSq * FlatPanelSqFt
        ' Example: a rate of 12 times 4.2626 sq ft gives 51.15, and a Column 2 panel doubles it to
        ' 102.30.
        If blnCol2 = True Then fFlatPanelUnitPrice = fFlatPanelUnitPrice * 2

        fFlatPanelPrice = fFlatPanelUnitPrice
        Return fFlatPanelPrice

    End Function

    ''' <summary>
    ''' Builds FlatPanelUnitPrice for a single side panel and StylePanelUnitPrice for the center
    ''' panel. It then picks the total from the complete-unit, loose-frame and loose-sash flags,
    ''' adding base and box-frame charges only when a frame is included.
    ''' </summary>
    Private Function GardenAire3WideBasePrice(ByVal ocommon As WeltaRia.VSACommon, ByVal owindow As WeltaRia.Window) As Single

        Dim IsSlidingDoor As Boolean
        Dim IsSubUnitIncludedSash As Boolean
        Dim IsCompleteUnit As Boolean
        Dim IsSubUnitIncludedFrame As Boolean
        Dim IsLooseFrame As Boolean
        Dim IsLooseSash As Boolean
        Dim IsSUAll As Boolean
        Dim IsSULeft As Boolean
        Dim IsSURight As Boolean
        Dim IsSUCenter As Boolean

        Dim FlatPanelUnitPrice As Single = 0
        Dim ExtFrame As Single = 0
        Dim ExtExtra As Single = 0
        Dim GlassPanelPrice As Single = 0
        Dim GlassPricePerSqFt As Single = 0
        Dim boxFrame As Single = 0
        Dim StylePanel As Single = 0
        Dim StylePanelUnitPrice As Single = 0


        Dim lPriceBookID As Integer = GetPriceBookID(owindow.LibraryObject)

        Dim NominalSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue((owindow), "Unit", "Nominal Size", False, "")
        Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue((owindow), "Unit", "Sash Material", True, "")
        Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue((owindow), "Unit", "Panel Style", True, "")
        Dim IsRegularStiles As Boolean = CSSharedFunctions.CC_IsRegularStiles(owindow) '*****RG 298 reglar stiles present check******
        Dim GlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue((owindow), "Glass", "Glass", True, "")
        Dim FrameSeriesThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue((owindow), "Unit", "Frame Thickness", True, "")
        Dim PanelSeriesThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue((owindow), "Unit", "Panel Thickness", True, "")
        Dim SeriesName As String = owindow.SeriesName
        Dim SeriesID As String = owindow.SeriesID
        Dim strPanelKey As String = " "
        IsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(owindow)

        ''**** CC_ method use for common conditions for the rules
        'Is subunit incuded sash check method 
        IsSubUnitIncludedSash = CSSharedFunctions.CC_IsSubUnitIncludedSash(owindow)
        IsSubUnitIncludedFrame = CSSharedFunctions.CC_IsSubUnitIncludedFrame(owindow)
        IsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(owindow)
        IsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(owindow)
        IsLooseSash = CSSharedFunctions.CC_IsLooseSash(owindow)
        IsSUAll = CSSharedFunctions.CC_IsSUAll(owindow)
        IsSULeft = CSSharedFunctions.CC_IsSULeft(owindow)
        IsSURight = CSSharedFunctions.CC_IsSURight(owindow)
        IsSUCenter = CSSharedFunctions.CC_IsSUCenter(owindow)

        ' The box size per foot scales the per-foot frame charge looked up further down.
        Dim fCalcBoxSizeperFt As Single = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", ocommon, (owindow))

        Dim strPieceType As String
        Dim strStyleType As String
        Dim oTemp As WeltaRia.Window
        Dim oDim As WeltaRia.Dimension
        Dim lstGlasses As WeltaRia.WindowList
        Dim oGlassPanel As WeltaRia.AWindow
        Dim strExtraWidth As String

        ' Climbs to the top-level window so the Modify Stiles and Rails answer is read from the
        ' root unit, whatever level owindow sits at.
        oTemp = owindow
        Do Until oTemp.ParentWindow Is Nothing
            oTemp = oTemp.ParentWindow
        Loop

        ' strPieceType starts equal to NominalSize, so the inner Oversized test below matches the
        ' outer one until the attribute lookup replaces it.
        strPieceType = NominalSize
        strStyleType = "Oversized"

        Dim GlassPanelSqFt As Single = 0
        Dim GlassPanelWidth As Single = 0
        Dim GlassPanelHeight As Single = 0

        ' Glass sub-units are kept in the order FindSubUnits returns them. Item 0 sizes the side
        ' panel and item 1 the center panel.
        lstGlasses = New WeltaRia.WindowList
        For Each oGlassPanel In CommonConstants.FindSubUnits(CType(owindow, AWindow), "Glass")
            lstGlasses.Add(CType(oGlassPanel, Window))
        Next

        ' Stays "No" unless the dimension exists, is visible, has an answer and that answer is
        ' visible; only "Yes" switches to the smaller allowances.
        strExtraWidth = "No"
        oDim = oTemp.Dimensions("Modify Stiles and Rails")

        If Not oDim Is Nothing Then
            If (oDim.Visible) Then
                If (Not oDim.CurrentAnswer Is Nothing) Then
                    If oDim.CurrentAnswer.Visible Then
                        strExtraWidth = oDim.CurrentAnswer.ToString
                    End If
                End If
            End If
        End If

        '*************************Changes for the issue no 199***************************************
        If IsSubUnitIncludedSash = True And PanelStyle.Contains("Custom Panel Style") = False Then

            ' Standard sizes use a fixed price table keyed by sash material and the piece type
            ' mapped from the nominal size. Only Oversized units are priced by glass area.
            If NominalSize <> "Oversized" Then
                If strPieceType <> "Oversized" Then
                    strPieceType = CommonConstants.PK_LookupAttribute((owindow), "197", NominalSize, "-", "-")
                    FlatPanelUnitPrice = DataAccess.LookupPricingAttr("GA Panel Only Prices 2017", "0", SashMaterial, strPieceType, lPriceBookID)
                End If
            Else

                ' Oversized side panel: the first glass size is enlarged to panel size. With
                ' regular stiles or the Yes answer, a wood 30 by 70 glass becomes 35 by 74.65625,
                ' that is 2612.97 / 144, about 18.15 sq ft. Otherwise the allowances are 8.25 wide
                ' and 11.1875 (wood) or 11.21875 (Extruded) high.
                If lstGlasses.Count > 0 Then
                    GlassPanelWidth = lstGlasses.Item(0).Width
                    GlassPanelHeight = lstGlasses.Item(0).Height
                    If IsRegularStiles = True Or strExtraWidth = "Yes" Then
                        GlassPanelWidth = GlassPanelWidth + 5
                        If SashMaterial = "Extruded" Then
                            GlassPanelHeight = GlassPanelHeight + 4.6875
                        Else
                            GlassPanelHeight = GlassPanelHeight + 4.65625
                        End If
                    Else
                        GlassPanelWidth = GlassPanelWidth + 8.25
                        If SashMaterial = "Extruded" Then
                            GlassPanelHeight = GlassPanelHeight + 11.21875
                        Else
                            GlassPanelHeight = GlassPanelHeight + 11.1875
                        End If
                    End If
                    GlassPanelSqFt = GlassPanelWidth * GlassPanelHeight / 144
                End If

                strPanelKey = " "
                ' Single Glazed uses the SGL key. Any other answer, including an empty one, uses
                ' HK.
                If GlassType = "Single Glazed" Then
                    strPanelKey = "SGL"
                Else
                    strPanelKey = "HK"
                End If
                GlassPricePerSqFt = owindow.LookupPricingAttr(strPanelKey, "124", SeriesName, "-", lPriceBookID)
                GlassPanelPrice = GlassPricePerSqFt * GlassPanelSqFt
                ' The price is rounded up to one decimal place before it becomes the side panel
                ' price.
                GlassPanelPrice = SharedLibrary.MathHelpers.Round(GlassPanelPrice, 1, GeneralMath.RoundDirection.Up)

                FlatPanelUnitPrice = GlassPanelPrice
            End If

            ' The center panel is sized from the second glass with the same allowances. This runs
            ' for every nominal size, not only oversized. With no second glass the area is not recalculated.
            If lstGlasses.Count > 1 Then
                GlassPanelWidth = lstGlasses.Item(1).Width
                GlassPanelHeight = lstGlasses.Item(1).Height
                If IsRegularStiles = True Or strExtraWidth = "Yes" Then
                    GlassPanelWidth = GlassPanelWidth + 5
                    If SashMaterial = "Extruded" Then
                        GlassPanelHeight = GlassPanelHeight + 4.6875
                    Else
                        GlassPanelHeight = GlassPanelHeight + 4.65625
                    End If
                Else
                    GlassPanelWidth = GlassPanelWidth + 8.25
                    If SashMaterial = "Extruded" Then
                        GlassPanelHeight = GlassPanelHeight + 11.21875
                    Else
                        GlassPanelHeight = GlassPanelHeight + 11.1875
                    End If
                End If
                GlassPanelSqFt = GlassPanelWidth * GlassPanelHeight / 144

            End If

            ' The center price uses whatever GlassPanelSqFt holds. That is the second glass's area
            ' when there is one; otherwise it is the first glass's area for Oversized units, which
            ' repeats the side price, or 0 for other sizes.
            strPanelKey = " "
            If GlassType = "Single Glazed" Then
                strPanelKey = "SGL"
            Else
                strPanelKey = "HK"
            End If
            GlassPricePerSqFt = owindow.LookupPricingAttr(strPanelKey, "124", SeriesName, "-", lPriceBookID)
            GlassPanelPrice = GlassPricePerSqFt * GlassPanelSqFt
            GlassPanelPrice = SharedLibrary.MathHelpers.Round(GlassPanelPrice, 1, GeneralMath.RoundDirection.Up)

            ' Set only when sub-unit-included sash is on and the panel style is not custom; in
            ' every other case the center price stays 0.
            StylePanelUnitPrice = GlassPanelPrice

        End If

        'Check the unitextension if radio button is slected for complete unit or loose frame at that time exstubsion charge 
        If IsCompleteUnit = True Or IsLooseFrame = True Then
            ' The base charge depends only on SeriesID, and only a complete unit or a loose frame
            ' pays it.
            ExtFrame = DataAccess.LookupPricingAttr("GA Oversized Base Charge-3 wide 2017", "0", SeriesID, "", lPriceBookID)

        End If
        '============================Frame Unit Price==================================================
        If IsLooseFrame = True Or IsCompleteUnit = True Then
            ' The per-foot frame charge is multiplied by the box size per foot, for example 15
            ' times 6.5 gives 97.5. It is skipped when the lookup returns 0.
            boxFrame = DataAccess.LookupPricingAttr("GA Oversized PF Charge 2017", "0", SeriesID, "", lPriceBookID)
            If boxFrame <> 0 Then
                boxFrame = boxFrame * fCalcBoxSizeperFt
                ExtExtra = ExtExtra + boxFrame
            End If
        End If
        ' A complete unit counts the side panel price twice, adds the center panel and both frame
        ' charges. The flags are tested in order, so complete unit wins over loose frame and loose
        ' sash.
        If IsCompleteUnit = True Then
            StylePanel = ExtFrame + FlatPanelUnitPrice + FlatPanelUnitPrice + StylePanelUnitPrice + ExtExtra
        ElseIf IsLooseFrame = True Then
            ' A loose frame carries only frame charges, with no panel prices.
            StylePanel = ExtExtra + ExtFrame
        ElseIf IsLooseSash = True Then
            ' For a loose sash the sub-unit flags are tested in order: all panels, then a left or
            ' right side, then center. If none is set, the price stays 0.
            If IsSUAll = True Then
                StylePanel = FlatPanelUnitPrice + FlatPanelUnitPrice + StylePanelUnitPrice
            ElseIf IsSULeft = True Or IsSURight = True Then
                StylePanel = FlatPanelUnitPrice
            ElseIf IsSUCenter = True Then
                StylePanel = StylePanelUnitPrice
            End If
        End If

        ' Returns 0 when none of the scope flags is set.
        Return StylePanel

    End Function

    ''' <summary>
    ''' Charges stiles and rails once per unit, and only for the first glass of the panel that
    ''' contains owindow. It sorts every panel's head rail, sill rail and stiles by exact width and
    ''' returns 0 when all four standard widths are present.
    ''' </summary>
    Private Function GardenAireStileRailPrice(ByVal ocommon As WeltaRia.VSACommon, ByVal owindow As WeltaRia.Window) As Single

        Dim IsHeadRail As Boolean
        Dim IsSillRail As Boolean
        Dim IsLeftStile As Boolean
        Dim IsRightStile As Boolean

        Dim HeadRail As Boolean
        Dim SillRail As Boolean
        Dim LeftStile As Boolean
        Dim RightStile As Boolean


        Dim lPriceBookID As Integer
        Dim GASillRail As Single = 0
        Dim CustomStiles As Single = 0
        Dim RailStileBoxPrice As Single = 0
        Dim RailStilePrice As Single = 0
        Dim WoodSashRail As Single = 0
        Dim ExtendedBlending As Single = 0
        Dim TileRailUnitPrice As Single = 0
        Dim ExtendedBlendPrice As Single = 0
        Dim ExtendedWidth As Single = 0
        Dim IsCustomWidth As Boolean

        Dim ExtensionCharge As Single = 0
        Dim FlatPanelUnitPrice As Single = 0
        Dim FlatPanelSqFt As Single = 0
        Dim SashGlassWidth As Single = 0
        Dim SashGlassHeight As Single = 0
        Dim SashGlassSqFt As Single = 0
        Dim IsSashGlassHeightModified As Boolean = False
        Dim FlatPanelTotalPrice As Single = 0
        Dim lstTemp As WeltaRia.Window
        Dim oDim As WeltaRia.Dimension
        Dim oParentUnit As WeltaRia.AWindow
        Dim lstPanels As WeltaRia.WindowList
        Dim SectionDesignType As String
        Dim SeriesID As String
        Dim RailWidth As Single = 0
        Dim Overall_Style_Width As Single = 0
        Dim Container_Height As Single = 0
        Dim oOuterSubUnit As WeltaRia.Window

        lPriceBookID = GetPriceBookID(owindow.LibraryObject)
        ' All rails, stiles and answers below are read from the enclosing Unit window, not from
        ' owindow.
        oParentUnit = CSSharedFunctions.GetParentWindow(owindow, SubUnitTypes.Unit)
        ' A glass that is in a panel but is not that panel's first glass returns 0, so the charge
        ' is not repeated for each glass. A window found in no panel's glass list goes on to be
        ' priced.
        For Each oOuterSubUnit In oParentUnit.SubUnits.GetByType(SubUnitTypes.Panel)
            lstPanels = New WeltaRia.WindowList
            For Each lstTemp In CommonConstants.FindSubUnits(CType(oOuterSubUnit, AWindow), "Glass")
                lstPanels.Add(CType(lstTemp, Window))
            Next
            If lstPanels.Contains(owindow) Then
                If lstPanels.Item(0) IsNot owindow Then Return 0
            End If
        Next

        Dim strNominalSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oParentUnit, AWindow), "Unit", "Nominal Size", False, "")

        SectionDesignType = owindow.SeriesName
        SeriesID = owindow.SeriesID
        FlatPanelUnitPrice = 0
        FlatPanelTotalPrice = 0
        FlatPanelSqFt = 0

        ExtendedWidth = 0
        FlatPanelSqFt = 0
        SashGlassHeight = 0
        SashGlassWidth = 0
        ExtendedBlendPrice = 0
        ExtensionCharge = 0
        IsHeadRail = False
        IsSillRail = False
        IsLeftStile = False
        IsRightStile = False
        Dim ExcessListFactor As Single = 0
        Dim ActualRailWidth As Single = 0
        Dim Flat As Boolean = False
        Dim ALLSash As Boolean = False
        Dim WoodStile As Boolean = False
        Dim RailRight As Boolean = False
        IsSashGlassHeightModified = False
        Dim strModifyStilesRails As String = "Yes"

        HeadRail = False
        SillRail = False
        LeftStile = False
        RightStile = False
        Dim RailCenter As Boolean = False
        IsCustomWidth = False
        Dim StyleCenter As Boolean = False
        Dim StyleRight As Boolean = False
        Dim Glass As Boolean = False
        Dim StyleLeft As Boolean = False
        Dim LeftStileGlass As Boolean = False
        Dim RightStileGlass As Boolean = False
        Dim SillRailCenter As Boolean = False
        Dim RailLeft As Boolean = False

        oDim = oParentUnit.Dimensions("Modify Stiles and Rails")
        Dim Track As Integer = 0
        Dim oRailWidth As WeltaRia.Dimension
        Dim SashMat As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oParentUnit, AWindow), "Unit", "Sash Material", True, "")
        oRailWidth = oParentUnit.Dimensions("Rail Width")

        ' Head rails: the standard width sets HeadRail. A width of 4.625 for Wood or 4.65625 for
        ' Extruded sets RailCenter and Flat, and any other width sets Glass. Other sash materials
        ' leave all flags unchanged. The flags build up across every panel, so one non-standard
        ' rail anywhere is enough.
        For Each GaPanel As WeltaRia.Window In oParentUnit.SubUnits.GetByType(SubUnitTypes.Panel)
            For Each GaPanelItems As WeltaRia.Window In GaPanel.SubUnits
                Select Case GaPanelItems.SubUnitName
                    Case "Head Rail"
                        If Not GaPanelItems.Dimensions("Overall Rail Width") Is Nothing Then
                            If SashMat = "Wood" Then
                                If GaPanelItems.Dimensions("Overall Rail Width").Value = 2.828125 Then
                                    HeadRail = True
                                ElseIf GaPanelItems.Dimensions("Overall Rail Width").Value = 4.625 Then
                                    RailCenter = True
                                    Flat = True
                                Else
                                    Glass = True
                                End If
                            ElseIf SashMat = "Extruded" Then
                                If GaPanelItems.Dimensions("Overall Rail Width").Value = 2.828125 Then
                                    HeadRail = True
                                ElseIf GaPanelItems.Dimensions("Overall Rail Width").Value = 4.65625 Then
                                    RailCenter = True
                                    Flat = True
                                Else
                                    Glass = True
                                End If
                            End If
                        End If
                End Select
            Next
        Next

        ' Sill rails are classified without regard to sash material. Both recognised wide widths
        ' set ALLSash, which is the flag the charge tests read.
        For Each GaPanel As WeltaRia.Window In oParentUnit.SubUnits.GetByType(SubUnitTypes.Panel)
            For Each GaPanelItems As WeltaRia.Window In GaPanel.SubUnits
                Select Case GaPanelItems.SubUnitName
                    Case "Sill Rail"
                        If Not GaPanelItems.Dimensions("Overall Rail Width") Is Nothing Then
                            If GaPanelItems.Dimensions("Overall Rail Width").Value = 2.828125 Then
                                SillRail = True
                            ElseIf GaPanelItems.Dimensions("Overall Rail Width").Value = 7.5625 Then
                                SillRailCenter = True
                                ALLSash = True
                            ElseIf GaPanelItems.Dimensions("Overall Rail Width").Value = 12.625 Then
                                RailLeft = True
                                ALLSash = True
                            Else
                                Glass = True
                            End If
                        End If
                End Select
            Next
        Next

        ' Left stiles: the standard width is 2.984375 for Wood and 3 for Extruded, and 4.625 marks
        ' a wide stile for both. Any other width sets LeftStileGlass.
        For Each GaPanel As WeltaRia.Window In oParentUnit.SubUnits.GetByType(SubUnitTypes.Panel)
            For Each GaPanelItems As WeltaRia.Window In GaPanel.SubUnits
                Select Case GaPanelItems.SubUnitName
                    Case "Left Stile"
                        If Not GaPanelItems.Dimensions("Overall Stile Width") Is Nothing Then
                            If SashMat = "Wood" Then
                                If GaPanelItems.Dimensions("Overall Stile Width").Value = 2.984375 Then
                                    LeftStile = True
                                ElseIf GaPanelItems.Dimensions("Overall Stile Width").Value = 4.625 Then
                                    StyleCenter = True
                                    WoodStile = True
                                Else
                                    LeftStileGlass = True
                                End If
                            ElseIf SashMat = "Extruded" Then
                                If GaPanelItems.Dimensions("Overall Stile Width").Value = 3 Then
                                    LeftStile = True
                                ElseIf GaPanelItems.Dimensions("Overall Stile Width").Value = 4.625 Then
                                    StyleCenter = True
                                    WoodStile = True
                                Else
                                    LeftStileGlass = True
                                End If
                            End If
                        End If
                End Select
            Next
        Next

        ' Right stiles use the same widths as left stiles. A wide right stile sets RailRight,
        ' which the wide-stile test reads.
        For Each GaPanel As WeltaRia.Window In oParentUnit.SubUnits.GetByType(SubUnitTypes.Panel)
            For Each GaPanelItems As WeltaRia.Window In GaPanel.SubUnits
                Select Case GaPanelItems.SubUnitName
                    Case "Right Stile"
                        If Not GaPanelItems.Dimensions("Overall Stile Width") Is Nothing Then
                            If SashMat = "Wood" Then
                                If GaPanelItems.Dimensions("Overall Stile Width").Value = 2.984375 Then
                                    RightStile = True
                                ElseIf GaPanelItems.Dimensions("Overall Stile Width").Value = 4.625 Then
                                    StyleRight = True
                                    RailRight = True
                                Else
                                    RightStileGlass = True
                                End If
                            ElseIf SashMat = "Extruded" Then
                                If GaPanelItems.Dimensions("Overall Stile Width").Value = 3 Then
                                    RightStile = True
                                ElseIf GaPanelItems.Dimensions("Overall Stile Width").Value = 4.625 Then
                                    StyleRight = True
                                    RailRight = True
                                Else
                                    RightStileGlass = True
                                End If
                            End If
                        End If
                End Select
            Next
        Next

        ' When a standard head rail, sill rail, left stile and right stile were all found, neither
        ' branch runs and the function ends without a Return, giving the default 0. This holds
        ' even if other panels also set non-standard flags.
        If SillRail = True And HeadRail = True And LeftStile = True And RightStile = True Then
        Else

            'issue 175
            If Not strNominalSize = "Oversized" Then
                ' Only the companion flags (Flat, ALLSash, WoodStile, RailRight) and the glass
                ' flags are tested here. RailCenter, SillRailCenter, RailLeft, StyleCenter and
                ' StyleRight take part only through the companion flags they were set with.
                If StyleLeft = True Or Glass = True Or LeftStileGlass = True Or RightStileGlass = True Or ALLSash = True Or Flat = True Or WoodStile = True Or RailRight = True Then
                    ' The window height picks the table: 82.4375 inches or less uses the 6-6 or
                    ' 6-8 table, and anything taller uses the 8-0 table.
                    If owindow.Height <= 82.4375 Then
                        TileRailUnitPrice = DataAccess.LookupPricingAttr("GA Wide Stile 6-6 or 6-8 height 2017", "0", SeriesID, "", lPriceBookID)
                    ElseIf owindow.Height > 82.4375 Then
                        TileRailUnitPrice = DataAccess.LookupPricingAttr("GA Wide Stile 8-0 height 2017", "0", SeriesID, "", lPriceBookID)
                    End If

                End If

            End If

            'custom stile
            If Not SashMat = "Extruded" Then
                ' The custom-stile charge applies to any sash material except Extruded, Oversized
                ' units included. It is added to any wide-stile charge already found, and the
                ' lookup always uses the fixed key "Yes".
                If Glass = True Or StyleLeft = True Or LeftStileGlass = True Or RightStileGlass = True Then
                    CustomStiles = DataAccess.LookupPricingAttr("GA Custom Stiles 2017", "0", strModifyStilesRails, "", lPriceBookID)
                    TileRailUnitPrice = TileRailUnitPrice + CustomStiles
                End If
            End If

            If TileRailUnitPrice > 0 Then
                TileRailUnitPrice = TileRailUnitPrice
            End If
            ' Returns the wide-stile charge plus any custom-stile charge, or 0 when no
            ' non-standard flag matched.
            Return TileRailUnitPrice
        End If
    End Function

#End Region

End Class

' Prices a door unit with raised panels by combining configuration answers, rail and stile sizes
' measured from the unit's sub-unit tree, and per-section rates looked up in the current price
' book. Data moves through fixed stages. First the answers and flags are read. Then nested scans
' under each "Slab" sub-unit collect rail and stile dimensions in inches. Those are turned into
' rail lengths in feet and panel areas in square feet, each priced by section and summed, with
' Extruded material replacing several of the wood figures. Option Strict Off is needed because a
' few intermediates are typed Object and used in late-bound arithmetic.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia

Partial Public Class TaldaNix_2021
    Inherits ParadigmPlus.VSAPKLibrary

    ''' <summary>
    ''' Returns the total door-panel price as a Single for oWindow. oCommon is used only for the
    ''' oversized extruded panel lookup. Every component starts at 0 and stays 0 unless its branch
    ''' runs, so the final sums can add all components without checking which ones apply.
    ''' </summary>
    Private Function SpecialRaisedPanelPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bTwoRaisedPanels As Boolean
        Dim bIG As Boolean
        Dim bGroup As Boolean
        Dim bStatus As Boolean
        Dim bFolding As Boolean
        Dim bRemodException As Boolean
        Dim gsSubUnits As WindowList
        Dim intPricing_Book_ID As Integer
        Dim dblPanel_TotalSash As Single
        Dim sngGlassSqInches As Single
        Dim decTotalPrice As Single = 0
        Dim dblRadius As Single = 0
        Dim decPCMultiplier As Single = 0
        Dim sGlass As String
        Dim sPriceCode As String
        Dim sFrame As String
        Dim sDoorSize As String
        Dim sPanel_Sash As String
        Dim dSashMat As String
        Dim strSection As Object = " "
        Dim decCrossRail1Price As Single = 0
        Dim decRail_Total As Single = 0
        Dim decPanel_LockR1 As Single = 0
        Dim decPanel_LockR2 As Single = 0
        Dim decPanel_LockR3 As Single = 0
        Dim dblAdded_Panel_Total As Single = 0
        Dim dblPanel1_Price As Single = 0
        Dim dblPanel2_Price As Single = 0
        Dim dblPanel3_Price As Single = 0
        Dim dblPanel4_Price As Single = 0
        Dim dbl_Open_Lite_Price As Single = 0
        Dim decFlatStiles_Price As Single = 0
        Dim dblRadiusPanel_PricePer_PriceBook As Single = 0
        Dim dblDecorative_GrillsPer_PriceBook As Single = 0
        Dim decCrossRail2Price As Single = 0
        Dim decCrossRail3Price As Single = 0
        Dim decCrossRail8Price As Single = 0
        Dim decCrossRailBasePrice As Single = 0
        Dim decWideStiles_Total As Single = 0
        Dim decWideTopRailPrice As Single = 0
        Dim decWideLeftStilePrice As Single = 0
        Dim decWideRightStilePrice As Single = 0
        Dim decPanel_Sash_Price As Single = 0
        Dim dblCross_BuckRail As Single = 0
        Dim dblPanel_TotalHeight As Single = 0
        Dim decNonStdWidthPrice As Single = 0
        Dim decNonStdHeightPrice As Single = 0
        Dim dblDoor_Overall_Width As Single = 0
        Dim dblDouble_Hung_Top_Stile As Single = 0
        Dim dblCal_Board_Height As Single = 0
        Dim dblDoor_Overall_Height As Single = 0
        Dim dblPanel_Width As Single = 0
        Dim dblPanel_Height As Single = 0
        Dim dblOpening_Width As Single = 0
        Dim dblOpening_Height As Single = 0
        Dim dblRail1_Width As Single = 0
        Dim decBoth_Lock_8PanelsX2 As Single = 0
        Dim dblRail3_Width As Single = 0
        Dim dblPanel_1_Top_Width As Single = 0
        Dim dblRail4_Location As Single = 0
        Dim decClampPrice As Single = 0
        Dim decBoth_Lockl_4_6_PanelsX2 As Single = 0
        Dim dblADJ_Height_1_2_3_Width As Single = 0
        Dim dblADJ_Height_8_9_Width As Single = 0
        Dim dblADJ_Top_1_2_3_Width As Single = 0
        Dim dblADJ_Top_8_9_Width As Single = 0
        Dim dblADJ_Both_8_9_Height As Single = 0
        Dim dblADJ_Height_1_2_3 As Single = 0
        Dim dblADJ_Both_1_2_3_Height As Single = 0
        Dim dblADJ_Top_8_9_Height As Single = 0
        Dim dblPanel_1_Musin_Height As Single = 0
        Dim dblPanel_1_Both_Height As Single = 0
        Dim dblPanel_1_Top_Height As Single = 0
        Dim dblPanel_2_Musin_Height As Single = 0
        Dim dblSpecialDoor_Slatted_Panel_Screwed As Single = 0
        Dim bRescueBar As Boolean = False
        Dim sDoor As Boolean = False
        Dim bSpecialSize As Boolean = False
        Dim dblGroove_For_Beaded_PricePer_Door As Single = 0
        Dim decExtraALU As Single = 0

        ' Panel Style (sPanel_Sash) selects most branches below by exact string match. Sash
        ' Material (dSashMat) is compared against "Wood" and "Extruded", and Pricing Lookup
        ' (sLookup) is the key for the frame insert, non-standard size and thickness tables.
        sPanel_Sash = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        dSashMat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        sFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        sGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        ' When the glass answer is "Other", the free-form Other Glass answer replaces it. The
        ' H-K/Solar test and the extruded single-glass tables then see the real glass name.
        If sGlass = "Other" Then sGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Other Glass", True)
        sPriceCode = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Type", True)
        sDoorSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
        Dim sLookup As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
        Dim sGroove As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Groove", True)
        Dim sCountry As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        Dim sPanelThick As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True)

        ' bStatus reflects a custom width unit and bGroup a custom height unit. Both are combined
        ' later to choose between the width, height or both non-standard surcharge tables, and
        ' bRemodException cancels all of them.
        bTwoRaisedPanels = CSSharedFunctions.CC_DoorWithTwoRaisedPanels(oWindow)
        bStatus = CSSharedFunctions.CC_IsCustomWidthUnit(oWindow)
        bGroup = CSSharedFunctions.CC_IsCustomHeightUnit(oWindow)
        bIG = CSSharedFunctions.CC_InsulatedGlassUnit(oWindow)
        bFolding = CSSharedFunctions.CC_IsFoldingWindow(oWindow)
        bRemodException = CSSharedFunctions.CC_IsRemodbyCustomSizeForPricingException(oWindow)

        ' The same price book ID is passed to every pricing lookup below, so all rates come from
        ' one book.
        intPricing_Book_ID = GetPriceBookID(oWindow.LibraryObject)

        ' The first door-panel sub-unit supplies the overall panel width and height in inches that
        ' all later size math starts from, so the unit is expected to have at least one.
        gsSubUnits = oWindow.SubUnits.GetByType(SubUnitTypes.tDoorPanel)

        dblPanel_Height = gsSubUnits.Item(0).Height
        dblPanel_Width = gsSubUnits.Item(0).Width
        ' Panel perimeter in linear feet, used to price flat stiles. Example: 36 by 80 inches
        ' gives (80 + 36) * 2 / 12 = 19.33 ft.
        dblPanel_TotalSash = ((dblPanel_Height + dblPanel_Width) * 2) / 12

        ' Panel face area in square feet (inches squared / 144), for example 36 * 80 / 144 = 20.
        sngGlassSqInches = dblPanel_Height * dblPanel_Width / 144

        ' Each scan like this walks every sub-unit whose name contains "Slab" and keeps the last
        ' matching dimension found. A missing part leaves the variable at 0. This one stores the
        ' head rail width in dblDouble_Hung_Top_Stile, which later stands for the height taken by
        ' the top rail.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Head Rail" Then
                        For Each dimin3 As Dimension In win2.Dimensions
                            If dimin3.DisplayName = "Overall Rail Width" Then
                                dblDouble_Hung_Top_Stile = dimin3.Value
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Stores the sill rail width in dblDoor_Overall_Width. The bottom panel and open-area
        ' heights subtract it as the height used by the bottom rail.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Sill Rail" Then
                        For Each dimin3 As Dimension In win2.Dimensions
                            If dimin3.DisplayName = "Overall Rail Width" Then
                                dblDoor_Overall_Width = dimin3.Value
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Stores the left stile width in dblCal_Board_Height. It is subtracted from the panel
        ' width for clear widths and tested for the wide-stile range.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Left Stile" Then
                        For Each dimin3 As Dimension In win2.Dimensions
                            If dimin3.DisplayName = "Overall Stile Width" Then
                                dblCal_Board_Height = dimin3.Value
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Stores the right stile width in dblDoor_Overall_Height. It pairs with the left stile
        ' width in every clear-width calculation.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Right Stile" Then
                        For Each dimin3 As Dimension In win2.Dimensions
                            If dimin3.DisplayName = "Overall Stile Width" Then
                                dblDoor_Overall_Height = dimin3.Value
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Width of intermediate rail 1 in inches. A value of 8 selects the CrossRail8 rate, any
        ' other nonzero value CrossRail4, and 0 (no rail 1) prices no cross rail 1.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Opening" Then
                        For Each win3 As Window In win2.SubUnits
                            If win3.SubUnitName = "Intermediate Rail 1" Then
                                For Each dimin4 As Dimension In win3.Dimensions
                                    If dimin4.DisplayName = "Overall Intermediate Rail Width" Then
                                        dblRail1_Width = dimin4.Value
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' dblPanel_1_Top_Width receives rail 1's distance from the slab bottom, not a width. It
        ' marks the top of the bottom panel row.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Opening" Then
                        For Each win3 As Window In win2.SubUnits
                            If win3.SubUnitName = "Intermediate Rail 1" Then
                                For Each dimin4 As Dimension In win3.Dimensions
                                    If dimin4.DisplayName = "Intermediate Rail Location from Bottom of Slab" Then
                                        dblPanel_1_Top_Width = dimin4.Value
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' decClampPrice receives rail 2's distance from the slab bottom in inches, not a price.
        ' The 6 and 8 Panels height formulas use it as that location.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Opening" Then
                        For Each win3 As Window In win2.SubUnits
                            If win3.SubUnitName = "Intermediate Rail 2" Then
                                For Each dimin4 As Dimension In win3.Dimensions
                                    If dimin4.DisplayName = "Intermediate Rail Location from Bottom of Slab" Then
                                        decClampPrice = dimin4.Value
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' decBoth_Lockl_4_6_PanelsX2 receives rail 3's location from the slab bottom. Only the 8
        ' Panels formulas read it.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Opening" Then
                        For Each win3 As Window In win2.SubUnits
                            If win3.SubUnitName = "Intermediate Rail 3" Then
                                For Each dimin4 As Dimension In win3.Dimensions
                                    If dimin4.DisplayName = "Intermediate Rail Location from Bottom of Slab" Then
                                        decBoth_Lockl_4_6_PanelsX2 = dimin4.Value
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Rail 2 width is read only for 6 and 8 Panels. For other styles decBoth_Lock_8PanelsX2
        ' stays 0, and every formula that uses it runs only for those two styles.
        If sPanel_Sash = "6 Panels" Or sPanel_Sash = "8 Panels" Then
            For Each win1 As Window In oWindow.SubUnits
                If win1.SubUnitName.Contains("Slab") Then
                    For Each win2 As Window In win1.SubUnits
                        If win2.SubUnitName = "Opening" Then
                            For Each win3 As Window In win2.SubUnits
                                If win3.SubUnitName = "Intermediate Rail 2" Then
                                    For Each dimin4 As Dimension In win3.Dimensions
                                        If dimin4.DisplayName = "Overall Intermediate Rail Width" Then
                                            decBoth_Lock_8PanelsX2 = dimin4.Value
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If

        ' Rail 3 width is needed only by the 8 Panels formulas and the rail 3 price.
        If sPanel_Sash = "8 Panels" Then
            For Each win1 As Window In oWindow.SubUnits
                If win1.SubUnitName.Contains("Slab") Then
                    For Each win2 As Window In win1.SubUnits
                        If win2.SubUnitName = "Opening" Then
                            For Each win3 As Window In win2.SubUnits
                                If win3.SubUnitName = "Intermediate Rail 3" Then
                                    For Each dimin4 As Dimension In win3.Dimensions
                                        If dimin4.DisplayName = "Overall Intermediate Rail Width" Then
                                            dblRail3_Width = dimin4.Value
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If

        ' The opening width comes from Row 2 of the opening. A direct Glass child supplies Glass
        ' Width. A Column 1 child that contains Glass supplies the Container Width recorded on
        ' Column 1 itself. If both exist, whichever is visited last wins.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Opening" Then
                        For Each win3 As Window In win2.SubUnits
                            If win3.SubUnitName = "Row 2" Then
                                For Each win4 As Window In win3.SubUnits
                                    If win4.SubUnitName = "Glass" Then
                                        For Each dimin5 As Dimension In win4.Dimensions
                                            If dimin5.DisplayName = "Glass Width" Then
                                                dblOpening_Width = dimin5.Value
                                            End If
                                        Next
                                    ElseIf win4.SubUnitName = "Column 1" Then
                                        For Each win5 As Window In win4.SubUnits
                                            If win5.SubUnitName = "Glass" Then
                                                For Each dimin6 As Dimension In win4.Dimensions
                                                    If dimin6.DisplayName = "Container Width" Then
                                                        dblOpening_Width = dimin6.Value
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
            End If
        Next

        ' Same search as the width scan, giving the opening height from Glass Height or from
        ' Column 1's Container Height.
        For Each win1 As Window In oWindow.SubUnits
            If win1.SubUnitName.Contains("Slab") Then
                For Each win2 As Window In win1.SubUnits
                    If win2.SubUnitName = "Opening" Then
                        For Each win3 As Window In win2.SubUnits
                            If win3.SubUnitName = "Row 2" Then
                                For Each win4 As Window In win3.SubUnits
                                    If win4.SubUnitName = "Glass" Then
                                        For Each dimin5 As Dimension In win4.Dimensions
                                            If dimin5.DisplayName = "Glass Height" Then
                                                dblOpening_Height = dimin5.Value
                                            End If
                                        Next
                                    ElseIf win4.SubUnitName = "Column 1" Then
                                        For Each win5 As Window In win4.SubUnits
                                            If win5.SubUnitName = "Glass" Then
                                                For Each dimin6 As Dimension In win4.Dimensions
                                                    If dimin6.DisplayName = "Container Height" Then
                                                        dblOpening_Height = dimin6.Value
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
            End If
        Next

        ' The open-lite area is set only when both opening sizes were found. Each side is rounded
        ' to 2 decimals first. Example: 20.5 by 30.25 inches gives 620.125 / 144 = 4.31 sq ft.
        ' Otherwise the area stays 0 and the lite price becomes 0.
        If dblOpening_Width > 0 And dblOpening_Height > 0 Then
            dblOpening_Width = SharedLibrary.MathHelpers.Round(dblOpening_Width, 2, GeneralMath.RoundDirection.Nearest)
            dblOpening_Height = SharedLibrary.MathHelpers.Round(dblOpening_Height, 2, GeneralMath.RoundDirection.Nearest)
            dblSpecialDoor_Slatted_Panel_Screwed = (dblOpening_Width * dblOpening_Height) / 144
        End If

        ' Clear width between the stiles, converted to feet after rounding, is the length used for
        ' every wood cross rail price. Example: 36 - 4.5 - 4.5 = 27 inches, which is 2.25 ft. It
        ' is typed Object, so the later multiplications are late bound.
        Dim dblHold1 As Object = dblPanel_Width - dblCal_Board_Height - dblDoor_Overall_Height

        dblHold1 = SharedLibrary.MathHelpers.Round(dblHold1, 2, GeneralMath.RoundDirection.Nearest)
        dblHold1 /= 12

        ' For these styles, the bottom panel height in feet is the rail 1 location less rail 1
        ' width less sill rail width. Example: 40 - 4.5 - 9 = 26.5 inches, which is 2.21 ft. It
        ' becomes the length for the two-raised-panel rail charge.
        Select Case sPanel_Sash
            Case "PA 4982", "PA 4662", "1 Lite Over 2 Panels", "2 Lites Over 2 Panels", "6 Panels", "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 30"""
                dblADJ_Height_1_2_3 = dblPanel_1_Top_Width - dblRail1_Width - dblDoor_Overall_Width
                dblADJ_Height_1_2_3 = SharedLibrary.MathHelpers.Round(dblADJ_Height_1_2_3, 2, GeneralMath.RoundDirection.Nearest)
                dblADJ_Height_1_2_3 /= 12
        End Select

        ' 8 Panels uses the same rail 1 based bottom height as the styles listed in the Select
        ' Case.
        If sPanel_Sash = "8 Panels" Then
            dblADJ_Height_1_2_3 = dblPanel_1_Top_Width - dblRail1_Width - dblDoor_Overall_Width
            dblADJ_Height_1_2_3 = SharedLibrary.MathHelpers.Round(dblADJ_Height_1_2_3, 2, GeneralMath.RoundDirection.Nearest)
            dblADJ_Height_1_2_3 /= 12
        End If

        ' For 6 Panels the middle panel height in feet runs from rail 1's location up to rail 2,
        ' less rail 2's width. Example: 60 - 40 - 4.5 = 15.5 inches, which is 1.29 ft. A nonzero
        ' result adds a rail charge further down.
        If sPanel_Sash = "6 Panels" Then
            dblADJ_Both_1_2_3_Height = decClampPrice - dblPanel_1_Top_Width - decBoth_Lock_8PanelsX2
            dblADJ_Both_1_2_3_Height = SharedLibrary.MathHelpers.Round(dblADJ_Both_1_2_3_Height, 2, GeneralMath.RoundDirection.Nearest)
            dblADJ_Both_1_2_3_Height /= 12
        End If

        ' For 8 Panels the middle row runs from rail 1's location to rail 3's location, less rail
        ' 3's width.
        If sPanel_Sash = "8 Panels" Then
            dblADJ_Both_1_2_3_Height = decBoth_Lockl_4_6_PanelsX2 - dblPanel_1_Top_Width - dblRail3_Width
            dblADJ_Both_1_2_3_Height = SharedLibrary.MathHelpers.Round(dblADJ_Both_1_2_3_Height, 2, GeneralMath.RoundDirection.Nearest)
            dblADJ_Both_1_2_3_Height /= 12
        End If

        ' For 2 Lites Over 2 Panels the upper height runs from rail 1's location to the panel top,
        ' less the head rail width.
        If sPanel_Sash = "2 Lites Over 2 Panels" Then
            dblADJ_Both_1_2_3_Height = dblPanel_Height - dblPanel_1_Top_Width - dblDouble_Hung_Top_Stile
            dblADJ_Both_1_2_3_Height = SharedLibrary.MathHelpers.Round(dblADJ_Both_1_2_3_Height, 2, GeneralMath.RoundDirection.Nearest)
            dblADJ_Both_1_2_3_Height /= 12
        End If

        ' For 6 Panels the top row height runs from rail 2's location to the panel top, less the
        ' head rail width, in feet.
        If sPanel_Sash = "6 Panels" Then
            dblADJ_Top_8_9_Height = dblPanel_Height - decClampPrice - dblDouble_Hung_Top_Stile
            dblADJ_Top_8_9_Height = SharedLibrary.MathHelpers.Round(dblADJ_Top_8_9_Height, 2, GeneralMath.RoundDirection.Nearest)
            dblADJ_Top_8_9_Height /= 12
        End If

        ' For 8 Panels the top row starts at rail 3's location instead of rail 2's.
        If sPanel_Sash = "8 Panels" Then
            dblADJ_Top_8_9_Height = dblPanel_Height - decBoth_Lockl_4_6_PanelsX2 - dblDouble_Hung_Top_Stile
            dblADJ_Top_8_9_Height = SharedLibrary.MathHelpers.Round(dblADJ_Top_8_9_Height, 2, GeneralMath.RoundDirection.Nearest)
            dblADJ_Top_8_9_Height /= 12
        End If

        ' Raised panel width in inches plus 1. With one panel it is the clear width between the
        ' stiles plus 1: 36 - 4.5 - 4.5 + 1 = 28. It stays in inches because it is compared
        ' against 12 and multiplied into square feet later.
        If bTwoRaisedPanels = False Then
            dblADJ_Height_1_2_3_Width = dblPanel_Width - dblCal_Board_Height - dblDoor_Overall_Height + 1
            dblADJ_Height_1_2_3_Width = SharedLibrary.MathHelpers.Round(dblADJ_Height_1_2_3_Width, 2, GeneralMath.RoundDirection.Nearest)

        ElseIf bTwoRaisedPanels = True Then  'if the door has 2 raised panels

            ' With two raised panels side by side, 4.5625 inches is taken off the clear width
            ' before halving. Example: (36 - 4.5625 - 9) / 2 + 1 = 12.22 inches per panel.
            dblADJ_Height_1_2_3_Width = ((dblPanel_Width - 4.5625 - dblCal_Board_Height - dblDoor_Overall_Height) / 2) + 1
            dblADJ_Height_1_2_3_Width = SharedLibrary.MathHelpers.Round(dblADJ_Height_1_2_3_Width, 2, GeneralMath.RoundDirection.Nearest)

        End If

        ' Bottom panel height in inches, plus 1: rail 1 location less rail 1 width less sill rail
        ' width, for example 40 - 4.5 - 9 + 1 = 27.5. 8 Panels uses the rail 2 location and width
        ' instead, as its middle row starts at rail 2.
        If sPanel_Sash <> "8 Panels" Then
            dblADJ_Height_8_9_Width = dblPanel_1_Top_Width - dblRail1_Width - dblDoor_Overall_Width + 1
            dblADJ_Height_8_9_Width = SharedLibrary.MathHelpers.Round(dblADJ_Height_8_9_Width, 2, GeneralMath.RoundDirection.Nearest)
        ElseIf sPanel_Sash = "8 Panels" Then
            dblADJ_Height_8_9_Width = decClampPrice - decBoth_Lock_8PanelsX2 - dblDoor_Overall_Width + 1
            dblADJ_Height_8_9_Width = SharedLibrary.MathHelpers.Round(dblADJ_Height_8_9_Width, 2, GeneralMath.RoundDirection.Nearest)
        End If

        ' For 6 Panels, the middle panel height in inches plus 1 is rail 2 location less rail 1
        ' location less rail 2 width. The top panel height is the panel height less rail 2
        ' location less head rail width, plus 1. Both feed area and tier choice.
        If sPanel_Sash = "6 Panels" Then
            dblADJ_Top_1_2_3_Width = decClampPrice - dblPanel_1_Top_Width - decBoth_Lock_8PanelsX2 + 1
            dblADJ_Top_1_2_3_Width = SharedLibrary.MathHelpers.Round(dblADJ_Top_1_2_3_Width, 2, GeneralMath.RoundDirection.Nearest)

            dblADJ_Top_8_9_Width = dblPanel_Height - decClampPrice - dblDouble_Hung_Top_Stile + 1
            dblADJ_Top_8_9_Width = SharedLibrary.MathHelpers.Round(dblADJ_Top_8_9_Width, 2, GeneralMath.RoundDirection.Nearest)
        End If

        ' For 8 Panels, the middle height spans rail 2 to rail 3 and the top height spans rail 3
        ' to the panel top. In each case the lower rail's width or the head rail width is removed
        ' and 1 is added.
        If sPanel_Sash = "8 Panels" Then
            dblADJ_Top_1_2_3_Width = decBoth_Lockl_4_6_PanelsX2 - decClampPrice - decBoth_Lock_8PanelsX2 + 1
            dblADJ_Top_1_2_3_Width = SharedLibrary.MathHelpers.Round(dblADJ_Top_1_2_3_Width, 2, GeneralMath.RoundDirection.Nearest)

            dblADJ_Top_8_9_Width = dblPanel_Height - decBoth_Lockl_4_6_PanelsX2 - dblDouble_Hung_Top_Stile + 1
            dblADJ_Top_8_9_Width = SharedLibrary.MathHelpers.Round(dblADJ_Top_8_9_Width, 2, GeneralMath.RoundDirection.Nearest)
        End If

        ' Bottom panel area in square feet. It is computed only when both sides are positive, so a
        ' missing dimension leaves it 0, which falls into the smallest PanelSQFT1 tier. Example:
        ' 28 * 27.5 / 144 = 5.35.
        If dblADJ_Height_1_2_3_Width > 0 And dblADJ_Height_8_9_Width > 0 Then
            dblPanel_1_Musin_Height = dblADJ_Height_1_2_3_Width * dblADJ_Height_8_9_Width / 144
        End If

        ' Middle panel area in square feet. It is nonzero only for styles that set the middle
        ' height (6 and 8 Panels).
        If dblADJ_Height_1_2_3_Width > 0 And dblADJ_Top_1_2_3_Width > 0 Then
            dblPanel_1_Both_Height = dblADJ_Height_1_2_3_Width * dblADJ_Top_1_2_3_Width / 144
        End If

        ' Top panel area in square feet. It is nonzero only for 6 and 8 Panels.
        If dblADJ_Height_1_2_3_Width > 0 And dblADJ_Top_8_9_Width > 0 Then
            dblPanel_1_Top_Height = dblADJ_Height_1_2_3_Width * dblADJ_Top_8_9_Width / 144
        End If

        ' For wood sashes the open lite is priced per square foot from section 186. The glass code
        ' is HK for names containing H-K or Solar and SGL otherwise.
        If dSashMat = "Wood" Then
            Dim strGlassCode As Object = " "
            Dim strGlassTreatment As Object = " "
            If sGlass.Contains("H-K") Or sGlass.Contains("Solar") Then
                strGlassCode = "HK"
            Else
                strGlassCode = "SGL"
            End If
            If sPriceCode = "Clear" Then
                strGlassTreatment = "TE"
            Else
                strGlassTreatment = "TE"
            End If
            ' The section-186 rate is multiplied by the open-lite area and rounded to 1 decimal.
            ' Example: rate 12 times 4.31 sq ft gives 51.7. 2 Lites Over 2 Panels doubles it for
            ' its second lite.
            dbl_Open_Lite_Price = oWindow.LookupPricingAttr(CStr(strGlassCode), "186", CStr(strGlassTreatment), "-", intPricing_Book_ID)
            dbl_Open_Lite_Price = dblSpecialDoor_Slatted_Panel_Screwed * dbl_Open_Lite_Price
            dbl_Open_Lite_Price = SharedLibrary.MathHelpers.Round(dbl_Open_Lite_Price, 1, GeneralMath.RoundDirection.Nearest)
            If sPanel_Sash = "2 Lites Over 2 Panels" Then
                dbl_Open_Lite_Price *= 2
            End If
        End If

        ' Wood cross rail 1 is priced per linear foot of clear width (dblHold1). Example:
        ' CrossRail4 at rate 10 over 2.25 ft gives 22.5.
        If dSashMat = "Wood" Then
            If dblRail1_Width = 8 Then
                strSection = "CrossRail8"
                decCrossRail1Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                decCrossRail1Price = dblHold1 * decCrossRail1Price
                decCrossRail1Price = SharedLibrary.MathHelpers.Round(decCrossRail1Price, 1, GeneralMath.RoundDirection.Nearest)
            ElseIf dblRail1_Width <> 0 Then
                strSection = "CrossRail4"
                decCrossRail1Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                decCrossRail1Price = dblHold1 * decCrossRail1Price
                decCrossRail1Price = SharedLibrary.MathHelpers.Round(decCrossRail1Price, 1, GeneralMath.RoundDirection.Nearest)
            End If
        End If

        ' For 6 and 8 Panels, rail 2 is priced like rail 1 over the same clear width. Here the
        ' CrossRail4 rate applies whenever the width is not exactly 8, including a width of 0.
        If sPanel_Sash = "8 Panels" Or sPanel_Sash = "6 Panels" Then
            If decBoth_Lock_8PanelsX2 = 8 Then
                strSection = "CrossRail8"
                decCrossRail2Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                decCrossRail2Price = dblHold1 * decCrossRail2Price
                decCrossRail2Price = SharedLibrary.MathHelpers.Round(decCrossRail2Price, 1, GeneralMath.RoundDirection.Nearest)
            Else
                strSection = "CrossRail4"
                decCrossRail2Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                decCrossRail2Price = dblHold1 * decCrossRail2Price
                decCrossRail2Price = SharedLibrary.MathHelpers.Round(decCrossRail2Price, 1, GeneralMath.RoundDirection.Nearest)
            End If
            ' Rail 3 is added only for 8 Panels, the only style for which dblRail3_Width is read.
            If sPanel_Sash = "8 Panels" Then
                If dblRail3_Width = 8 Then
                    strSection = "CrossRail8"
                    decCrossRail3Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                    decCrossRail3Price = dblHold1 * decCrossRail3Price
                    decCrossRail3Price = SharedLibrary.MathHelpers.Round(decCrossRail3Price, 1, GeneralMath.RoundDirection.Nearest)
                Else
                    strSection = "CrossRail4"
                    decCrossRail3Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                    decCrossRail3Price = dblHold1 * decCrossRail3Price
                    decCrossRail3Price = SharedLibrary.MathHelpers.Round(decCrossRail3Price, 1, GeneralMath.RoundDirection.Nearest)
                End If
            End If
            ' Rail 3's price is folded into decCrossRail2Price. decCrossRail3Price never appears
            ' in the final totals directly.
            decCrossRail2Price += decCrossRail3Price
        End If

        ' Two raised panels add a CrossRail4 charge over the bottom panel height in feet, left
        ' unrounded. The same assignment makes strSection "CrossRail4" for the two lookups that
        ' follow.
        If bTwoRaisedPanels Then
            strSection = "CrossRail4"
            decPanel_LockR1 = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            decPanel_LockR1 = dblADJ_Height_1_2_3 * decPanel_LockR1
            decRail_Total = decPanel_LockR1
        End If

        ' This lookup and the next reuse strSection as last assigned above. Which rail rate they
        ' read therefore depends on the earlier branches: CrossRail8, CrossRail4 or an initial
        ' blank. decRail_Total is rebuilt as a running sum each time.
        If dblADJ_Both_1_2_3_Height <> 0 Then
            decPanel_LockR2 = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            decPanel_LockR2 = dblADJ_Both_1_2_3_Height * decPanel_LockR2
            decRail_Total = decPanel_LockR1 + decPanel_LockR2
        End If

        If dblADJ_Top_8_9_Height <> 0 Then
            decPanel_LockR3 = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            decPanel_LockR3 = dblADJ_Top_8_9_Height * decPanel_LockR3
            decRail_Total = decPanel_LockR1 + decPanel_LockR2 + decPanel_LockR3
        End If

        ' Base panel and frame insert pricing applies to every material except Extruded and to
        ' every style except Full Lite. The door size is mapped through attribute 209, and
        ' "Oversized" skips that mapping.
        If dSashMat <> "Extruded" AndAlso sPanel_Sash <> "Full Lite" Then
            Dim sSizeCode As String = " "
            Dim decFrameInsertPrice As Single = 0
            Dim decFrameInsert2Price As Single = 0
            If sDoorSize <> "Oversized" Then
                sSizeCode = CommonConstants.PK_LookupAttribute(oWindow, "209", sDoorSize, "-", "-")
            Else
                sSizeCode = "Oversized"
            End If
            If Not sSizeCode = "Oversized" And Not bFolding Then
                If dSashMat <> "Extruded" Then
                    ' Standard-size, non-folding units start from the table-1775 price for the
                    ' nominal size and add the frame insert. The insert rate is tables 478 plus
                    ' 480, times the open area in square feet. Example: (36 - 9 + 1) * (80 - 4.5 -
                    ' 9 + 1) / 144 = 13.13 sq ft.
                    decPanel_Sash_Price = DataAccess.LookupPricingAttr("", "1775", sDoorSize, "Full Lite", intPricing_Book_ID)
                    Dim decOpen_SQFT As Single = 0
                    Dim decOpen_Width As Single = 0
                    Dim decOpen_Height As Single = 0
                    decOpen_Width = dblPanel_Width - dblCal_Board_Height - dblDoor_Overall_Height + 1
                    decOpen_Height = dblPanel_Height - dblDouble_Hung_Top_Stile - dblDoor_Overall_Width + 1
                    decOpen_SQFT = decOpen_Width * decOpen_Height / 144
                    decFrameInsertPrice = oWindow.LookupPricingAttr(sLookup, "478", "-", "-", intPricing_Book_ID)
                    decFrameInsert2Price = oWindow.LookupPricingAttr(sLookup, "480", "-", "-", intPricing_Book_ID)
                    decFrameInsertPrice += decFrameInsert2Price
                    decFrameInsertPrice *= decOpen_SQFT
                    decFrameInsertPrice = SharedLibrary.MathHelpers.Round(decFrameInsertPrice, 1, GeneralMath.RoundDirection.Nearest)
                    decPanel_Sash_Price += decFrameInsertPrice
                ElseIf dSashMat = "Extruded" Then
                    decPanel_Sash_Price = DataAccess.LookupPricingAttr("", "1776", sDoorSize, "Full Lite", intPricing_Book_ID)
                End If
            Else
                ' Oversized or folding units have no base panel price here. Instead flat stiles
                ' are charged per linear foot of panel perimeter from section 175 (176 for
                ' Extruded) and rounded to 1 decimal.
                decPanel_Sash_Price = 0
                strSection = "PFStiles"
                If dSashMat <> "Extruded" Then
                    decFlatStiles_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                Else
                    decFlatStiles_Price = oWindow.LookupPricingAttr(CStr(strSection), "176", "-", "-", intPricing_Book_ID)
                End If
                decFlatStiles_Price *= dblPanel_TotalSash
                decFlatStiles_Price = SharedLibrary.MathHelpers.Round(decFlatStiles_Price, 1, GeneralMath.RoundDirection.Nearest)
            End If
        End If

        ' Non-standard size surcharges apply only to standard nominal sizes that are not folding
        ' units. Custom width plus custom height uses the Both table, and that amount goes into
        ' decNonStdHeightPrice. The remodel exception cancels all of them.
        If dSashMat = "Wood" And Not sDoorSize = "Oversized" And Not bFolding Then
            If bGroup And bStatus And Not bRemodException Then
                decNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both NGI 2017", "0", sLookup, "", intPricing_Book_ID)
            ElseIf bStatus And Not bRemodException Then
                decNonStdWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width NGI 2017", "0", sLookup, "", intPricing_Book_ID)
            ElseIf bGroup And Not bRemodException Then
                decNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height NGI 2017", "0", sLookup, "", intPricing_Book_ID)
            End If
        ElseIf dSashMat = "Extruded" And Not sDoorSize = "Oversized" And Not bFolding Then
            If bIG Then
                If bGroup And bStatus And Not bRemodException Then
                    decNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both INS 2017", "0", dSashMat, "", intPricing_Book_ID)
                ElseIf bStatus And Not bRemodException Then
                    decNonStdWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width INS 2017", "0", dSashMat, "", intPricing_Book_ID)
                ElseIf bGroup And Not bRemodException Then
                    decNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height INS 2017", "0", dSashMat, "", intPricing_Book_ID)
                End If
            ElseIf bGroup And bStatus And Not bRemodException Then
                decNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both SGL 2017", "0", dSashMat, sGlass, intPricing_Book_ID)
            ElseIf bStatus And Not bRemodException Then
                decNonStdWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width SGL 2017", "0", dSashMat, sGlass, intPricing_Book_ID)
            ElseIf bGroup And Not bRemodException Then
                decNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height SGL 2017", "0", dSashMat, sGlass, intPricing_Book_ID)
            End If
        End If

        ' A top rail, left stile or right stile with width strictly between 4.594 and 6.5625
        ' inches takes the WideStiles6 rate. The top rail's rate runs per foot of panel width,
        ' each stile's per foot of panel height. Example: rate 3 over 80 / 12 = 6.67 ft gives 20.
        If dblDouble_Hung_Top_Stile > 4.594 And dblDouble_Hung_Top_Stile < 6.5625 Then
            strSection = "WideStiles6"
            Dim objTopRailLength As Object = dblPanel_Width / 12
            decWideTopRailPrice = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            decWideTopRailPrice = decWideTopRailPrice * objTopRailLength
        End If

        If dblCal_Board_Height > 4.594 And dblCal_Board_Height < 6.5625 Then
            strSection = "WideStiles6"
            Dim objLeftStileLength As Object = dblPanel_Height / 12
            decWideLeftStilePrice = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            decWideLeftStilePrice = decWideLeftStilePrice * objLeftStileLength
        End If

        If dblDoor_Overall_Height > 4.594 And dblDoor_Overall_Height < 6.5625 Then
            strSection = "WideStiles6"
            Dim objRightStileLength As Object = dblPanel_Height / 12
            decWideRightStilePrice = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            decWideRightStilePrice = decWideRightStilePrice * objRightStileLength
        End If

        ' The three wide-member charges are summed and rounded to 1 decimal only when any applied.
        decWideStiles_Total = decWideTopRailPrice + decWideLeftStilePrice + decWideRightStilePrice
        If decWideStiles_Total > 0 Then
            decWideStiles_Total = SharedLibrary.MathHelpers.Round(decWideStiles_Total, 1, GeneralMath.RoundDirection.Nearest)
        End If

        ' Any style whose name contains "Cross Buck" adds the flat CrossBuck price once.
        If sPanel_Sash.Contains("Cross Buck") Then
            strSection = "CrossBuck"
            If strSection = "CrossBuck" Then
                dblCross_BuckRail = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            End If
        End If

        ' Craftsman models with a V or Beaded groove add a flat VGroove price. strSection is
        ' cleared first, so no lookup runs without a matching groove.
        If sCountry = "Craftsman" Then
            strSection = ""
            If sGroove.Contains("V") Or sGroove.Contains("Beaded") Then
                strSection = "VGroove"
            End If
            If strSection <> "" Then
                dblGroove_For_Beaded_PricePer_Door = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            End If
        End If

        ' Styles containing "PR", plus S 4082 and T 4082, add a RadiusPanel price keyed by the
        ' style name itself.
        If sPanel_Sash.Contains("PR") Or sPanel_Sash = "S 4082" Or sPanel_Sash = "T 4082" Then
            strSection = "RadiusPanel"
            dblRadiusPanel_PricePer_PriceBook = oWindow.LookupPricingAttr(CStr(strSection), "175", sPanel_Sash, "-", intPricing_Book_ID)
        End If

        ' Panel tiers. When either side is 12 inches or less, panels up to 1 sq ft take the flat
        ' PanelSQFT1 price, panels up to 3 sq ft the flat PanelSQFT3 price, and panels over 3 sq
        ' ft the PanelSQFT999 rate per square foot. When both sides exceed 12 inches the XLami
        ' sections are used instead. Example: 28 by 27.5 inches is about 5.35 sq ft with both
        ' sides over 12, so the XLamiPanelSQFT999 rate is multiplied by 5.35.
        If dblADJ_Height_1_2_3_Width <= 12 Or dblADJ_Height_8_9_Width <= 12 Then
            If dblPanel_1_Musin_Height <= 1 Then
                strSection = "PanelSQFT1"
                dblPanel1_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            ElseIf dblPanel_1_Musin_Height <= 3 Then
                strSection = "PanelSQFT3"
                dblPanel1_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            ElseIf dblPanel_1_Musin_Height > 3 Then
                strSection = "PanelSQFT999"
                dblPanel1_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                dblPanel1_Price *= dblPanel_1_Musin_Height
                dblPanel1_Price = SharedLibrary.MathHelpers.Round(dblPanel1_Price, 1, GeneralMath.RoundDirection.Nearest)
            End If
        ElseIf dblADJ_Height_1_2_3_Width > 12 And dblADJ_Height_8_9_Width > 12 Then
            If dblPanel_1_Musin_Height <= 3 Then
                strSection = "XLamiPanelSQFT"
                dblPanel1_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
            ElseIf dblPanel_1_Musin_Height > 3 Then
                strSection = "XLamiPanelSQFT999"
                dblPanel1_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                dblPanel1_Price *= dblPanel_1_Musin_Height
                dblPanel1_Price = SharedLibrary.MathHelpers.Round(dblPanel1_Price, 1, GeneralMath.RoundDirection.Nearest)
            End If
        End If
        ' Two raised panels means two bottom panels, so the bottom price is doubled after tier
        ' pricing.
        If bTwoRaisedPanels Then
            dblPanel1_Price *= 2
        End If

        ' The middle panel uses the same tier rules as the bottom panel, judged on its own width,
        ' height and area. It is priced only when a middle height exists.
        If dblADJ_Top_1_2_3_Width > 0 Then
            If dblADJ_Height_1_2_3_Width <= 12 Or dblADJ_Top_1_2_3_Width <= 12 Then
                If dblPanel_1_Both_Height <= 1 Then
                    strSection = "PanelSQFT1"
                    dblPanel2_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                ElseIf dblPanel_1_Both_Height <= 3 Then
                    strSection = "PanelSQFT3"
                    dblPanel2_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                ElseIf dblPanel_1_Both_Height > 3 Then
                    strSection = "PanelSQFT999"
                    dblPanel2_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                    dblPanel2_Price *= dblPanel_1_Both_Height
                    dblPanel2_Price = SharedLibrary.MathHelpers.Round(dblPanel2_Price, 1, GeneralMath.RoundDirection.Nearest)
                End If
            ElseIf dblADJ_Height_1_2_3_Width > 12 And dblADJ_Top_1_2_3_Width > 12 Then
                If dblPanel_1_Both_Height <= 3 Then
                    strSection = "XLamiPanelSQFT"
                    dblPanel2_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                ElseIf dblPanel_1_Both_Height > 3 Then
                    strSection = "XLamiPanelSQFT999"
                    dblPanel2_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                    dblPanel2_Price *= dblPanel_1_Both_Height
                    dblPanel2_Price = SharedLibrary.MathHelpers.Round(dblPanel2_Price, 1, GeneralMath.RoundDirection.Nearest)
                End If
            End If
            If bTwoRaisedPanels Then
                dblPanel2_Price *= 2
            End If
        End If

        ' The top panel is tiered the same way and priced only when a top height exists. The
        ' doubling after this block leaves the price at 0 when it does not apply.
        If dblADJ_Top_8_9_Width > 0 Then
            If dblADJ_Height_1_2_3_Width <= 12 Or dblADJ_Top_8_9_Width <= 12 Then
                If dblPanel_1_Top_Height <= 1 Then
                    strSection = "PanelSQFT1"
                    dblPanel3_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                ElseIf dblPanel_1_Top_Height <= 3 Then
                    strSection = "PanelSQFT3"
                    dblPanel3_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                ElseIf dblPanel_1_Top_Height > 3 Then
                    strSection = "PanelSQFT999"
                    dblPanel3_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                    dblPanel3_Price *= dblPanel_1_Top_Height
                    dblPanel3_Price = SharedLibrary.MathHelpers.Round(dblPanel3_Price, 1, GeneralMath.RoundDirection.Nearest)
                End If
            ElseIf dblADJ_Height_1_2_3_Width > 12 And dblADJ_Top_8_9_Width > 12 Then
                If dblPanel_1_Top_Height <= 3 Then
                    strSection = "XLamiPanelSQFT"
                    dblPanel3_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                ElseIf dblPanel_1_Top_Height > 3 Then
                    strSection = "XLamiPanelSQFT999"
                    dblPanel3_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                    dblPanel3_Price *= dblPanel_1_Top_Height
                    dblPanel3_Price = SharedLibrary.MathHelpers.Round(dblPanel3_Price, 1, GeneralMath.RoundDirection.Nearest)
                End If
            End If
        End If
        If bTwoRaisedPanels Then
            dblPanel3_Price *= 2
        End If

        If dblADJ_Both_8_9_Height > 0 Then
            If dblADJ_Height_1_2_3_Width < 12 Or dblADJ_Both_8_9_Height < 12 Then
                If dblPanel_2_Musin_Height <= 1 Then
                    strSection = "PanelSQFT1"
                    dblPanel4_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                    If dblPanel_2_Musin_Height < 3 Then
                        strSection = "PanelSQFT3"
                        dblPanel4_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                    ElseIf dblPanel_2_Musin_Height > 3 Then
                        strSection = "PanelSQFT999"
                        dblPanel4_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                        dblPanel4_Price *= dblPanel_1_Musin_Height
                        dblPanel4_Price = SharedLibrary.MathHelpers.Round(dblPanel4_Price, 1, GeneralMath.RoundDirection.Nearest)
                    End If
                End If
            ElseIf dblADJ_Height_1_2_3_Width > 12 And dblADJ_Both_8_9_Height > 12 Then
                If dblPanel_2_Musin_Height < 3 Then
                    strSection = "XLamiPanelSQFT"
                    dblPanel4_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                ElseIf dblPanel_1_Both_Height > 3 Then
                    strSection = "XLamiPanelSQFT999"
                    dblPanel4_Price = oWindow.LookupPricingAttr(CStr(strSection), "175", "-", "-", intPricing_Book_ID)
                    dblPanel4_Price *= dblPanel_1_Top_Height
                    dblPanel4_Price = SharedLibrary.MathHelpers.Round(dblPanel4_Price, 1, GeneralMath.RoundDirection.Nearest)
                End If
            End If
        End If
        If bTwoRaisedPanels Then
            dblPanel4_Price *= 2
        End If

        ' The sum of the panel prices is the wood panel total. The Extruded block below replaces
        ' it with flat SinglePanel or DoublePanel prices.
        dblAdded_Panel_Total = dblPanel1_Price + dblPanel2_Price + dblPanel3_Price + dblPanel4_Price

        ' Extruded units overwrite three components rather than adding to them. The panel total,
        ' decCrossRail2Price (base rail plus CrossRail from section 176) and decPanel_Sash_Price
        ' all lose any value computed above.
        If dSashMat = "Extruded" Then
            If Not bTwoRaisedPanels Then
                strSection = "SinglePanel"
                dblAdded_Panel_Total = oWindow.LookupPricingAttr(CStr(strSection), "176", "-", "-", intPricing_Book_ID)
            Else
                strSection = "DoublePanel"
                dblAdded_Panel_Total = oWindow.LookupPricingAttr(CStr(strSection), "176", "-", "-", intPricing_Book_ID)
                dblAdded_Panel_Total *= 2
            End If
            strSection = "CrossRailBase"
            decCrossRailBasePrice = oWindow.LookupPricingAttr(CStr(strSection), "176", "-", "-", intPricing_Book_ID)
            strSection = "CrossRail"
            decCrossRail2Price = oWindow.LookupPricingAttr(CStr(strSection), "176", "-", "-", intPricing_Book_ID)
            If bTwoRaisedPanels Then
                decCrossRail2Price *= 2
            End If
            ' Styles whose name contains an 8 inch cross rail add the CrossRail8 price keyed by
            ' style. The sdlt variant is used when Hinging is SDLT.
            If sPanel_Sash.Contains("- 8"" Cross Rail") Then
                If sFrame <> "SDLT" Then
                    strSection = "CrossRail8"
                Else
                    strSection = "CrossRail8sdlt"
                End If
                decCrossRail8Price = oWindow.LookupPricingAttr(CStr(strSection), "176", sPanel_Sash, "-", intPricing_Book_ID)
                decCrossRail2Price += decCrossRail8Price
            End If
            ' Extruded base sash price comes from table 1776 for standard sizes. Oversized doors
            ' take the value returned by the ReturnOversizedDoorPanelPrice custom value instead.
            If sDoorSize <> "Oversized" Then
                decPanel_Sash_Price = DataAccess.LookupPricingAttr("", "1776", sDoorSize, "Full Lite", intPricing_Book_ID)
            Else
                decPanel_Sash_Price = CSSharedFunctions.CustomValue("ReturnOversizedDoorPanelPrice", oCommon, oWindow)
            End If
        End If

        ' Every thickness except 2 1/4" takes the plain sum of all components, unrounded.
        If sPanelThick <> "2 1/4""" Then
            decTotalPrice = decCrossRail1Price + decRail_Total + decCrossRailBasePrice + decCrossRail2Price + dblAdded_Panel_Total + dbl_Open_Lite_Price + decFlatStiles_Price + dblRadiusPanel_PricePer_PriceBook + dblDecorative_GrillsPer_PriceBook + decWideStiles_Total + decPanel_Sash_Price + dblCross_BuckRail + decNonStdHeightPrice + decNonStdWidthPrice + dblGroove_For_Beaded_PricePer_Door + decExtraALU
        Else
            ' For 2 1/4" panels the sum excludes the non-standard size surcharges. The thickness
            ' multiplier scales that sum, then the surcharges are added unscaled and the result is
            ' rounded. Example: 500 * 1.15 + 40 = 615.
            decTotalPrice = decCrossRail1Price + decRail_Total + decCrossRailBasePrice + decCrossRail2Price + dblAdded_Panel_Total + dbl_Open_Lite_Price + decFlatStiles_Price + dblRadiusPanel_PricePer_PriceBook + dblDecorative_GrillsPer_PriceBook + decWideStiles_Total + decPanel_Sash_Price + dblCross_BuckRail + dblGroove_For_Beaded_PricePer_Door + decExtraALU
            If sPanelThick = "2 1/4""" Then
                decPCMultiplier = DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", sLookup, "", intPricing_Book_ID)
                decTotalPrice *= decPCMultiplier
                decTotalPrice = decTotalPrice + decNonStdHeightPrice + decNonStdWidthPrice
                decTotalPrice = SharedLibrary.MathHelpers.Round(decTotalPrice, 1, GeneralMath.RoundDirection.Nearest)
            End If
        End If

        ' Callers receive the total as a Single.
        Return decTotalPrice
    End Function

End Class

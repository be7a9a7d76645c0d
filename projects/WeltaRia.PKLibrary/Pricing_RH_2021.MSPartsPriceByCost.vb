' Prices a sliding multi-panel door unit by summing the cost of its parts and then applying
' markups. The method reads the unit's layout answers, offsets and frame sub-units, then adds to
' two running totals. dblFrameTotal holds parts costed through the cut-to-length and special-order
' hardware lookups, and only this total gets the purchasing markup. dblMaterialTotal holds parts
' priced by inch or by each from the pricebook, and it is added after that markup. Labor, SGA,
' unit markup, dealer discount and commission are then applied in a fixed order, and the result is
' rounded up to the cent.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports WeltaRia.CustomPK

Partial Public Class Pricing_RH_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the unit price as a Single. Frame parts are priced only when the unit is an included
    ''' frame. Panel hardware is priced only when the hinge string is not exactly "S". The markup
    ''' chain at the end always runs, even when both totals are zero.
    ''' </summary>
    Private Function MSPartsPriceByCost(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim lngPricebookID As Integer
        Dim X As Integer

        Dim dblFrameTotal As Single
        Dim dblMaterialTotal As Single
        Dim dblFrameHeight As Single
        Dim oSubUnits As WindowList
        Dim blnIsIncludedFrame As Boolean

        'MS Stop Transition Rework
        Dim iNumPanelsLeft As Integer, iNumPanelsRight As Integer, iNumTracks As Integer
        Dim iNumPockets As Integer
        Dim iNumPanels As Integer
        Dim sNumTracks As String
        Dim sPocketLoc As String
        Dim sLocationOfSlidingPanel As String
        Dim sPanelThickness As String
        Dim sFrameThickness As String
        Dim lngLockType As String, sStopType As String
        Dim sBaseFrame As String, sRollerType As String, sSillType As String
        Dim dblPartPrice As Single
        Dim A As Single
        Dim dblUnitMarkup As Single
        Dim sHingeSide As String

        Dim dblPanelFollowerLength As Single
        Dim zaldetiaSubframeWindow As WeltaRia.AWindow
        Dim dblLeftMullionOffset As Single
        Dim dblRightMullionOffset As Single

        Dim myOffsetSettings As OffsetSettings

        dblFrameTotal = 0
        dblMaterialTotal = 0

        dblPanelFollowerLength = 0

        dblFrameHeight = 0

        lngPricebookID = GetPriceBookID(oWindow.LibraryObject)

        ' Gets the mullion-to-mullion tip-to-tip offsets from the WindowDimensionLogic library
        ' class. Their left, right, top and bottom values change the nosing, nail fin and trim
        ' lengths below. The cast assumes the call returns an OffsetSettings.
        myOffsetSettings = CType(LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", New Object() {oWindow.ParentWindowset, TipToTipTypes.ttt_MullionToMullion, oWindow}), OffsetSettings)
        oSubUnits = New WindowList()
        ' Holds the frame-type sub-units in order. Later loops read it 0-based, as (iCtr - 1), and
        ' compare positions against the left panel count.
        oSubUnits = oWindow.SubUnits.GetByType(SubUnitTypes.suFrame)

        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                iNumPanels = CType(oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue, Integer)
            End If
        End If

        ' The hinge string and the left and right panel counts drive the lock route, bottom fin,
        ' interlock, foam block and plug counts below. Their values are taken as returned, with no
        ' check.
        sHingeSide = CSSharedFunctions.CustomString("ReturnLSUnitHinging", oWindow.ParentCommon, oWindow)
        iNumPanelsLeft = CType(CSSharedFunctions.CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", oWindow.ParentCommon, oWindow), Integer)
        iNumPanelsRight = CType(CSSharedFunctions.CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", oWindow.ParentCommon, oWindow), Integer)
        sNumTracks = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Total Number of Tracks", False, "")
        iNumTracks = 0
        ' A track answer that is not numeric, or is empty, leaves 0 tracks. Every per-track
        ' quantity (thermal breaks, screw packs, sill weatherstrip, foam blocks) then drops to
        ' zero, and the sill type becomes "0 Track".
        If IsNumeric(sNumTracks) Then
            iNumTracks = CInt(sNumTracks)
        End If
        sPocketLoc = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")
        iNumPockets = 0
        ' Only these three pocket answers count. Any other text, including empty, means no
        ' pockets, so both sides get full-height side tracks and trims.
        Select Case sPocketLoc
            Case "Pocket on Both Sides"
                iNumPockets = 2
            Case "Pocket on Left - OSV", "Pocket on Right - OSV"
                iNumPockets = 1
        End Select
        sPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        sFrameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")
        sBaseFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Base Frame/Sill", True, "")
        sLocationOfSlidingPanel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel", True, "")
        lngLockType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")
        sStopType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True, "")
        sRollerType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Corrosion Resistant Rollers", True, "")
        ' For example, 3 tracks gives "3 Track". This string is appended to the head, sill and
        ' side track assembly part names, so it must match the names the costing lookup knows.
        sSillType = iNumTracks & " Track"

        blnIsIncludedFrame = CSSharedFunctions.CC_IsSubUnitIncludedFrame(oWindow)
        If blnIsIncludedFrame = True Then
            dblFrameHeight = CSng(oWindow.Width - 1.875)
            ' The head and sill tracks are cut to the unit width less 1.875. A 120 wide unit gives
            ' 118.125 for each. The thermal break pieces use the same length but are multiplied by
            ' the track count.
            dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Head, " & sFrameThickness & ", " & sSillType, dblFrameHeight)
            If sBaseFrame = "Bronze w/ Thermal Break" Then
                dblFrameTotal += (CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Thermal Break, Head", dblFrameHeight) * iNumTracks)
            End If
            dblFrameHeight = CSng(oWindow.Width - 1.875)
            dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Sill, " & sFrameThickness & ", " & sSillType, dblFrameHeight)
            If sBaseFrame = "Bronze w/ Thermal Break" Then
                dblFrameTotal += (CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Thermal Break, Sill", dblFrameHeight) * iNumTracks)
            End If

            If True Then
                dblFrameHeight = oWindow.Width
                ' Each side of the exterior sill nosing is shortened on its own. A pocket side is
                ' cut by 2 minus that side's offset; any other side is cut by 0.6875. With width
                ' 120 and no pockets: 120 - 0.6875 - 0.6875 = 118.625. With a left pocket and
                ' LeftSideOffset 0.5: 120 - 1.5 - 0.6875 = 117.8125.
                If sPocketLoc = "Pocket on Left - OSV" Or sPocketLoc = "Pocket on Both Sides" Then
                    dblFrameHeight = dblFrameHeight - (-myOffsetSettings.LeftSideOffset + 2.0#)
                Else
                    dblFrameHeight -= 0.6875
                End If
                If sPocketLoc = "Pocket on Right - OSV" Or sPocketLoc = "Pocket on Both Sides" Then
                    dblFrameHeight = dblFrameHeight - (-myOffsetSettings.RightSideOffset + 2.0#)
                Else
                    dblFrameHeight -= 0.6875
                End If
                dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Exterior Sill Nosing, " & sFrameThickness, dblFrameHeight)
                dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Exterior Sill Nosing, Applied", dblFrameHeight)
            End If

            ' This is the left side track, cut at full unit height. A pocket side gets a bumper.
            ' Any other side gets a weatherstrip, a thermal break for the bronze base frame, and
            ' possibly a lock route.
            dblFrameHeight = oWindow.Height
            dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side, " & sFrameThickness & ", " & sSillType, dblFrameHeight)
            If sPocketLoc = "Pocket on Left - OSV" Or sPocketLoc = "Pocket on Both Sides" Then
                dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Bumper", dblFrameHeight)
            Else
                If sBaseFrame = "Bronze w/ Thermal Break" Then
                    dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Thermal Break, Side", dblFrameHeight)
                End If
                dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Weatherstrip", dblFrameHeight)

                ' The left lock route is added when the hinge string starts with "S" but is longer
                ' than "S". Otherwise it is skipped for exactly "S", for either no-lock hardware
                ' choice, or for a handle type containing "Custom". In all remaining cases it is
                ' added.
                If sHingeSide.StartsWith("S") And sHingeSide <> "S" Then
                    dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dblFrameHeight)
                ElseIf sHingeSide = "S" Or lngLockType = "No Lock - No Prep" Or lngLockType = "No Lock - Custom Prep" Or (sStopType.Contains("Custom")) Then
                    'No Lock Route
                Else
                    dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dblFrameHeight)
                End If
            End If

            dblFrameHeight = oWindow.Height
            dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side, " & sFrameThickness & ", " & sSillType, dblFrameHeight)
            If sPocketLoc = "Pocket on Right - OSV" Or sPocketLoc = "Pocket on Both Sides" Then
                dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Bumper", dblFrameHeight)
            Else
                If sBaseFrame = "Bronze w/ Thermal Break" Then
                    dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Thermal Break, Side", dblFrameHeight)
                End If
                dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Weatherstrip", dblFrameHeight)

                ' This mirrors the left side for the right side track, but uses EndsWith, so the
                ' right jamb's lock route depends on the last hinge character.
                If sHingeSide.EndsWith("S") And sHingeSide <> "S" Then
                    dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dblFrameHeight)
                ElseIf sHingeSide = "S" Or lngLockType = "No Lock - No Prep" Or lngLockType = "No Lock - Custom Prep" Or (sStopType.Contains("Custom")) Then
                    'No Lock Route
                Else
                    dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dblFrameHeight)
                End If
            End If

            ' One follower is added for each pocket side, cut to the first frame sub-unit's height
            ' less 0.875. It is skipped when there are no sub-units, because index 0 would not
            ' exist.
            If (sPocketLoc = "Pocket on Both Sides" Or sPocketLoc = "Pocket on Left - OSV") And oSubUnits.Count > 0 Then
                dblFrameHeight = oSubUnits(0).Height - 0.875
                dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Follower/Interlock Assy, Follower", dblFrameHeight)
            End If
            If (sPocketLoc = "Pocket on Both Sides" Or sPocketLoc = "Pocket on Right - OSV") And oSubUnits.Count > 0 Then
                dblFrameHeight = oSubUnits(0).Height - 0.875
                dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Follower/Interlock Assy, Follower", dblFrameHeight)
            End If

            ' The nail fin offsets start from the tip-to-tip offsets and lose 1.3125 on each
            ' pocket side.
            dblLeftMullionOffset = myOffsetSettings.LeftSideOffset
            If sPocketLoc = "Pocket on Both Sides" Or sPocketLoc = "Pocket on Left - OSV" Then
                dblLeftMullionOffset += -1.3125
            End If
            dblRightMullionOffset = myOffsetSettings.RightSideOffset
            If sPocketLoc = "Pocket on Both Sides" Or sPocketLoc = "Pocket on Right - OSV" Then
                dblRightMullionOffset += -1.3125
            End If

            ' The horizontal nail fin is cut to width plus both adjusted offsets less 0.75. With
            ' width 100 and zero offsets and no pockets, that is 99.25. The two side fins follow:
            ' height plus 1/64 on a pocket side, height less 0.625 otherwise.
            dblFrameHeight = oWindow.Width + dblLeftMullionOffset + dblRightMullionOffset - 0.75
            dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Nail Fin", dblFrameHeight)
            If sPocketLoc = "Pocket on Both Sides" Or sPocketLoc = "Pocket on Left - OSV" Then
                dblFrameHeight = oWindow.Height + 0.015625 '1/64
            Else
                dblFrameHeight = oWindow.Height - 0.625
            End If

            dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Nail Fin", dblFrameHeight)
            If sPocketLoc = "Pocket on Both Sides" Or sPocketLoc = "Pocket on Right - OSV" Then
                dblFrameHeight = oWindow.Height + 0.015625 '1/64
            Else
                dblFrameHeight = oWindow.Height - 0.625
            End If

            dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Nail Fin", dblFrameHeight)

            Dim iCrateLength As Single
            ' The crate is cut to the longer of height and width. Height gets 1/64 added when
            ' there is any pocket. Height 80, width 96 with one pocket gives 80.015625, which is
            ' less than 96, so the crate is 96.
            iCrateLength = oWindow.Height
            If iNumPockets > 0 Then
                iCrateLength = iCrateLength + 0.015625 '1/64
            End If
            If iCrateLength < oWindow.Width Then
                iCrateLength = oWindow.Width
            End If
            dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Crate", iCrateLength)

        End If

        ' This runs whether or not the frame is included. For each sub-unit that is an included
        ' sash, a hinge string of exactly "S" prices a stat filler at the sash width. Any other
        ' hinge string prices a bottom fin instead.
        For iCtr As Integer = 1 To oSubUnits.Count
            dblFrameHeight = oSubUnits(iCtr - 1).Width
            If CSSharedFunctions.CC_IsSubUnitIncludedSash(oSubUnits(iCtr - 1)) = True Then
                '1. Static Filler
                If sHingeSide = "S" Then
                    dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Stat Filler", dblFrameHeight)
                Else
                    ' The bottom fin gains 1.5 on the first sash when the hinge starts with "L",
                    ' and on the last sash when it ends with "R". Both can apply to a single-sash
                    ' unit.
                    If (iCtr = 1 And sHingeSide.StartsWith("L")) Or (iCtr = oSubUnits.Count And sHingeSide.EndsWith("R")) Then
                        dblFrameHeight = (dblFrameHeight + 1.5)
                    End If

                    ' The sash next to the primary panel gains 0.875. That is position
                    ' iNumPanelsLeft for a left primary panel, or the one after it for a right
                    ' one. With 2 left panels and a "Right" primary panel, sash 3 is lengthened.
                    If sLocationOfSlidingPanel.Contains("Left") AndAlso iCtr = iNumPanelsLeft Then
                        dblFrameHeight = (dblFrameHeight + 0.875)
                    ElseIf sLocationOfSlidingPanel.Contains("Right") AndAlso iCtr = (iNumPanelsLeft + 1) Then
                        dblFrameHeight = (dblFrameHeight + 0.875)
                    End If

                    dblFrameTotal += CSSharedFunctions.GetSlideWorksCutToLengthPartCosting(oWindow, "Bottom Fin", dblFrameHeight)

                End If
            End If
        Next

        ' These are frame screw and seal packs. The nosing pack counts once, and the frame
        ' assembly pack counts once per track.
        If blnIsIncludedFrame = True Then
            dblFrameTotal += GetSlideWorksPricing_Attr(oWindow, "Nosing Screw Pack Multi Slide", "BHDMS")
            dblFrameTotal += GetSlideWorksPricing_Attr(oWindow, "Frame Assembly Screw Pack Multi Slide", "BHDMS") * iNumTracks

            ' The install screw packs per track double when the cut track length (width - 1.875)
            ' exceeds 144. Width 150 gives 148.125, so with 3 tracks there are 2 × 3 = 6 packs.
            dblPartPrice = 1
            'Determine Additional quantity of install screws
            If oWindow.Width - 1.875 > 144.0 Then
                dblPartPrice = dblPartPrice + 1.0
            End If
            dblPartPrice = dblPartPrice * iNumTracks
            dblFrameTotal += dblPartPrice * GetSlideWorksPricing_Attr(oWindow, "Sill Install Screw Pack Multi Slide", "BHDMS")

            dblPartPrice = 1
            'Determine Additional quantity of install screws
            If oWindow.Width - 1.875 > 144.0 Then
                dblPartPrice = dblPartPrice + 1.0
            End If
            dblPartPrice = dblPartPrice * iNumTracks
            dblFrameTotal += dblPartPrice * GetSlideWorksPricing_Attr(oWindow, "Head/Side Install Screw Pack Multi Slide", "BHDMS")

            dblFrameTotal += GetSlideWorksPricing_Attr(oWindow, "Foam Nail Fin Corner Seal Pack Multi Slide", "BHDMS")
            dblFrameTotal += GetSlideWorksPricing_Attr(oWindow, "Frame Nosing Corner Seal Pack Multi Slide", "BHDMS")
            ' The post interlock and follower screw and spacer packs scale with pocket count. The
            ' thickness is built into the part names.
            If iNumPockets > 0 Then
                dblFrameTotal += iNumPockets * GetSlideWorksPricing_Attr(oWindow, "Post Interlock Screw Pack Multi Slide " & sFrameThickness, "BHDMS")
                dblFrameTotal += iNumPockets * GetSlideWorksPricing_Attr(oWindow, "Post Interlock Spacer Pack Multi Slide " & sFrameThickness & " w/ Sill Nosing", "BHDMS")
                dblFrameTotal += iNumPockets * GetSlideWorksPricing_Attr(oWindow, "Follower Assembly Screw Pack Multi Slide", "BHDMS")
            End If
        End If

        'Panels begin
        If sHingeSide <> "S" Then
            dblPartPrice = 0
            ' Each included sash takes two rollers. The count stays 0 when no sub-unit is an
            ' included sash.
            For Each zaldetiaSubframeWindow In oSubUnits
                If CSSharedFunctions.CC_IsSubUnitIncludedSash(zaldetiaSubframeWindow) Then
                    dblPartPrice = dblPartPrice + 2
                End If
            Next

            ' Rollers for 2 1/4" panels are priced from the pricebook into the material total, so
            ' they skip the purchasing markup. The stainless and standard rollers go into the
            ' frame total and get it.
            If sPanelThickness = "2 1/4""" Then
                dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerEach", "614", "Panel Roller Multi Slide 2 1/4""", "-", lngPricebookID)
            ElseIf sRollerType = "Yes" Then
                dblFrameTotal += dblPartPrice * GetSlideWorksPricing_Attr(oWindow, "Panel Roller Stainless Steel Multi Slide", "BHDMS")
            Else
                dblFrameTotal += dblPartPrice * GetSlideWorksPricing_Attr(oWindow, "Panel Roller Multi Slide", "BHDMS")
            End If
        End If

        If blnIsIncludedFrame = True Then
            ' The stucco nosing runs across the offset width plus each non-pocket side at offset
            ' height. With width 100, height 80, zero offsets and one pocket: 100 + 1 × 80 = 180
            ' inches.
            dblPartPrice = oWindow.Width + myOffsetSettings.LeftSideOffset + myOffsetSettings.RightSideOffset
            dblPartPrice += (2 - iNumPockets) * (oWindow.Height + myOffsetSettings.TopOffset + myOffsetSettings.BottomOffset)

            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Stucco Nosing", "-", lngPricebookID)

            ' The post interlock and its weatherstrip run full unit height once per pocket. With
            ' no pockets the length is 0, so they add nothing.
            dblPartPrice = oWindow.Height * iNumPockets
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Post Interlock", "-", lngPricebookID)
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Post Interlock Weatherstrip", "-", lngPricebookID)

            ' Follower trim is priced once per pocket as an each part. Its weatherstrip is priced
            ' per inch at the first sub-unit's height.
            If oSubUnits.Count > 0 AndAlso iNumPockets > 0 Then
                dblPanelFollowerLength = oSubUnits(0).Height
                dblMaterialTotal += iNumPockets * oCommon.LookupPricingAttr("PartPerEach", "614", "Panel Follower Trim", "-", lngPricebookID)
                dblMaterialTotal += iNumPockets * (dblPanelFollowerLength * oCommon.LookupPricingAttr("PartPerInch", "614", "Panel Follower Trim Weatherstrip", "-", lngPricebookID))
            End If

            dblPartPrice = oWindow.Width + myOffsetSettings.LeftSideOffset + myOffsetSettings.RightSideOffset
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Interior Trim Head", "-", lngPricebookID)
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Interior Trim Tape", "-", lngPricebookID)

            dblPartPrice = (2 - iNumPockets) * (oWindow.Height + myOffsetSettings.TopOffset + myOffsetSettings.BottomOffset)
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Interior Trim Side", "-", lngPricebookID)
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Interior Trim Tape", "-", lngPricebookID)

            'Track Cover(s) 'Needs to be the length of the track
            dblPartPrice = MSTrackCoverLength(oCommon, oWindow, "HeadSide")
            ' The track cover lengths come from MSTrackCoverLength, once for head and sides and
            ' once for the sill. The head/side cover price is keyed by frame thickness.
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Head/Side Track Cover", sFrameThickness, lngPricebookID)

            dblPartPrice = MSTrackCoverLength(oCommon, oWindow, "Sill")
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Sill Track Cover", "-", lngPricebookID)

            'Weatherstripping
            dblPartPrice = (oWindow.Width * 4) * iNumTracks
            ' The sill weatherstrip length is four widths per track. Width 96 with 3 tracks gives
            ' 1152 inches.
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Sill Weatherstrip", "-", lngPricebookID)

            'Interior Sill Nosing
            dblPartPrice = oWindow.Width
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Interior Sill Nosing", "-", lngPricebookID)
            'Interior Sill Nosing Cover
            dblPartPrice = oWindow.Width
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerInch", "614", "Interior Sill Nosing Cover", "-", lngPricebookID)

            'Foam Head Block(s)
            dblPartPrice = 0
            ' Track 1 never gets a foam block. Each later track adds one block per side whose
            ' panel count reaches that track number. With 3 tracks, 2 left and 3 right panels:
            ' track 2 adds 2, track 3 adds 1, giving 3.
            For iTracks As Integer = 1 To iNumTracks
                If iTracks > 1 Then
                    If iNumPanelsLeft >= iTracks Then
                        dblPartPrice = dblPartPrice + 1
                    End If
                    If iNumPanelsRight >= iTracks Then
                        dblPartPrice = dblPartPrice + 1
                    End If
                End If
            Next

            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerEach", "614", "Foam Head Block", "-", lngPricebookID)

            ' The foam pad count is ceil((width - 6) / 16) + 1. Width 96 gives ceil(5.625) = 6, so
            ' 6 - 1 + 2 = 7 pads.
            dblPartPrice = CSng(Math.Ceiling((oWindow.Width - 6.0F) / 16.0F) - 1.0 + 2)
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerEach", "614", "Reticulated Foam Pad", "-", lngPricebookID)
        End If

        'MS Pricing begin
        If sHingeSide <> "S" Then

            dblPartPrice = 0
            ' Each included sash takes 2 stile/rail plugs. The first sash gets a third when the
            ' hinge starts with "S", and the last sash gets a third when it ends with "S".
            For X = 1 To oSubUnits.Count
                If CSSharedFunctions.CC_IsSubUnitIncludedSash(oSubUnits(X - 1)) Then
                    dblPartPrice += 2
                    If (X = 1 And sHingeSide.StartsWith("S")) Or (X = oSubUnits.Count And sHingeSide.EndsWith("S")) Then
                        dblPartPrice += 1
                    End If
                End If
            Next
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerEach", "614", "Stile/Rail Plug", "-", lngPricebookID)

            dblPartPrice = 0
            For Each zaldetiaSubframeWindow In oSubUnits
                If CSSharedFunctions.CC_IsSubUnitIncludedSash(zaldetiaSubframeWindow) Then
                    dblPartPrice = dblPartPrice + 2
                End If
            Next
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerEach", "614", "Panel Roller Boot", "-", lngPricebookID)

            'Interlock

            dblPartPrice = 0
            ' Interlock pads are counted for included sashes whose position is below
            ' iNumPanelsLeft or above iNumPanelsLeft + 1. With 4 sashes and 2 left panels,
            ' positions 1 and 4 count, giving 2.
            For X = 1 To oSubUnits.Count
                If (CSSharedFunctions.CC_IsSubUnitIncludedSash(oSubUnits(X - 1)) AndAlso (X < iNumPanelsLeft Or X > (iNumPanelsLeft + 1))) Then
                    dblPartPrice += 1
                End If
            Next
            ' Each counted sash gets two bottom pads, one top pad and one track end pad.
            dblMaterialTotal += dblPartPrice * 2 * oCommon.LookupPricingAttr("PartPerEach", "614", "Bottom of Interlock Pad", "-", lngPricebookID)
            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerEach", "614", "Top of Interlock Pad", "-", lngPricebookID)

            dblMaterialTotal += dblPartPrice * oCommon.LookupPricingAttr("PartPerEach", "614", "Bottom Rail Track End Pad", "-", lngPricebookID)

        End If

        ' The purchasing markup applies only to the frame total accumulated so far. The material
        ' total is added after it, and labor after that, so neither is marked up here.
        dblFrameTotal = dblFrameTotal + (dblFrameTotal * oCommon.LookupPricingAttr("PurchasingMarkup", "614", "-", "-", lngPricebookID))

        dblFrameTotal += dblMaterialTotal
        If blnIsIncludedFrame = True Then
            dblFrameTotal += oCommon.LookupPricingAttr("LaborHours", "614", "Frame", sPocketLoc, lngPricebookID) * oCommon.LookupPricingAttr("LaborCost", "614", "-", "-", lngPricebookID)
        End If

        'SGA Overhead
        A = dblFrameTotal / (1 - oCommon.LookupPricingAttr("SGA", "614", "-", "-", lngPricebookID)) - dblFrameTotal

        'Unit Markup
        dblUnitMarkup = dblFrameTotal * oCommon.LookupPricingAttr("UnitMarkup", "614", "-", "-", lngPricebookID)

        ' SGA is a gross-up on the running total T: A = T / (1 - rate) - T. T = 1000 at a 0.2 rate
        ' gives A = 250. The unit markup is taken on T before A is added. Both are then added
        ' together, after which the dealer discount grosses up again by dividing by (1 -
        ' discount), and the commission attribute multiplies the result.
        dblFrameTotal += A + dblUnitMarkup

        'Dealer Discount
        dblFrameTotal = dblFrameTotal / (1 - oCommon.LookupPricingAttr("DealerDiscount", "614", "-", "-", lngPricebookID))

        'Commission
        dblFrameTotal = dblFrameTotal * oCommon.LookupPricingAttr("2016", "1649", "-", "-", lngPricebookID)

        ' The final price is rounded up to the next 0.01, so any fraction of a cent raises the
        ' price.
        dblFrameTotal = CSng(SharedLibrary.MathHelpers.Round(dblFrameTotal, 0.01, TormeVex.GeneralMath.RoundDirection.eRoundUp))

        Return dblFrameTotal
    End Function

    ''' <summary>
    ''' Returns the special-order hardware base price for the part name under the given profile, as
    ''' reported by the shared lookup. The zero set first is replaced by that call's result.
    ''' </summary>
    Private Function GetSlideWorksPricing_Attr(ByVal oWindow As WeltaRia.AWindow, ByVal strPart As String, ByVal strProfile As String) As Single

        Dim dblPricing As Single

        dblPricing = 0
        dblPricing = CSSharedFunctions.BOM_GetSpecialOrderHardwareBasePrice(LibraryObject, strProfile, strPart)
        Return dblPricing
    End Function

End Class
